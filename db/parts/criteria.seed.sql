-- Seed rows for the criteria search. (The Mugshots form's link to a relational search of its
-- Arrests, a RelationalList field, comes with db/parts/records.seed.sql.)

-- a custom image search offered by the lineup's custom-search list (type 0): the same matches,
-- newest record first
INSERT INTO custom_searches ("SD_ID", "D_ID", "Type", "Description", "SearchingProc") VALUES
    ('00000000-0000-0000-0009-000000000001', '00000000-0000-0000-0002-000000000001', 0, 'Newest records first', 'search_newest_first')
ON CONFLICT DO NOTHING;
