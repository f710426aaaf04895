-- Seed for the cases part (Sessions, Session and the probe pages): a user who may change his
-- password freely, one whose password has expired, and two cases of ADMIN with two probes each (the probe images are copies of
-- seeded front faces). Applied after the schema parts.

INSERT INTO users ("U_ID", "UserName", "Password", "FirstName", "LastName", "DT_PasswordExpires") VALUES
    ('00000000-0000-0000-0001-000000000040', 'CASEWORKER', 'caseworker', 'Case', 'Worker', '2099-12-31'),
    ('00000000-0000-0000-0001-000000000041', 'EXPIRED', 'expired', 'Expired', 'Password', '2020-01-01');

-- VIEWER sees only his own cases and those shared with him
INSERT INTO denied_actions ("U_ID", "D_ID", "Code") VALUES
    ('00000000-0000-0000-0001-000000000002', NULL, 'ViewAll');

-- probe images: copies of the front faces of two records, kept apart from the records (R_ID NULL)
INSERT INTO objects ("O_ID", "R_ID", "D_ID", "C_ID", "Position", "Data", "LeftEyeX", "LeftEyeY", "RightEyeX", "RightEyeY")
SELECT v.o_id::uuid, NULL, NULL, o."C_ID", 1, o."Data", o."LeftEyeX", o."LeftEyeY", o."RightEyeX", o."RightEyeY"
FROM (VALUES ('00000000-0000-0000-0041-000000000001', '00000000-0000-0000-0006-000000000002'),
             ('00000000-0000-0000-0041-000000000002', '00000000-0000-0000-0006-000000000003'),
             ('00000000-0000-0000-0041-000000000003', '00000000-0000-0000-0006-000000000004'),
             ('00000000-0000-0000-0041-000000000004', '00000000-0000-0000-0006-000000000005')) v(o_id, src)
JOIN objects o ON o."O_ID" = v.src::uuid;

INSERT INTO fr_sessions ("SS_ID", "U_ID", "Site", "Description", "DT_Created") VALUES
    ('00000000-0000-0000-0040-000000000001', '00000000-0000-0000-0001-000000000001', 'MAIN', 'Seeded case with two probes', '2024-03-01 09:00'),
    ('00000000-0000-0000-0040-000000000002', '00000000-0000-0000-0001-000000000001', 'MAIN', 'Seeded case for probe deletion', '2024-03-02 09:00');

INSERT INTO fr_probes ("FP_ID", "SS_ID", "O_ID", "Original_O_ID", "Position", "UserName") VALUES
    ('00000000-0000-0000-0042-000000000001', '00000000-0000-0000-0040-000000000001', '00000000-0000-0000-0041-000000000001', '00000000-0000-0000-0041-000000000001', 1, 'ADMIN'),
    ('00000000-0000-0000-0042-000000000002', '00000000-0000-0000-0040-000000000001', '00000000-0000-0000-0041-000000000002', '00000000-0000-0000-0041-000000000002', 2, 'ADMIN'),
    ('00000000-0000-0000-0042-000000000003', '00000000-0000-0000-0040-000000000002', '00000000-0000-0000-0041-000000000003', '00000000-0000-0000-0041-000000000003', 1, 'ADMIN'),
    ('00000000-0000-0000-0042-000000000004', '00000000-0000-0000-0040-000000000002', '00000000-0000-0000-0041-000000000004', '00000000-0000-0000-0041-000000000004', 2, 'ADMIN');
