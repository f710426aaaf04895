-- Seed rows for the search stand-ins: the form layouts of the Mugshots database (TabbedForm reads
-- layout -> first page -> page format). A page format is plain XML stored as UTF-16LE bytes:
--   <Layout Code=".." Width=".." Height=".."><Page Number="1" Caption="..">
--     <Control Tag="<field tag>" Left=".." Top=".." Width=".." Height=".."/> ...</Page></Layout>
-- Control positions are pixels (PMXML.XMLZoom scales Left/Top/Width/Height); the field prompts,
-- types, values and codes come from the record XML (PMXML.GetXMLEx), not from the layout.

INSERT INTO layouts ("LA_ID", "D_ID", "Code", "Description") VALUES
    ('00000000-0000-0000-0010-000000000001', '00000000-0000-0000-0002-000000000001', 'UniversalRetrieve', 'Mugshots search'),
    ('00000000-0000-0000-0010-000000000002', '00000000-0000-0000-0002-000000000001', 'UniversalDisplay', 'Mugshots record'),
    ('00000000-0000-0000-0010-000000000003', '00000000-0000-0000-0002-000000000001', 'UniversalFullDisplay', 'Mugshots record, full');

INSERT INTO pages ("PA_ID", "LA_ID", "PageNumber", "Description") VALUES
    ('00000000-0000-0000-0011-000000000001', '00000000-0000-0000-0010-000000000001', 1, 'Person'),
    ('00000000-0000-0000-0011-000000000002', '00000000-0000-0000-0010-000000000002', 1, 'Person'),
    ('00000000-0000-0000-0011-000000000003', '00000000-0000-0000-0010-000000000003', 1, 'Person');

-- the XML is ASCII, so its UTF-16LE form is each byte followed by a zero byte
INSERT INTO page_formats ("PF_ID", "PA_ID", "Format")
SELECT f.pf_id::uuid, f.pa_id::uuid,
       decode(regexp_replace(encode(convert_to(f.xml, 'UTF8'), 'hex'), '(..)', '\100', 'g'), 'hex')
FROM (VALUES
    ('00000000-0000-0000-0012-000000000001', '00000000-0000-0000-0011-000000000001',
     '<Layout Code="UniversalRetrieve" Width="700" Height="200"><Page Number="1" Caption="Person">'
     || '<Control Tag="LastName" Left="10" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="FirstName" Left="240" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="Sex" Left="470" Top="10" Width="100" Height="60"/>'
     || '<Control Tag="Race" Left="580" Top="10" Width="100" Height="60"/>'
     || '<Control Tag="DOB" Left="10" Top="90" Width="200" Height="22"/>'
     || '<Control Tag="Height" Left="240" Top="90" Width="200" Height="22"/>'
     || '</Page></Layout>'),
    ('00000000-0000-0000-0012-000000000002', '00000000-0000-0000-0011-000000000002',
     '<Layout Code="UniversalDisplay" Width="700" Height="240"><Page Number="1" Caption="Person">'
     || '<Control Tag="LastName" Left="10" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="FirstName" Left="240" Top="10" Width="200" Height="22"/>'
     || '<Control Tag="Sex" Left="470" Top="10" Width="100" Height="22"/>'
     || '<Control Tag="Race" Left="580" Top="10" Width="100" Height="22"/>'
     || '<Control Tag="DOB" Left="10" Top="60" Width="200" Height="22"/>'
     || '<Control Tag="Height" Left="240" Top="60" Width="200" Height="22"/>'
     || '<Control Tag="Comments" Left="10" Top="110" Width="670" Height="80"/>'
     || '</Page></Layout>'),
    ('00000000-0000-0000-0012-000000000003', '00000000-0000-0000-0011-000000000003',
     '<Layout Code="UniversalFullDisplay" Width="980" Height="300"><Page Number="1" Caption="Person">'
     || '<Control Tag="LastName" Left="10" Top="10" Width="300" Height="26"/>'
     || '<Control Tag="FirstName" Left="330" Top="10" Width="300" Height="26"/>'
     || '<Control Tag="Sex" Left="650" Top="10" Width="150" Height="26"/>'
     || '<Control Tag="Race" Left="820" Top="10" Width="150" Height="26"/>'
     || '<Control Tag="DOB" Left="10" Top="70" Width="300" Height="26"/>'
     || '<Control Tag="Height" Left="330" Top="70" Width="300" Height="26"/>'
     || '<Control Tag="Comments" Left="10" Top="130" Width="960" Height="120"/>'
     || '</Page></Layout>')
) AS f (pf_id, pa_id, xml);
