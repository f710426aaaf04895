-- Seed rows for the record pages (TabbedForm, DataImage, the related-record lists, MapForm and the
-- data filters). Applied after the schema parts and db/seed.sql.

-- Mugshots: its related Arrests records (a RelationalList field) and an address with an address
-- function (the Map link of the record view)
INSERT INTO fields ("D_ID", "Tag", "Prompt", "FieldTypeCode", "CT_ID", "InsUpd", "Position", "Rel_D_ID", "AddressProc") VALUES
    ('00000000-0000-0000-0002-000000000001', 'Arrests', 'Arrests', 'RelationalList', NULL, 0, 8, '00000000-0000-0000-0002-000000000002', ''),
    ('00000000-0000-0000-0002-000000000001', 'Address', 'Address', 'Alphanumeric', NULL, 0, 9, NULL, 'address_of_record');

INSERT INTO record_values ("R_ID", "Tag", "Value") VALUES
    ('00000000-0000-0000-0005-000000000001', 'Address', '12 Elm Street, Springfield'),
    ('00000000-0000-0000-0005-000000000002', 'Address', '7 Oak Avenue, Springfield');

INSERT INTO addresses ("R_ID", "Address", "Position") VALUES
    ('00000000-0000-0000-0005-000000000001', '12 Elm Street, Springfield', 1),
    ('00000000-0000-0000-0005-000000000002', '7 Oak Avenue, Springfield', 1);

-- the forms of the Arrests database (see db/parts/search.seed.sql for the layout XML)
INSERT INTO layouts ("LA_ID", "D_ID", "Code", "Description") VALUES
    ('00000000-0000-0000-0081-000000000001', '00000000-0000-0000-0002-000000000002', 'UniversalRetrieve', 'Arrests search'),
    ('00000000-0000-0000-0081-000000000002', '00000000-0000-0000-0002-000000000002', 'UniversalDisplay', 'Arrest record'),
    ('00000000-0000-0000-0081-000000000003', '00000000-0000-0000-0002-000000000002', 'UniversalFullDisplay', 'Arrest record, full');

INSERT INTO pages ("PA_ID", "LA_ID", "PageNumber", "Description") VALUES
    ('00000000-0000-0000-0082-000000000001', '00000000-0000-0000-0081-000000000001', 1, 'Arrest'),
    ('00000000-0000-0000-0082-000000000002', '00000000-0000-0000-0081-000000000002', 1, 'Arrest'),
    ('00000000-0000-0000-0082-000000000003', '00000000-0000-0000-0081-000000000003', 1, 'Arrest');

INSERT INTO page_formats ("PF_ID", "PA_ID", "Format")
SELECT f.pf_id::uuid, f.pa_id::uuid,
       decode(regexp_replace(encode(convert_to(f.xml, 'UTF8'), 'hex'), '(..)', '\100', 'g'), 'hex')
FROM (VALUES
    ('00000000-0000-0000-0083-000000000001', '00000000-0000-0000-0082-000000000001',
     '<Layout Code="UniversalRetrieve" Width="700" Height="140"><Page Number="1" Caption="Arrest">'
     || '<Control Tag="ArrestDate" Left="10" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="Charge" Left="240" Top="10" Width="200" Height="60"/>'
     || '<Control Tag="Agency" Left="10" Top="90" Width="200" Height="22"/>'
     || '</Page></Layout>'),
    ('00000000-0000-0000-0083-000000000002', '00000000-0000-0000-0082-000000000002',
     '<Layout Code="UniversalDisplay" Width="700" Height="120"><Page Number="1" Caption="Arrest">'
     || '<Control Tag="ArrestDate" Left="10" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="Charge" Left="240" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="Agency" Left="10" Top="60" Width="200" Height="22"/>'
     || '</Page></Layout>'),
    ('00000000-0000-0000-0083-000000000003', '00000000-0000-0000-0082-000000000003',
     '<Layout Code="UniversalFullDisplay" Width="980" Height="140"><Page Number="1" Caption="Arrest">'
     || '<Control Tag="ArrestDate" Left="10" Top="10" Width="300" Height="26"/>'
     || '<Control Tag="Charge" Left="330" Top="10" Width="300" Height="26"/>'
     || '<Control Tag="Agency" Left="10" Top="70" Width="300" Height="26"/>'
     || '</Page></Layout>')
) AS f (pf_id, pa_id, xml);

-- a case of ADMIN whose one probe (a copy of MARY JONES's front face) has been searched: its face
-- matches are the six records' front faces, which data filters narrow
INSERT INTO objects ("O_ID", "R_ID", "D_ID", "C_ID", "Position", "Data")
SELECT '00000000-0000-0000-0084-000000000001', NULL, NULL, o."C_ID", 1, o."Data"
FROM objects o WHERE o."O_ID" = '00000000-0000-0000-0006-000000000002';

INSERT INTO fr_sessions ("SS_ID", "U_ID", "Site", "Description", "DT_Created") VALUES
    ('00000000-0000-0000-0080-000000000001', '00000000-0000-0000-0001-000000000001', 'MAIN', 'Seeded case with face search results', '2024-03-03 09:00');

INSERT INTO fr_probes ("FP_ID", "SS_ID", "O_ID", "Original_O_ID", "Position", "UserName") VALUES
    ('00000000-0000-0000-0085-000000000001', '00000000-0000-0000-0080-000000000001', '00000000-0000-0000-0084-000000000001', '00000000-0000-0000-0084-000000000001', 1, 'ADMIN');

INSERT INTO fr_searches ("SS_ID", "FP_ID", "Status", "UserName", "DT_Requested", "DT_Started", "DT_Completed") VALUES
    ('00000000-0000-0000-0080-000000000001', '00000000-0000-0000-0085-000000000001', 'SEARCH COMPLETED', 'ADMIN',
     '2024-03-03 09:01', '2024-03-03 09:01', '2024-03-03 09:02');

INSERT INTO fr_results ("FP_ID", "DF_ID", "ResultType", "Pos", "O_ID", "R_ID", "D_ID", "Score")
SELECT '00000000-0000-0000-0085-000000000001', NULL, 1, v.pos, o."O_ID", o."R_ID", o."D_ID", v.score
FROM (VALUES (1, '00000000-0000-0000-0006-000000000002', 990), (2, '00000000-0000-0000-0006-000000000004', 940),
             (3, '00000000-0000-0000-0006-000000000001', 910), (4, '00000000-0000-0000-0006-000000000003', 880),
             (5, '00000000-0000-0000-0006-000000000005', 850), (6, '00000000-0000-0000-0006-000000000006', 820)) v(pos, o_id, score)
JOIN objects o ON o."O_ID" = v.o_id::uuid;

INSERT INTO fr_combined_results ("SS_ID", "CombinedType", "Pos", "O_ID", "R_ID", "D_ID", "Score")
SELECT p."SS_ID", t.type, r."Pos", r."O_ID", r."R_ID", r."D_ID", r."Score"
FROM fr_results r JOIN fr_probes p ON p."FP_ID" = r."FP_ID"
CROSS JOIN (VALUES (1), (2)) t(type)
WHERE p."SS_ID" = '00000000-0000-0000-0080-000000000001';
