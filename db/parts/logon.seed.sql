-- Seed for the logon part: lineup modes, the databases they search, the click actions, the logged
-- actions and the default user preferences. Applied after seed.sql and parts/logon.sql.
-- FacePlus needs no row: every user holds every right that denied_actions does not deny.

UPDATE databases SET "TableName" = 'MUGSHOTS' WHERE "D_ID" = '00000000-0000-0000-0002-000000000001';
UPDATE databases SET "TableName" = 'ARRESTS' WHERE "D_ID" = '00000000-0000-0000-0002-000000000002';

INSERT INTO search_modes ("SM_ID", "SI_ID", "Position", "ModeDesc", "LineupSize", "Rows", "Cols", "RequireFull", "BGColor") VALUES
    (1, NULL, 1, '6-image lineup 2x3', 1, 2, 3, 1, 'White'),
    (2, NULL, 2, '8-image lineup 2x4', 1, 2, 4, 1, 'White'),
    (3, NULL, 3, '9-image lineup 3x3', 1, 3, 3, 1, 'White');
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('search_modes', 'SM_ID'), 3); END $$;

-- every mode searches the mugshots; the arrests (no images of their own) only through them
INSERT INTO database_modes ("SM_ID", "D_ID", "Disabled") VALUES
    (1, '00000000-0000-0000-0002-000000000001', 0),
    (2, '00000000-0000-0000-0002-000000000001', 0),
    (3, '00000000-0000-0000-0002-000000000001', 0);

INSERT INTO select_actions ("Window", "Code", "Description", "Left", "Right", "Menu", "Position") VALUES
    ('ReviewWindow', 'DataandImages', 'Data and Images', 1, 1, 1, 1),
    ('ReviewWindow', 'Drag', 'Drag to Lineup', 1, 1, 1, 2),
    ('ReviewWindow', 'Data', 'Data Only', 1, 1, 1, 3),
    ('ReviewWindow', 'Zoom', 'Zoom', 1, 1, 1, 4),
    ('ReviewWindow', 'Other', 'Other Images', 1, 1, 1, 5),
    ('ReviewWindow', 'Linked', 'Linked Images', 1, 1, 1, 6),
    ('ReviewWindow', 'Similar', 'Similar Images', 1, 1, 1, 7),
    ('ReviewWindow', 'InsertRandom', 'Insert into Lineup at Random', 1, 1, 1, 8),
    ('ReviewWindow', 'InsertPosition', 'Insert into Lineup at Position', 1, 1, 1, 9),
    ('ReviewWindow', 'InsertCandRandom', 'Insert Candidate at Random', 1, 1, 1, 10),
    ('ReviewWindow', 'InsertCandSimilar', 'Insert Candidate with Similar Images', 1, 1, 1, 11),
    ('ReviewWindow', 'Print', 'Print', 1, 1, 1, 12),
    ('LineupWindow', 'DataandImages', 'Data and Images', 1, 1, 1, 1),
    ('LineupWindow', 'Drag', 'Drag within Lineup', 1, 1, 1, 2),
    ('LineupWindow', 'Data', 'Data Only', 1, 1, 1, 3),
    ('LineupWindow', 'Zoom', 'Zoom', 1, 1, 1, 4),
    ('LineupWindow', 'Other', 'Other Images', 1, 1, 1, 5),
    ('LineupWindow', 'Linked', 'Linked Images', 1, 1, 1, 6),
    ('LineupWindow', 'Crop', 'Crop Image', 1, 1, 1, 7),
    ('LineupWindow', 'Remove', 'Remove from Lineup', 1, 1, 1, 8),
    ('LineupWindow', 'Mark', 'Mark/Unmark Candidate', 1, 1, 1, 9),
    ('LineupWindow', 'Similar', 'Similar Images', 1, 1, 1, 10),
    ('LineupWindow', 'Print', 'Print', 1, 1, 1, 11);

-- image views are logged; no reason is asked for searches
INSERT INTO log_actions ("Code", "Description", "Logged") VALUES
    ('ObjectView', 'Image viewed', 1),
    ('SearchReason', 'Reason given for a search', 0);

INSERT INTO user_preferences ("UP_ID", "U_ID") VALUES ('00000000-0000-0000-0007-000000000001', NULL);
