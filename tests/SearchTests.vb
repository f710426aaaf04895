Imports System.Data.Odbc
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The jobs through the running site: the criteria search of Search.aspx (run by
''' SearchSearching.aspx), the lineup search run by SearchMessage.aspx, the relational search of
''' SearchRelational.aspx, and the results' links to the record pages. The criteria are posted in
''' txttempXMLData as the search form's RetrieveSearchData packs them (record XML, see PMXML).
''' </summary>
Public Class SearchTests

    Private Const Mugshots As String = "{00000000-0000-0000-0002-000000000001}"
    Private Const Arrests As String = "{00000000-0000-0000-0002-000000000002}"
    Private Const SmithJohn As String = "00000000-0000-0000-0005-000000000001"
    Private Const JonesMary As String = "00000000-0000-0000-0005-000000000002"

    ''' <summary>The R_IDs (upper case, sorted) of the seeded Mugshots front faces whose records pass the condition on v(tag): one a result.</summary>
    Private Shared Function Seeded(ByVal Condition As String) As List(Of String)
        Dim oIds As New List(Of String)
        Using oConn As OdbcConnection = TestData.Db(), oCmd As New OdbcCommand(
            "SELECT upper(r.""R_ID""::text) FROM records r JOIN objects o ON o.""R_ID"" = r.""R_ID"" " &
            "JOIN object_categories c ON c.""C_ID"" = o.""C_ID"" AND c.""Code"" = 'FaceFront' " &
            "WHERE r.""D_ID"" = '00000000-0000-0000-0002-000000000001' AND " &
            Regex.Replace(Condition, "v\((\w+)\)", "(SELECT ""Value"" FROM record_values WHERE ""R_ID"" = r.""R_ID"" AND ""Tag"" = '$1')") &
            " ORDER BY 1", oConn)
            Using oReader As OdbcDataReader = oCmd.ExecuteReader()
                While oReader.Read()
                    oIds.Add(oReader.GetString(0))
                End While
            End Using
        End Using
        Return oIds
    End Function

    Private Shared Function Sorted(ByVal Ids As List(Of String)) As List(Of String)
        Return Ids.OrderBy(Function(s) s, StringComparer.Ordinal).ToList()
    End Function

    ''' <summary>Logs on and opens the search page.</summary>
    Private Shared Function OpenSearch(ByVal Client As SiteClient, Optional ByVal Resolution As String = "1080,1920") As SitePage
        Client.LogOn("ADMIN", "admin", Resolution)
        Dim oPage As SitePage = Client.Get("Search.aspx")
        Assert.Equal(HttpStatusCode.OK, oPage.Status)
        Assert.Equal(Mugshots, oPage.FormFields()("txttempD_ID"))
        Return oPage
    End Function

    ''' <summary>Find on the search page with these criteria; SearchSearching runs it and returns to Search.aspx.</summary>
    Private Shared Function Find(ByVal Client As SiteClient, ByVal Criteria As String) As SitePage
        Dim oPage As SitePage = Client.PostBack(New Dictionary(Of String, String) From {
            {"txttempXMLData", "<Record>" & Criteria & "</Record>"}, {"btnSearch", "Find"}})
        Assert.Equal(HttpStatusCode.OK, oPage.Status)
        Assert.EndsWith("/Search.aspx", oPage.Url.AbsolutePath)
        Return oPage
    End Function

    ''' <summary>The records the shown results open (their "Data and Images" links), in order.</summary>
    Private Shared Function Found(ByVal Page As SitePage) As List(Of String)
        Return Regex.Matches(Page.Html, "href=""DataImage\.aspx\?R_ID=([^&""]+)&(?:amp;)?D_ID=").Cast(Of Match)().
            Select(Function(m) m.Groups(1).Value.ToUpperInvariant()).ToList()
    End Function

    <Fact>
    Public Sub SearchFormIsShownOnAnEightHundredPixelScreen()
        Using oClient As New SiteClient()
            Try
                Dim oPage As SitePage = OpenSearch(oClient, "600,800")
                Assert.Matches("(?i)<iframe id=""frameForm""[^>]*height=""560""", oPage.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LastNameFindsExactlyTheSeededRecords()
        Using oClient As New SiteClient()
            Try
                OpenSearch(oClient)
                Dim oPage As SitePage = Find(oClient, "<Field Tag=""LastName""><Value>SMITH</Value></Field>")
                Assert.Contains(SmithJohn, Found(oPage))
                Assert.Equal(Seeded("v(LastName) = 'SMITH'"), Sorted(Found(oPage)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CodedFieldAndDateRangeFindTheExpectedRecords()
        Using oClient As New SiteClient()
            Try
                OpenSearch(oClient)
                Dim oPage As SitePage = Find(oClient, "<Field Tag=""Race""><Code Value=""W"" On=""1""/><Code Value=""B"" On=""0""/></Field>" &
                                                      "<Field Tag=""DOB""><Value1>1970-01-01</Value1><Value2>1990-12-31</Value2></Field>")
                Assert.Contains(SmithJohn, Found(oPage))
                Assert.Equal(Seeded("v(Race) = 'W' AND v(DOB)::date BETWEEN '1970-01-01' AND '1990-12-31'"), Sorted(Found(oPage)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    ''' <summary>The lineup's search: Review.aspx hands the criteria to SearchMessage.aspx, which runs them and returns.</summary>
    <Fact>
    Public Sub NoMatchShowsNoMatches()
        Using oClient As New SiteClient()
            Try
                oClient.LogOn("ADMIN", "admin")
                oClient.Get("Lineup.aspx")
                oClient.Get("Review.aspx")
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record><Field Tag=""LastName""><Value>NOSUCHNAME</Value></Field></Record>"},
                    {"txttempImageCategory", "FaceFront"}})
                ' the wait page first, which reloads itself to run the search
                Assert.EndsWith("/SearchMessage.aspx", oPage.Url.AbsolutePath)
                Assert.Contains("url=SearchMessage.aspx?SearchStatus=True&SearchType=Lineup", oPage.Html)

                oPage = oClient.Get("SearchMessage.aspx?SearchStatus=True&SearchType=Lineup")
                Assert.EndsWith("/Review.aspx", oPage.Url.AbsolutePath)
                Assert.Equal("No matches.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RelationalSearchFindsTheParentOfTheRelatedRecord()
        Using oClient As New SiteClient()
            Try
                OpenSearch(oClient)
                ' the form's link to the Arrests database
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record/>"}, {"txttempRelational", Arrests & ";Arrests"}}, EventTarget:="RelationalClick")
                Assert.EndsWith("/SearchRelational.aspx", oPage.Url.AbsolutePath)
                Assert.Equal("Arrests", oPage.Text("lblDBDesc"))
                Assert.Equal(Arrests, oPage.FormFields()("txttempD_ID"))

                ' SMITH JOHN has an assault arrest; Find goes back to the search
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record><Field Tag=""Charge""><Code Value=""ASSAULT""/></Field></Record>"}, {"btnFind", "Find"}})
                Assert.EndsWith("/Search.aspx", oPage.Url.AbsolutePath)

                oPage = Find(oClient, "")
                Assert.Contains(SmithJohn, Found(oPage))
                Assert.Equal(Seeded("EXISTS (SELECT 1 FROM records a JOIN record_values rv ON rv.""R_ID"" = a.""R_ID"" AND rv.""Tag"" = 'Charge' " &
                                    "WHERE a.""Parent_R_ID"" = r.""R_ID"" AND rv.""Value"" = 'ASSAULT')"), Sorted(Found(oPage)))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ResultOpensItsRecordPage()
        Using oClient As New SiteClient()
            Try
                OpenSearch(oClient)
                Dim oPage As SitePage = Find(oClient, "<Field Tag=""FirstName""><Value>MARY</Value></Field>")
                Assert.Equal(Seeded("v(FirstName) = 'MARY'"), Sorted(Found(oPage)))
                Assert.Equal(JonesMary, Found(oPage)(0))

                Dim sLink As String = WebUtility.HtmlDecode(Regex.Match(oPage.Html, "href=""(DataImage\.aspx\?[^""]+)""").Groups(1).Value)
                Assert.EndsWith("&ReturnPage=Search.aspx", sLink)
                oPage = oClient.Get(sLink)
                Assert.Equal(HttpStatusCode.OK, oPage.Status)
                Assert.EndsWith("/DataImage.aspx", oPage.Url.AbsolutePath)
                ' the record's values are in the data frame's form frame
                For Each sFrame As String In {"data1", "ctlDataDisplay_data1"}
                    Dim m As Match = Regex.Match(oPage.Html, "<iframe\b[^>]*\bid=""" & sFrame & """[^>]*\bsrc=""([^""]*)""")
                    Assert.True(m.Success, "no frame " & sFrame)
                    oPage = oClient.Get(New Uri(oPage.Url, WebUtility.HtmlDecode(m.Groups(1).Value)).PathAndQuery)
                Next
                Assert.Equal("JONES", oPage.Text("tf_LastName"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    ''' <summary>Reset before any Find: the emptied search runs on the shown database and finds every record.</summary>
    <Fact>
    Public Sub ResetBeforeAnySearchFindsEveryRecord()
        Using oClient As New SiteClient()
            Try
                OpenSearch(oClient)
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnReset", "Reset"}})
                Assert.EndsWith("/Search.aspx", oPage.Url.AbsolutePath)
                ' the first page: 2 rows of 4
                Assert.Equal(Math.Min(8, Seeded("TRUE").Count), Found(oPage).Count)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    ''' <summary>A value a date field cannot take is refused with the field's prompt, and nothing is searched.</summary>
    <Fact>
    Public Sub InvalidDateIsRefused()
        Using oClient As New SiteClient()
            Try
                OpenSearch(oClient)
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txttempXMLData", "<Record><Field Tag=""DOB""><Value1>not a date</Value1><Value2></Value2></Field></Record>"}, {"btnSearch", "Find"}})
                Assert.EndsWith("/Search.aspx", oPage.Url.AbsolutePath)
                Assert.Empty(oPage.Redirects)
                Assert.Equal("Date of Birth's first value is not a valid date.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub
End Class
