Imports System.IO
Imports System.Net
Imports System.Xml.Linq

' The licence is shared by every session of the site: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The jobs through the running site: start, registration check, logon and the licence.</summary>
Public Class LogonTests

    ''' <summary>
    ''' The Location check runs first, so a logon that did not redirect fails with the page's
    ''' lblError text instead of a null reference on Location.AbsolutePath two lines down.
    ''' </summary>
    Private Shared Sub AssertSentToSessions(ByVal Page As SitePage)
        Assert.True(Page.Location IsNot Nothing, "no redirect; the page says: " & Page.Text("lblError"))
        Assert.Equal(HttpStatusCode.Found, Page.Status)
        Assert.Equal("/Sessions.aspx", Page.Location.AbsolutePath)
    End Sub

    ''' <summary>LicenseFR in src/Web.config.</summary>
    Private Shared Function LicenceLimit() As Integer
        ' The path is built from Root(), so the test reads the same Web.config the site uses; the
        ' test fails if the file or the setting is missing.
        Dim oConfig As XDocument = XDocument.Load(Path.Combine(Root(), "src", "Web.config"))
        ' CStr of a missing key attribute gives Nothing, so "add" elements without a key are
        ' skipped; First throws if no LicenseFR entry exists, and CInt throws if its value is not
        ' a number.
        Return CInt(oConfig.Descendants("add").First(Function(x) CStr(x.Attribute("key")) = "LicenseFR").Attribute("value").Value)
    End Function

    <Fact>
    Public Sub StartPageRedirectsToLogon()
        Using oClient As New SiteClient()
            ' Follow:=False keeps the redirect itself, so its status and target can be checked
            ' before the logon page is loaded.
            Dim oPage As SitePage = oClient.Get("", Follow:=False)
            Assert.Equal(HttpStatusCode.Found, oPage.Status)
            Assert.Equal("/Logon.aspx", oPage.Location.AbsolutePath)

            oPage = oClient.Get("Logon.aspx")
            Assert.Equal(HttpStatusCode.OK, oPage.Status)
            Assert.Contains("txtUserName", oPage.FormFields().Keys)
        End Using
    End Sub

    <Fact>
    Public Sub AdminLogsOnAndIsSentToSessions()
        Using oClient As New SiteClient()
            ' LogOff sits in Finally so this session's licence is given back even when the
            ' assertion fails, since the later licence test counts on a free pool.
            Try
                AssertSentToSessions(oClient.LogOn("ADMIN", "admin"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsTheMessage()
        Using oClient As New SiteClient()
            ' A refused logon stays on the logon page with status 200 and no redirect, which is
            ' why the status is OK and not Found.
            Dim oPage As SitePage = oClient.LogOn("ADMIN", "wrong")
            Assert.Equal(HttpStatusCode.OK, oPage.Status)
            Assert.Contains("Unable to logon. Please verify Username and Password.", oPage.Text("lblError"))
        End Using
    End Sub

    <Fact>
    Public Sub UnregisteredMachineIsRefused()
        ' The Guid's first 8 hex digits give each run a host name the site has not recorded yet; a
        ' reused name would answer "pending approval" on the first post.
        Dim sHost As String = "unknown-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using oClient As New SiteClient()
            ' the registration page needs only a started session
            oClient.Get("")
            Dim oPage As SitePage = oClient.Get("RegistrationCheck.aspx")
            Assert.Contains("Please click the Check Registration button", oPage.Text("lblError"))

            Dim oFields As New Dictionary(Of String, String) From {
                {"lblHostName", sHost}, {"lblLocalUserName", "tester"}, {"btnRegistrationCheck", "Check Registration"}}
            ' The second PostBack sends the same fields unchanged, so the only difference between
            ' the two answers is what the first post recorded.
            oPage = oClient.PostBack(oFields, Follow:=False)
            Assert.Equal(HttpStatusCode.OK, oPage.Status)
            Assert.Contains("This machine ('" & sHost & "') is not known.", oPage.Text("lblError"))

            ' the machine is now recorded, and waits for approval
            oPage = oClient.PostBack(oFields, Follow:=False)
            Assert.Equal(HttpStatusCode.OK, oPage.Status)
            Assert.Contains("('" & sHost & "') is pending approval.", oPage.Text("lblError"))
        End Using
    End Sub

    <Fact>
    Public Sub ErrorDisplayShowsTheErrorItIsHanded()
        Using oClient As New SiteClient()
            ' The markup is escaped into the query string so the Error value arrives with its tags
            ' intact.
            Dim oPage As SitePage = oClient.Get("ErrorDisplay.aspx?Error=" & Uri.EscapeDataString("No <b>records</b> found."))
            Assert.Equal(HttpStatusCode.OK, oPage.Status)
            ' shown as text, not as markup
            Assert.Equal("No <b>records</b> found.", oPage.Text("lblError"))
        End Using
    End Sub

    <Fact>
    Public Sub ErrorOnReviewShowsItsTextOnTheErrorPage()
        Using oClient As New SiteClient()
            oClient.LogOn("ADMIN", "admin")
            oClient.Get("Lineup.aspx?Mode=0")
            ' the review panel offers Goto once a search has found images
            Assert.Contains("name=""txtGotoPage""", LineupTests.Find(oClient, "<Record></Record>").Html)
            ' a page number past any whole number fails in the review panel's Goto
            Dim oPage As SitePage = oClient.PostBack(Fields("txtGotoPage", "99999999999999999999", "btnGoto", "Goto"))
            Assert.Equal(HttpStatusCode.OK, oPage.Status)
            Assert.Contains("An error occurred", oPage.Html)
            ' The label carries "Error on Page: " followed by the exception's type name.
            Assert.StartsWith("Error on Page: System.OverflowException", oPage.Text("lblError"))
        End Using
    End Sub

    <Fact>
    Public Sub LogonPastTheLicenceLimitIsRefused()
        Dim nLimit As Integer = LicenceLimit()
        Assert.True(nLimit > 0, "LicenseFR must be a positive limit")
        ' Every client is added to the list before it logs on, so the Finally loop logs off even
        ' one whose logon assertion failed.
        Dim oClients As New List(Of SiteClient)
        Try
            ' Exactly nLimit sessions are opened; for a limit of 2, two logons succeed and the
            ' third client below is refused.
            For i As Integer = 1 To nLimit
                Dim oClient As New SiteClient()
                oClients.Add(oClient)
                AssertSentToSessions(oClient.LogOn("ADMIN", "admin"))
            Next

            Using oClient As New SiteClient()
                Dim oPage As SitePage = oClient.LogOn("ADMIN", "admin")
                Assert.Equal(HttpStatusCode.OK, oPage.Status)
                Assert.Contains("FR license has been exceeded. Please try again later.", oPage.Text("lblError"))
                ' LogOff is still called on the refused client, as on every client in these tests.
                oClient.LogOff()
            End Using
        Finally
            For Each oClient As SiteClient In oClients
                oClient.LogOff()
                oClient.Dispose()
            Next
        End Try

        ' logging off gave the licences back
        Using oClient As New SiteClient()
            Try
                AssertSentToSessions(oClient.LogOn("ADMIN", "admin"))
            Finally
                oClient.LogOff()
            End Try
        End Using
    End Sub

End Class
