-- Tables behind the logon, licence, preferences and mode stand-ins (PMOS, PMSitesDB, PMUsersDB,
-- PMSessionDB, PMDeviceRegDB, PMSearchModesDB, PMDatabaseModesDB, PMUserPrefDB, PMSelectActDB,
-- PMLogActionDB, PMTranslate). Applied after schema.sql.

-- The site group columns are flags the logon page compares with 1 (OS group security per site).
ALTER TABLE sites ALTER COLUMN "LocalGroup" DROP DEFAULT,
    ALTER COLUMN "LocalGroup" TYPE int USING (CASE WHEN "LocalGroup" = '1' THEN 1 ELSE 0 END),
    ALTER COLUMN "LocalGroup" SET DEFAULT 0;
ALTER TABLE sites ALTER COLUMN "GlobalGroup" DROP DEFAULT,
    ALTER COLUMN "GlobalGroup" TYPE int USING (CASE WHEN "GlobalGroup" = '1' THEN 1 ELSE 0 END),
    ALTER COLUMN "GlobalGroup" SET DEFAULT 0;
ALTER TABLE sites ALTER COLUMN "LDAP" DROP DEFAULT,
    ALTER COLUMN "LDAP" TYPE int USING (CASE WHEN "LDAP" = '1' THEN 1 ELSE 0 END),
    ALTER COLUMN "LDAP" SET DEFAULT 0;

-- contact details the watch list page shows and saves (PMUsersDB Fill/UpdateEx3)
ALTER TABLE users ADD COLUMN "Phone" varchar(50) NOT NULL DEFAULT '',
    ADD COLUMN "Agency" varchar(100) NOT NULL DEFAULT '',
    ADD COLUMN "Email" varchar(255) NOT NULL DEFAULT '';

-- the lineup page lists a database under its table name when its description is blank
ALTER TABLE databases ADD COLUMN "TableName" varchar(128) NOT NULL DEFAULT '';

-- search/lineup modes: which review and lineup tools a mode offers, and its lineup grid.
-- SM_ID is a number: "0" stands for "no mode" throughout the pages.
CREATE TABLE search_modes (
    "SM_ID" serial PRIMARY KEY,
    "SI_ID" uuid NULL REFERENCES sites,          -- NULL: offered at every site
    "Position" int NOT NULL DEFAULT 1,
    "ModeDesc" varchar(100) NOT NULL,
    "ReviewDrag" int NOT NULL DEFAULT 1,
    "ReviewDataImg" int NOT NULL DEFAULT 1,
    "ReviewData" int NOT NULL DEFAULT 1,
    "ReviewZoom" int NOT NULL DEFAULT 1,
    "ReviewOther" int NOT NULL DEFAULT 1,
    "ReviewLinked" int NOT NULL DEFAULT 1,
    "ReviewInsertRandom" int NOT NULL DEFAULT 1,
    "ReviewInsertPosition" int NOT NULL DEFAULT 1,
    "ReviewInsertCandRandom" int NOT NULL DEFAULT 1,
    "ReviewInsertCandSimilar" int NOT NULL DEFAULT 1,
    "ReviewSimilar" int NOT NULL DEFAULT 1,
    "ReviewPrint" int NOT NULL DEFAULT 1,
    "LineupDrag" int NOT NULL DEFAULT 1,
    "LineupDataImg" int NOT NULL DEFAULT 1,
    "LineupData" int NOT NULL DEFAULT 1,
    "LineupZoom" int NOT NULL DEFAULT 1,
    "LineupOther" int NOT NULL DEFAULT 1,
    "LineupLinked" int NOT NULL DEFAULT 1,
    "LineupCrop" int NOT NULL DEFAULT 1,
    "LineupRemove" int NOT NULL DEFAULT 1,
    "LineupMark" int NOT NULL DEFAULT 1,
    "LineupSimilar" int NOT NULL DEFAULT 1,
    "LineupPrint" int NOT NULL DEFAULT 1,
    "AllowDups" int NOT NULL DEFAULT 1,
    "RandomDrag" int NOT NULL DEFAULT 0,
    "Update" int NOT NULL DEFAULT 1,
    "LineupSize" int NOT NULL DEFAULT 0,        -- 1: the lineup grid is fixed to Rows x Cols
    "Rows" int NOT NULL DEFAULT 2,
    "Cols" int NOT NULL DEFAULT 3,
    "RequireFull" int NOT NULL DEFAULT 0,
    "RandomizeFinal" int NOT NULL DEFAULT 0,
    "BGColor" varchar(30) NOT NULL DEFAULT 'White',
    "Identifier" int NOT NULL DEFAULT 1,
    "Description" int NOT NULL DEFAULT 1,
    "Delete" int NOT NULL DEFAULT 1,
    "Narrative" int NOT NULL DEFAULT 1,
    "Save" int NOT NULL DEFAULT 1,
    "SaveAs" int NOT NULL DEFAULT 0,
    "WitnessRow" int NOT NULL DEFAULT 1,
    "WitnessCol" int NOT NULL DEFAULT 1,
    "SearchProc" varchar(128) NOT NULL DEFAULT '',
    "SaveSearch" int NOT NULL DEFAULT 1,
    "AllowOnlyOneCandidate" int NOT NULL DEFAULT 0,
    "Disabled" int NOT NULL DEFAULT 0
);

-- which databases a mode may search; a mode with no rows here may search every database
CREATE TABLE database_modes (
    "DM_ID" serial PRIMARY KEY,
    "SM_ID" int NOT NULL REFERENCES search_modes ON DELETE CASCADE,
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "Disabled" int NOT NULL DEFAULT 0,
    UNIQUE ("SM_ID", "D_ID")
);

-- registered client machines (pose correction and registration check).
-- Status: 0 pending approval, 1 enabled, 2 refused (ReturnMsg says why)
CREATE TABLE device_registrations (
    "DR_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "DeviceKey" varchar(300) NOT NULL UNIQUE,
    "HostName" varchar(255) NOT NULL,
    "DeviceType" varchar(20) NOT NULL,
    "LocalUserName" varchar(255) NOT NULL DEFAULT '',
    "Notes" varchar(255) NOT NULL DEFAULT '',
    "Status" int NOT NULL DEFAULT 0,
    "ReturnMsg" varchar(255) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- licence connections: one row per web session holding a licence of one application ("FR", "Plus")
CREATE TABLE licence_connections (
    "LC_ID" serial PRIMARY KEY,
    "SessionID" varchar(100) NOT NULL,
    "App" varchar(20) NOT NULL,
    "U_ID" uuid NULL REFERENCES users ON DELETE CASCADE,
    "IP" varchar(60) NOT NULL DEFAULT '',
    "Host" varchar(255) NOT NULL DEFAULT '',
    "ServerIP" varchar(60) NOT NULL DEFAULT '',
    "ServerName" varchar(255) NOT NULL DEFAULT '',
    "ServerPath" varchar(500) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    UNIQUE ("SessionID", "App")
);

-- user preferences (Options page); the row with U_ID NULL is what a user without a row gets
CREATE TABLE user_preferences (
    "UP_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "U_ID" uuid NULL UNIQUE REFERENCES users ON DELETE CASCADE,
    "Review_Left_Click" varchar(50) NOT NULL DEFAULT 'DataandImages',
    "Review_Right_Click" varchar(50) NOT NULL DEFAULT 'Drag',
    "Lineup_Left_Click" varchar(50) NOT NULL DEFAULT 'DataandImages',
    "Lineup_Right_Click" varchar(50) NOT NULL DEFAULT 'Drag',
    "Review_Rows" int NOT NULL DEFAULT 2,
    "Review_Columns" int NOT NULL DEFAULT 3,
    "Lineup_Rows" int NOT NULL DEFAULT 2,
    "Lineup_Columns" int NOT NULL DEFAULT 3,
    "TopReturn" int NOT NULL DEFAULT 0,           -- search type: 0 index server, 1000 custom search
    "ObjectCategoryCode" varchar(50) NOT NULL DEFAULT 'FaceFront',
    "CheckLink" int NOT NULL DEFAULT 1,
    "ImageType" int NOT NULL DEFAULT 1,
    "Language" varchar(50) NOT NULL DEFAULT 'English'
);
CREATE UNIQUE INDEX user_preferences_default ON user_preferences ((1)) WHERE "U_ID" IS NULL;

-- click actions the Options page offers for the review and lineup windows
CREATE TABLE select_actions (
    "SA_ID" serial PRIMARY KEY,
    "Window" varchar(30) NOT NULL,               -- ReviewWindow, LineupWindow
    "Code" varchar(50) NOT NULL,
    "Description" varchar(100) NOT NULL,
    "Left" int NOT NULL DEFAULT 1,
    "Right" int NOT NULL DEFAULT 1,
    "Menu" int NOT NULL DEFAULT 1,
    "Position" int NOT NULL DEFAULT 1,
    UNIQUE ("Window", "Code")
);

-- actions whose use is logged (ObjectView: image views; SearchReason: a reason is asked for searches)
CREATE TABLE log_actions (
    "Code" varchar(50) PRIMARY KEY,
    "Description" varchar(255) NOT NULL DEFAULT '',
    "Logged" int NOT NULL DEFAULT 1
);

-- UI text translations; with no row for a text the English text is shown
CREATE TABLE translations (
    "LanguageCode" varchar(50) NOT NULL,
    "English" varchar(500) NOT NULL,
    "Translation" varchar(500) NOT NULL,
    PRIMARY KEY ("LanguageCode", "English")
);
