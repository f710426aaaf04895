Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The jobs through the running site: Print.aspx as the callers open it, the layout list,
''' the preview (PrintDisplay.aspx with Report.aspx), paging and Close. The lineup and the case that
''' the lineup and case pages would make are made here through the stand-ins, on the site's database.
''' </summary>
Public Class PrintTests

    ''' <summary>
    ''' Passed as the D_ID of every print opened in this class, beside a record or lineup of that
    ''' database.
    ''' </summary>
    Private Const Mugshots As String = "00000000-0000-0000-0002-000000000001"
    Private Const SmithJohn As String = "00000000-0000-0000-0005-000000000001"
    Private Const JonesMary As String = "00000000-0000-0000-0005-000000000002"

    ''' <summary>Seed object n (00000000-0000-0000-0006-00000000000n).</summary>
    Private Shared Function SeedObject(ByVal n As Integer) As String
        ' The number is appended as it stands, so SeedObject(5) gives
        ' "00000000-0000-0000-0006-000000000005"; the calls here use n from 1 to 7.
        Return "00000000-0000-0000-0006-00000000000" & n
    End Function

    ''' <summary>A stand-in set up as the site sets it up, on the database the site uses.</summary>
    Private Shared Function Db(Of T As {Global.DB.PMTable, New})() As T
        ' Points ODBC at the odbc.ini in the temp folder named after the site's port, so the table
        ' objects reach the same database as the site under test and not one of another run.
        Environment.SetEnvironmentVariable("ODBCINI", Path.Combine(Path.GetTempPath(), "facialrecognition-site-" & SiteClient.BaseUrl.Port, "odbc.ini"))
        Dim oTable As New T()
        ' Every table object gets the same connection, site and user, so rows made here belong to
        ' ADMIN on MAIN, the user the tests log on as.
        oTable.DSN = "Mugshot" : oTable.DBUserName = "PELLETO" : oTable.DBPassword = "<DB_PASSWORD>" : oTable.Site = "MAIN" : oTable.UserName = "ADMIN"
        Return oTable
    End Function

    ''' <summary>The image of an object as the preview embeds it.</summary>
    Private Shared Function ImageData(ByVal O_ID As String) As String
        Dim sColumns() As String = Nothing, sValues() As String = Nothing, oData() As Object = Nothing, nCount As Integer
        ' The tests treat a return of 0 as success; the first returned value is the image's bytes,
        ' which the next line casts to Byte().
        Assert.Equal(0, Db(Of PMObjectDB.clsPMObjectDB)().Retrieve(O_ID, sColumns, sValues, oData, nCount))
        ' The result is compared by string containment with the report's HTML, so the prefix and
        ' the base64 text must match what the preview writes character for character.
        Return "data:image/jpeg;base64," & Convert.ToBase64String(CType(oData(0), Byte()))
    End Function

    ''' <summary>A saved lineup of the given seed objects at positions 1, 2, ...; returns its OC_ID.</summary>
    Private Shared Function MakeLineup(ByVal Identifier As String, ByVal ParamArray Objects() As Integer) As String
        Dim oColl As PMObjCollDB.clsPMObjCollDB = Db(Of PMObjCollDB.clsPMObjCollDB)()
        Dim sOC_ID As String = Nothing, sOCI_ID As String = Nothing
        ' The collection is inserted first because its new OC_ID is needed by each instance added
        ' below.
        Assert.Equal(0, oColl.InsertCollEX2(Identifier, "Print test", "Seen at the station", 2, 3, "", 0, 0, 0, sOC_ID))
        For i As Integer = 0 To Objects.Length - 1
            ' Position is i + 1, so MakeLineup(id, 2, 3, 4) puts seed object 2 at position 1, 3 at
            ' 2 and 4 at 3; sOCI_ID is overwritten on each pass and not returned.
            Assert.Equal(0, oColl.InsertCollInstExExEx(SeedObject(Objects(i)), i + 1, sOC_ID, 0, 0, 0, 0, 0, 0, 0, 0, 0, "", "", sOCI_ID))
        Next
        ' The OC_ID is returned as the table gave it; the lineup test trims braces before putting
        ' it into the query string.
        Return sOC_ID
    End Function

    ''' <summary>A case of ADMIN with a probe (a copy of the seed object) for each comment, searched; returns its SS_ID and number.</summary>
    Private Shared Function MakeCase(ByVal Description As String, ByRef Id As Integer, ByVal ParamArray Probes() As KeyValuePair(Of Integer, String)) As String
        Dim oFR As PMFRDB.clsPMFRDB = Db(Of PMFRDB.clsPMFRDB)()
        Dim sSS_ID As String = Nothing
        ' SessionCreate fills both ByRef values: the case number goes back to the caller through
        ' Id, which the report tests then look for as "Case n:".
        Assert.Equal(0, oFR.SessionCreate(Id, sSS_ID))
        Assert.Equal(0, oFR.SessionUpdate(sSS_ID, Description))
        For Each kv In Probes
            Dim sColumns() As String = Nothing, sValues() As String = Nothing, oData() As Object = Nothing, nCount As Integer
            Dim sContext As String = "", sO_ID As String = Nothing, sMessage As String = "", sFP_ID As String = Nothing
            ' A fresh table object per probe; the seed object's bytes are read and inserted as a
            ' new object, so the seed record itself is not attached to the case.
            Dim oObjects As PMObjectDB.clsPMObjectDB = Db(Of PMObjectDB.clsPMObjectDB)()
            Assert.Equal(0, oObjects.Retrieve(SeedObject(kv.Key), sColumns, sValues, oData, nCount))
            Assert.Equal(0, oObjects.InsertLlNoSecurity(CType(oData(0), Byte()), "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, sContext, "", "", 0, 0, "", sO_ID))
            ' ProbeAdd attaches the new object to the case and yields the FP_ID, which the comment
            ' on the next line is stored against.
            Assert.Equal(0, oFR.ProbeAdd(sSS_ID, sO_ID, sMessage, sFP_ID))
            Assert.Equal(0, oFR.SearchCommentFP_ID(sFP_ID, kv.Value))
        Next
        ' The search runs once, after all probes are added, so each probe has matches before any
        ' report is printed.
        Assert.Equal(0, oFR.SearchTriggerAll(sSS_ID))
        Return sSS_ID
    End Function

    ''' <summary>Logs on as ADMIN and opens Print.aspx with the caller's query; the page reached is returned.</summary>
    Private Shared Function OpenPrint(ByVal Client As SiteClient, ByVal Query As String) As SitePage
        ' Every call logs on anew, so each test starts from a logged-on session whatever page it
        ' opens next.
        Client.LogOn("ADMIN", "admin")
        Return Client.Get("Print.aspx?" & Query)
    End Function

    ''' <summary>Follows the layout list's link to the layout with this description.</summary>
    Private Shared Function ChooseLayout(ByVal Client As SiteClient, ByVal Description As String) As SitePage
        ' Only valid straight after OpenPrint landed on the layout list; any other page fails here
        ' rather than in the regex.
        Assert.Equal("/PrintList.aspx", Client.Page.Url.AbsolutePath)
        ' Matches the exact anchor markup with the description escaped, and captures the relative
        ' PrintDisplay address with its PrintIndex to follow.
        Dim m As Match = Regex.Match(Client.Page.Html, "<a href=""(PrintDisplay\.aspx\?PrintIndex=\d+)"">" & Regex.Escape(Description) & "</a>")
        Assert.True(m.Success, "the list does not offer " & Description)
        Return Client.Get(m.Groups(1).Value)
    End Function

    ''' <summary>The preview frame's page, after checking the preview shows no error.</summary>
    Private Shared Function Preview(ByVal Client As SiteClient) As String
        Dim oDisplay As SitePage = Client.Page
        Assert.Equal("/PrintDisplay.aspx", oDisplay.Url.AbsolutePath)
        ' The label's text is passed as the failure message, so a failing preview shows the site's
        ' own error.
        Assert.True(String.IsNullOrEmpty(oDisplay.Text("lblError")), oDisplay.Text("lblError"))
        ' The report itself lives in a frame; the display page only references Report.aspx, which
        ' is fetched separately next.
        Assert.Contains("src=""./Report.aspx""", oDisplay.Html)
        Dim sReport As String = Client.Get("Report.aspx").Html
        ' Fetching Report.aspx made it the client's current page; restoring the display page lets
        ' later PostBack calls (Next, Close) and the Disabled checks work on the preview's form.
        Client.Page = oDisplay
        Return sReport
    End Function

    ''' <summary>Whether the page's button is disabled.</summary>
    Private Shared Function Disabled(ByVal Page As SitePage, ByVal Button As String) As Boolean
        ' Finds the first input tag carrying that name, with attributes in any order; if none
        ' matches, Value is empty and the result is False.
        Return Regex.Match(Page.Html, "<input[^>]*name=""" & Button & """[^>]*>").Value.Contains("disabled")
    End Function

    <Fact>
    Public Sub SavedLineupPrintShowsItsIdentifierAndImages()
        ' A random six-character suffix makes the identifier unique, so the report assertion
        ' cannot be met by a lineup saved in an earlier run.
        Dim sIdentifier As String = "PRT-" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim sOC_ID As String = MakeLineup(sIdentifier, 2, 3, 4)
        Using oClient As New SiteClient()
            Try
                ' The braces are stripped from OC_ID before it goes into the query; this print
                ' type opens the preview without a layout list.
                OpenPrint(oClient, "PrintReturnPage=Lineup&PrintType=WebLineup&D_ID=" & Mugshots & "&OC_ID=" & sOC_ID.Trim("{"c, "}"c))
                Dim sReport As String = Preview(oClient)
                Assert.Contains("Lineup " & sIdentifier, sReport)
                For Each n As Integer In {2, 3, 4}
                    Assert.Contains(ImageData(SeedObject(n)), sReport)
                Next
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RecordPrintShowsItsFieldValues()
        Using oClient As New SiteClient()
            Try
                ' ReturnPageReturn is carried through to the return address; the list test shows
                ' it coming back as ReturnPage=Search on DataImage.aspx.
                OpenPrint(oClient, "PrintReturnPage=DataImage&PrintType=WebRecordPrint&D_ID=" & Mugshots & "&R_ID=" & JonesMary & "&ReturnPageReturn=Search")
                ChooseLayout(oClient, "Record sheet")
                Dim sReport As String = Preview(oClient)
                For Each sValue As String In {"JONES", "MARY", "Female", "Black", "1975-07-02", "64"}
                    ' Each value must fill a whole table cell, so a value merely contained in
                    ' other text does not satisfy the check.
                    Assert.Contains("<td>" & sValue & "</td>", sReport)
                Next
                Assert.Contains(ImageData(SeedObject(2)), sReport)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ComparisonPrintShowsBothImages()
        Using oClient As New SiteClient()
            Try
                ' the Reporting Services layout of the type is not offered while ReportingServicesURL is empty,
                ' so the one HTML layout opens at once
                OpenPrint(oClient, "PrintReturnPage=SideBySide&PrintType=ComparisonPrint&O_ID1=" & SeedObject(5) & "&O_ID2=" & SeedObject(6) & "&SS_ID=&FP_ID=&CombinedType=1")
                ' Preview asserts the current page is PrintDisplay.aspx, so this also fails if the
                ' layout list was shown instead.
                Dim sReport As String = Preview(oClient)
                Assert.Contains(ImageData(SeedObject(5)), sReport)
                Assert.Contains(ImageData(SeedObject(6)), sReport)
                Assert.Contains("Candidate: LEE, DAVID", sReport)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CaseReportListsItsProbes()
        Dim nId As Integer
        Dim sSS_ID As String = MakeCase("Print test case", nId,
                                        New KeyValuePair(Of Integer, String)(1, "camera at the door"),
                                        New KeyValuePair(Of Integer, String)(4, "shop video"))
        Using oClient As New SiteClient()
            Try
                OpenPrint(oClient, "PrintReturnPage=Session&PrintType=FRSession&SS_ID=" & sSS_ID)
                Dim sReport As String = Preview(oClient)
                Assert.Contains("Case " & nId & ": Print test case", sReport)
                Assert.Contains("Probe 1: camera at the door", sReport)
                Assert.Contains("Probe 2: shop video", sReport)
                ' each probe's best match is its own image's record
                Assert.Matches("Probe 1: camera at the door(?:(?!Probe 2).)*#1 score \d+<br />SMITH, JOHN", sReport.Replace(vbCr, "").Replace(vbLf, ""))
                ' Nothing follows probe 2's section to exclude, so a plain ".*" is enough here.
                Assert.Matches("Probe 2: shop video.*#1 score \d+<br />BROWN, LINDA", sReport.Replace(vbCr, "").Replace(vbLf, ""))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CasePrintIsLoggedOnce()
        Dim nId As Integer
        Dim sSS_ID As String = MakeCase("Print log case", nId, New KeyValuePair(Of Integer, String)(1, "camera at the door"))
        ' Counting before the print makes the check independent of rows left by other tests.
        Dim nBefore As Long = CLng(Cell("SELECT count(*) FROM print_activity"))
        Using oClient As New SiteClient()
            Try
                OpenPrint(oClient, "PrintReturnPage=Session&PrintType=FRSession&SS_ID=" & sSS_ID)
                Preview(oClient)
                ' Opening the print and fetching the report once must add exactly one activity
                ' row.
                Assert.Equal(nBefore + 1, CLng(Cell("SELECT count(*) FROM print_activity")))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ListOffersBothLayoutsOfAType()
        Using oClient As New SiteClient()
            Try
                Dim oPage As SitePage = OpenPrint(oClient, "PrintReturnPage=DataImage&PrintType=WebRecordPrint&D_ID=" & Mugshots & "&R_ID=" & SmithJohn & "&ReturnPageReturn=Search")
                ' This type has two layouts, so Print.aspx stops at the list instead of going on
                ' to the preview.
                Assert.Equal("/PrintList.aspx", oPage.Url.AbsolutePath)
                Assert.Contains("<a href=""PrintDisplay.aspx?PrintIndex=1"">Record sheet</a>", oPage.Html)
                Assert.Contains("<a href=""PrintDisplay.aspx?PrintIndex=2"">Record, one image a page</a>", oPage.Html)

                ' Return goes back to the record
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnReturn", "Return"}}, Follow:=False)
                ' Follow:=False keeps the redirect unfollowed so its Location can be compared; the
                ' return address rebuilds R_ID, D_ID and ReturnPage from the query Print.aspx
                ' received.
                Assert.Equal("/DataImage.aspx?R_ID=" & SmithJohn & "&D_ID=" & Mugshots & "&ReturnPage=Search", oPage.Location.PathAndQuery)
                ' so does the preview opened without a layout
                oPage = oClient.Get("PrintDisplay.aspx", Follow:=False)
                ' With no PrintIndex chosen, PrintDisplay.aspx redirects to the same caller
                ' address as Return.
                Assert.Equal("/DataImage.aspx?R_ID=" & SmithJohn & "&D_ID=" & Mugshots & "&ReturnPage=Search", oPage.Location.PathAndQuery)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NextShowsTheSecondPage()
        Using oClient As New SiteClient()
            Try
                OpenPrint(oClient, "PrintReturnPage=DataImage&PrintType=WebRecordPrint&D_ID=" & Mugshots & "&R_ID=" & SmithJohn & "&ReturnPageReturn=Search")
                ChooseLayout(oClient, "Record, one image a page")
                Dim sReport As String = Preview(oClient)
                ' The SmithJohn record has two images in this layout, seed objects 1 and 7, one
                ' per page.
                Assert.Contains("image 1 of 2", sReport)
                Assert.Contains(ImageData(SeedObject(1)), sReport)
                ' On the first page Previous is disabled and Next enabled; after Next the two
                ' swap.
                Assert.True(Disabled(oClient.Page, "btnPrevious"))
                Assert.False(Disabled(oClient.Page, "btnNext"))

                ' The post-back goes from the display page Preview restored, and its result
                ' becomes the current page for the next Preview.
                oClient.PostBack(New Dictionary(Of String, String) From {{"btnNext", "Next"}})
                sReport = Preview(oClient)
                Assert.Contains("image 2 of 2", sReport)
                Assert.Contains(ImageData(SeedObject(7)), sReport)
                Assert.DoesNotContain(ImageData(SeedObject(1)), sReport)
                Assert.False(Disabled(oClient.Page, "btnPrevious"))
                Assert.True(Disabled(oClient.Page, "btnNext"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CloseEmptiesTheGatheredDataAndReturnsToTheCaller()
        Using oClient As New SiteClient()
            Try
                ' SS_ID, FP_ID and DF_ID are arbitrary strings here; they are only carried through
                ' to the return address checked after Close.
                OpenPrint(oClient, "PrintReturnPage=SideBySideRow&PrintType=ComparisonPrint&O_ID1=" & SeedObject(2) & "&O_ID2=" & SeedObject(3) & "&SS_ID=S1&FP_ID=F1&DF_ID=D1&ResultType=1")
                Preview(oClient)
                ' The highest PrintId is taken as this test's print, so a print by another run at
                ' the same moment would confuse it.
                Dim nReportId As Integer = CInt(Cell("SELECT ""ReportId"" FROM print_activity ORDER BY ""PrintId"" DESC LIMIT 1"))
                ' One gathered blob per compared image, two here.
                Assert.Equal(2, CInt(Cell("SELECT COUNT(*) FROM report_blobs WHERE ""ReportId"" = " & nReportId)))

                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnClose", "Close"}}, Follow:=False)
                Assert.Equal("/SideBySideRow.aspx?SS_ID=S1&FP_ID=F1&DF_ID=D1&ResultType=1", oPage.Location.PathAndQuery)
                ' Close must delete the gathered blobs of this report, not just leave the page.
                Assert.Equal(0, CInt(Cell("SELECT COUNT(*) FROM report_blobs WHERE ""ReportId"" = " & nReportId)))
                ' After Close the report frame has nothing left to show and answers with the
                ' session error text.
                Assert.Contains("Error retrieving Session Information", oClient.Get("Report.aspx").Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ReturnPageOfAnotherSiteIsRefused()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                Dim oPage As SitePage = oClient.Get("Print.aspx?PrintReturnPage=//example.com/x", Follow:=False)
                ' A protocol-relative return page pointing at another host is not followed; the
                ' redirect goes to FacialRecognition.aspx.
                Assert.Equal("/FacialRecognition.aspx", oPage.Location.AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TypeWithoutLayoutsShowsTheMessage()
        Using oClient As New SiteClient()
            Try
                ' An unknown print type has no layouts, so the page stays on Print.aspx instead of
                ' redirecting.
                Dim oPage As SitePage = OpenPrint(oClient, "PrintReturnPage=Session&PrintType=NoSuchPrint&SS_ID=x")
                Assert.Equal("/Print.aspx", oPage.Url.AbsolutePath)
                Assert.Equal("No prints defined for this record.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub
End Class
