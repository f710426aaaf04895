Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The jobs through the running site: the case list, one case's workspace, sharing,
''' passwords and the probe pages. The seed (db/parts/cases.seed.sql) holds two cases of ADMIN
''' with two probes each, and the user CASEWORKER.
''' </summary>
Public Class CasesTests

    ''' <summary>
    ''' The seeded case that most tests open; the tests that change it leave it usable for the
    ''' others, since they address its probes by id and not by position.
    ''' </summary>
    Private Const SeededCase As String = "00000000-0000-0000-0040-000000000001"
    Private Const SeededProbe1 As String = "00000000-0000-0000-0042-000000000001"
    Private Const SeededProbe2 As String = "00000000-0000-0000-0042-000000000002"
    ''' <summary>
    ''' Used only by DeletedProbeLeavesTheCase, which removes one probe on each run; with the two
    ''' seeded probes, the assertion at the top of that test fails from the third run on a database
    ''' until it is seeded again.
    ''' </summary>
    Private Const DeletionCase As String = "00000000-0000-0000-0040-000000000002"

    ''' <summary>
    ''' The first 10 hex digits of a GUID in "N" format (32 digits, no hyphens), e.g. "Case
    ''' 3f9a0c71be". The description is unique among all cases in the shared database, so a search
    ''' by it can expect exactly one hit ("1 of 1").
    ''' </summary>
    Private Shared Function NewDescription() As String
        Return "Case " & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>Logs on and lands on the case list.</summary>
    Private Shared Sub LogOn(ByVal Client As SiteClient, ByVal UserName As String, ByVal Password As String)
        ' A successful logon answers with a redirect. When Location is missing, the logon page
        ' came back instead, so its error label is put in the failure message.
        Client.LogOn(UserName, Password)
        Assert.True(Client.Page.Location IsNot Nothing, "no logon; the page says: " & Client.Page.Text("lblError"))
        ' The redirect is followed by hand through its path and query, and the page reached must
        ' be the case list. The other helpers expect to start there.
        Client.Get(Client.Page.Location.PathAndQuery)
        Assert.EndsWith("/Sessions.aspx", Client.Page.Url.AbsolutePath)
    End Sub

    ''' <summary>New on the case list, then the description saved in the case; returns the case's SS_ID.</summary>
    Private Shared Function NewCase(ByVal Client As SiteClient, ByVal Description As String) As String
        ' Needs the client to be on the case list: New is a postback of that page and leads to
        ' Session.aspx. The second postback fills and saves the new case's form there.
        Client.PostBack(Fields("btnNew", "New"))
        Assert.EndsWith("/Session.aspx", Client.Page.Url.AbsolutePath)
        Client.PostBack(Fields("txtDescription", Description, "btnSave", "Save"))
        Assert.Equal("Session was saved.", Client.Page.Text("lblMessage"))
        ' The id is read from the saved form. It may carry braces, which is why the tests trim
        ' them before building links from it.
        Return Client.Page.FormFields()("txtSS_ID")
    End Function

    Private Shared Sub OpenCase(ByVal Client As SiteClient, ByVal SS_ID As String)
        ' SessionDisplay.aspx takes the id and ends on Session.aspx. An id that is not known ends
        ' on Sessions.aspx instead (see UnknownCaseGoesBackToTheList).
        Client.Get("SessionDisplay.aspx?SS_ID=" & SS_ID)
        Assert.EndsWith("/Session.aspx", Client.Page.Url.AbsolutePath)
    End Sub

    ''' <summary>The case list's search by description (the other criteria as given).</summary>
    Private Shared Function Find(ByVal Client As SiteClient, ByVal Description As String, ParamArray More() As String) As SitePage
        ' The list page is loaded first so that the postback goes to its form.
        Client.Get("Sessions.aspx")
        ' More holds alternating names and values, as at the other calls of Fields. The
        ' description and the Find button are set after it, so they override any of the same name
        ' in More.
        Dim oFields As Dictionary(Of String, String) = Fields(More)
        oFields("txtDescription") = Description
        oFields("btnFind") = "Find"
        Return Client.PostBack(oFields)
    End Function

    ''' <summary>The tiles of the case list.</summary>
    Private Shared Function Tiles(ByVal Page As SitePage) As String
        ' Singleline lets "." cross line ends, and the greedy group runs from the state div to the
        ' last "</form>". With no match the group's value is "", so Contains fails and
        ' DoesNotContain passes.
        Return Regex.Match(Page.Html, "id=""divState""(.*)</form>", RegexOptions.Singleline).Groups(1).Value
    End Function

    ''' <summary>The probes the case shows, in their order (each has a comment link).</summary>
    Private Shared Function Probes(ByVal Page As SitePage) As List(Of String)
        ' Only upper-case hex ids are matched. Each comment link adds one entry in page order, so
        ' a probe whose link is missing (e.g. a hidden one) is absent from the list.
        Return Regex.Matches(Page.Html, "Comment\.aspx\?FP_ID=([0-9A-F-]+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    <Fact>
    Public Sub CreatedCaseIsFoundByDescription()
        Dim sDescription As String = NewDescription()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                NewCase(oClient, sDescription)
                Dim oPage As SitePage = Find(oClient, sDescription)
                ' "1 of 1" holds only because the description from NewDescription is unique.
                Assert.Equal("Sessions (1 of 1)", oPage.Text("lblStatus"))
                Assert.Contains(sDescription, Tiles(oPage))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DateRangeExcludesTheCase()
        Dim sDescription As String = NewDescription()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                NewCase(oClient, sDescription)
                ' The case was created today, so a range wholly in 2001 must find nothing even
                ' though the description matches.
                Dim oPage As SitePage = Find(oClient, sDescription, "txtDTStart", "2001-01-01", "txtDTEnd", "2001-12-31")
                Assert.Equal("Sessions: None Found", oPage.Text("lblStatus"))
                Assert.DoesNotContain(sDescription, Tiles(oPage))
                ' today's date range finds it
                Dim sToday As String = Date.Today.ToString("yyyy-MM-dd")
                oPage = Find(oClient, sDescription, "txtDTStart", sToday, "txtDTEnd", sToday)
                Assert.Contains(sDescription, Tiles(oPage))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub HiddenCaseIsListedOnlyWithShowHidden()
        Dim sDescription As String = NewDescription()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                Dim sSS_ID As String = NewCase(oClient, sDescription)
                ' The hide link of the new case's tile. It is checked against the expected URL
                ' built from the saved id with its braces trimmed.
                Dim sDelete As String = Regex.Match(Tiles(Find(oClient, sDescription)), "href=""(SessionDelete\.aspx[^""]*)""").Groups(1).Value
                Assert.Equal("SessionDelete.aspx?SS_ID=" & sSS_ID.Trim("{"c, "}"c) & "&Action=Hide", sDelete)

                ' Hiding returns to the list, where the case no longer shows for the same search.
                Dim oPage As SitePage = oClient.Get(WebUtility.HtmlDecode(sDelete))
                Assert.EndsWith("/Sessions.aspx", oPage.Url.AbsolutePath)
                Assert.DoesNotContain(sDescription, Tiles(oPage))

                ' "on" is what a checked check box posts. Only Show Hidden and Find are posted, so
                ' the rest of the search is as the page holds it.
                oPage = oClient.PostBack(Fields("chbShowHidden", "on", "btnFind", "Find"))
                Assert.Contains(sDescription, Tiles(oPage))
                ' A hidden case is offered an UnHide link, captioned UnDelete.
                Assert.Contains("Action=UnHide"">UnDelete</a>", Tiles(oPage))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OpenedCaseSavesItsDescription()
        Dim sDescription As String = NewDescription()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                NewCase(oClient, sDescription)
                ' open it from its tile, as a user would
                Dim sEdit As String = Regex.Match(Tiles(Find(oClient, sDescription)), "href=""(SessionDisplay\.aspx[^""]*)"">Edit<").Groups(1).Value
                oClient.Get(WebUtility.HtmlDecode(sEdit))
                Assert.Equal(sDescription, oClient.Page.FormFields()("txtDescription"))

                oClient.PostBack(Fields("txtDescription", sDescription & " renamed", "btnSave", "Save"))
                Assert.Equal("Session was saved.", oClient.Page.Text("lblMessage"))
                ' The same Edit link loads the case again, so the renamed description shown comes
                ' from what was saved, not from the posted form.
                oClient.Get(WebUtility.HtmlDecode(sEdit))
                Assert.Equal(sDescription & " renamed", oClient.Page.FormFields()("txtDescription"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EmptyDescriptionIsNotSaved()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                ' Uses the seeded case because nothing may be stored here; the description before
                ' the attempt is kept for comparison.
                OpenCase(oClient, SeededCase)
                Dim sBefore As String = oClient.Page.FormFields()("txtDescription")
                ' Two spaces count as an empty description.
                oClient.PostBack(Fields("txtDescription", "  ", "btnSave", "Save"))
                Assert.Equal("Please fill in Description", oClient.Page.Text("lblError"))
                ' Reopening shows that the refused save changed nothing.
                OpenCase(oClient, SeededCase)
                Assert.Equal(sBefore, oClient.Page.FormFields()("txtDescription"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SharedCaseIsFoundByViewerReadOnly()
        Dim sDescription As String = NewDescription()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                NewCase(oClient, sDescription)
                ' Share on the case page leads to the sharing page, where the user to share with
                ' is posted.
                oClient.PostBack(Fields("btnSessionShare", "Share"))
                oClient.PostBack(Fields("txtUser", "VIEWER", "btnSave", "Share"))
                Assert.Equal("The user 'VIEWER' can view this session.", oClient.Page.Text("lblMessage"))
                ' The count is 1 because the case is new and has just one share.
                Assert.Equal("Users Sharing this Session: (Count: 1)", oClient.Page.Text("lblStatus"))
            Finally
                oClient.LogOff()
            End Try
        End Using
        ' A second client gives a separate web session, so VIEWER logs on independently of ADMIN.
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "VIEWER", "viewer")
                Dim sTiles As String = Tiles(Find(oClient, sDescription))
                Assert.Contains(sDescription, sTiles)
                ' For a shared case the viewer's tile offers Show, not Edit; an empty match would
                ' mean no such link.
                Dim sShow As String = Regex.Match(sTiles, "href=""(SessionDisplay\.aspx[^""]*)"">Show<").Groups(1).Value
                Assert.NotEmpty(sShow)
                ' shown, not editable
                oClient.Get(WebUtility.HtmlDecode(sShow))
                ' Read-only means the page still renders the Save button, but disabled.
                Assert.Matches("<input[^>]*name=""btnSave""[^>]*disabled", oClient.Page.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SharingWithUnknownUserIsRefused()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                ' The sharing page is reached directly with the seeded case's id.
                oClient.Get("SharedSessions.aspx?SS_ID=" & SeededCase)
                oClient.PostBack(Fields("txtUser", "NOBODY", "btnSave", "Share"))
                Assert.Equal("This username 'NOBODY' is not known.", oClient.Page.Text("lblError"))
                ' A refused share sets only the error label; the success message stays empty.
                Assert.Equal("", oClient.Page.Text("lblMessage"))
                ' "admin" in lower case is refused as the logged-on ADMIN, so the user names are
                ' compared without regard to case.
                oClient.PostBack(Fields("txtUser", "admin", "btnSave", "Share"))
                Assert.Equal("The username should be different from your own.", oClient.Page.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ChangedPasswordLogsOn()
        ' "pw" followed by 8 hex digits, so each run sets a password that differs from the seeded
        ' one.
        Dim sNew As String = "pw" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "CASEWORKER", "caseworker")
                oClient.PostBack(Fields("btnChangePassword", "Change Password"))
                Assert.EndsWith("/PasswordChange.aspx", oClient.Page.Url.AbsolutePath)
                ' A correct old password and two equal new ones return to the case list.
                oClient.PostBack(Fields("txtOldPswd", "caseworker", "txtNewPswd", sNew, "txtConfirmPswd", sNew, "btnOK", "OK"))
                Assert.EndsWith("/Sessions.aspx", oClient.Page.Url.AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
        Using oClient As New SiteClient()
            Try
                ' The old password no longer logs on: the logon page answers 200 with no redirect,
                ' which the LogOn helper would report as a failure.
                Assert.Equal(HttpStatusCode.OK, oClient.LogOn("CASEWORKER", "caseworker").Status)
                LogOn(oClient, "CASEWORKER", sNew)
                ' back to the seeded password
                oClient.Get("PasswordChange.aspx")
                oClient.PostBack(Fields("txtOldPswd", sNew, "txtNewPswd", "caseworker", "txtConfirmPswd", "caseworker", "btnOK", "OK"))
                Assert.EndsWith("/Sessions.aspx", oClient.Page.Url.AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ExpiredPasswordMustBeChanged()
        Using oClient As New SiteClient()
            Try
                ' Needs the seeded password "expired", which this test replaces with "renewed".
                ' The logon redirects to the password page instead of the case list.
                Dim oPage As SitePage = oClient.LogOn("EXPIRED", "expired")
                Assert.Equal("/PasswordChange.aspx", oPage.Location.AbsolutePath)
                oPage = oClient.Get(oPage.Location.PathAndQuery)
                Assert.Equal("Your password has expired.", oPage.Text("lblError"))
                ' An expired password is changed without the old one, so the old-password field is
                ' not on the form.
                Assert.DoesNotContain("txtOldPswd", oPage.FormFields().Keys)
                ' Closing is refused; the user must change the password first.
                oPage = oClient.PostBack(Fields("btnClose", "Close"))
                Assert.Equal("You must change your password. It has expired.", oPage.Text("lblError"))
                ' Only the new password and its confirmation are posted.
                oPage = oClient.PostBack(Fields("txtNewPswd", "renewed", "txtConfirmPswd", "renewed", "btnOK", "OK"))
                Assert.EndsWith("/Sessions.aspx", oPage.Url.AbsolutePath)
            Finally
                oClient.LogOff()
            End Try
        End Using
        Using oClient As New SiteClient()
            Try
                ' The helper asserts that the new password logs on and reaches the list.
                LogOn(oClient, "EXPIRED", "renewed")
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MismatchedNewPasswordsAreRefused()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "CASEWORKER", "caseworker")
                oClient.Get("PasswordChange.aspx")
                ' Mismatching new passwords are refused even with the correct old password.
                oClient.PostBack(Fields("txtOldPswd", "caseworker", "txtNewPswd", "one", "txtConfirmPswd", "two", "btnOK", "OK"))
                Assert.Equal("The new passwords do not match. Please retype them.", oClient.Page.Text("lblError"))
                ' Matching new passwords are still refused when the old one is wrong.
                oClient.PostBack(Fields("txtOldPswd", "wrong", "txtNewPswd", "one", "txtConfirmPswd", "one", "btnOK", "OK"))
                Assert.Equal("The old password is not correct.", oClient.Page.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ProbeCommentIsSavedAndShown()
        ' The angle brackets check that the case page shows the comment HTML-encoded, and the GUID
        ' part makes it unique to this run.
        Dim sComment As String = "Seen at the <north> gate " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                ' Comment.aspx is given only the probe id; the case is opened first, and saving
                ' returns to that case's page.
                OpenCase(oClient, SeededCase)
                oClient.Get("Comment.aspx?FP_ID=" & SeededProbe1)
                oClient.PostBack(Fields("txtComment", sComment, "btnSave", "Save"))
                Assert.EndsWith("/Session.aspx", oClient.Page.Url.AbsolutePath)
                Assert.Contains(WebUtility.HtmlEncode(sComment), oClient.Page.Html)
                ' kept in the case: shown again after it is loaded anew, and offered for editing
                OpenCase(oClient, SeededCase)
                Assert.Contains(WebUtility.HtmlEncode(sComment), oClient.Page.Html)
                oClient.Get("Comment.aspx?FP_ID=" & SeededProbe1)
                ' Trim ignores whitespace around the field's value; the text itself must come back
                ' unencoded.
                Assert.Equal(sComment, oClient.Page.FormFields()("txtComment").Trim())
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SelectedProbeIsMarked()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                OpenCase(oClient, SeededCase)
                ' Selecting a probe takes both the case and the probe id and returns to the case
                ' page.
                Dim oPage As SitePage = oClient.Get("ProbeSelect.aspx?SS_ID=" & SeededCase & "&FP_ID=" & SeededProbe2)
                Assert.EndsWith("/Session.aspx", oPage.Url.AbsolutePath)
                ' the selected probe's image is framed, the other's is not
                Assert.Matches("<img style=""border-style: solid;[^>]*src=""images/\{00000000-0000-0000-0041-000000000002\}", oPage.Html)
                ' Here src must follow "<img" directly, so this img tag carries no style.
                Assert.Matches("<img src=""images/\{00000000-0000-0000-0041-000000000001\}", oPage.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub HiddenProbeShowsOnlyItsExpandLink()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                OpenCase(oClient, SeededCase)
                ' The same URL hides the probe and shows it again; the page's expand link points
                ' back to it.
                Dim sToggle As String = "ProbeHide.aspx?SS_ID=" & SeededCase & "&FP_ID=" & SeededProbe2
                Dim oPage As SitePage = oClient.Get(sToggle)
                Assert.EndsWith("/Session.aspx", oPage.Url.AbsolutePath)
                ' With probe 2 hidden, only probe 1 has a comment link.
                Assert.Equal(New String() {SeededProbe1}, Probes(oPage).ToArray())
                Assert.Contains("title=""expand"" href=""" & sToggle & """>+</a>", oPage.Html)
                ' The second request shows the probe again, leaving the seeded case as it was,
                ' with both probes listed and no expand link.
                oPage = oClient.Get(sToggle)
                Assert.Equal(2, Probes(oPage).Count)
                Assert.DoesNotContain("title=""expand"" href=""" & sToggle, oPage.Html)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ProbeMovedToTopStaysFirst()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                OpenCase(oClient, SeededCase)
                ' The last probe shown is moved, so the test checks a real change of order.
                Dim sLast As String = Probes(oClient.Page).Last()
                Dim oPage As SitePage = oClient.Get("MoveToTop.aspx?FP_ID=" & sLast)
                Assert.EndsWith("/Session.aspx", oPage.Url.AbsolutePath)
                Assert.Equal(sLast, Probes(oPage).First())
                ' the order is kept in the case
                OpenCase(oClient, SeededCase)
                Assert.Equal(sLast, Probes(oClient.Page).First())
                Assert.Equal(2, Probes(oClient.Page).Count)
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DeletedProbeLeavesTheCase()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                OpenCase(oClient, DeletionCase)
                Dim oBefore As List(Of String) = Probes(oClient.Page)
                Assert.True(oBefore.Count > 0, "the seeded case has no probe left")
                ' Deletes the last probe listed. The probes left must be the earlier list without
                ' its last entry, in the same order.
                Dim oPage As SitePage = oClient.Get("ProbeDelete.aspx?SS_ID=" & DeletionCase & "&FP_ID=" & oBefore.Last())
                Assert.EndsWith("/Session.aspx", oPage.Url.AbsolutePath)
                Assert.Equal(oBefore.Take(oBefore.Count - 1).ToArray(), Probes(oPage).ToArray())
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCaseGoesBackToTheList()
        Using oClient As New SiteClient()
            Try
                LogOn(oClient, "ADMIN", "admin")
                ' A fresh GUID matches no case, so the display page sends the user back to the
                ' list.
                Dim oPage As SitePage = oClient.Get("SessionDisplay.aspx?SS_ID=" & Guid.NewGuid().ToString())
                Assert.EndsWith("/Sessions.aspx", oPage.Url.AbsolutePath)
                ' An empty description with the non-numeric identifier "x1" is refused before any
                ' search.
                oPage = Find(oClient, "", "txtId", "x1")
                Assert.Equal("Please fill in a number for the identifier.", oPage.Text("lblError"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

End Class
