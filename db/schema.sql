-- Tables behind the stand-ins in stubs/. Column names are those the code reads.
-- Ids the code treats as GUIDs are uuid (the stand-ins return them as {UPPER}); flags are 0/1.

-- sites, users and rights
CREATE TABLE sites (
    "SI_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "L_ID" int NOT NULL DEFAULT 1,
    "Code" varchar(50) NOT NULL UNIQUE,
    "Description" varchar(255) NOT NULL DEFAULT '',
    "LocalGroup" varchar(255) NOT NULL DEFAULT '',
    "GlobalGroup" varchar(255) NOT NULL DEFAULT '',
    "LDAP" varchar(255) NOT NULL DEFAULT '',
    "ExpungeLabel" varchar(255) NOT NULL DEFAULT '',
    "Label" varchar(100) NOT NULL DEFAULT '',
    "NewLabel" varchar(100) NOT NULL DEFAULT '',
    "UseButtons" int NOT NULL DEFAULT 0
);

CREATE TABLE users (
    "U_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "UserName" varchar(128) NOT NULL UNIQUE,
    "Password" varchar(128) NOT NULL,
    "FirstName" varchar(100) NOT NULL DEFAULT '',
    "LastName" varchar(100) NOT NULL DEFAULT '',
    "DT_PasswordExpires" timestamp NULL
);

-- a row denies one action code (CheckUserEx / CheckUserAllEx) to a user, in one database or (D_ID NULL) in all
CREATE TABLE denied_actions (
    "U_ID" uuid NOT NULL REFERENCES users ON DELETE CASCADE,
    "D_ID" uuid NULL,
    "Code" varchar(50) NOT NULL
);

-- records databases, their fields and codes
CREATE TABLE databases (
    "D_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "SI_ID" uuid NOT NULL REFERENCES sites,
    "Parent_D_ID" uuid NULL REFERENCES databases,
    "Description" varchar(255) NOT NULL,
    "WebExportLabel" varchar(255) NOT NULL DEFAULT '',
    "SearchProc" varchar(128) NOT NULL DEFAULT '',
    "AlertProc" varchar(128) NOT NULL DEFAULT '',
    "Position" int NOT NULL DEFAULT 1
);

CREATE TABLE code_tables (
    "CT_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "Name" varchar(100) NOT NULL UNIQUE,
    "System" int NOT NULL DEFAULT 0
);

CREATE TABLE codes (
    "CD_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "CT_ID" uuid NOT NULL REFERENCES code_tables ON DELETE CASCADE,
    "Code" varchar(50) NOT NULL,
    "Description" varchar(255) NOT NULL,
    UNIQUE ("CT_ID", "Code")
);

-- FieldTypeCode: Alphanumeric, Numeric, YesNo, Date, DateTime, Text, SingleSelectList, MultiSelectList
CREATE TABLE fields (
    "F_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "Tag" varchar(50) NOT NULL,
    "Prompt" varchar(100) NOT NULL DEFAULT '',
    "FieldTypeCode" varchar(30) NOT NULL DEFAULT 'Alphanumeric',
    "CT_ID" uuid NULL REFERENCES code_tables,
    "InsUpd" int NOT NULL DEFAULT 0,
    "Position" int NOT NULL DEFAULT 0,
    UNIQUE ("D_ID", "Tag")
);

CREATE TABLE records (
    "R_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "D_ID" uuid NOT NULL REFERENCES databases ON DELETE CASCADE,
    "Parent_R_ID" uuid NULL REFERENCES records ON DELETE CASCADE,
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- one value of one field of a record; a coded field holds the code
CREATE TABLE record_values (
    "R_ID" uuid NOT NULL REFERENCES records ON DELETE CASCADE,
    "Tag" varchar(50) NOT NULL,
    "Value" text NOT NULL DEFAULT '',
    PRIMARY KEY ("R_ID", "Tag")
);

-- images and other objects
CREATE TABLE object_categories (
    "C_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "SI_ID" uuid NULL REFERENCES sites,
    "Code" varchar(50) NOT NULL,
    "Description" varchar(255) NOT NULL DEFAULT '',
    "Disabled" int NOT NULL DEFAULT 0
);

-- R_ID/D_ID are NULL for objects that belong to no record (probes, inserted faces)
CREATE TABLE objects (
    "O_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "R_ID" uuid NULL REFERENCES records ON DELETE CASCADE,
    "D_ID" uuid NULL REFERENCES databases ON DELETE CASCADE,
    "C_ID" uuid NULL REFERENCES object_categories,
    "ObjectType" varchar(50) NOT NULL DEFAULT 'Image',
    "Format" varchar(20) NOT NULL DEFAULT 'JPEG',
    "Position" int NOT NULL DEFAULT 1,
    "Data" bytea NULL,
    "Thumbnail" bytea NULL,
    "LeftEyeX" int NOT NULL DEFAULT 0,
    "LeftEyeY" int NOT NULL DEFAULT 0,
    "RightEyeX" int NOT NULL DEFAULT 0,
    "RightEyeY" int NOT NULL DEFAULT 0,
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- activity log (PMLogDB)
CREATE TABLE log (
    "LOG_ID" serial PRIMARY KEY,
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    "Site" varchar(50) NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "Action" varchar(100) NOT NULL,
    "O_ID" varchar(40) NOT NULL DEFAULT '',
    "Workstation" varchar(255) NOT NULL DEFAULT '',
    "Reason" text NOT NULL DEFAULT ''
);
