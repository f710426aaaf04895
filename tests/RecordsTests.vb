Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The jobs through the running site: the record forms (TabbedForm), a record's data and images,
''' the image stream, related records, the map and data filters. The seed (db/parts/records.seed.sql)
''' gives SMITH JOHN two images, two arrests and an address, and a case whose probe has six results.
''' </summary>
Public Class RecordsTests

    ''' <summary>
    ''' The ids below name seeded rows; each is passed as plain text into a query string, a posted
    ''' field or an SQL parameter, so a change to the seed ids must be made here too.
    ''' </summary>
    Private Const Mugshots As String = "00000000-0000-0000-0002-000000000001"
    ''' <summary>
    ''' Arrests keeps its braces because it is joined straight into the relational value
    ''' "{database};{record}", while SmithJohn gets its braces added by hand where that value is
    ''' built.
    ''' </summary>
    Private Const Arrests As String = "{00000000-0000-0000-0002-000000000002}"
    Private Const SmithJohn As String = "00000000-0000-0000-0005-000000000001"
    Private Const SmithRobert As String = "00000000-0000-0000-0005-000000000003"
    Private Const SmithJohnFront As String = "00000000-0000-0000-0006-000000000001"
    Private Const FilterCase As String = "00000000-0000-0000-0080-000000000001"

    ''' <summary>Opens the page shown in the frame with this id of the client's page (the client then holds that page).</summary>
    Private Shared Function OpenFrame(ByVal Client As SiteClient, ByVal Id As String) As SitePage
        ' The pattern needs the id attribute to come before src in the iframe tag. Id goes into
        ' the pattern as it stands, so it must hold no regex metacharacters. The ids used here are
        ' plain words such as data1 and frameForm.
        Dim m As Match = Regex.Match(Client.Page.Html, "<iframe\b[^>]*\bid=""" & Id & """[^>]*\bsrc=""([^""]*)""", RegexOptions.IgnoreCase)
        Assert.True(m.Success, "no frame " & Id & " in " & Client.Page.Url.ToString())
        ' The src is HTML-decoded, so &amp; becomes &, and resolved against the current page's
        ' address. Only its path and query are requested. Afterwards Client.Page is the frame,
        ' which is why tests reset Client.Page before opening a sibling frame.
        Return Client.Get(New Uri(Client.Page.Url, WebUtility.HtmlDecode(m.Groups(1).Value)).PathAndQuery)
    End Function

    ''' <summary>
    ''' Opens SmithJohn's record in the Mugshots database. The result is the outer page whose data1
    ''' and image1 frames the tests open with OpenFrame.
    ''' </summary>
    Private Shared Function OpenRecord(ByVal Client As SiteClient) As SitePage
        Return Client.Get("DataImage.aspx?R_ID=" & SmithJohn & "&D_ID=" & Mugshots)
    End Function

    ''' <summary>The selected options of a list of the page.</summary>
    Private Shared Function Selected(ByVal Page As SitePage, ByVal Id As String) As String()
        ' Singleline lets the lazy .*? run across the option lines, and it stops at this list's
        ' own closing tag. An Id that matches no list fails the assertion below.
        Dim oList As Match = Regex.Match(Page.Html, "<select\b[^>]*id=""" & Id & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Assert.True(oList.Success, "no list " & Id)
        ' Only options whose value attribute is directly followed by " selected" count. The
        ' values, not the shown texts, come back in page order, and an empty array means nothing
        ' is selected.
        Return (From m As Match In Regex.Matches(oList.Groups(1).Value, "<option value=""([^""]*)"" selected") Select m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>A value from the site's database, as text.</summary>
    Private Shared Function Scalar(ByVal Sql As String, ByVal ParamArray Args() As Object) As String
        ' Convert.ToString turns a Nothing or DBNull cell into an empty string, so a missing value
        ' gives "" rather than an exception.
        Return Convert.ToString(TestData.Cell(Sql, Args))
    End Function

    ''' <summary>The case's combined results: "count|sexes".</summary>
    Private Shared Function CombinedSexes() As String
        ' This counts the combined results of type 1 for FilterCase, each joined to its record's
        ' Sex value, and joins their distinct sexes. The seed gives "6|F,M". After a filter keeps
        ' only women it gives "2|F". A record with no Sex value drops out of the join, and
        ' coalesce turns no rows into "0|".
        Return Scalar("SELECT count(*) || '|' || coalesce(string_agg(DISTINCT v.""Value"", ','), '') FROM fr_combined_results c " &
                      "JOIN record_values v ON v.""R_ID"" = c.""R_ID"" AND v.""Tag"" = 'Sex' WHERE c.""SS_ID"" = ?::uuid AND c.""CombinedType"" = 1", FilterCase)
    End Function

    ''' <summary>
    ''' This reads the DF_ID of FilterCase's data filter, which the edit and delete pages take. It
    ''' is only meaningful after a filter has been saved on that case.
    ''' </summary>
    Private Shared Function FilterId() As String
        Return Scalar("SELECT ""DF_ID"" FROM fr_data_filters WHERE ""SS_ID"" = ?::uuid", FilterCase)
    End Function

    ''' <summary>Opens the data filter page on the seeded case with results.</summary>
    Private Shared Function OpenDataFilter(ByVal Client As SiteClient) As SitePage
        ' Follow:=False stops at SessionDisplay's own response, which loads FilterCase into the
        ' session. DataFilter.aspx then works on that case, so the two calls must come in this
        ' order.
        Client.Get("SessionDisplay.aspx?SS_ID=" & FilterCase, Follow:=False)
        Return Client.Get("DataFilter.aspx")
    End Function

    <Fact>
    Public Sub SearchFormShowsTheSeededFields()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                OpenDataFilter(oClient)
                Dim oForm As SitePage = OpenFrame(oClient, "frameForm")
                ' This collects the texts of labels bound to tf_ fields in page order, so the
                ' expected array checks both which fields the form shows and their order.
                Dim asPrompts As String() = (From m As Match In Regex.Matches(oForm.Html, "<label for=""tf_\w+"">([^<]*)</label>") Select m.Groups(1).Value).ToArray()
                Assert.Equal({"Last Name", "First Name", "Sex", "Race", "Date of Birth", "Height (in)", "Arrests", "Address"}, asPrompts)
                ' Sex is a coded list, and its Female option carries the code F that the data
                ' filter tests post.
                Assert.Matches("<option value=""F"">Female</option>", oForm.Html)
                ' Date of Birth posts a second field, tf_DOB_2, next to tf_DOB.
                Assert.Contains("tf_DOB_2", oForm.FormFields().Keys)
                Assert.Equal("Arrests", oForm.Text("tf_Arrests"))
            Finally
                ' LogOff sits in Finally so that a failed assertion still ends the session. Every
                ' test in this file follows the same pattern.
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RecordPageShowsItsValuesAndStepsThroughItsImages()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' The outer page is kept because each OpenFrame replaces Client.Page, and it is
                ' needed again to reach the image frame.
                Dim oRecord As SitePage = OpenRecord(oClient)
                OpenFrame(oClient, "data1")
                ' The data values sit in a frame nested inside data1, so two OpenFrame steps are
                ' needed to reach them.
                Dim oData As SitePage = OpenFrame(oClient, "ctlDataDisplay_data1")
                Assert.Equal("SMITH", oData.Text("tf_LastName"))
                Assert.Equal("JOHN", oData.Text("tf_FirstName"))
                Assert.Equal("Male", oData.Text("tf_Sex"))
                Assert.Equal("1980-03-14", oData.Text("tf_DOB"))

                ' This puts the outer page back so OpenFrame looks for image1 in its HTML rather
                ' than in the data frame's.
                oClient.Page = oRecord
                Dim oImages As SitePage = OpenFrame(oClient, "image1")
                Assert.Equal("1 of 2", oImages.Text("ctlImageDisplay_lblMessage"))
                Assert.Equal("Front face", oImages.Text("ctlImageDisplay_lblImageCaption"))
                ' The postback is sent from the image frame with the Next button's name, which
                ' moves from the first to the second of the two seeded images. Previous then moves
                ' back.
                oImages = oClient.PostBack(New Dictionary(Of String, String) From {{"ctlImageDisplay$btnNext", "Next"}})
                Assert.Equal("2 of 2", oImages.Text("ctlImageDisplay_lblMessage"))
                Assert.Equal("Profile", oImages.Text("ctlImageDisplay_lblImageCaption"))
                oImages = oClient.PostBack(New Dictionary(Of String, String) From {{"ctlImageDisplay$btnPrevious", "Previous"}})
                Assert.Equal("1 of 2", oImages.Text("ctlImageDisplay_lblMessage"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ImageStreamReturnsAJpegThumbnail()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' View=1 asks for the thumbnail, and its first two bytes must be FF D8, the JPEG
                ' start-of-image marker.
                Dim abThumb As Byte() = oClient.GetBytes("ImageStream.aspx?O_ID=" & SmithJohnFront & "&View=1")
                Assert.Equal({CByte(&HFF), CByte(&HD8)}, abThumb.Take(2).ToArray())
                ' Decoding the bytes with System.Drawing checks that they form a whole image of
                ' 100 by 125 pixels, not just a valid header.
                Using oImage As Image = Image.FromStream(New MemoryStream(abThumb))
                    Assert.Equal(New Size(100, 125), oImage.Size)
                End Using
                ' the popup of the uploaded face has none to show in a fresh session
                Assert.Equal("No Image to display.", oClient.Get("ImagePopup.aspx").Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ImageStreamAppliesTheEditParameters()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' Both requests ask for the full image (View=0), and the second adds Rotation=90.
                ' A quarter turn swaps width and height, which the next line checks.
                Using oFull As Image = Image.FromStream(New MemoryStream(oClient.GetBytes("ImageStream.aspx?O_ID=" & SmithJohnFront & "&View=0"))),
                      oTurned As Image = Image.FromStream(New MemoryStream(oClient.GetBytes("ImageStream.aspx?O_ID=" & SmithJohnFront & "&View=0&Rotation=90")))
                    Assert.Equal(New Size(oFull.Height, oFull.Width), oTurned.Size)
                    ' The swap check above only means something for a non-square image, because a
                    ' square one would pass even unrotated.
                    Assert.NotEqual(oFull.Width, oFull.Height)
                End Using
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RelatedRecordsOfARecordAreListedAndOpened()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                OpenRecord(oClient)
                ' The data frame becomes Client.Page, so the postbacks below are sent from the
                ' record form, as its links are.
                OpenFrame(oClient, "data1")
                ' the record form's Arrests link: the related database and the record
                Dim oList As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempRelational", Arrests & ";{" & SmithJohn & "}"}}, EventTarget:="RelationalClick")
                ' The postback sends the "{database};{record}" value with EventTarget
                ' RelationalClick, as the Arrests link does, and should end on the list of this
                ' record's arrests.
                Assert.Equal("/DataRelationalList.aspx", oList.Url.AbsolutePath)
                Assert.Contains("<td>2019-04-01</td><td>THEFT</td><td>CITY PD</td>", oList.Html)
                Assert.Contains("<td>2021-08-15</td><td>ASSAULT</td><td>COUNTY SO</td>", oList.Html)
                ' A third seeded arrest must be absent, so the list holds only this record's two
                ' rows.
                Assert.DoesNotContain("2022-02-11", oList.Html)

                ' select the second row and open it
                Dim asRows As String() = (From m As Match In Regex.Matches(oList.Html, "<tr [^>]*onclick=""javascript:__doPostBack\(&#39;([^&]+)&#39;") Select m.Groups(1).Value).ToArray()
                ' asRows holds each row's postback target in page order, taken from onclick
                ' handlers whose quotes are encoded as &#39;. asRows(1) selects the second row,
                ' the assault, and the next postback's Open acts on that selection.
                oClient.PostBack(EventTarget:=asRows(1))
                Dim oRelated As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnUpdate", "Open"}})
                Assert.Equal("/DataRelational.aspx", oRelated.Url.AbsolutePath)
                Assert.Equal("Arrests", oRelated.Text("lblDBDesc"))
                ' The related record's own form shows the charge as "Assault", while the list
                ' showed "ASSAULT".
                Assert.Equal("Assault", OpenFrame(oClient, "frameForm").Text("tf_Charge"))

                ' OpenFrame left the form frame current, so the related page is restored for Close
                ' to be posted from it.
                oClient.Page = oRelated
                Dim oBack As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnClose", "Close"}})
                Assert.Equal("/DataImage.aspx", oBack.Url.AbsolutePath)
                ' Close must lead back to the record page of the same record the relational link
                ' started from.
                Assert.Contains("R_ID=" & SmithJohn, oBack.Url.Query)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MapShowsTheRecordsAddressAndReturnsToTheRecord()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                OpenRecord(oClient)
                OpenFrame(oClient, "data1")
                ' The postback sends the address procedure's name with EventTarget AddressClick,
                ' as the record form's address link does. The site runs the procedure for this
                ' record and opens the map on the address it gives.
                Dim oMap As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempAddressProc", "address_of_record"}}, EventTarget:="AddressClick")
                Assert.Equal("/MapForm.aspx", oMap.Url.AbsolutePath)
                Assert.Equal("12 Elm Street, Springfield", oMap.FormFields()("txtAddress"))
                Assert.Equal("12 Elm Street, Springfield", oMap.FormFields()("MapLabel"))

                ' Find with a new address must move the map label to it.
                oMap = oClient.PostBack(New Dictionary(Of String, String) From {{"txtAddress", "1 Main Street"}, {"btnFind", "Find"}})
                Assert.Equal("1 Main Street", oMap.FormFields()("MapLabel"))

                ' Closing the map returns to the record it was opened from.
                Dim oBack As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnClose", "Close"}})
                Assert.Equal("/DataImage.aspx", oBack.Url.AbsolutePath)
                Assert.Contains("R_ID=" & SmithJohn, oBack.Url.Query)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MapOfARecordWithoutAnAddressKeepsTheRecordPage()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' This is the same record page as OpenRecord gives, but for SmithRobert, whose map
                ' should fail to open for want of an address.
                oClient.Get("DataImage.aspx?R_ID=" & SmithRobert & "&D_ID=" & Mugshots)
                OpenFrame(oClient, "data1")
                ' the frame's form posts to the whole window
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempAddressProc", "address_of_record"}}, EventTarget:="AddressClick")
                ' With no address the map does not open. The response is the record page again,
                ' with both its image and data frames, as the two id checks show.
                Assert.Equal("/DataImage.aspx", oPage.Url.AbsolutePath)
                Assert.Contains("R_ID=" & SmithRobert, oPage.Url.Query)
                Assert.Contains("id=""image1""", oPage.Html)
                Assert.Contains("id=""data1""", oPage.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DataFilterOnSexKeepsTheMatchingResultsUntilDeleted()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                ' This first check confirms that no filter is left on the case from an earlier
                ' run, since the counts below are compared against it.
                Assert.Equal("6|F,M", CombinedSexes())
                OpenDataFilter(oClient)
                ' what RetrieveSearchData packs from the form: Female chosen in Sex
                Dim oSaved As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record><Field Tag=""Sex""><Code Value=""M"" On=""0""/><Code Value=""F"" On=""1""/></Field></Record>"},
                    {"btnSave", "Save"}}, Follow:=False)
                ' Save answers with a redirect, and Follow:=False keeps that response so its
                ' Location can be checked.
                Assert.Equal("/SessionDisplay.aspx", oSaved.Location.AbsolutePath)
                ' Only the two female results remain in fr_combined_results, so the filter changes
                ' the stored results and not just what is shown.
                Assert.Equal("2|F", CombinedSexes())

                ' editing shows the filter's criteria in the form
                Dim sDF_ID As String = FilterId()
                ' The edit page goes on to DataFilter.aspx with the saved criteria loaded, and
                ' Client.Page is left on that page.
                oClient.Get("DataFilterEdit.aspx?SS_ID=" & FilterCase & "&DF_ID=" & sDF_ID)
                Assert.Equal("/DataFilter.aspx", oClient.Page.Url.AbsolutePath)
                ' Only F is selected in Sex, which matches the code posted with On="1". M was
                ' posted with On="0".
                Assert.Equal({"F"}, Selected(OpenFrame(oClient, "frameForm"), "tf_Sex"))

                ' Deleting the filter brings all six results back.
                Dim oDeleted As SitePage = oClient.Get("DataFilterDelete.aspx?SS_ID=" & FilterCase & "&DF_ID=" & sDF_ID, Follow:=False)
                Assert.Equal("/SessionDisplay.aspx", oDeleted.Location.AbsolutePath)
                Assert.Equal("6|F,M", CombinedSexes())
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DataFilterOnARelatedDatabaseKeepsTheRecordsWithSuchARecord()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                OpenDataFilter(oClient)
                ' the form's Arrests link, then a theft on the arrests' form
                Dim oArrests As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record/>"}, {"txttempRelational", Arrests & ";Arrests"}}, EventTarget:="RelationalClick")
                ' Empty main criteria ("<Record/>") plus RelationalClick with "{database};Arrests"
                ' opens the filter form of the Arrests database instead of saving.
                Assert.Equal("/DataFilterRelational.aspx", oArrests.Url.AbsolutePath)
                Assert.Equal("Arrests", oArrests.Text("lblDBDesc"))
                ' Find with a THEFT charge returns to the main filter page, which keeps the
                ' related criterion.
                Dim oFilter As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record><Field Tag=""Charge""><Code Value=""THEFT"" On=""1""/></Field></Record>"}, {"btnFind", "Find"}})
                Assert.Equal("/DataFilter.aspx", oFilter.Url.AbsolutePath)
                ' Saving with no criteria of its own filters the case by the related criterion
                ' alone.
                oClient.PostBack(New Dictionary(Of String, String) From {{"txttempXMLData", "<Record/>"}, {"btnSave", "Save"}}, Follow:=False)

                ' This lists the remaining records as "last first", ordered by first name, so the
                ' expected text is exact: the two records that have a theft arrest.
                Assert.Equal("SMITH JOHN,SMITH ROBERT", Scalar("SELECT string_agg(l.""Value"" || ' ' || f.""Value"", ',' ORDER BY f.""Value"") FROM fr_combined_results c " &
                    "JOIN record_values l ON l.""R_ID"" = c.""R_ID"" AND l.""Tag"" = 'LastName' JOIN record_values f ON f.""R_ID"" = c.""R_ID"" AND f.""Tag"" = 'FirstName' " &
                    "WHERE c.""SS_ID"" = ?::uuid AND c.""CombinedType"" = 1", FilterCase))
                ' The filter is deleted so FilterCase returns to all six results, which
                ' DataFilterOnSexKeepsTheMatchingResultsUntilDeleted checks first.
                oClient.Get("DataFilterDelete.aspx?SS_ID=" & FilterCase & "&DF_ID=" & FilterId(), Follow:=False)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

End Class
