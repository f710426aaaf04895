-- Tables and functions behind the search stand-ins (PMSearchDB, PMISGroup, PMSearchCDB, PMSrchCustomDB,
-- PMRecordDB, PMLinkDB, PMFieldSecurityDB, PMAddressDB, PMLayoutsDB, PMPagesDB, PMPageFormatsDB).

-- field settings the record stand-in reads beyond the core columns
ALTER TABLE fields ADD COLUMN "Rel_D_ID" uuid NULL REFERENCES databases;        -- RelationalList: the related database
ALTER TABLE fields ADD COLUMN "AddressProc" varchar(128) NOT NULL DEFAULT '';   -- function giving a record's address
ALTER TABLE fields ADD COLUMN "WebWidth" varchar(20) NOT NULL DEFAULT '';       -- list column width, e.g. 120
ALTER TABLE fields ADD COLUMN "WebType" varchar(10) NOT NULL DEFAULT '';        -- its unit, e.g. px
-- a record's number, as the record-number cursor (PMISGroup.LastRecord/PrevRecord) hands it out
ALTER TABLE records ADD COLUMN "RecNo" serial UNIQUE;

-- a criteria search over one records database (its top level)
CREATE TABLE searches (
    "SearchID" serial PRIMARY KEY,
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "Site" varchar(50) NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- one criterion: a coded field holds a CD_ID in Value1 (several rows = any of them); a text or yes/no
-- field holds its value in Value1; a date, date-time or numeric field holds a range (Value1..Value2,
-- written yyyy-MM-dd HH:mm:ss or as an invariant number)
CREATE TABLE search_values (
    "SV_ID" serial PRIMARY KEY,
    "SearchID" int NOT NULL REFERENCES searches ON DELETE CASCADE,
    "F_ID" uuid NOT NULL REFERENCES fields ON DELETE CASCADE,
    "Value1" text NOT NULL DEFAULT '',
    "Value2" text NOT NULL DEFAULT ''
);
CREATE INDEX search_values_search ON search_values ("SearchID");

-- custom searches: SearchingProc names a function (search_id int, c_id text) returning rows with
-- at least "O_ID" and "ObjectCategoryCode"; Type 0 = image searches (lineup), 1 = record searches
CREATE TABLE custom_searches (
    "SD_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "Type" int NOT NULL DEFAULT 0,
    "Description" varchar(255) NOT NULL,
    "SearchingProc" varchar(128) NOT NULL
);

-- the field that links a database's records to records of other databases (same value = same person)
CREATE TABLE links (
    "LK_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "D_ID" uuid NOT NULL UNIQUE REFERENCES databases ON DELETE CASCADE,
    "F_ID" uuid NOT NULL REFERENCES fields ON DELETE CASCADE
);

-- field security: Flags "Hidden" (left out of forms) or "ReadOnly" (shown, not editable);
-- U_ID NULL = every user, R_ID NULL = every record
CREATE TABLE field_security (
    "FS_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "U_ID" uuid NULL REFERENCES users ON DELETE CASCADE,
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "R_ID" uuid NULL REFERENCES records ON DELETE CASCADE,
    "Tag" varchar(50) NOT NULL,
    "Flags" varchar(50) NOT NULL
);

-- addresses of records, read through a field's AddressProc (see address_of_record)
CREATE TABLE addresses (
    "AD_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "R_ID" uuid NOT NULL REFERENCES records ON DELETE CASCADE,
    "Address" varchar(255) NOT NULL,
    "Position" int NOT NULL DEFAULT 1
);

-- form layouts (TabbedForm): a layout per database and screen code, its pages, and each page's format,
-- an XML document stored as UTF-16LE bytes
CREATE TABLE layouts (
    "LA_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "Code" varchar(50) NOT NULL,
    "Description" varchar(255) NOT NULL DEFAULT '',
    UNIQUE ("D_ID", "Code")
);

CREATE TABLE pages (
    "PA_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "LA_ID" uuid NOT NULL REFERENCES layouts ON DELETE CASCADE,
    "PageNumber" int NOT NULL DEFAULT 1,
    "Description" varchar(255) NOT NULL DEFAULT ''
);

CREATE TABLE page_formats (
    "PF_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "PA_ID" uuid NOT NULL REFERENCES pages ON DELETE CASCADE,
    "Format" bytea NOT NULL
);

-- value casts that give NULL instead of failing
CREATE FUNCTION search_ts(p text) RETURNS timestamp LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
    RETURN p::timestamp;
EXCEPTION WHEN others THEN
    RETURN NULL;
END $$;

CREATE FUNCTION search_num(p text) RETURNS numeric LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
    RETURN p::numeric;
EXCEPTION WHEN others THEN
    RETURN NULL;
END $$;

-- does record p_record satisfy the criteria a search holds for field p_field?
CREATE FUNCTION search_field_matches(p_search int, p_field uuid, p_record uuid) RETURNS boolean
LANGUAGE sql STABLE AS $$
    SELECT EXISTS (
        SELECT 1
        FROM search_values sv
        JOIN fields f ON f."F_ID" = sv."F_ID"
        LEFT JOIN record_values rv ON rv."R_ID" = p_record AND rv."Tag" = f."Tag"
        LEFT JOIN codes cd ON cd."CD_ID"::text = lower(btrim(sv."Value1", '{}'))
        WHERE sv."SearchID" = p_search AND sv."F_ID" = p_field AND
            CASE
                WHEN f."FieldTypeCode" IN ('SingleSelectList', 'MultiSelectList') THEN
                    upper(coalesce(cd."Code", sv."Value1")) = ANY (string_to_array(upper(coalesce(rv."Value", '')), ';'))
                WHEN f."FieldTypeCode" = 'Date' THEN
                    search_ts(rv."Value")::date BETWEEN search_ts(sv."Value1")::date AND search_ts(sv."Value2")::date
                WHEN f."FieldTypeCode" = 'DateTime' THEN
                    search_ts(rv."Value") BETWEEN search_ts(sv."Value1") AND search_ts(sv."Value2")
                WHEN f."FieldTypeCode" = 'Numeric' THEN
                    search_num(rv."Value") BETWEEN search_num(sv."Value1") AND search_num(sv."Value2")
                WHEN f."FieldTypeCode" = 'YesNo' THEN
                    coalesce(rv."Value", '') = sv."Value1"
                ELSE
                    -- text: case-insensitive prefix, * matches anything
                    upper(coalesce(rv."Value", '')) LIKE
                        replace(replace(replace(replace(upper(sv."Value1"), '\', '\\'), '%', '\%'), '_', '\_'), '*', '%') || '%'
            END IS TRUE)
$$;

-- the records of a search's database that match it: for every database (the search's own or one
-- below it) that has criteria, the record or one of its descendants in that database meets all of them
CREATE FUNCTION search_records(p_search int) RETURNS TABLE ("R_ID" uuid)
LANGUAGE sql STABLE AS $$
    WITH RECURSIVE tree (top_id, r_id, d_id) AS (
        SELECT r."R_ID", r."R_ID", r."D_ID"
        FROM records r JOIN searches s ON s."D_ID" = r."D_ID"
        WHERE s."SearchID" = p_search
        UNION ALL
        SELECT t.top_id, c."R_ID", c."D_ID"
        FROM tree t JOIN records c ON c."Parent_R_ID" = t.r_id
    ),
    crit AS (
        SELECT DISTINCT f."F_ID", f."D_ID"
        FROM search_values sv JOIN fields f ON f."F_ID" = sv."F_ID"
        WHERE sv."SearchID" = p_search
    )
    SELECT t.top_id
    FROM tree t
    WHERE t.r_id = t.top_id
      AND NOT EXISTS (
        SELECT 1 FROM (SELECT DISTINCT "D_ID" FROM crit) cd
        WHERE NOT EXISTS (
            SELECT 1 FROM tree m
            WHERE m.top_id = t.top_id AND m.d_id = cd."D_ID"
              AND NOT EXISTS (
                SELECT 1 FROM crit c
                WHERE c."D_ID" = cd."D_ID" AND NOT search_field_matches(p_search, c."F_ID", m.r_id))))
$$;

-- the objects of a search's matching records, in one category (p_c_id) or all (p_c_id '' or NULL),
-- in search order: records by creation, then the objects' positions
CREATE FUNCTION search_objects(p_search int, p_c_id text) RETURNS TABLE
    ("O_ID" uuid, "R_ID" uuid, "D_ID" uuid, "ObjectCategoryCode" varchar, "C_ID" uuid)
LANGUAGE sql STABLE AS $$
    SELECT o."O_ID", o."R_ID", o."D_ID", coalesce(oc."Code", ''), o."C_ID"
    FROM search_records(p_search) m
    JOIN records r ON r."R_ID" = m."R_ID"
    JOIN objects o ON o."R_ID" = m."R_ID"
    LEFT JOIN object_categories oc ON oc."C_ID" = o."C_ID"
    WHERE coalesce(p_c_id, '') = '' OR o."C_ID"::text = lower(btrim(p_c_id, '{}'))
    ORDER BY r."DT_Created", r."RecNo", o."Position", o."O_ID"
$$;

-- a custom search to offer in custom_searches: the same matches, newest record first
CREATE FUNCTION search_newest_first(p_search int, p_c_id text) RETURNS TABLE
    ("O_ID" uuid, "R_ID" uuid, "D_ID" uuid, "ObjectCategoryCode" varchar)
LANGUAGE sql STABLE AS $$
    SELECT so."O_ID", so."R_ID", so."D_ID", so."ObjectCategoryCode"
    FROM search_objects(p_search, p_c_id) so JOIN records r ON r."R_ID" = so."R_ID"
    ORDER BY r."DT_Created" DESC, r."RecNo" DESC
$$;

-- an address function for fields' AddressProc: the addresses kept for a record
CREATE FUNCTION address_of_record(p_r_id text) RETURNS TABLE ("Address" varchar, "R_ID" uuid)
LANGUAGE sql STABLE AS $$
    SELECT a."Address", a."R_ID" FROM addresses a
    WHERE a."R_ID"::text = lower(btrim(p_r_id, '{}'))
    ORDER BY a."Position"
$$;
