-- Tables behind the facial-recognition stand-ins: PMFRDB (cases, probes, searches, results, data
-- filters, ...), PMChartDB, PMRequestDB and PMFaceCollDB. Probe images are rows of objects
-- (R_ID NULL); their eye positions are the objects' eye columns.

-- a case (FR session); Id is the number users see, SS_ID the id the code passes around
CREATE TABLE fr_sessions (
    "SS_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "Id" serial UNIQUE,
    "U_ID" uuid NOT NULL REFERENCES users ON DELETE CASCADE,
    "Site" varchar(50) NOT NULL DEFAULT '',
    "Description" varchar(255) NOT NULL DEFAULT '',
    "SecondaryDesc" varchar(255) NOT NULL DEFAULT '',
    "InvestigativeLead" int NOT NULL DEFAULT 0,
    "RequestAgency" varchar(255) NOT NULL DEFAULT '',
    "Requester" varchar(255) NOT NULL DEFAULT '',
    "IPS" int NOT NULL DEFAULT 0,
    "Hidden" int NOT NULL DEFAULT 0,
    -- minimum score of the combined results; NULL until CombineResultsCalculate sets it
    "Threshold" int NULL,
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- users a case is shared with (read only for them)
CREATE TABLE fr_shared_users (
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "U_ID" uuid NOT NULL REFERENCES users ON DELETE CASCADE,
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY ("SS_ID", "U_ID")
);

-- probe faces of a case, shown in "Position" order
CREATE TABLE fr_probes (
    "FP_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "O_ID" uuid NOT NULL REFERENCES objects ON DELETE CASCADE,
    "Original_O_ID" uuid NULL REFERENCES objects ON DELETE SET NULL,
    "BMP_O_ID" uuid NULL REFERENCES objects ON DELETE SET NULL,
    "Original_BMP_O_ID" uuid NULL REFERENCES objects ON DELETE SET NULL,
    "Position" int NOT NULL DEFAULT 1,
    "Comment" text NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);
CREATE INDEX fr_probes_ss ON fr_probes ("SS_ID");

-- data filters: record criteria (copied from a search) that narrow a case's results
CREATE TABLE fr_data_filters (
    "DF_ID" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "D_ID" uuid NULL REFERENCES databases ON DELETE CASCADE,
    "Description" text NOT NULL DEFAULT '',
    "Prefilter" int NOT NULL DEFAULT 0,
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- the criteria of a filter, one row a field (Value1 is the code id for coded fields)
CREATE TABLE fr_data_filter_values (
    "DF_ID" uuid NOT NULL REFERENCES fr_data_filters ON DELETE CASCADE,
    "D_ID" uuid NOT NULL,
    "Tag" varchar(50) NOT NULL,
    "FieldTypeCode" varchar(30) NOT NULL DEFAULT '',
    "Value1" text NOT NULL DEFAULT '',
    "Value2" text NOT NULL DEFAULT ''
);

-- records that satisfy a filter (and their parent records), taken when the filter is made
CREATE TABLE fr_data_filter_records (
    "DF_ID" uuid NOT NULL REFERENCES fr_data_filters ON DELETE CASCADE,
    "R_ID" uuid NOT NULL,
    PRIMARY KEY ("DF_ID", "R_ID")
);

-- face searches queued per probe; the newest row of a probe gives its status
CREATE TABLE fr_searches (
    "SEARCH_ID" serial PRIMARY KEY,
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "FP_ID" uuid NOT NULL REFERENCES fr_probes ON DELETE CASCADE,
    "Status" varchar(30) NOT NULL DEFAULT 'SEARCH REQUESTED',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Requested" timestamp NOT NULL DEFAULT now(),
    "DT_Started" timestamp NULL,
    "DT_Completed" timestamp NULL
);
CREATE INDEX fr_searches_fp ON fr_searches ("FP_ID");

-- ranked candidates of a probe; DF_ID NULL = the plain face search, else the results of a filter
CREATE TABLE fr_results (
    "FR_ID" serial PRIMARY KEY,
    "FP_ID" uuid NOT NULL REFERENCES fr_probes ON DELETE CASCADE,
    "DF_ID" uuid NULL REFERENCES fr_data_filters ON DELETE CASCADE,
    "ResultType" int NOT NULL DEFAULT 1,
    "Pos" int NOT NULL,
    "O_ID" uuid NOT NULL REFERENCES objects ON DELETE CASCADE,
    "R_ID" uuid NULL,
    "D_ID" uuid NULL,
    "Score" int NOT NULL
);
CREATE INDEX fr_results_fp ON fr_results ("FP_ID", "DF_ID", "ResultType", "Pos");

-- results combined over the probes of a case (types 1-4, see CombineResultsCalculate)
CREATE TABLE fr_combined_results (
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "CombinedType" int NOT NULL,
    "Pos" int NOT NULL,
    "O_ID" uuid NOT NULL REFERENCES objects ON DELETE CASCADE,
    "R_ID" uuid NULL,
    "D_ID" uuid NULL,
    "Score" int NOT NULL
);
CREATE INDEX fr_combined_ss ON fr_combined_results ("SS_ID", "CombinedType", "Pos");

-- result images removed from review in a case (all probes and filters)
CREATE TABLE fr_removed_images (
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "O_ID" uuid NOT NULL,
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY ("SS_ID", "O_ID")
);

-- result images marked for review (combined type 5)
CREATE TABLE fr_marked_images (
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "O_ID" uuid NOT NULL,
    "R_ID" uuid NULL,
    "D_ID" uuid NULL,
    "Score" int NOT NULL DEFAULT 0,
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    PRIMARY KEY ("SS_ID", "O_ID")
);

-- messages of the face searches, shown under their probe
CREATE TABLE fr_messages (
    "MSG_ID" serial PRIMARY KEY,
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "FP_ID" uuid NOT NULL REFERENCES fr_probes ON DELETE CASCADE,
    "ResultType" int NOT NULL DEFAULT 1,
    "Message" text NOT NULL,
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- watch-list entry of a probe
CREATE TABLE fr_watch_list (
    "FP_ID" uuid PRIMARY KEY REFERENCES fr_probes ON DELETE CASCADE,
    "SendToList" text NOT NULL DEFAULT '',
    "Reason" text NOT NULL DEFAULT '',
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Updated" timestamp NOT NULL DEFAULT now()
);

-- lineups (object collections of PMObjCollDB) made from a case
CREATE TABLE fr_session_collections (
    "SC_ID" serial PRIMARY KEY,
    "SS_ID" uuid NOT NULL REFERENCES fr_sessions ON DELETE CASCADE,
    "OC_ID" uuid NOT NULL,
    "Probe_O_ID" uuid NULL,
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    UNIQUE ("SS_ID", "OC_ID")
);

-- hand-off to the desktop enhancement tool: a row is pending until the tool reports back
CREATE TABLE fr_enhancements (
    "SessionID" varchar(100) PRIMARY KEY,
    "DT_Created" timestamp NOT NULL DEFAULT now()
);

-- chart compare annotations (PMChartDB); X1/Y1 = right eye, X2/Y2 = left eye
CREATE TABLE fr_charts (
    "PC_ActId" uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    "SS_ID" uuid NOT NULL,
    "ProbeO_ID" uuid NOT NULL,
    "GalleryO_ID" uuid NOT NULL,
    "ProbeAnnotation" text NOT NULL DEFAULT '',
    "GalleryAnnotation" text NOT NULL DEFAULT '',
    "ProbeEyeLocX1" int NOT NULL DEFAULT 0,
    "ProbeEyeLocY1" int NOT NULL DEFAULT 0,
    "ProbeEyeLocX2" int NOT NULL DEFAULT 0,
    "ProbeEyeLocY2" int NOT NULL DEFAULT 0,
    "GalleryEyeLocX1" int NOT NULL DEFAULT 0,
    "GalleryEyeLocY1" int NOT NULL DEFAULT 0,
    "GalleryEyeLocX2" int NOT NULL DEFAULT 0,
    "GalleryEyeLocY2" int NOT NULL DEFAULT 0,
    "DT_Updated" timestamp NOT NULL DEFAULT now(),
    UNIQUE ("SS_ID", "ProbeO_ID", "GalleryO_ID")
);

-- request queue of the pose-correction server (PMRequestDB)
CREATE TABLE fr_requests (
    "MessageNum" serial PRIMARY KEY,
    "ServerId" int NOT NULL DEFAULT 0,
    "ClientId" int NOT NULL DEFAULT 0,
    "Message" text NOT NULL,
    "Processed" int NOT NULL DEFAULT 0,
    "Status" int NOT NULL DEFAULT 0,
    "Response" text NOT NULL DEFAULT '',
    "ResponseXml" text NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now(),
    "DT_Processed" timestamp NULL
);

-- saved faces (PMFaceCollDB): the cropped face and the image it was cut from
CREATE TABLE face_collection (
    "FaceId" serial PRIMARY KEY,
    "Description" text NOT NULL DEFAULT '',
    "LeftEyeX" int NOT NULL DEFAULT 0,
    "LeftEyeY" int NOT NULL DEFAULT 0,
    "RightEyeX" int NOT NULL DEFAULT 0,
    "RightEyeY" int NOT NULL DEFAULT 0,
    "O_ID" uuid NOT NULL REFERENCES objects ON DELETE CASCADE,
    "IL_ID" uuid NULL REFERENCES objects ON DELETE SET NULL,
    "NotGroupable" int NOT NULL DEFAULT 0,
    "UserName" varchar(128) NOT NULL DEFAULT '',
    "DT_Created" timestamp NOT NULL DEFAULT now()
);
