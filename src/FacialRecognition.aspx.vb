' Entry page that, on the first request of a session, checks that Web.config is present, copies
' the application's settings into Session state (with defaults where a setting is empty or not
' numeric), and then sends the browser to the registration check or to the logon page. Page_Load
' drives the sequence. ReadConfiguration fills Session and reports failure through its return
' value and the m_LastError field, which Page_Load then shows through SetErrorMessage from the
' base page. Other code reads the Session values written here; Session_End in Global_asax, for
' example, uses ServerPath and the database keys to remove the session's files and search record.
' Postbacks skip both the configuration read and the redirect.
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class FacialRecognition
    Inherits clsBasePage

    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents theBody As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmStartUp As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Holds the message built by ReadConfiguration's error handler, so that Page_Load can display
    ''' it after a non-zero return; it stays unset until an error occurs.
    ''' </summary>
    Dim m_LastError As String

    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Runs on every request, but the configuration read and the redirect happen only on the first,
    ''' non-postback load. Any runtime error goes to ErrorHandler, which shows Err.Description
    ''' through SetErrorMessage.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo ErrorHandler

        Session("Started") = "Started"
        Dim objFileInfo As System.IO.FileInfo

        ' The Web.config check comes first because without the file ReadConfiguration would find
        ' every setting empty and fall back to its defaults; here the page stops with a message
        ' instead.
        objFileInfo = New System.IO.FileInfo(Server.MapPath("Web.config"))
        If objFileInfo.Exists() = False Then
            SetErrorMessage("CONFIGURATION ERROR:  Please create a web.config.", True)
            Exit Sub
        End If

        If Not Page.IsPostBack Then
            Dim lStatus As Integer
            ' ReadConfiguration must run before the CheckRegistration test below, because that
            ' setting only reaches Session through it.
            lStatus = ReadConfiguration()
            If lStatus <> 0 Then
                SetErrorMessage(m_LastError, True)
                Exit Sub
            End If
            ' Only a value equal to ON leads to RegistrationCheck.aspx; a missing, empty or other
            ' value goes to Logon.aspx.
            If Session("CheckRegistration") = "ON" Then
                Response.Redirect("RegistrationCheck.aspx")
            Else
                Response.Redirect("Logon.aspx")
            End If
        End If

        Exit Sub
ErrorHandler:
        SetErrorMessage("Error in FacialRecognition.aspx Page_Load. " & Err.Description, True)
    End Sub

    ''' <summary>
    ''' Copies the settings into Session, mostly under the same key names, and returns 0. On any
    ''' error it records the message in m_LastError and returns 1, and keys already written before
    ''' the failure stay in Session.
    ''' </summary>
    Private Function ReadConfiguration() As Integer
        On Error GoTo ErrorHandler
        Dim sValue As String
        Dim lRetVal As Integer = 1

        ' Physical folder of the request's directory. Session_End builds the xml and images folder
        ' paths from it, and matches the session's report.mht file against files in it, so the key
        ' must be set for that cleanup to find anything.
        Session("ServerPath") = Server.MapPath("")

        Session("LogonBackground") = System.Configuration.ConfigurationManager.AppSettings("LogonBackground")
        ' Len of an unset setting is 0, so a missing key and an empty value both take the default
        ' background.
        If Len(Session("LogonBackground")) <= 0 Then
            Session("LogonBackground") = "url(./graphics/logon.jpg)"
        End If

        'photo
        Session("Logo") = System.Configuration.ConfigurationManager.AppSettings("Logo")
        If Len(Session("Logo")) <= 0 Then
            Session("Logo") = "graphics/dwplogo.png"
        End If


        'Lineup threshold: Remove images in lineup that have lower score than the threshold.
        Session("Threshold") = System.Configuration.ConfigurationManager.AppSettings("Threshold")
        If Len(Session("Threshold")) <= 0 Then
            ' The default is kept as a string, like every value read from AppSettings.
            Session("Threshold") = "750"
        End If

        'database connection
        Session("DSN") = "Mugshot"
        ' The user name and password are fixed here; only the DSN can be changed, by the DSN
        ' setting below. Session_End reads these three keys to delete the session's search record
        ' and report blobs.
        Session("DBUserName") = "PELLETO"
        Session("DBPassword") = "<DB_PASSWORD>"
        Dim sDSN As String
        sDSN = System.Configuration.ConfigurationManager.AppSettings("DSN")
        ' An empty or missing DSN setting keeps the default name.
        If Len(sDSN) > 0 Then
            Session("DSN") = sDSN
        End If


        Session("DisclaimerURL") = System.Configuration.ConfigurationManager.AppSettings("DisclaimerURL")
        Session("DisclaimerURLHgt") = System.Configuration.ConfigurationManager.AppSettings("DisclaimerURLHgt")
        Session("IPLogging") = System.Configuration.ConfigurationManager.AppSettings("IPLogging")
        Session("LogCertificate") = System.Configuration.ConfigurationManager.AppSettings("LogCertificate")
        Session("ReadCookie") = System.Configuration.ConfigurationManager.AppSettings("ReadCookie")
        Session("LogonURL") = System.Configuration.ConfigurationManager.AppSettings("LogonURL")
        Session("LogoffURL") = System.Configuration.ConfigurationManager.AppSettings("LogoffURL")
        Session("CloseDisable") = System.Configuration.ConfigurationManager.AppSettings("CloseDisable")
        'watch list: Set to "ON" to enable watchlist check in DPS; Otherwise (not set or set to a value other than "ON"), the feature is disabled.
        Session("WatchListEnable") = System.Configuration.ConfigurationManager.AppSettings("WatchListEnable")
        'auto pose correction: If set, enable auto pose correction functions; otherwise (not set), the feature is disabled. If set, the two parameters must be set to valid Server and Client ids.
        Session("AutoPoseCorrectionEnable") = System.Configuration.ConfigurationManager.AppSettings("AutoPoseCorrectionEnable")
        Session("AutoPoseCorrectionServerId") = System.Configuration.ConfigurationManager.AppSettings("AutoPoseCorrectionServerId")
        ' Stored under a key without the Id suffix, so readers must use AutoPoseCorrectionClient,
        ' not the setting's name.
        Session("AutoPoseCorrectionClient") = System.Configuration.ConfigurationManager.AppSettings("AutoPoseCorrectionClientId")
        ' Starts False and becomes True only when the setting reads true in any letter case, such
        ' as True or TRUE; values like yes or 1 leave it False.
        Session("HTTP_AUTHORIZATIONLogon") = False
        sValue = System.Configuration.ConfigurationManager.AppSettings("HTTP_AUTHORIZATION")
        If UCase(sValue) = "TRUE" Then
            Session("HTTP_AUTHORIZATIONLogon") = True
        End If

        ' Same case-insensitive true test as for HTTP_AUTHORIZATION.
        Session("DisplayProbeByEachResult") = False
        sValue = System.Configuration.ConfigurationManager.AppSettings("DisplayProbeByEachResult")
        If UCase(sValue) = "TRUE" Then
            Session("DisplayProbeByEachResult") = True
        End If

        ' Page_Load compares this value with ON right after this function returns.
        Session("CheckRegistration") = System.Configuration.ConfigurationManager.AppSettings("CheckRegistration")
        Session("CheckPoseRegistration") = System.Configuration.ConfigurationManager.AppSettings("CheckPoseRegistration")
        Session("ChartCompare") = System.Configuration.ConfigurationManager.AppSettings("ChartCompare")
        Session("Compare") = System.Configuration.ConfigurationManager.AppSettings("Compare")
        Session("BMPEnable") = System.Configuration.ConfigurationManager.AppSettings("BMPEnable")
        Session("BMPMaxSize") = System.Configuration.ConfigurationManager.AppSettings("BMPMaxSize")
        Session("AddProbeFromResults") = System.Configuration.ConfigurationManager.AppSettings("AddProbeFromResults")
        Session("CheckViewAllProc") = System.Configuration.ConfigurationManager.AppSettings("CheckViewAllProc")
        ' Always starts False whatever the configuration says; only CheckViewAllProc comes from
        ' settings.
        Session("CheckViewAll") = False
        Session("AddProbeFromSearch") = System.Configuration.ConfigurationManager.AppSettings("AddProbeFromSearch")
        Session("AddProbesFromFolder") = System.Configuration.ConfigurationManager.AppSettings("AddProbesFromFolder")
        Session("DataProc") = System.Configuration.ConfigurationManager.AppSettings("DataProc")

        'lineup
        Session("Lineup") = System.Configuration.ConfigurationManager.AppSettings("Lineup")
        Session("LineupWithSimilarD_IDs") = System.Configuration.ConfigurationManager.AppSettings("LineupWithSimilarD_IDs")
        Session("LineupWithNoSimilarD_IDs") = System.Configuration.ConfigurationManager.AppSettings("LineupWithNoSimilarD_IDs")
        Session("UseImgManipulateCtl") = System.Configuration.ConfigurationManager.AppSettings("UseImgManipulateCtl")

        'max description shown in descritption header for filter
        sValue = System.Configuration.ConfigurationManager.AppSettings("MaxDataFilterDesc")
        ' IsNumeric accepts decimals and CInt rounds them, so 300 gives 300 and 12.7 gives 13,
        ' while a missing or non-numeric value gives 256. A number beyond the Integer range passes
        ' IsNumeric but makes CInt fail, which sends control to ErrorHandler and skips the rest of
        ' the read.
        If IsNumeric(sValue) = True Then
            Session("MaxDataFilterDesc") = CInt(sValue)
        Else
            Session("MaxDataFilterDesc") = 256
        End If

        Session("SearchLog") = System.Configuration.ConfigurationManager.AppSettings("SearchLog")

        'number of images per row
        Session("NumImagesPerRow1080") = 13
        ' The defaults are written first, so the numeric checks below replace only those whose
        ' setting parses; a non-numeric or missing setting keeps its default.
        Session("NumImagesPerRow1024") = 10
        Session("NumImagesPerRow900") = 8
        Session("NumImagesPerRow") = 6

        '# of images per row for combined layout.  Boxes are reduce to fit larger arrays
        Session("CombinedNumImagesPerRow1080") = 16
        ' The combined-layout counts follow the same default-then-override pattern, with larger
        ' defaults than the matching counts above.
        Session("CombinedNumImagesPerRow1024") = 13
        Session("CombinedNumImagesPerRow900") = 10
        Session("CombinedNumImagesPerRow") = 8

        'Shrink the size of the images so they can fit on one row on the screen
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow1080")) Then
            Session("NumImagesPerRow1080") = CInt(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow1080"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow1024")) Then
            Session("NumImagesPerRow1024") = CInt(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow1024"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow900")) Then
            Session("NumImagesPerRow900") = CInt(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow900"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow")) Then
            Session("NumImagesPerRow") = CInt(System.Configuration.ConfigurationManager.AppSettings("NumImagesPerRow"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow1080")) Then
            Session("CombinedNumImagesPerRow1080") = CInt(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow1080"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow1024")) Then
            Session("CombinedNumImagesPerRow1024") = CInt(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow1024"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow900")) Then
            Session("CombinedNumImagesPerRow900") = CInt(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow900"))
        End If
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow")) Then
            Session("CombinedNumImagesPerRow") = CInt(System.Configuration.ConfigurationManager.AppSettings("CombinedNumImagesPerRow"))
        End If

        Session("DisplayOnlyFilters") = False 'Don't default data filters until user clicks on "Proceed with Search" button.
        Session("SupportEdge") = System.Configuration.ConfigurationManager.AppSettings("SupportEdge")
        Session("SessionDescription") = System.Configuration.ConfigurationManager.AppSettings("SessionDescription")
        Session("SessionSecondaryDescription") = System.Configuration.ConfigurationManager.AppSettings("SessionSecondaryDescription")
        Session("SessionSecondaryList") = System.Configuration.ConfigurationManager.AppSettings("SessionSecondaryList")
        Session("SessionInvestigativeLeadReport") = System.Configuration.ConfigurationManager.AppSettings("SessionInvestigativeLeadReport")
        Session("DatabaseFilter") = System.Configuration.ConfigurationManager.AppSettings("DatabaseFilter")
        Session("SessionRequestAgency") = System.Configuration.ConfigurationManager.AppSettings("SessionRequestAgency")
        Session("SessionRequester") = System.Configuration.ConfigurationManager.AppSettings("SessionRequester")
        Session("SessionDescriptionRequired") = System.Configuration.ConfigurationManager.AppSettings("SessionDescriptionRequired")
        Session("DoNotDisplayScores") = System.Configuration.ConfigurationManager.AppSettings("DoNotDisplayScores")
        ' List of databases built from NoLinkedD_IDs. It is placed in Session before the loop
        ' fills it, and it stays empty when the setting is missing or empty.
        Dim oDBList As clsDBList = New clsDBList()
        Session("NoLinkedDBList") = oDBList
        Dim sD_IDs As String = System.Configuration.ConfigurationManager.AppSettings("NoLinkedD_IDs")
        'D_IDS is a semicolon delimited list of database names
        If Len(sD_IDs) > 0 Then
            Dim nCnt As Integer
            Dim sD_IDsArray() As String
            ' Split keeps empty pieces, so A;B; yields three entries, the last with an empty D_ID,
            ' and A;;B yields an empty entry between the two names.
            sD_IDsArray = Split(sD_IDs, ";")
            For nCnt = LBound(sD_IDsArray) To UBound(sD_IDsArray)
                Dim oDB As clsDB = New clsDB()
                oDB.D_ID = sD_IDsArray(nCnt)
                oDBList.Add(oDB)
            Next
        End If


        ' Reached only when every step has succeeded; lRetVal keeps its value of 1 for the error
        ' path.
        Return 0

ErrorHandler:
        ' Err.Description comes from whichever statement failed, and the partly filled Session is
        ' left as it is.
        m_LastError = "Error in FacialRecognition.aspx ReadConfiguration:  " & Err.Description
        Return lRetVal
    End Function

    ''' <summary>
    ''' Writes a script that closes the top-level browser window; the Response.Write output comes
    ''' ahead of the page markup rendered afterwards.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
    End Sub
End Class
