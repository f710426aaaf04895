Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The lineup jobs through the running site: the lineup workspace (Lineup.aspx with its frames
''' Review.aspx and LineupImages.aspx), the lineup list, creating a lineup from a result, inserting
''' an uploaded face, the options, and editing lineup images (crop, face crop, zoom). A browser
''' loads the workspace's frames; the tests do the same, and post what the page's script posts.
''' </summary>
Public Class LineupTests

    ' the seed's front faces of records 1, 2 and 3 (men: 1, 3, 5, 6)
    Private Const Face1 As String = "{00000000-0000-0000-0006-000000000001}"
    ''' <summary>
    ''' The face ids are kept in braces because Slots returns them in that form.
    ''' </summary>
    Private Const Face3 As String = "{00000000-0000-0000-0006-000000000003}"
    Private Const Mugshots As String = "00000000-0000-0000-0002-000000000001"
    ''' <summary>
    ''' These are the criteria for Find: the Sex field with its M code on and its F code off.
    ''' </summary>
    Private Const Men As String = "<Record><Field Tag=""Sex""><Code Value=""M"" On=""1""/><Code Value=""F"" On=""0""/></Field></Record>"

    ' ---------------------------------------------------------------- helpers

    ''' <summary>Logs on and opens a new case of the user (lineups are kept with a case).</summary>
    Private Shared Function LogOnWithCase(ByVal Client As SiteClient, Optional ByVal UserName As String = "ADMIN", Optional ByVal Password As String = "admin") As String
        ' Cell runs SQL with ? parameters and returns one value; here RETURNING hands back the new
        ' case's id as text. A fresh case for each test keeps one test's saves, lists and deletes
        ' apart from the others'.
        Dim sSS_ID As String = Cell("INSERT INTO fr_sessions (""U_ID"", ""Site"", ""Description"") SELECT ""U_ID"", 'MAIN', 'lineup test' FROM users " &
                                    "WHERE ""UserName"" = ? RETURNING CAST(""SS_ID"" AS text)", UserName).ToString()
        Client.LogOn(UserName, Password)
        ' Get follows redirects, so the final Url shows that SessionDisplay.aspx opened the case
        ' and moved on to Session.aspx.
        Assert.Equal("/Session.aspx", Client.Get("SessionDisplay.aspx?SS_ID=" & sSS_ID).Url.AbsolutePath)
        Return sSS_ID
    End Function

    ''' <summary>The workspace as a browser loads it: the page, its two panels, the page again (last).</summary>
    Private Shared Function Workspace(ByVal Client As SiteClient, Optional ByVal Url As String = "Lineup.aspx?Mode=0") As SitePage
        ' The first load may be redirected, so the final path is checked, and lblError must be
        ' absent.
        Dim oPage As SitePage = Client.Get(Url)
        Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
        Assert.Null(oPage.Text("lblError"))
        ' The two frames are fetched in the order a browser loads them. Loading Lineup.aspx last
        ' makes it the page that later PostBack calls are made from.
        Client.Get("Review.aspx")
        Client.Get("LineupImages.aspx")
        Return Client.Get("Lineup.aspx?Mode=0")
    End Function

    ''' <summary>Find (the review panel's post of the search form's criteria), then the wait page's refresh.</summary>
    Friend Shared Function Find(ByVal Client As SiteClient, ByVal Criteria As String) As SitePage
        ' The review panel is loaded first so that the postback below is made from it.
        Client.Get("Review.aspx")
        ' Fields pairs the names and values given in turn. The category posted is FaceFront and
        ' the custom search is empty.
        Dim oPage As SitePage = Client.PostBack(Fields("txttempXMLData", Criteria, "txttempImageCategory", "FaceFront", "txttempCustomSearch", ""))
        ' The answer is a wait page whose refresh names SearchMessage.aspx. Its URL is
        ' HTML-encoded in the markup, so it is decoded before being fetched.
        Dim m As Match = Regex.Match(oPage.Html, "url=(SearchMessage\.aspx[^""]*)""")
        Assert.True(m.Success, "no search wait page: " & oPage.Url.ToString())
        oPage = Client.Get(WebUtility.HtmlDecode(m.Groups(1).Value))
        ' Following the wait page lands back on the review panel, which now holds the images
        ' found.
        Assert.Equal("/Review.aspx", oPage.Url.AbsolutePath)
        Return oPage
    End Function

    ''' <summary>The images of a panel in slot order: O_ID (or the inserted face's id), "" for an empty slot.</summary>
    Private Shared Function Slots(ByVal Page As SitePage) As List(Of String)
        ' Each img with id ImageN must carry an O_ID attribute followed by an InsertedO_ID
        ' attribute. The \s before O_ID keeps longer names that end in O_ID from matching. Joining
        ' the two values gives whichever is set, or "" for an empty slot.
        Return Regex.Matches(Page.Html, "<img id=""Image\d+""[^>]*?\sO_ID=""([^""]*)""[^>]*?InsertedO_ID=""([^""]*)""").Cast(Of Match)() _
            .Select(Function(m) m.Groups(1).Value & m.Groups(2).Value).ToList()
    End Function

    ''' <summary>An attribute of a panel's image (slot 1-based).</summary>
    Private Shared Function ImageAttribute(ByVal Page As SitePage, ByVal Slot As Integer, ByVal Name As String) As String
        ' The quote after the slot number keeps Image1 from matching Image10. The \s before Name
        ' keeps, for example, O_ID from matching ManipulatedO_ID. The value is HTML-decoded so
        ' that addresses can be fetched.
        Dim m As Match = Regex.Match(Page.Html, "<img id=""Image" & Slot & """[^>]*?\s" & Name & "=""([^""]*)""")
        Assert.True(m.Success, "no image " & Slot)
        Return WebUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    ''' <summary>The lineup script's txtLineupImagesInfo for a page of Count slots holding O_IDs (slot 1 selected when asked).</summary>
    Private Shared Function LineupInfo(ByVal Count As Integer, ByVal O_IDs As IList(Of String), Optional ByVal SelectFirst As Boolean = False) As String
        ' Each slot is fourteen comma-separated fields: its 0-based index, its O_ID, then fixed
        ' values with the selected flag fourth; slots are joined with ";". For example, Count 2
        ' with O_IDs {A} and SelectFirst gives
        ' "0,A,0,True,,0,0,0,0,0,0,0,0,;1,,0,False,,0,0,0,0,0,0,0,0,". Any O_IDs beyond Count are
        ' dropped.
        Dim oSlots As New List(Of String)
        For k As Integer = 0 To Count - 1
            Dim sO_ID As String = If(k < O_IDs.Count, O_IDs(k), "")
            oSlots.Add(String.Join(",", {CStr(k), sO_ID, "0", If(SelectFirst AndAlso k = 0, "True", "False"), "", "0", "0", "0", "0", "0", "0", "0", "0", ""}))
        Next
        Return String.Join(";", oSlots)
    End Function

    ''' <summary>The lineup panel with O_IDs in its first slots, as dropping them there posts it.</summary>
    Private Shared Function FillLineup(ByVal Client As SiteClient, ByVal O_IDs As IList(Of String), Optional ByVal Extra As Dictionary(Of String, String) = Nothing) As SitePage
        ' The panel is fetched first to learn its slot count, which depends on the user's options,
        ' and so that the postback is made from it.
        Dim oPage As SitePage = Client.Get("LineupImages.aspx")
        ' When Extra is given it is filled in place, so its save or description fields go out in
        ' the same post.
        Dim oFields As Dictionary(Of String, String) = If(Extra, New Dictionary(Of String, String))
        oFields("txtLineupImagesInfo") = LineupInfo(Slots(oPage).Count, O_IDs)
        oFields("txtLineupUpdate") = "True"
        Return Client.PostBack(oFields)
    End Function

    ''' <summary>The address of the image a page shows as fullimg (Crop, Zoom).</summary>
    Private Shared Function Shown(ByVal Page As SitePage) As String
        ' The tag is found by its id and its src is then read. Decoding turns &amp; back into & so
        ' the address can be fetched.
        Dim sTag As String = Regex.Match(Page.Html, "<img\b[^>]*\bid=""fullimg""[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(sTag, "\ssrc=""([^""]*)""").Groups(1).Value)
    End Function

    Private Shared Function ImageSize(ByVal Data() As Byte) As Size
        ' The Using list closes in reverse order, so the decoded image is disposed before the
        ' stream it was read from.
        Using oStream As New MemoryStream(Data), oImage As Image = Image.FromStream(oStream)
            Return oImage.Size
        End Using
    End Function

    Private Shared Function Jpeg(ByVal Picture As Image) As Byte()
        Using oStream As New MemoryStream()
            Picture.Save(oStream, ImageFormat.Jpeg)
            Return oStream.ToArray()
        End Using
    End Function

    Private Shared Function FromHex(ByVal Hex As String) As Byte()
        ' Each pair of hex characters gives one byte; integer division drops a trailing odd
        ' character.
        Return Enumerable.Range(0, Hex.Length \ 2).Select(Function(i) Convert.ToByte(Hex.Substring(i * 2, 2), 16)).ToArray()
    End Function

    Private Shared Function ToHex(ByVal Data() As Byte) As String
        ' BitConverter writes upper-case pairs joined by dashes; removing the dashes gives the
        ' form FromHex reads back.
        Return BitConverter.ToString(Data).Replace("-", "")
    End Function

    ''' <summary>The image editor's work on the image it was given (hex): Edit applied, posted back as OK.</summary>
    Private Shared Function EditImage(ByVal Client As SiteClient, ByVal Edit As Func(Of Bitmap, Image), ByVal ParamArray More() As String) As SitePage
        ' More holds extra field names and values in turn. The image comes from txtImageData on
        ' the client's current page, which is the editor just opened. Edit's result is encoded as
        ' JPEG while the source bitmap is still open, then posted with OK.
        Dim oFields As Dictionary(Of String, String) = Fields(More)
        Using oStream As New MemoryStream(FromHex(Client.Page.FormFields()("txtImageData"))), oSource As New Bitmap(oStream)
            oFields("txtImageData") = ToHex(Jpeg(Edit(oSource)))
        End Using
        oFields("txtImgManipulateOKCancel") = "OK"
        Return Client.PostBack(oFields)
    End Function

    ' ---------------------------------------------------------------- lineups

    <Fact>
    Public Sub FoundCandidatesAreSavedListedReopenedAndDeleted()
        Using oClient As New SiteClient()
            Try
                Dim sSS_ID As String = LogOnWithCase(oClient)
                Workspace(oClient)
                ' Empty slots are dropped. The criteria for men must find record 1's face but not
                ' record 2's.
                Dim oFound As List(Of String) = Slots(Find(oClient, Men)).Where(Function(s) s <> "").ToList()
                Assert.Contains(Face1, oFound)
                Assert.DoesNotContain("{00000000-0000-0000-0006-000000000002}", oFound)
                ' The first three images found go into the lineup in the order they were found.
                Dim oThree As List(Of String) = oFound.Take(3).ToList()

                ' One postback fills the slots, sets the description and presses Save, which is an
                ' image button and so posts coordinates.
                Dim oPage As SitePage = FillLineup(oClient, oThree, Fields("txtDescription", "Three men", "btnSave.x", "3", "btnSave.y", "3"))
                Assert.Null(oPage.Text("lblError"))
                Assert.Equal("Saved", oPage.Text("lblStatus"))
                ' The identifier the page gives the saved lineup is the link text the list shows.
                Dim sIdentifier As String = oPage.Text("lblIdentifierVal")
                Assert.False(String.IsNullOrEmpty(sIdentifier))

                oPage = oClient.Get("LineupList.aspx")
                ' The identifier is escaped because it is matched as literal text. The row must
                ' show it as a link, with the description in the next cell.
                Dim oRow As Match = Regex.Match(oPage.Html, "<tr[^>]*>\s*<td><a [^>]*>" & Regex.Escape(sIdentifier) & "</a></td><td>Three men</td>")
                Assert.True(oRow.Success, "the list shows no lineup " & sIdentifier)

                ' Open on the list redirects to the workspace. The fresh case makes this lineup
                ' the only one listed.
                oPage = oClient.PostBack(Fields("btnOK", "Open"))
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                oPage = oClient.Get("LineupImages.aspx")
                ' The reopened lineup keeps the three images in their slots and leaves the
                ' remaining slots empty.
                Assert.Equal(oThree, Slots(oPage).Take(3).ToList())
                Assert.All(Slots(oPage).Skip(3), Sub(s) Assert.Equal("", s))
                Assert.Equal(sIdentifier, oPage.Text("lblIdentifierVal"))

                oClient.Get("LineupList.aspx")
                ' Delete on the list must leave the case with no saved collection rows, counted
                ' directly in the database.
                oClient.PostBack(Fields("btnDelete", "Delete"))
                Assert.Equal(0L, CLng(Cell("SELECT count(*) FROM fr_session_collections c JOIN object_collections o ON o.""OC_ID"" = c.""OC_ID"" " &
                                          "WHERE c.""SS_ID"" = CAST(? AS uuid)", sSS_ID)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LineupCreatedFromAResultHasThatRecordAsCandidate()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                ' Opening a lineup from a result redirects to the workspace with Setup=Candidate,
                ' and that record's face fills the first slot, marked as the candidate.
                Dim oPage As SitePage = oClient.Get("LineupDisplay.aspx?R_ID=00000000-0000-0000-0005-000000000003&D_ID=" & Mugshots &
                                                    "&O_ID=00000000-0000-0000-0006-000000000003")
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                Assert.Contains("Setup=Candidate", oPage.Url.Query)
                oPage = oClient.Get("LineupImages.aspx")
                Assert.Equal(Face3, Slots(oPage)(0))
                Assert.Equal("1", ImageAttribute(oPage, 1, "candidate"))
                ' the similar images of the candidate fill the review panel
                Assert.Contains(Face3, Slots(oClient.Get("Review.aspx")))
                ' a lineup from a second result adds that record after the first
                oClient.Get("LineupDisplay.aspx?R_ID=00000000-0000-0000-0005-000000000001&D_ID=" & Mugshots & "&O_ID=00000000-0000-0000-0006-000000000001")
                ' A second result's record goes into the next slot, after the first candidate.
                Assert.Equal(New String() {Face3, Face1}, Slots(oClient.Get("LineupImages.aspx")).Take(2).ToArray())
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UploadedFaceIsInsertedAtTheFirstFreePosition()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                Workspace(oClient)
                FillLineup(oClient, {Face1})
                ' The workspace is reloaded so that AddToLineup is posted from Lineup.aspx rather
                ' than from the panel FillLineup left loaded.
                oClient.Get("Lineup.aspx?Mode=0")
                ' EventTarget raises the named event the way the page's script does, with no
                ' button in the post.
                Dim oPage As SitePage = oClient.PostBack(EventTarget:="AddToLineup")
                Assert.Equal("/InsertFace.aspx", oPage.Url.AbsolutePath)
                ' The file is uploaded as txtFilename with its content type, and btnOk submits it.
                ' Following the redirects ends at the workspace.
                oPage = oClient.PostFile("txtFilename", File.ReadAllBytes(Path.Combine(Root(), "db", "images", "face4.jpg")), "image/jpeg", "btnOk", Follow:=True)
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                Dim oSlots As List(Of String) = Slots(oClient.Get("LineupImages.aspx"))
                Assert.Equal(Face1, oSlots(0))
                ' The new slot holds a fresh upper-case GUID, with or without braces.
                Assert.Matches("^\{?[0-9A-F-]{36}\}?$", oSlots(1))
                ' The uploaded face is stored as an object with no record. The braces are trimmed
                ' so that the text casts to uuid.
                Assert.Equal(1L, CLng(Cell("SELECT count(*) FROM objects WHERE ""O_ID"" = CAST(? AS uuid) AND ""R_ID"" IS NULL", oSlots(1).Trim("{"c, "}"c))))

                ' a PNG, sent with the PNG type, goes to the next position
                Dim oPng As New MemoryStream()
                Using oFace As Image = Image.FromFile(Path.Combine(Root(), "db", "images", "face4.jpg"))
                    ' The same seed face is re-encoded as PNG bytes.
                    oFace.Save(oPng, ImageFormat.Png)
                End Using
                oClient.Get("Lineup.aspx?Mode=0")
                oClient.PostBack(EventTarget:="AddToLineup")
                ' The PNG upload fills the third slot, the first one free after the JPEG.
                oPage = oClient.PostFile("txtFilename", oPng.ToArray(), "image/png", "btnOk", Follow:=True)
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                Assert.Matches("^\{?[0-9A-F-]{36}\}?$", Slots(oClient.Get("LineupImages.aspx"))(2))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RowsAndColumnsFromOptionsChangeTheLineupGrid()
        Using oClient As New SiteClient()
            Try
                ' LINEUPER's stored options are deleted first, so the default six-slot grid
                ' applies even after an earlier run of this test saved 3 by 4.
                Cell("DELETE FROM user_preferences WHERE ""U_ID"" = (SELECT ""U_ID"" FROM users WHERE ""UserName"" = 'LINEUPER')")
                LogOnWithCase(oClient, "LINEUPER", "lineuper")
                Dim oPage As SitePage = Workspace(oClient)
                Assert.Equal(6, Slots(oClient.Get("LineupImages.aspx")).Count)
                oPage = oClient.Get("Lineup.aspx?Mode=0")
                oPage = oClient.PostBack(Fields("txttempXMLData", "<Record></Record>", "btnOptions", "Options"))
                Assert.Equal("/Options.aspx", oPage.Url.AbsolutePath)
                ' Three rows by four columns give 12 slots. chkSave asks for the setting to be
                ' stored, which the last assertion reads back from the user's preferences.
                oPage = oClient.PostBack(Fields("txtLineupRows", "3", "txtLineupCols", "4", "chkSave", "on", "btnOk", "OK"))
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                oPage = oClient.Get("LineupImages.aspx")
                Assert.Equal(12, Slots(oPage).Count)
                ' Singleline lets .*? cross line breaks and stop at the first </table>, so only
                ' the rows of the image table are counted.
                Assert.Equal(3, Regex.Matches(Regex.Match(oPage.Html, "id=""tblImages"".*?</table>", RegexOptions.Singleline).Value, "<tr").Count)
                Assert.Equal(3, CInt(Cell("SELECT p.""Lineup_Rows"" FROM user_preferences p JOIN users u ON u.""U_ID"" = p.""U_ID"" WHERE u.""UserName"" = 'LINEUPER'")))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    ' ---------------------------------------------------------------- editing lineup images

    ''' <summary>The workspace with Face1 in the lineup's first slot, then Crop on it.</summary>
    Private Shared Function CropFirstImage(ByVal Client As SiteClient) As SitePage
        ' Face1 goes into slot one and the workspace is reloaded. The Crop post then carries the
        ' slot list with slot one selected, and txtSelectedO_ID pairs the id with the Lineup
        ' panel.
        Workspace(Client)
        ' The slot count comes from the panel FillLineup returned, so the posted list matches the
        ' grid.
        Dim nCount As Integer = Slots(FillLineup(Client, {Face1})).Count
        Client.Get("Lineup.aspx?Mode=0")
        Dim oPage As SitePage = Client.PostBack(Fields("txtLineupImagesInfo", LineupInfo(nCount, {Face1}, True), "txtSelectedO_ID", Face1 & ",Lineup",
                                                       "btnCrop.x", "2", "btnCrop.y", "2"))
        Assert.Equal("/Crop.aspx", oPage.Url.AbsolutePath)
        Return oPage
    End Function

    <Fact>
    Public Sub CropNarrowsTheImageStreamedForTheLineupImage()
        Using oClient As New SiteClient()
            Try
                ' A named client gets the image editor, so the crop goes through EditImage and
                ' txtImageData. The rotation test below leaves the client unnamed and uses the
                ' page's own buttons.
                oClient.NameBrowser()
                LogOnWithCase(oClient)
                CropFirstImage(oClient)
                ' The middle half of the width is kept at full height. A 160 by 200 face gives the
                ' rectangle 40, 0, 80, 200, matching the 80 by 200 checked below.
                Dim oPage As SitePage = EditImage(oClient, Function(b) b.Clone(New Rectangle(b.Width \ 4, 0, b.Width \ 2, b.Height), b.PixelFormat))
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                oPage = oClient.Get("LineupImages.aspx")
                Dim sSrc As String = ImageAttribute(oPage, 1, "src")
                ' After OK, slot one's src streams the object named in its ManipulatedO_ID
                ' attribute rather than the original face.
                Assert.StartsWith("ImageStream.aspx?O_ID=" & ImageAttribute(oPage, 1, "ManipulatedO_ID"), sSrc)
                ' The stream is fetched with View=0 in place of View=1, and that image must have
                ' the cropped size.
                Assert.Equal(New Size(80, 200), ImageSize(oClient.GetBytes(sSrc.Replace("View=1", "View=0"))))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RotationBy90SwapsWidthAndHeight()
        Using oClient As New SiteClient()
            Try
                ' a client not known to show the image editor gets the page's own buttons
                LogOnWithCase(oClient)
                Dim oPage As SitePage = CropFirstImage(oClient)
                ' Shown reads the fullimg address before and after Rotate; the new address carries
                ' Rotation=90.
                Dim sBefore As String = Shown(oPage)
                oPage = oClient.PostBack(Fields("btnRotate", "Rotate"))
                Dim sAfter As String = Shown(oPage)
                Assert.Contains("Rotation=90", sAfter)
                Dim oSize As Size = ImageSize(oClient.GetBytes(sBefore))
                ' Both addresses are fetched and decoded; a 90-degree turn swaps the width and
                ' height.
                Assert.Equal(New Size(oSize.Height, oSize.Width), ImageSize(oClient.GetBytes(sAfter)))
                ' OK keeps the rotation with the lineup image
                oClient.PostBack(Fields("btnOk", "OK"))
                ' OK on the crop page stores the turn, which the panel then shows as CropRotation.
                Assert.Equal("90", ImageAttribute(oClient.Get("LineupImages.aspx"), 1, "CropRotation"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ZoomInGrowsTheShownHeightByTheIncrement()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                Workspace(oClient)
                ' The Review suffix says the selected image lies in the review panel. Zoom is an
                ' image button, so it is posted with coordinates.
                Dim oPage As SitePage = oClient.PostBack(Fields("txtSelectedO_ID", Face1 & ",Review", "btnZoom.x", "2", "btnZoom.y", "2"))
                Assert.Equal("/Zoom.aspx", oPage.Url.AbsolutePath)
                Dim nHeight As Integer = CInt(Regex.Match(oPage.Html, "<img[^>]*id=""fullimg""[^>]*height=""(\d+)""").Groups(1).Value)
                oPage = oClient.PostBack(Fields("txtIncrement", "10", "btnZoomIn", "Zoom In"))
                ' An increment of 10 multiplies the height by 1.1; for example, a height of 250
                ' becomes 275.
                Assert.Equal(CInt(nHeight * 1.1), CInt(Regex.Match(oPage.Html, "<img[^>]*id=""fullimg""[^>]*height=""(\d+)""").Groups(1).Value))
                ' Close leads back to the workspace.
                Assert.Equal("/Lineup.aspx", oClient.PostBack(Fields("btnClose", "Close")).Url.AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FaceCropChangesTheFaceTheSimilarSearchUses()
        Using oClient As New SiteClient()
            Try
                oClient.NameBrowser()
                LogOnWithCase(oClient)
                Workspace(oClient)
                ' InsertFace, posted with a review image selected, makes that image the face shown
                ' as imgFace.
                Dim oPage As SitePage = oClient.PostBack(Fields("txtSelectedO_ID", Face3 & ",Review"), EventTarget:="InsertFace")
                Assert.Contains("id=""imgFace""", oPage.Html)
                ' A search with empty criteria then ranks this face's own image first.
                Dim oWhole As List(Of String) = Slots(Find(oClient, "<Record></Record>"))
                Assert.Equal(Face3, oWhole(0))

                oClient.Get("Lineup.aspx?Mode=0")
                ' Edit Face opens the face crop editor on the current face.
                oPage = oClient.PostBack(Fields("btnEditFace", "Edit Face"))
                Assert.Equal("/FaceCrop.aspx", oPage.Url.AbsolutePath)
                ' The top-left quarter is kept, and all four eye positions are posted as zero with
                ' it. The 80 by 100 face checked below is half of each side of a 160 by 200 face.
                oPage = EditImage(oClient, Function(b) b.Clone(New Rectangle(0, 0, b.Width \ 2, b.Height \ 2), b.PixelFormat),
                                  "txtLeftEyeX", "0", "txtLeftEyeY", "0", "txtRightEyeX", "0", "txtRightEyeY", "0")
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                Dim sFace As String = Regex.Match(oPage.Html, "<img[^>]*id=""imgFace""[^>]*src=""([^""]+)""").Groups(1).Value
                Assert.Equal(New Size(80, 100), ImageSize(oClient.GetBytes(sFace)))
                ' The same empty search now returns a different slot list, so the similar search
                ' follows the cropped face.
                Dim oCropped As List(Of String) = Slots(Find(oClient, "<Record></Record>"))
                Assert.NotEqual(oWhole, oCropped)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    ' ---------------------------------------------------------------- the face, saved lineups

    <Fact>
    Public Sub UseAsFaceOnAReviewImageShowsItWithEditFace()
        Using oClient As New SiteClient()
            Try
                oClient.NameBrowser()
                LogOnWithCase(oClient)
                Workspace(oClient)
                Dim oReview As SitePage = Find(oClient, Men)
                ' The images found offer the Face action, and the first one is taken.
                Assert.Contains("data-action=""Face""", oReview.Html)
                Dim sO_ID As String = ImageAttribute(oReview, 1, "O_ID")
                oClient.Get("Lineup.aspx?Mode=0")
                Dim oPage As SitePage = oClient.PostBack(Fields("txtSelectedO_ID", sO_ID & ",Review"), EventTarget:="InsertFace")
                Dim sFace As String = Regex.Match(oPage.Html, "<img[^>]*id=""imgFace""[^>]*src=""([^""]+)""").Groups(1).Value
                ' The face's address serves exactly the bytes stored for that object, so the image
                ' is shown unchanged.
                Assert.Equal(CType(Cell("SELECT ""Data"" FROM objects WHERE ""O_ID"" = CAST(? AS uuid)", sO_ID.Trim("{"c, "}"c)), Byte()), oClient.GetBytes(sFace))
                Assert.Equal("/FaceCrop.aspx", oClient.PostBack(Fields("btnEditFace", "Edit Face")).Url.AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LineupSavedWithoutANarrativeOpensAndSavesWithAnEmptyOne()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                Workspace(oClient)
                ' The lineup is saved with no description or narrative. Its collection id comes
                ' back in txtOC_IDVal in braces, which are trimmed for the uuid cast.
                Dim sOC_ID As String = FillLineup(oClient, {Face1}, Fields("btnSave.x", "1", "btnSave.y", "1")).FormFields()("txtOC_IDVal").Trim("{"c, "}"c)
                oClient.Get("LineupList.aspx")
                ' This opens the only lineup of the fresh case.
                oClient.PostBack(Fields("btnOK", "Open"))
                oClient.Get("LineupImages.aspx")
                ' The narrative button opens with an empty narrative, since the lineup has none
                ' stored.
                Dim oPage As SitePage = oClient.PostBack(Fields("btnNarrative.x", "1", "btnNarrative.y", "1"))
                Assert.Equal("", oPage.FormFields()("txtNarrative"))
                oClient.PostBack(Fields("btnOK", "OK"))
                oClient.PostBack(Fields("btnSave.x", "1", "btnSave.y", "1"))
                ' After OK and Save, the stored narrative is the empty string.
                Assert.Equal("", CStr(Cell("SELECT ""Narrative"" FROM object_collections WHERE ""OC_ID"" = CAST(? AS uuid)", sOC_ID)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    ' ---------------------------------------------------------------- rules the jobs rest on

    <Fact>
    Public Sub ImageRemovedFromASavedLineupLeavesItOnSave()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                Workspace(oClient)
                ' Three faces are saved in slots 1 to 3.
                Dim oPage As SitePage = FillLineup(oClient, {Face1, Face3, "{00000000-0000-0000-0006-000000000005}"}, Fields("btnSave.x", "1", "btnSave.y", "1"))
                Dim sOC_ID As String = oPage.FormFields()("txtOC_IDVal").Trim("{"c, "}"c)
                ' Rem posts the slot empty; Save then posts the images the page shows
                FillLineup(oClient, {Face1, "", "{00000000-0000-0000-0006-000000000005}"})
                ' Save posts the slots the page now shows, with the removed one as "".
                FillLineup(oClient, Slots(oClient.Get("LineupImages.aspx")), Fields("btnSave.x", "1", "btnSave.y", "1"))
                ' Positions are 1-based and the removed slot leaves a gap: face 1 sits at 1, face
                ' 5 at 3, and nothing at 2.
                Assert.Equal("1,3", CStr(Cell("SELECT string_agg(CAST(""Position"" AS text), ',' ORDER BY ""Position"") FROM object_collection_instances " &
                                               "WHERE ""OC_ID"" = CAST(? AS uuid)", sOC_ID)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SavingOnPageTwoKeepsTheImagesOfPageOne()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                Workspace(oClient)
                ' The ids of faces 1 to 6 are built by appending the digit, which works only for
                ' single digits.
                Dim oSix As List(Of String) = Enumerable.Range(1, 6).Select(Function(n) "{00000000-0000-0000-0006-00000000000" & n & "}").ToList()
                ' Six images fill page one of the default six-slot grid.
                FillLineup(oClient, oSix)
                ' Next is posted along with page one's slot list.
                oClient.PostBack(Fields("txtLineupImagesInfo", LineupInfo(6, oSix), "btnNext.x", "1", "btnNext.y", "1"))
                ' Page two holds face 7 in its first slot.
                Dim sPageTwo As String = LineupInfo(6, {"{00000000-0000-0000-0006-000000000007}"})
                Assert.Equal("Saved", oClient.PostBack(Fields("txtLineupImagesInfo", sPageTwo, "btnSave.x", "1", "btnSave.y", "1")).Text("lblStatus"))
                ' a second save, still on page two
                oClient.PostBack(Fields("txtLineupImagesInfo", sPageTwo, "btnSave.x", "1", "btnSave.y", "1"))
                ' Previous brings back page one, which must still hold all six faces after the two
                ' saves made on page two.
                Dim oPage As SitePage = oClient.PostBack(Fields("txtLineupImagesInfo", sPageTwo, "btnPrevious.x", "1", "btnPrevious.y", "1"))
                Assert.Equal(oSix, Slots(oPage))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UserWithoutImageModifyCannotStoreAnEditedImage()
        Using oClient As New SiteClient()
            Try
                ' VIEWER logs on and reaches the crop page like any other user.
                LogOnWithCase(oClient, "VIEWER", "viewer")
                CropFirstImage(oClient)
                ' The object count taken before the post shows afterwards that nothing was stored.
                Dim nObjects As Long = CLng(Cell("SELECT count(*) FROM objects"))
                ' OK with new image data is refused: the post stays on Crop.aspx with the error
                ' message, and the object count is unchanged.
                Dim oPage As SitePage = oClient.PostBack(Fields("txtImgManipulateOKCancel", "OK",
                                                                "txtImageData", ToHex(File.ReadAllBytes(Path.Combine(Root(), "db", "images", "face4.jpg")))))
                Assert.Equal("/Crop.aspx", oPage.Url.AbsolutePath)
                Assert.Equal("Your account is not allowed to modify images.", oPage.Text("lblError"))
                Assert.Equal(nObjects, CLng(Cell("SELECT count(*) FROM objects")))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ZoomWithoutASelectedImageSaysSo()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient)
                Workspace(oClient)
                ' Zoom is pressed with no txtSelectedO_ID, so the workspace answers with an error
                ' instead of opening Zoom.aspx.
                Dim oPage As SitePage = oClient.PostBack(Fields("btnZoom.x", "2", "btnZoom.y", "2"))
                Assert.Equal("/Lineup.aspx", oPage.Url.AbsolutePath)
                Assert.Equal("No image selected.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UserWithoutTheDeleteRightCannotDeleteALineup()
        Using oClient As New SiteClient()
            Try
                LogOnWithCase(oClient, "VIEWER", "viewer")
                Workspace(oClient)
                ' VIEWER can still save a lineup, so the list has a row to act on.
                FillLineup(oClient, {Face1}, Fields("btnSave.x", "1", "btnSave.y", "1"))
                Dim oPage As SitePage = oClient.Get("LineupList.aspx")
                ' The Delete button is rendered disabled; the pattern needs disabled to come after
                ' the name within the same tag.
                Assert.Matches("<input[^>]*name=""btnDelete""[^>]*disabled", oPage.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

End Class
