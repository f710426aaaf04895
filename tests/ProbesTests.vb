Imports System.Data.Odbc
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

''' <summary>
''' The jobs through the running site: probes uploaded, added from the gallery, from several
''' files through the web service, edited, captured from video; the web service's methods as SOAP
''' posts; the hand-off to the desktop enhancement tool; pose correction and its wait page.
''' </summary>
Public Class ProbesTests

    ''' <summary>
    ''' The SOAP 1.1 envelope namespace; Soap switches to the 1.2 one below when Version12 is set.
    ''' </summary>
    Private Const Soap11 As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Soap12 As String = "http://www.w3.org/2003/05/soap-envelope"
    ''' <summary>
    ''' The method element, each argument element and the 1.1 SOAPAction header are all built from
    ''' this namespace.
    ''' </summary>
    Private Shared ReadOnly ServiceNs As XNamespace = "http://calnenex.com/"

    ' ---------------------------------------------------------------- helpers

    Private Shared Function Face(ByVal N As Integer) As Byte()
        ' Reads faceN.jpg from the db/images folder under Root(), so Face(4) is face4.jpg.
        Return File.ReadAllBytes(Path.Combine(Root(), "db", "images", "face" & N & ".jpg"))
    End Function

    ''' <summary>A new case of ADMIN (the row Sessions.aspx's New would make); its SS_ID.</summary>
    Private Shared Function NewCase() As String
        ' One statement both inserts the case for ADMIN's U_ID and returns its SS_ID as text
        ' through RETURNING.
        Return Cell("INSERT INTO fr_sessions (""U_ID"", ""Site"", ""Description"") SELECT ""U_ID"", 'MAIN', 'probe test' FROM users " &
                    "WHERE ""UserName"" = 'ADMIN' RETURNING CAST(""SS_ID"" AS text)").ToString()
    End Function

    Private Shared Function ProbeCount(ByVal SS_ID As String) As Integer
        ' The SS_ID arrives as text and is bound to the ODBC "?" marker, so it is cast to uuid to
        ' compare with the column.
        Return CInt(Cell("SELECT count(*) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", SS_ID))
    End Function

    ''' <summary>The image of the case's newest probe.</summary>
    Private Shared Function NewestProbeImage(ByVal SS_ID As String) As Byte()
        ' The probe with the highest Position is taken as the newest.
        Return CType(Cell("SELECT o.""Data"" FROM fr_probes p JOIN objects o ON o.""O_ID"" = p.""O_ID"" WHERE p.""SS_ID"" = CAST(? AS uuid) " &
                          "ORDER BY p.""Position"" DESC LIMIT 1", SS_ID), Byte())
    End Function

    ''' <summary>The probes the case page (Session.aspx) shows, by FP_ID (upper case, no braces).</summary>
    Private Shared Function ShownProbes(ByVal Page As SitePage) As List(Of String)
        Assert.Equal("/Session.aspx", Page.Url.AbsolutePath)
        ' The pattern accepts only upper-case hex and dashes, so callers upper-case an FP_ID
        ' before comparing it with this list.
        Return Regex.Matches(Page.Html, "Comment\.aspx\?FP_ID=([0-9A-F-]+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''' <summary>The address of the case page's link that starts with Start (for the probe FP_ID).</summary>
    Private Shared Function CaseLink(ByVal Page As SitePage, ByVal Start As String, ByVal FP_ID As String, Optional ByVal Tail As String = "") As String
        ' Example: Start "ProbeEdit.aspx", Tail "&Mode=REPLACE" matches an href with the
        ' upper-cased FP_ID followed by "&Mode=REPLACE" or "&amp;Mode=REPLACE", since the page may
        ' write either.
        Dim m As Match = Regex.Match(Page.Html, "href=""(" & Regex.Escape(Start) & "[^""]*FP_ID=" & FP_ID.ToUpperInvariant() & "[^""]*" & Regex.Escape(Tail).Replace("&", "(?:&|&amp;)") & ")""")
        Assert.True(m.Success, "the case page has no link " & Start & " for " & FP_ID)
        ' Decoding turns "&amp;" back into "&" so the address can be passed to Get as it is.
        Return WebUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    Private Shared Function ImageSize(ByVal Data() As Byte) As Size
        ' The size is read before both the image and its stream are disposed, since the image
        ' needs its stream while open.
        Using oStream As New MemoryStream(Data), oImage As Image = Image.FromStream(oStream)
            Return oImage.Size
        End Using
    End Function

    Private Shared Function ToHex(ByVal Data() As Byte) As String
        ' BitConverter gives "0A-FF"; removing the dashes gives "0AFF", the upper-case hex the
        ' edit and video pages exchange and HexBytes reads back.
        Return BitConverter.ToString(Data).Replace("-", "")
    End Function

    ''' <summary>Logs on as ADMIN (with the desktop tool present or not) and opens the case.</summary>
    Private Shared Function OpenCase(ByVal Client As SiteClient, ByVal SS_ID As String, Optional ByVal EdgePresent As Boolean = False) As SitePage
        If EdgePresent Then
            ' Loading the logon page first gives PostBack the form state it posts back.
            Client.Get("")
            ' Posts the logon form by hand so txtEdgePresent=ON can be sent; the redirect is not
            ' followed because the next step opens the case directly.
            Client.PostBack(New Dictionary(Of String, String) From {
                {"txtUserName", "ADMIN"}, {"txtPassword", "admin"}, {"txtScreenResolution", "1080,1920"}, {"txtEdgePresent", "ON"},
                {"lblHostName", "testhost"}, {"lblLocalUserName", "ADMIN"}, {"btnOK", "OK"}}, Follow:=False)
        Else
            Client.LogOn("ADMIN", "admin")
        End If
        ' SessionDisplay.aspx is expected to end on Session.aspx, which the assert checks.
        Dim oPage As SitePage = Client.Get("SessionDisplay.aspx?SS_ID=" & SS_ID)
        Assert.Equal("/Session.aspx", oPage.Url.AbsolutePath)
        Return oPage
    End Function

    ''' <summary>
    ''' One call of ProbeInsert.asmx as a SOAP 1.1 (or 1.2) post; the answer's values by name
    ''' (the result and the ByRef parameters).
    ''' </summary>
    Private Shared Function Soap(ByVal Method As String, ByVal Args As IEnumerable(Of Object), Optional ByVal Version12 As Boolean = False,
                                 Optional ByVal Url As String = "ProbeInsert.asmx") As Dictionary(Of String, String)
        Dim nsEnv As XNamespace = If(Version12, Soap12, Soap11)
        Dim oBody As New XElement(ServiceNs + Method)
        Dim aoArgs() As Object = Args.ToArray()
        ' Args alternate name and value, so a list of 2k items gives k argument elements; an odd
        ' count reaches past the end at aoArgs(i + 1).
        For i As Integer = 0 To aoArgs.Length - 1 Step 2
            ' XElement turns non-string values such as the eye coordinates into their text form.
            oBody.Add(New XElement(ServiceNs + CStr(aoArgs(i)), aoArgs(i + 1)))
        Next
        Dim oEnvelope As New XDocument(New XElement(nsEnv + "Envelope", New XElement(nsEnv + "Body", oBody)))
        Using oHttp As New HttpClient()
            ' SOAP 1.2 uses application/soap+xml and 1.1 text/xml; only 1.1 takes the SOAPAction
            ' header added next.
            Dim oContent As New StringContent(oEnvelope.ToString(), Encoding.UTF8, If(Version12, "application/soap+xml", "text/xml"))
            If Not Version12 Then oContent.Headers.Add("SOAPAction", """http://calnenex.com/" & Method & """")
            ' Url is resolved against the site's base address, so callers pass only a path, even
            ' when they take it from a page's full URL.
            Using oResponse As HttpResponseMessage = oHttp.PostAsync(New Uri(SiteClient.BaseUrl, Url), oContent).Result
                Dim sText As String = oResponse.Content.ReadAsStringAsync().Result
                ' A failed post fails the test with the server's body, which holds the SOAP fault
                ' text.
                Assert.True(oResponse.IsSuccessStatusCode, sText)
                Dim oAnswer As XElement = XDocument.Parse(sText).Descendants(ServiceNs + (Method & "Response")).Single()
                ' The answer holds "<Method>Result" and one element per ByRef parameter, such as
                ' OID or Image, keyed by local name.
                Return oAnswer.Elements().ToDictionary(Function(x) x.Name.LocalName, Function(x) x.Value)
            End Using
        End Using
    End Function

    ' ---------------------------------------------------------------- jobs

    <Fact>
    Public Sub UploadedImageBecomesAProbeOfTheCase()
        Dim sSS_ID As String = NewCase()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient, sSS_ID)
                ' the case's Add Probe button
                Assert.Equal("/Probe.aspx", oClient.PostBack(New Dictionary(Of String, String) From {{"btnAdd", "Add Probe"}}).Url.AbsolutePath)
                Dim oPage As SitePage = oClient.PostFile("txtFilename", Face(1), "image/jpeg", "btnOk")
                ' Location is set only when a redirect came back; otherwise the page's error label
                ' explains why the upload stayed.
                Assert.True(oPage.Location IsNot Nothing, "no redirect; the page says: " & oPage.Text("lblError"))
                Assert.Equal("/SessionDisplay.aspx", oPage.Location.AbsolutePath)

                ' Upper-cased so it compares with the FP_IDs ShownProbes reads from the case page.
                Dim sFP_ID As String = Cell("SELECT upper(CAST(""FP_ID"" AS text)) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID).ToString()
                Assert.Equal(New String() {sFP_ID}, ShownProbes(oClient.Get(oPage.Location.PathAndQuery)).ToArray())
                ' Only the dimensions are compared, not the stored bytes.
                Assert.Equal(ImageSize(Face(1)), ImageSize(NewestProbeImage(sSS_ID)))
                ' the probe's image file is in images/
                Dim sO_ID As String = Cell("SELECT upper(CAST(""O_ID"" AS text)) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID).ToString()
                ' The file is named after the probe's O_ID in braces, percent-encoded as %7B and
                ' %7D, with ".0.jpg" appended.
                Assert.Equal(HttpStatusCode.OK, oClient.Get("images/%7B" & sO_ID & "%7D.0.jpg").Status)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UploadOfAnotherTypeIsRefused()
        Dim sSS_ID As String = NewCase()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient, sSS_ID)
                oClient.Get("Probe.aspx")
                Dim oPage As SitePage = oClient.PostFile("txtFilename", Encoding.ASCII.GetBytes("not an image"), "text/plain", "btnOk")
                Assert.Equal(HttpStatusCode.OK, oPage.Status)
                ' A file of the wrong content type is refused on the same page with status 200.
                Assert.Equal("Not a valid image.", oPage.Text("lblError"))
                ' bytes that are no image, sent as a JPEG
                oPage = oClient.PostFile("txtFilename", Encoding.ASCII.GetBytes("not an image"), "image/jpeg", "btnOk")
                Assert.Equal(HttpStatusCode.OK, oPage.Status)
                Assert.Equal("Not a valid image.", oPage.Text("lblError"))
                ' Neither refused upload may leave a probe on the case.
                Assert.Equal(0, ProbeCount(sSS_ID))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GalleryImageIsAddedAsAProbe()
        Dim sSS_ID As String = NewCase()
        ' Ordering by O_ID picks the same gallery object on every run from the objects linked to a
        ' record.
        Dim sO_ID As String = Cell("SELECT CAST(""O_ID"" AS text) FROM objects WHERE ""R_ID"" IS NOT NULL ORDER BY ""O_ID"" LIMIT 1").ToString()
        Dim sR_ID As String = Cell("SELECT CAST(""R_ID"" AS text) FROM objects WHERE ""O_ID"" = CAST(? AS uuid)", sO_ID).ToString()
        Dim sD_ID As String = Cell("SELECT CAST(""D_ID"" AS text) FROM objects WHERE ""O_ID"" = CAST(? AS uuid)", sO_ID).ToString()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                Dim oPage As SitePage = oClient.Get("ProbeAdd.aspx?R_ID=" & sR_ID & "&D_ID=" & sD_ID & "&O_ID=" & sO_ID & "&SS_ID=" & sSS_ID)
                ' Redirects(0) is the first redirect taken; ShownProbes then asserts the chain
                ' ended on Session.aspx.
                Assert.Equal("/SessionDisplay.aspx", oPage.Redirects(0).AbsolutePath)
                Assert.Equal(1, ShownProbes(oPage).Count)
                ' a copy of the gallery image
                Assert.Equal(CType(Cell("SELECT ""Data"" FROM objects WHERE ""O_ID"" = CAST(? AS uuid)", sO_ID), Byte()), NewestProbeImage(sSS_ID))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SeveralFilesAreAddedThroughTheWebService()
        Dim sSS_ID As String = NewCase()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' The page's form carries the values the uploader sends with each file: site,
                ' user, case and the service's URL.
                Dim oFields As Dictionary(Of String, String) = oClient.Get("ProbeAddMulti.aspx?SS_ID=" & sSS_ID).FormFields()
                ' the uploader: each file to AddProbe, then the page is posted back
                For Each n As Integer In {2, 3}
                    Dim oAnswer = Soap("AddProbe", {"Site", oFields("txtSite"), "UserName", oFields("txtUserName"), "SSID", oFields("txtSS_ID"),
                                                    "Probe", Convert.ToBase64String(Face(n))}, Url:=New Uri(oFields("lblURL")).AbsolutePath)
                    Assert.Equal("OK", oAnswer("AddProbeResult"))
                Next
                ' Posting OK back finishes the upload and returns to the case.
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {{"txtOKCancel", "OK"}})
                Assert.Equal("/SessionDisplay.aspx", oPage.Redirects(0).AbsolutePath)
                Assert.Equal(2, ShownProbes(oPage).Count)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EditedProbeKeepsTheRotatedImageAndEyes()
        Dim sSS_ID As String = NewCase()
        ' The probe is added straight through the service, without a browser session.
        Assert.Equal("OK", Soap("AddProbe", {"Site", "MAIN", "UserName", "ADMIN", "SSID", sSS_ID, "Probe", Convert.ToBase64String(Face(4))})("AddProbeResult"))
        Dim sFP_ID As String = Cell("SELECT CAST(""FP_ID"" AS text) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID).ToString()
        Using oClient As New SiteClient()
            Try
                ' The case page must offer an edit link for this probe in REPLACE mode; that
                ' address is reused after saving.
                Dim sEdit As String = CaseLink(OpenCase(oClient, sSS_ID), "ProbeEdit.aspx", sFP_ID, "&Mode=REPLACE")
                Dim oFields As Dictionary(Of String, String) = oClient.Get(sEdit).FormFields()
                Dim oSize As Size = ImageSize(Face(4))
                ' The editor receives the probe image as hex in txtImageData, at its original
                ' size.
                Assert.Equal(oSize, ImageSize(HexBytes(oFields("txtImageData"))))

                ' the editor: rotated a quarter turn, the eyes marked
                Dim abRotated() As Byte
                ' Rotating a quarter turn swaps width and height, which is how the saved image is
                ' recognised later.
                Using oStream As New MemoryStream(HexBytes(oFields("txtImageData"))), oImage As New Bitmap(oStream), oOut As New MemoryStream()
                    oImage.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    oImage.Save(oOut, ImageFormat.Jpeg)
                    abRotated = oOut.ToArray()
                End Using
                ' The edited image goes back as hex, with OK in txtImgManipulateOKCancel and the
                ' eye coordinates posted alongside.
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txtImageData", ToHex(abRotated)}, {"txtImgManipulateOKCancel", "OK"},
                    {"txtLeftEyeX", "80"}, {"txtLeftEyeY", "60"}, {"txtRightEyeX", "120"}, {"txtRightEyeY", "61"}})
                Assert.Equal("/SessionDisplay.aspx", oPage.Redirects(0).AbsolutePath)
                Assert.Equal(New String() {sFP_ID.ToUpperInvariant()}, ShownProbes(oPage).ToArray())

                ' the page now shows the rotated image; the original stays
                oFields = oClient.Get(sEdit).FormFields()
                ' Width and height are swapped, so the edit page now loads the rotated image.
                Assert.Equal(New Size(oSize.Height, oSize.Width), ImageSize(HexBytes(oFields("txtImageData"))))
                ' The unrotated image stays available in txtOriginalImageData.
                Assert.Equal(oSize, ImageSize(HexBytes(oFields("txtOriginalImageData"))))
                ' REPLACE changes the probe in place; the case still has one probe.
                Assert.Equal(1, ProbeCount(sSS_ID))
                ' The posted right eye X of 120 is stored on the probe's object.
                Assert.Equal(120, CInt(Cell("SELECT o.""RightEyeX"" FROM fr_probes p JOIN objects o ON o.""O_ID"" = p.""O_ID"" WHERE p.""FP_ID"" = CAST(? AS uuid)", sFP_ID)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    Private Shared Function HexBytes(ByVal Hex As String) As Byte()
        ' Two hex characters per byte: "0AFF" gives two bytes; an empty string gives an empty
        ' array, and an odd trailing character is ignored.
        Dim ab(Hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To ab.Length - 1
            ab(i) = Convert.ToByte(Hex.Substring(i * 2, 2), 16)
        Next
        Return ab
    End Function

    <Fact>
    Public Sub VideoFrameBecomesAProbe()
        Dim sSS_ID As String = NewCase()
        Using oClient As New SiteClient()
            Try
                OpenCase(oClient, sSS_ID)
                Dim oPage As SitePage = oClient.Get("VideoFrame.aspx")
                ' The capture page opens in its submitting state before any frame is posted.
                Assert.Equal("SUBMITTING", oPage.FormFields()("lblSubmitting"))
                ' the capture control posts the frame
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"lblVideoFrame", ToHex(Face(5))}, {"lblResult", "OK"}})
                Assert.Equal("/SessionDisplay.aspx", oPage.Redirects(0).AbsolutePath)
                Assert.Equal(1, ShownProbes(oPage).Count)
                ' The posted JPEG is stored unchanged as the probe's image.
                Assert.Equal(Face(5), NewestProbeImage(sSS_ID))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WebServiceReturnsTheImageItSaved()
        ' Saved through SOAP 1.2 with an empty OID; the new OID comes back as a ByRef value in the
        ' answer.
        Dim oSaved = Soap("SaveImage", {"Site", "MAIN", "UserName", "ADMIN", "ImageType", "JPG", "Image", Convert.ToBase64String(Face(6)), "OID", ""}, Version12:=True)
        Assert.Equal("OK", oSaved("SaveImageResult"))
        ' Read back through SOAP 1.1, so both envelope versions are used in one test.
        Dim oRead = Soap("RetrieveImage", {"Site", "MAIN", "UserName", "ADMIN", "OID", oSaved("OID")})
        Assert.Equal("OK", oRead("RetrieveImageResult"))
        Assert.Equal(Face(6), Convert.FromBase64String(oRead("Image")))

        ' Only image types the service recognises are accepted; PNG gets a message instead of OK.
        Assert.Equal("Unrecognized image type 'PNG'.",
                     Soap("SaveImage", {"Site", "MAIN", "UserName", "ADMIN", "ImageType", "PNG", "Image", Convert.ToBase64String(Face(6)), "OID", ""})("SaveImageResult"))
        ' A random OID is not in the database, so the read returns "Image not found.".
        Assert.Equal("Image not found.", Soap("RetrieveImage", {"Site", "MAIN", "UserName", "ADMIN", "OID", Guid.NewGuid().ToString()})("RetrieveImageResult"))
    End Sub

    <Fact>
    Public Sub WebServiceAddsAndReplacesProbesById()
        Dim sSS_ID As String = NewCase()
        Dim sFirst As String = Soap("SaveImage", {"Site", "MAIN", "UserName", "ADMIN", "ImageType", "JPG", "Image", Convert.ToBase64String(Face(1)), "OID", ""})("OID")
        Dim sSecond As String = Soap("SaveImage", {"Site", "MAIN", "UserName", "ADMIN", "ImageType", "JPG", "Image", Convert.ToBase64String(Face(2)), "OID", ""})("OID")
        ' Values sit at odd indexes after their names: Mode's value is at 5, FPID's at 9 and OID's
        ' at 11, which the later edits rely on.
        Dim oArgs As New List(Of Object) From {"Site", "MAIN", "UserName", "ADMIN", "Mode", "ADD", "SSID", sSS_ID, "FPID", "", "OID", sFirst, "BMPOID", "",
                                               "LeftEyeX", 50, "LeftEyeY", 70, "RightEyeX", 110, "RightEyeY", 70}
        Assert.Equal("OK", Soap("AddProbeById", oArgs)("AddProbeByIdResult"))
        Dim sFP_ID As String = Cell("SELECT CAST(""FP_ID"" AS text) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID).ToString()

        ' Switches to REPLACE of the probe just made, now with the second image.
        oArgs(5) = "REPLACE" : oArgs(9) = sFP_ID : oArgs(11) = sSecond
        Assert.Equal("OK", Soap("AddProbeById", oArgs)("AddProbeByIdResult"))
        Assert.Equal(1, ProbeCount(sSS_ID))
        Assert.Equal(Face(2), NewestProbeImage(sSS_ID))
        ' The replaced probe remembers the first image as Original_O_ID; PostgreSQL writes uuid
        ' text in lower case, hence the lower-cased comparison.
        Assert.Equal(sFirst.ToLowerInvariant(), Cell("SELECT CAST(""Original_O_ID"" AS text) FROM fr_probes WHERE ""FP_ID"" = CAST(? AS uuid)", sFP_ID).ToString())

        oArgs(9) = ""
        ' REPLACE without FPID is refused with a message naming the field.
        Assert.Equal("Please fill in FP_ID.", Soap("AddProbeById", oArgs)("AddProbeByIdResult"))
        oArgs(5) = "MOVE"
        ' With FPID still empty, MOVE yields the mode message rather than the FP_ID one.
        Assert.Equal("The mode 'MOVE' is not recognized.", Soap("AddProbeById", oArgs)("AddProbeByIdResult"))
    End Sub

    <Fact>
    Public Sub WebServiceSavesChartAnnotations()
        Dim sSS_ID As String = NewCase()
        Dim sProbe As String = Soap("SaveImage", {"Site", "MAIN", "UserName", "ADMIN", "ImageType", "JPG", "Image", Convert.ToBase64String(Face(3)), "OID", ""})("OID")
        Dim sGallery As String = Cell("SELECT CAST(""O_ID"" AS text) FROM objects WHERE ""R_ID"" IS NOT NULL LIMIT 1").ToString()
        ' GalleryOID's value sits at index 7, which is blanked below.
        Dim oArgs As New List(Of Object) From {"Site", "MAIN", "UserName", "ADMIN", "SSID", sSS_ID, "GalleryOID", sGallery, "ProbeOID", sProbe,
            "GalleryAnnotations", "scar left cheek", "ProbeAnnotations", "scar", "ProbeLeftEyeX", 1, "ProbeLeftEyeY", 2, "ProbeRightEyeX", 3, "ProbeRightEyeY", 4,
            "GalleryRightEyeX", 5, "GalleryRightEyeY", 6, "GalleryLeftEyeX", 7, "GalleryLeftEyeY", 8}
        Assert.Equal("OK", Soap("SaveAnnotations", oArgs)("SaveAnnotationsResult"))
        ' The gallery annotation is stored in the case's fr_charts row.
        Assert.Equal("scar left cheek", Cell("SELECT ""GalleryAnnotation"" FROM fr_charts WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID))
        oArgs(7) = ""
        ' An empty GalleryOID is refused with a message naming the field.
        Assert.Equal("Please fill in GalleryOID.", Soap("SaveAnnotations", oArgs)("SaveAnnotationsResult"))
    End Sub

    <Fact>
    Public Sub EnhancementWaitEndsWhenTheToolHasFinished()
        Dim sSS_ID As String = NewCase()
        Assert.Equal("OK", Soap("AddProbe", {"Site", "MAIN", "UserName", "ADMIN", "SSID", sSS_ID, "Probe", Convert.ToBase64String(Face(7))})("AddProbeResult"))
        Dim sFP_ID As String = Cell("SELECT CAST(""FP_ID"" AS text) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID).ToString()
        Using oClient As New SiteClient()
            Try
                ' Logging on with the desktop tool present makes the edit link hand off instead of
                ' opening the editor.
                OpenCase(oClient, sSS_ID, EdgePresent:=True)
                ' with the desktop tool present, editing is handed to it
                Dim oPage As SitePage = oClient.Get("ProbeEdit.aspx?SS_ID=" & sSS_ID & "&FP_ID=" & sFP_ID & "&Mode=REPLACE")
                Assert.Equal("/Enhancements.aspx", oPage.Url.AbsolutePath)
                Assert.Contains("Enhancing ...", oPage.Text("lblMessage"))
                ' The wait page carries a Refresh meta tag, so the browser keeps polling it.
                Assert.Contains("http-equiv=""Refresh""", oPage.Html)

                ' the tool reads its request file, then reports back
                Dim sRequest As String = oClient.Get(oPage.FormFields()("txtURL")).Html
                ' Each non-empty line is split at its first ": " into name and value, so a value
                ' may itself contain ": ".
                Dim oRequest As Dictionary(Of String, String) = sRequest.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).
                    ToDictionary(Function(l) l.Substring(0, l.IndexOf(": ")), Function(l) l.Substring(l.IndexOf(": ") + 2))
                Assert.Equal("Probe", oRequest("Action"))
                Assert.Equal(sFP_ID, oRequest("FP_ID"))
                oPage = oClient.Get("Enhancements.aspx?SS_ID=" & sSS_ID)
                ' Until the tool reports back, the wait page keeps showing.
                Assert.Equal("/Enhancements.aspx", oPage.Url.AbsolutePath)

                ' The SessionFinished call uses only values from the request file, as the tool
                ' would, including the service path from its URL line.
                Assert.Equal("OK", Soap("SessionFinished", {"Site", oRequest("Site"), "UserName", oRequest("UserName"), "SSID", oRequest("SS_ID"),
                                                            "SessionId", oRequest("SessionID")}, Url:=New Uri(oRequest("URL")).AbsolutePath)("SessionFinishedResult"))
                oPage = oClient.Get("Enhancements.aspx?SS_ID=" & sSS_ID)
                ' Once the tool has finished, the wait page redirects back to the case.
                Assert.Equal("/SessionDisplay.aspx", oPage.Redirects(0).AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PoseRequestIsAnsweredAndTheWaitReturnsToTheCase()
        Dim sSS_ID As String = NewCase()
        Assert.Equal("OK", Soap("AddProbe", {"Site", "MAIN", "UserName", "ADMIN", "SSID", sSS_ID, "Probe", Convert.ToBase64String(Face(1))})("AddProbeResult"))
        Dim sFP_ID As String = Cell("SELECT CAST(""FP_ID"" AS text) FROM fr_probes WHERE ""SS_ID"" = CAST(? AS uuid)", sSS_ID).ToString()
        Using oClient As New SiteClient()
            Try
                ' The case page must offer a pose link for this probe with Angle=R45.
                Dim sPose As String = CaseLink(OpenCase(oClient, sSS_ID), "AutoPose.aspx", sFP_ID, "&Angle=R45")
                Dim oPage As SitePage = oClient.Get(sPose)
                Assert.Equal("/Waiting.aspx", oPage.Redirects(0).AbsolutePath)
                ' The request is answered during the wait, so the chain goes from Waiting.aspx on
                ' to the case.
                Assert.Equal("/SessionDisplay.aspx", oPage.Redirects(1).AbsolutePath)
                ' the corrected face is a new probe; the answered request is gone
                Assert.Equal(2, ShownProbes(oPage).Count)
                ' The answered request mentioned the FP_ID in its message; no such request may
                ' remain.
                Assert.Equal(0, CInt(Cell("SELECT count(*) FROM fr_requests WHERE ""Message"" LIKE ?", "%" & sFP_ID & "%")))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FailedPoseRequestStopsTheWaitWithTheServersMessage()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' An FP_ID that is in no case fails the request, and the wait page stays to show
                ' the server's message.
                Dim oPage As SitePage = oClient.Get("AutoPose.aspx?SS_ID=" & NewCase() & "&FP_ID=" & Guid.NewGuid().ToString())
                Assert.Equal("/Waiting.aspx", oPage.Url.AbsolutePath)
                Assert.Equal("The probe to correct was not found.", oPage.Text("lblError"))
                Assert.Equal("Auto Correcting Image has aborted.", oPage.Text("lblMessage"))
                ' Without the Refresh tag the wait page stops polling.
                Assert.DoesNotContain("Refresh", oPage.Html)

                oPage = oClient.Get("AutoPose.aspx?SS_ID=" & NewCase() & "&FP_ID=1;Angle=L45")
                ' An FP_ID with ";Angle=L45" appended is refused as an invalid parameter value.
                Assert.Equal("PostMessage failed. Invalid parameter value.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

End Class
