-- Tables behind the object, lineup-collection, event and report stand-ins
-- (PMObjectDB, PMThumbnailTypeDB, PMEventsDB, PMObjCollDB, PMReportsDB, PMReportBlobsDB, PMReportHTML).

-- what InsertLlNoSecurity/Insert store about an object beside the core columns; Retrieve returns
-- them as ObjectTypeCode (= "ObjectType"), ObjectStatusCode, ImportTypeCode, ImportMethodCode,
-- CompressionCode and ObjectFormatCode
ALTER TABLE objects
    ADD COLUMN "ObjectStatusCode" varchar(50) NOT NULL DEFAULT 'Retrievable',
    ADD COLUMN "ImportTypeCode" varchar(50) NOT NULL DEFAULT 'DigitalCamera',
    ADD COLUMN "ImportMethodCode" varchar(50) NOT NULL DEFAULT 'File',
    ADD COLUMN "CompressionCode" varchar(20) NOT NULL DEFAULT 'JPEG',
    ADD COLUMN "ObjectFormatCode" varchar(20) NOT NULL DEFAULT 'JFIF',
    ADD COLUMN "F_ID" uuid NULL REFERENCES fields ON DELETE SET NULL,
    -- the object an edited copy was made from (Crop: manipulated lineup image)
    ADD COLUMN "Parent_O_ID" uuid NULL REFERENCES objects ON DELETE SET NULL;

-- thumbnail sizes; RetrieveAll lists them, the first by Position is the default
CREATE TABLE thumbnail_types (
    "ThumbnailType_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "Code" varchar(50) NOT NULL UNIQUE,
    "Description" varchar(255) NOT NULL DEFAULT '',
    "Width" int NOT NULL,
    "Height" int NOT NULL,
    "Position" int NOT NULL DEFAULT 1
);

-- thumbnails of an object ("O_ID" = the full object); ThumbnailRetrieveFullOID reads the newest,
-- or makes one from the object's Data when none is stored
CREATE TABLE thumbnails (
    "TO_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "O_ID" uuid NOT NULL REFERENCES objects ON DELETE CASCADE,
    "ThumbnailType_ID" uuid NULL REFERENCES thumbnail_types ON DELETE SET NULL,
    "Data" bytea NOT NULL,
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);
CREATE INDEX thumbnails_o_id ON thumbnails ("O_ID");

-- events written by the pages (PMEventsDB.Insert), e.g. an image that could not be shown
CREATE TABLE events (
    "EV_ID" serial PRIMARY KEY,
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    "Site" varchar(50) NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "Message" text NOT NULL
);

-- lineups ("Search" = 0) and saved searches ("Search" = 1); SM_ID is the search mode id as the
-- pages pass it (a GUID, or "0" for none), so it is text
CREATE SEQUENCE object_collection_identifier_seq;
CREATE TABLE object_collections (
    "OC_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "Identifier" varchar(100) NOT NULL,
    "Description" varchar(255) NOT NULL DEFAULT '',
    "Narrative" text NOT NULL DEFAULT '',
    "Rows" int NOT NULL DEFAULT 2,
    "Columns" int NOT NULL DEFAULT 3,
    "SM_ID" varchar(40) NOT NULL DEFAULT '',
    "Search" int NOT NULL DEFAULT 0,
    "SearchID" int NOT NULL DEFAULT 0,
    "Matches" int NOT NULL DEFAULT 0,
    "Universe" int NOT NULL DEFAULT 0,
    "ImageCategoryID" uuid NULL REFERENCES object_categories ON DELETE SET NULL,
    "SearchType" varchar(50) NOT NULL DEFAULT '',
    "CustomSearchID" varchar(40) NOT NULL DEFAULT '',
    "LastD_ID" uuid NULL REFERENCES databases ON DELETE SET NULL,
    "Site" varchar(50) NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    "DT_Updated" timestamp NOT NULL DEFAULT now()
);

-- the images of a lineup, one a position; O_ID is NULL for an inserted face (InsertedO_ID set)
CREATE TABLE object_collection_instances (
    "OCI_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "Id" serial,
    "OC_ID" uuid NOT NULL REFERENCES object_collections ON DELETE CASCADE,
    "O_ID" uuid NULL REFERENCES objects ON DELETE CASCADE,
    "Position" int NOT NULL,
    "Candidate" int NOT NULL DEFAULT 0,
    "X" int NOT NULL DEFAULT 0,
    "Y" int NOT NULL DEFAULT 0,
    "Width" int NOT NULL DEFAULT 0,
    "Height" int NOT NULL DEFAULT 0,
    "Rotation" int NOT NULL DEFAULT 0,
    "Mirror" int NOT NULL DEFAULT 0,
    "Contrast" int NOT NULL DEFAULT 0,
    "Brightness" int NOT NULL DEFAULT 0,
    "ManipulatedO_ID" uuid NULL REFERENCES objects ON DELETE SET NULL,
    "InsertedO_ID" uuid NULL REFERENCES objects ON DELETE CASCADE,
    UNIQUE ("OC_ID", "Position")
);

-- the criteria of a saved search, kept when it is saved (the search itself is deleted when the
-- web session ends); each row is one row of the search values table as JSON
CREATE TABLE object_collection_criteria (
    "OC_ID" uuid NOT NULL REFERENCES object_collections ON DELETE CASCADE,
    "Row" jsonb NOT NULL
);
CREATE INDEX object_collection_criteria_oc_id ON object_collection_criteria ("OC_ID");

-- print layouts: one row a layout file (reports/<FileName>) of one print type ("ReportType":
-- WebRecordPrint, WebDataImage, WebLineup, ComparisonPrint, FRSession), for one records database
-- and search mode or (NULL) for all
CREATE TABLE reports (
    "R_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "ReportType" varchar(50) NOT NULL,
    "D_ID" uuid NULL REFERENCES databases ON DELETE CASCADE,
    "SM_ID" varchar(40) NULL,
    "Identifier" varchar(100) NOT NULL DEFAULT '',
    "Description" varchar(255) NOT NULL DEFAULT '',
    "FileName" varchar(255) NOT NULL,
    "CodeType" varchar(50) NOT NULL DEFAULT '',
    "Growth" varchar(20) NOT NULL DEFAULT '0',
    "Width_Heighth_Ratio" varchar(20) NOT NULL DEFAULT '0.8',
    "T_ID" varchar(40) NOT NULL DEFAULT '',
    "NumObjectsPerPage" int NOT NULL DEFAULT 1,
    "Printer" varchar(255) NOT NULL DEFAULT '',
    "ReportFormatCode_ID" int NOT NULL DEFAULT 1,
    "ReportFormatCode" varchar(50) NOT NULL DEFAULT 'HTML',
    "Position" int NOT NULL DEFAULT 1
);

-- the data gathered for one print run ("ReportId", numeric): one row an image position
CREATE SEQUENCE report_id_seq;
CREATE TABLE report_blobs (
    "ReportId" int NOT NULL,
    "Position" int NOT NULL,
    "O_ID" uuid NULL,
    "R_ID" uuid NULL,
    "D_ID" uuid NULL,
    "Data" bytea NULL,
    "Site" varchar(50) NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY ("ReportId", "Position")
);

-- named values of a print run: Position 0 for the whole report (user, site, lineup), else those
-- of the image at that position (its record's fields)
CREATE TABLE report_blob_values (
    "ReportId" int NOT NULL,
    "Position" int NOT NULL,
    "Tag" varchar(100) NOT NULL,
    "Value" text NOT NULL DEFAULT '',
    PRIMARY KEY ("ReportId", "Position", "Tag")
);

-- one row a print started (PrintActivityInsert)
CREATE TABLE print_activity (
    "PrintId" serial PRIMARY KEY,
    "ReportId" int NOT NULL,
    "ReportDescription" varchar(255) NOT NULL DEFAULT '',
    "PrintDescription" varchar(255) NOT NULL DEFAULT '',
    "Comment" text NOT NULL DEFAULT '',
    "Site" varchar(50) NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);
