-- Seed rows for the object stand-ins: the thumbnail size a plain installation uses (the one
-- modImage.GenerateThumbnail makes). Print layouts (reports) come with the printing work.
INSERT INTO thumbnail_types ("ThumbnailType_ID", "Code", "Description", "Width", "Height", "Position") VALUES
    ('00000000-0000-0000-0020-000000000001', 'Standard', 'Standard thumbnail', 100, 125, 1);
