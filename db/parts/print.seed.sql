-- Print layouts (table reports of the PMReportsDB stand-in): one a layout file src/reports/<FileName>
-- of a print type, for every records database (D_ID NULL) and search mode (SM_ID NULL). Record
-- prints have two layouts, so the list offers a choice. The Reporting Services comparison is
-- offered only when ReportingServicesURL is set (and the user may view such reports).
INSERT INTO reports ("R_ID", "ReportType", "Identifier", "Description", "FileName", "NumObjectsPerPage",
                     "ReportFormatCode_ID", "ReportFormatCode", "Position") VALUES
    ('00000000-0000-0000-0120-000000000001', 'WebRecordPrint', 'RecordSheet', 'Record sheet', 'RecordSheet.html', 4, 1, 'HTML', 1),
    ('00000000-0000-0000-0120-000000000002', 'WebRecordPrint', 'RecordPages', 'Record, one image a page', 'RecordPages.html', 1, 1, 'HTML', 2),
    ('00000000-0000-0000-0120-000000000003', 'WebDataImage', 'LineupImage', 'Image with record data', 'LineupImage.html', 1, 1, 'HTML', 1),
    ('00000000-0000-0000-0120-000000000004', 'WebLineup', 'Lineup', 'Lineup', 'Lineup.html', 6, 1, 'HTML', 1),
    ('00000000-0000-0000-0120-000000000005', 'ComparisonPrint', 'Comparison', 'Side by side comparison', 'Comparison.html', 2, 1, 'HTML', 1),
    ('00000000-0000-0000-0120-000000000006', 'ComparisonPrint', 'ComparisonRS', 'Side by side comparison (Reporting Services)', 'Comparison', 2, 2, 'ReportingServices', 2),
    ('00000000-0000-0000-0120-000000000007', 'FRSession', 'Case', 'Case report', 'Case.html', 1, 1, 'HTML', 1);
