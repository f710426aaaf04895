Imports System.IO
Imports PMSearchDB
Imports PMReportBlobsDB

''' <summary>
''' Application events: creates the shared license object and removes each session's connections,
''' search record, report images and temporary files.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Each HttpApplication instance gets its own object, but Session_End always uses the one
    ''' stored in application state by Application_Start.
    ''' </summary>
    Dim g_oLicense As clsLicense = New clsLicense()

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Dim DSN, DBUserName, DBPassword As String

        ' Held while the path and license are published so no request sees them half set.
        Application.Lock()

        Dim DirInfo As DirectoryInfo = Directory.GetParent(Server.MapPath("web.config"))
        Application("path") = DirInfo.FullName

        'database connection
        DSN = "Mugshot"
        DBUserName = "PELLETO"
        DBPassword = "<DB_PASSWORD>"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings("DSN")
        If Len(sDSN) > 0 Then
            DSN = sDSN
        End If

        With g_oLicense
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
        End With

        Application.Add("License", g_oLicense)

        Application.UnLock()


    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
        ' Under Mono, an error handler that rethrows while Response.Redirect ends the request
        ' would replace the redirect with an error page; the redirect stands, as under IIS.
        If Response.IsRequestBeingRedirected Then Server.ClearError()
    End Sub

    Sub Application_EndRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Under Mono, the callers' error handlers also run after an error handler has handed its
        ' text (Context.Items "Error") to ErrorDisplay.aspx by Server.Transfer, and their failure
        ' would replace that page with an error page; the transferred page stands, as under IIS.
        If Context.Items("Error") IsNot Nothing Then Server.ClearError()
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

        Dim lRetVal As Integer
        Dim strFiles() As String
        Dim strFile As String
        Dim n As Integer
        Dim sReportFileName As String
        Dim sSearchXMLFileName As String
        Dim sShortFileName As String

        ' The license object is shared by every session, so the lock serializes concurrent
        ' releases. Done first: this handler has no error handling, and an exception in a later
        ' step ends the remaining cleanup.
        Application.Lock()
        With CType(Application("License"), clsLicense)
            lRetVal = .RemoveConnectionAll(Session.SessionID)
        End With
        Application.UnLock()

        'delete the record keeping track of the search
        If Session("SearchID") IsNot Nothing Then
            If IsNumeric(Session("SearchID")) = True Then
                Dim oSearch As clsPMSearchDB = New clsPMSearchDB()
                With oSearch
                    .DSN = Session("DSN")
                    .DBUserName = Session("DBUserName")
                    .DBPassword = Session("DBPassword")
                    .Site = Session("Site")
                    .UserName = Session("UserName")
                End With
                lRetVal = oSearch.Delete(CInt(Session("SearchID")))
            End If
        End If

        'delete temporary images that are created for preview printing
        If Session("Print_ReportID") > 0 Then
            Dim oReportBlobs As PMReportBlobsDB.clsPMReportBlobsDB
            oReportBlobs = New PMReportBlobsDB.clsPMReportBlobsDB
            With oReportBlobs
                .DSN = Session("DSN")
                .DBUserName = Session("DBUserName")
                .DBPassword = Session("DBPassword")
                .Site = Session("Site")
                .UserName = Session("UserName")
            End With
            Dim sReportID As String
            If IsNothing(Session("Print_ReportID")) = False Then
                sReportID = Session("Print_ReportID")
            End If
            lRetVal = oReportBlobs.BlobsEmpty(sReportID)
            'do not stop if deletion fails; just continue.
        End If

        'make sure the XML files used to narrow down searches
        'are deleted when the session ends
        sSearchXMLFileName = Session("ServerPath") & "\xml\" & Session.SessionID & ".xml"
        If File.Exists(sSearchXMLFileName) = True Then
            File.Delete(sSearchXMLFileName)
        End If

        'delete images if they were added by a user and stored in \images directory
        strFiles = Directory.GetFiles(Session("ServerPath") & "\images\")
        For Each strFile In strFiles
            'delete images if they are more than 1 hour old
            If DateDiff(DateInterval.Hour, File.GetLastAccessTime(strFile), Now) > 1 Then
                File.Delete(strFile)
            End If
        Next

        ' Report files are removed both by the stored path and by the name SessionID &
        ' "report.mht" in the site folder.
        strFiles = Directory.GetFiles(Session("ServerPath"))
        sReportFileName = Session("MHTReport")
        If File.Exists(sReportFileName) Then
            File.Delete(sReportFileName)
        End If
        For Each strFile In strFiles
            n = InStrRev(strFile, "\") 'get directory
            If n > 0 Then
                sShortFileName = Mid(strFile, n + 1)
                If sShortFileName = Session.SessionID & "report.mht" Then
                    File.Delete(strFile)
                End If
            End If
        Next



    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends

        Dim path As String
        Dim strFiles() As String
        Dim strFile As String

        path = Application("path")

        ' Unlike Session_End, this removes every file in both folders regardless of session or
        ' age.
        strFiles = Directory.GetFiles(path & "\xml\")
        For Each strFile In strFiles
            File.Delete(strFile)
        Next

        strFiles = Directory.GetFiles(path & "\images\")
        For Each strFile In strFiles
            File.Delete(strFile)
        Next


    End Sub

End Class
