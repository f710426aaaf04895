Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The jobs through the running site: the face search of a case's probes, its results, the
''' combined results, marks, removals and the watch list. The cases are ADMIN's sample cases of
''' db/parts/results.seed.sql: their probes are slightly changed copies of seeded faces, or a picture
''' that is no face.
''' </summary>
Public Class ResultsTests

    ' sample cases and their probes (db/parts/results.seed.sql)
    Private Const CaseRobert As String = "00000000-0000-0000-0601-000000000001"
    Private Const CaseNoFace As String = "00000000-0000-0000-0601-000000000002"
    ''' <summary>
    ''' Each case pairs with the probe of the same name below. CaseTwoProbes has no probe constant
    ''' because only its combined results are read.
    ''' </summary>
    Private Const CaseTwoProbes As String = "00000000-0000-0000-0601-000000000003"
    Private Const CaseMark As String = "00000000-0000-0000-0601-000000000004"
    Private Const CaseRemove As String = "00000000-0000-0000-0601-000000000005"
    Private Const CaseMen As String = "00000000-0000-0000-0601-000000000006"
    Private Const ProbeRobert As String = "00000000-0000-0000-0602-000000000001"
    Private Const ProbeNoFace As String = "00000000-0000-0000-0602-000000000002"
    Private Const ProbeMark As String = "00000000-0000-0000-0602-000000000005"
    Private Const ProbeRemove As String = "00000000-0000-0000-0602-000000000006"
    Private Const ProbeMen As String = "00000000-0000-0000-0602-000000000007"
    ''' <summary>
    ''' FilterMen is a seeded data filter of CaseMen, passed as DF_ID to narrow that case's results.
    ''' </summary>
    Private Const FilterMen As String = "00000000-0000-0000-0603-000000000001"
    ' seeded records (db/seed.sql): JOHN SMITH, ROBERT SMITH, CARLOS GARCIA; JOHN SMITH's front face
    Private Const RecordJohn As String = "00000000-0000-0000-0005-000000000001"
    Private Const RecordRobert As String = "00000000-0000-0000-0005-000000000003"
    Private Const RecordCarlos As String = "00000000-0000-0000-0005-000000000005"
    Private Const FaceJohn As String = "00000000-0000-0000-0006-000000000001"
    ' Threshold in src/Web.config
    Private Const Threshold As Integer = 750

    ''' <summary>
    ''' With no resolution, the client's own LogOn is used. With one, the log on form is loaded by
    ''' Get("") and posted by hand so that txtScreenResolution can be set, which decides how many
    ''' results a page shows.
    ''' </summary>
    Private Shared Sub LogOn(ByVal Client As SiteClient, Optional ByVal Resolution As String = Nothing)
        If Resolution Is Nothing Then
            Client.LogOn("ADMIN", "admin")
        Else
            Client.Get("")
            Client.PostBack(New Dictionary(Of String, String) From {
                {"txtUserName", "ADMIN"}, {"txtPassword", "admin"}, {"txtScreenResolution", Resolution}, {"txtEdgePresent", "OFF"},
                {"lblHostName", "testhost"}, {"lblLocalUserName", "ADMIN"}, {"btnOK", "OK"}}, Follow:=False)
        End If
        ' On either path the last response must point to Sessions.aspx, or the test stops here.
        Assert.Equal("/Sessions.aspx", Client.Page.Location.AbsolutePath)
    End Sub

    ''' <summary>Opens a case as its links do: SessionDisplay loads it and goes on to Session.aspx.</summary>
    Private Shared Function OpenCase(ByVal Client As SiteClient, ByVal SS_ID As String) As SitePage
        ' Following the redirects, the request must end on Session.aspx. That leaves this case as
        ' the session's open case, which Results depends on.
        Dim oPage As SitePage = Client.Get("SessionDisplay.aspx?SS_ID=" & SS_ID)
        Assert.Equal("/Session.aspx", oPage.Url.AbsolutePath)
        Return oPage
    End Function

    ''' <summary>Opens the case and presses Search: the wait page goes on to the case when the search is done.</summary>
    Private Shared Sub Search(ByVal Client As SiteClient, ByVal SS_ID As String)
        OpenCase(Client, SS_ID)
        ' The search postback must pass through the wait page Searching.aspx, recorded in
        ' Redirects, before it lands back on Session.aspx.
        Dim oPage As SitePage = Client.PostBack(New Dictionary(Of String, String) From {{"btnSearch", "Search"}})
        Assert.Contains(oPage.Redirects, Function(u) u.AbsolutePath = "/Searching.aspx")
        Assert.Equal("/Session.aspx", oPage.Url.AbsolutePath)
    End Sub

    Private Shared Function Results(ByVal Client As SiteClient, ByVal SS_ID As String, ByVal FP_ID As String, Optional ByVal DF_ID As String = "") As SitePage
        ' An empty DF_ID, the default, gives the unfiltered results. ResultType=1 is sent on every
        ' call.
        Return Client.Get("Results.aspx?SS_ID=" & SS_ID & "&FP_ID=" & FP_ID & "&DF_ID=" & DF_ID & "&ResultType=1")
    End Function

    ''' <summary>The address of the link in the cell with this id, or Nothing.</summary>
    Friend Shared Function Link(ByVal Page As SitePage, ByVal CellId As String) As String
        ' The anchor must be the first tag inside the cell, after optional whitespace, or the
        ' result is Nothing. The href is HTML-decoded so it can be passed straight to Client.Get.
        Dim m As Match = Regex.Match(Page.Html, "id=""" & CellId & """[^>]*>\s*<a\b[^>]*href=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The picture shown by the image with this id.</summary>
    Private Shared Function ImageSource(ByVal Page As SitePage, ByVal ImageId As String) As String
        ' A missing image gives an empty string, because a failed match's group value is empty.
        Return Regex.Match(Page.Html, "<img\b[^>]*id=""" & ImageId & """[^>]*src=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The scores shown in slots 1, 2, ... up to the first empty one.</summary>
    Private Shared Function Scores(ByVal Page As SitePage) As List(Of Integer)
        ' Slots are read from cellScore1 upward. Len gives 0 both for an empty cell and for a
        ' missing one (Nothing), so either ends the list. For example, cells 1 to 8 filled and no
        ' cellScore9 gives eight scores.
        Dim oScores As New List(Of Integer)
        While Len(Page.Text("cellScore" & (oScores.Count + 1))) > 0
            ' CInt throws on score text that is not a number, which stops the test.
            oScores.Add(CInt(Page.Text("cellScore" & (oScores.Count + 1))))
        End While
        Return oScores
    End Function

    <Fact>
    Public Sub SearchRanksTheFaceTheProbeWasMadeFromFirst()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                ' The search must run before Results, because only then does the probe have
                ' results to show.
                Search(oClient, CaseRobert)
                Dim oPage As SitePage = Results(oClient, CaseRobert, ProbeRobert)
                Assert.Equal("Face Match", oPage.Text("cellDescription"))
                ' The trailing & ensures the whole record id matched and not just the start of a
                ' longer value.
                Assert.Contains("R_ID=" & RecordRobert & "&", Link(oPage, "cellDataImage1"))
                Dim oScores As List(Of Integer) = Scores(oPage)
                Assert.True(oScores.Count > 1, "one result only")
                ' The best score must reach the threshold, and every later score must be strictly
                ' lower, so a tie for first place fails.
                Assert.True(oScores(0) >= Threshold, "best score " & oScores(0))
                Assert.True(oScores.Skip(1).All(Function(s) s < oScores(0)), String.Join(" ", oScores))
                ' The first picture must be that seeded face's file, with or without braces around
                ' the id.
                Assert.Matches("images/\{?" & "00000000-0000-0000-0006-000000000003" & "\}?\.0\.JPG", ImageSource(oPage, "Image1"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DataFilterKeepsOnlyTheResultsOfItsRecords()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Search(oClient, CaseMen)
                Dim oAll As SitePage = Results(oClient, CaseMen, ProbeMen)
                ' This shows the same probe's results through FilterMen. The description names the
                ' filter's criterion, and the page offers to delete the filter.
                Dim oMen As SitePage = Results(oClient, CaseMen, ProbeMen, FilterMen)
                Assert.Equal("Sex: Male", oMen.Text("cellDescription"))
                Assert.Equal("Delete Filter", oMen.Text("cellDeleteFilter"))
                Assert.Contains("R_ID=" & RecordRobert & "&", Link(oMen, "cellDataImage1"))
                ' MARY JONES (a woman) is among all results, not among the men
                Assert.Contains("R_ID=00000000-0000-0000-0005-000000000002&", oAll.Html)
                ' The record present in the unfiltered page must be gone from the filtered one.
                Assert.DoesNotContain("R_ID=00000000-0000-0000-0005-000000000002&", oMen.Html)
                Assert.True(Scores(oMen).Count < Scores(oAll).Count)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ProbeUnlikeAllFacesFindsNothingOverTheThreshold()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Search(oClient, CaseNoFace)
                Dim oScores As List(Of Integer) = Scores(Results(oClient, CaseNoFace, ProbeNoFace))
                ' NotEmpty guards the All check below, which an empty list would pass without
                ' testing anything.
                Assert.NotEmpty(oScores)
                Assert.All(oScores, Sub(s) Assert.True(s < Threshold, "score " & s))
                ' "Above Minimum Threshold" of the combined results is empty
                Dim oPage As SitePage = oClient.Get("CombinedResults.aspx?SS_ID=" & CaseNoFace)
                ' These are empty texts, not Nothing, so the cells exist but hold no result.
                Assert.Equal("", oPage.Text("cellStatus"))
                Assert.Equal("", oPage.Text("cellScore1"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ResultsArePagedByTheScreenWidth()
        Using oClient As New SiteClient()
            Try
                ' 1200 wide: 8 results a page (NumImagesPerRow900)
                LogOn(oClient, "900,1200")
                Search(oClient, CaseRobert)
                Dim oPage As SitePage = Results(oClient, CaseRobert, ProbeRobert)
                ' The status reads "1 of N", and the regex takes N. A status in any other form
                ' gives empty text, which CInt rejects.
                Dim sTotal As String = Regex.Match(oPage.Text("cellStatus"), "^1 of (\d+)$").Groups(1).Value
                Assert.True(CInt(sTotal) > 8, oPage.Text("cellStatus"))
                ' Null, not empty, shows the ninth slot is not on the page at all, which proves a
                ' page of eight.
                Assert.Null(oPage.Text("cellScore9"))
                ' This is the eighth and last score on page one, kept to compare with page two.
                Dim iLast As Integer = Scores(oPage)(7)

                ' Image buttons post their click point as .x and .y fields; 5,5 is just a point on
                ' the button.
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnNext.x", "5"}, {"btnNext.y", "5"}})
                Assert.Equal("9 of " & sTotal, oPage.Text("cellStatus"))
                ' Results run in falling score order across pages, so page two cannot start higher
                ' than page one ended.
                Assert.True(Scores(oPage)(0) <= iLast)
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"btnFirst.x", "5"}, {"btnFirst.y", "5"}})
                Assert.Equal("1 of " & sTotal, oPage.Text("cellStatus"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CombinedResultsListTheResultsOfBothProbes()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Search(oClient, CaseTwoProbes)
                Dim oPage As SitePage = oClient.Get("CombinedResults.aspx?SS_ID=" & CaseTwoProbes)
                ' The type list opens on value 1, and "1 of 2" means two results are over the
                ' threshold.
                Assert.Contains("selected=""selected"" value=""1""", oPage.Html)
                Assert.Equal("1 of 2", oPage.Text("cellStatus"))
                ' The two expected records may fill the first two slots in either order, so both
                ' are checked against the pair.
                Dim oRecords As New List(Of String) From {Link(oPage, "cellDataImage1"), Link(oPage, "cellDataImage2")}
                Assert.Contains(oRecords, Function(s) s.Contains("R_ID=" & RecordJohn & "&"))
                Assert.Contains(oRecords, Function(s) s.Contains("R_ID=" & RecordCarlos & "&"))
                Assert.All(Scores(oPage), Sub(s) Assert.True(s >= Threshold, "score " & s))

                ' no record is found by both probes
                oPage = oClient.PostBack(New Dictionary(Of String, String) From {{"lstTypes", "2"}}, EventTarget:="lstTypes")
                ' Selecting type 2 posts the list as its own event target. With no record found by
                ' both probes, the status is empty.
                Assert.Equal("", oPage.Text("cellStatus"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MarkedResultIsListedForReviewUntilUnmarked()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Search(oClient, CaseMark)
                ' This takes the first result's Mark link, and following it with Get marks that
                ' result.
                Dim sMark As String = Link(Results(oClient, CaseMark, ProbeMark), "cellMark1")
                Assert.Contains("Type=Mark", sMark)
                oClient.Get(sMark)

                ' the combined results now show "Marked For Review"
                Dim oPage As SitePage = oClient.Get("CombinedResults.aspx?SS_ID=" & CaseMark)
                ' After a mark, the combined results open on type 5, holding only the marked
                ' result.
                Assert.Contains("selected=""selected"" value=""5""", oPage.Html)
                Assert.Equal("1 of 1", oPage.Text("cellStatus"))
                Assert.Contains("R_ID=" & RecordRobert & "&", Link(oPage, "cellDataImage1"))
                Assert.Equal("Remove from Review", oPage.Text("cellMark1"))

                ' Following the cell's link now unmarks the result, so the reloaded page has no
                ' result to show.
                oClient.Get(Link(oPage, "cellMark1"))
                oPage = oClient.Get("CombinedResults.aspx?SS_ID=" & CaseMark)
                Assert.Equal("", oPage.Text("cellStatus"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RemovedResultStaysGoneWhenTheCaseIsOpenedAgain()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Search(oClient, CaseRemove)
                Dim oPage As SitePage = Results(oClient, CaseRemove, ProbeRemove)
                ' The "1 of N" status is kept so the count after the removal can be compared with
                ' it.
                Dim sCount As String = oPage.Text("cellStatus")
                ' The first result's Remove link names the face object FaceJohn.
                Assert.Contains("O_ID=" & FaceJohn, Link(oPage, "cellRemove1"))
                oClient.Get(Link(oPage, "cellRemove1"))

                ' Reopening the case reloads it from scratch. The face must stay gone, so the
                ' removal is stored and not only held in the page.
                OpenCase(oClient, CaseRemove)
                oPage = Results(oClient, CaseRemove, ProbeRemove)
                Assert.DoesNotContain(FaceJohn, oPage.Html)
                ' N is the last word of "1 of N", and one removal must leave N-1 results.
                Dim nBefore As Integer = CInt(sCount.Split(" "c).Last())
                Assert.Equal("1 of " & (nBefore - 1), oPage.Text("cellStatus"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CombinedHideCollapsesAndExpandsTheCombinedResults()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Assert.Contains("CombinedResults.aspx?SS_ID=" & CaseTwoProbes, OpenCase(oClient, CaseTwoProbes).Html)
                ' CombinedHide toggles the combined results link on the case page and returns to
                ' Session.aspx. A first call hides the link and a second shows it again, so the
                ' calls must come in pairs.
                Dim oPage As SitePage = oClient.Get("CombinedHide.aspx?SS_ID=" & CaseTwoProbes)
                Assert.Equal("/Session.aspx", oPage.Url.AbsolutePath)
                Assert.DoesNotContain("CombinedResults.aspx?SS_ID=", oPage.Html)
                oPage = oClient.Get("CombinedHide.aspx?SS_ID=" & CaseTwoProbes)
                Assert.Contains("CombinedResults.aspx?SS_ID=" & CaseTwoProbes, oPage.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WatchListKeepsTheProbeWithItsReason()
        ' A random suffix makes the reason unique, so the value read back cannot be left over from
        ' an earlier run.
        Dim sReason As String = "Seen near the bank " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                ' the case page offers the probe to the watch list
                Dim sUrl As String = WebUtility.HtmlDecode(Regex.Match(OpenCase(oClient, CaseRobert).Html, "href=""(WatchList.aspx[^""]*)"">Add to WatchList<").Groups(1).Value)
                ' The Add to WatchList link, HTML-decoded, must name this case and its probe.
                Assert.Equal("WatchList.aspx?SS_ID=" & CaseRobert & "&FP_ID=" & ProbeRobert, sUrl)
                Dim oPage As SitePage = oClient.Get(sUrl)
                ' The form comes filled with the logged-on user's details.
                Assert.Equal("Administrator", oPage.FormFields()("txtLastName"))

                oPage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txtPhone", "555-0100"}, {"txtEmail", "admin@example.org"}, {"txtAgency", "CITY PD"},
                    {"txtAdditionalEmail", "desk@example.org"}, {"txtReason", sReason}, {"btnSave", "Save"}})
                ' A full set of fields saves and returns this message.
                Assert.Equal("Probe was saved to the WatchList database.", oPage.Text("lblError"))

                ' Reloading the same address must show the saved values again.
                oPage = oClient.Get(sUrl)
                ' The reason's text area value may start with a line break, which is trimmed
                ' before comparing.
                Assert.Equal(sReason, oPage.FormFields()("txtReason").TrimStart(ControlChars.Cr, ControlChars.Lf))
                Assert.Equal("desk@example.org", oPage.FormFields()("txtAdditionalEmail"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WatchListRefusesAnAdditionalAddressWithoutAt()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                oClient.Get("WatchList.aspx?SS_ID=" & CaseRobert & "&FP_ID=" & ProbeRobert)
                ' Additional addresses are separated by semicolons. The second part has no @, so
                ' the whole save is refused.
                Dim oPage As SitePage = oClient.PostBack(New Dictionary(Of String, String) From {
                    {"txtPhone", "555-0100"}, {"txtEmail", "admin@example.org"}, {"txtAgency", "CITY PD"},
                    {"txtAdditionalEmail", "desk@example.org;nobody"}, {"txtReason", "x"}, {"btnSave", "Save"}})
                Assert.Equal("Invalid additional email addresses.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ResultsOfACaseThatIsNotOpenShowNothing()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient)
                Search(oClient, CaseRobert)
                ' Opening CaseNoFace after the search means CaseRobert is no longer the open case.
                OpenCase(oClient, CaseNoFace)
                Dim oPage As SitePage = Results(oClient, CaseRobert, ProbeRobert)
                ' Results asked for a case that is not open show "Empty Data Filter" with no score
                ' and no Mark link, so Link returns Nothing.
                Assert.Equal("Empty Data Filter", oPage.Text("cellDescription"))
                Assert.Equal("", oPage.Text("cellScore1"))
                Assert.Null(Link(oPage, "cellMark1"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

End Class
