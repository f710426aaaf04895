-- Seed for the lineup part (Lineup, Review, LineupImages, LineupList, Options, Crop, Zoom).
-- The lineup workspace opens in the site's first mode (Logon: Session "LineupMode"); this one
-- comes first and leaves the lineup's size to the user's preferences (Options), with Save As.
INSERT INTO search_modes ("SM_ID", "SI_ID", "Position", "ModeDesc", "LineupSize", "Rows", "Cols", "RequireFull", "SaveAs", "BGColor") VALUES
    (4, NULL, 0, 'Photo lineup', 0, 2, 3, 0, 1, 'White');
INSERT INTO database_modes ("SM_ID", "D_ID", "Disabled") VALUES
    (4, '00000000-0000-0000-0002-000000000001', 0);

-- a user whose lineup preferences the tests change and save (Options)
INSERT INTO users ("U_ID", "UserName", "Password", "FirstName", "LastName", "DT_PasswordExpires") VALUES
    ('00000000-0000-0000-0001-000000000050', 'LINEUPER', 'lineuper', 'Lineup', 'Builder', '2099-12-31');
