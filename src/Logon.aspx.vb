Option Strict Off
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports PMObjectDB.DictKeys
Imports PMUserPrefDB

''' <summary>
''' The Logon page class. It works out who the caller is, fills the site list, and on OK runs a
''' fixed chain of database lookups that each store their results in Session before redirecting to
''' Sessions.aspx or PasswordChange.aspx. Most helpers return 0 for success and 1 for failure. They
''' either report the failure through SetErrorMessage themselves or leave the text in m_LastError
''' for the caller to show.
''' </summary>
Public Class Logon
    Inherits clsBasePage

#Region " Local Variables "

    ''' <summary>
    ''' Error text left by the helpers that do not report their own failures: GetImageCategory, the
    ''' stored-procedure checks, CheckUserRights and CheckRegistration. The caller passes it to
    ''' SetErrorMessage after a nonzero return.
    ''' </summary>
    Private m_LastError As String
    ''' <summary>
    ''' Database list bound by GetDBList to the object held under Session("DBList").
    ''' GetDefaultDatabase clears and refills it with the databases the user may use.
    ''' </summary>
    Private m_DBList As clsDBList

#End Region

    ''' <summary>
    ''' Creates the session list on first use and then always rereads it from Session. m_DBList
    ''' therefore refers to the session's object whether it was just created or already there.
    ''' </summary>
    Private Sub GetDBList()
        If Session("DBList") Is Nothing Then
            m_DBList = New clsDBList
            Session("DBList") = m_DBList
        End If
        m_DBList = CType(Session("DBList"), clsDBList)
    End Sub

    ''' <summary>
    ''' Runs on every request. The first GET builds the site list and decides whether credentials
    ''' are needed; postbacks only reset the error label and set focus. Any runtime error is
    ''' rethrown as a single exception carrying Err.Number and the description.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer

        ' Sessions that lack the Started marker are redirected to FacialRecognition.aspx before
        ' anything on this page is set up.
        If Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' The error label is reset on each request, so a message only appears if something in the
        ' same request sets it again.
        lblError.Text = ""
        lblError.Visible = False

        ' Everything inside runs only on the first GET. The site list, background and credential
        ' box visibility set here are not rebuilt on postback.
        If Not Page.IsPostBack Then

            ' The default logon image uses the bodyLogonDefault CSS class. Any other
            ' LogonBackground value is applied as an inline background-image style, so the session
            ' value must already be a CSS url(...) expression.
            If Session("LogonBackground") = "url(./graphics/logon.jpg)" Then
                Me.theBody.Attributes.Add("class", "bodyLogonDefault")
            Else
                Me.theBody.Attributes.Add("class", "bodyLogon")
                Me.theBody.Style.Add("BACKGROUND-IMAGE", Session("LogonBackground"))
            End If

            ' The disclaimer frame is only pointed at a page when both its URL and its height are
            ' present in the session; otherwise the frame keeps its markup defaults.
            If Session("DisclaimerURL") IsNot Nothing And Session("DisclaimerURLHgt") IsNot Nothing Then
                frmDisclaimer.Attributes.Add("src", Session("DisclaimerURL"))
                frmDisclaimer.Attributes.Add("height", Session("DisclaimerURLHgt"))
            End If

            ' SetOSSecurity fills lstSites and decides whether the user name and password boxes
            ' are shown. On failure it leaves its message in Session("Error"), and the rest of the
            ' first-load setup is skipped.
            ReturnCode = SetOSSecurity()

            If ReturnCode <> 0 Then
                SetErrorMessage(Session("Error"), False)
                Exit Sub
            End If

            ' Copies any session user name into the box, except the ANONYMOUS placeholder that
            ' SetOSSecurity uses when no name was found. Session keys are case-insensitive, so
            ' "Username" and "UserName" read the same item.
            If Session("Username") IsNot Nothing And Session("Username") <> "ANONYMOUS" Then
                txtUserName.Text = Session("UserName").ToString()
            End If

            Reset_Variables()

            Dim oVersion As Version
            ' Shows the running assembly's version as Major.Minor only; build and revision are
            ' dropped.
            oVersion = Reflection.Assembly.GetExecutingAssembly.GetName.Version
            lblVersionNum.Text = oVersion.Major & "." & oVersion.Minor

            ' With exactly one site and the credential boxes hidden by SetOSSecurity, there is
            ' nothing for the user to enter or choose. When SkipLogOnPage is ON, the OK handler
            ' therefore runs at once and normally redirects away.
            If lstSites.Items.Count() = 1 And Not txtUserName.Visible() And System.Configuration.ConfigurationManager.AppSettings("SkipLogOnPage") = "ON" Then
                btnOK_Click(sender, e)
            End If

            ' With SkipLogOnPageDelay ON, the same condition only sets the lblHitOK value to "1"
            ' for the client page. The server-side logon then runs through HitOKClick_Click when
            ' that control posts back.
            If lstSites.Items.Count() = 1 And Not txtUserName.Visible() And System.Configuration.ConfigurationManager.AppSettings("SkipLogOnPageDelay") = "ON" Then
                lblHitOK.Value = "1"
            End If

        End If

        ' Runs on postbacks too, so after a failed logon the empty user name box gets focus again.
        If txtUserName.Visible AndAlso Len(txtUserName.Text) <= 0 Then

            txtUserName.Focus()

        End If

        Exit Sub

' Errors from any step above, including exceptions already rethrown by SetOSSecurity's own
' handler, arrive here. They are rethrown with their Err number and text, prefixed by the page
' name.
ErrorHandler:
        Throw New Exception("Logon.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

    End Sub

    Private Sub Reset_Variables()


    End Sub

    ''' <summary>
    ''' Ends the session and writes a script into the response that closes the top-level browser
    ''' window.
    ''' </summary>
    Private Sub btnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.ServerClick

        Session.Abandon()

        Response.Write("<script>window.top.close();</script>")

    End Sub

    ''' <summary>
    ''' Runs the logon chain. Each step stores its results in Session and returns 0 on success; the
    ''' first nonzero return stops the chain. By then the step has either reported its own error or
    ''' left it in m_LastError for this handler to show. The order matters because later steps read
    ''' session values set by earlier ones, such as Site, SI_ID, UserName and U_ID.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim ReturnCode As Integer
        Dim bAccessDenied As Boolean
        Dim SR As String
        Dim bPasswordExpired As Boolean
        Dim oPMOS As PMOS.clsPMOS

        ' The hidden field is expected to hold "height,width". For example, "1080,1920" gives
        ' ScreenHeight 1080 and ScreenWidth 1920. An empty value stops the logon before any
        ' session state changes.
        SR = txtScreenResolution.Value

        If SR = "" Then
            SetErrorMessage("Unable to determine screen resolution.", True)
            Exit Sub
        End If

        Session("ScreenHeight") = CInt(SR.Substring(0, SR.IndexOf(",")))
        Session("ScreenWidth") = CInt(SR.Substring(SR.IndexOf(",") + 1))
        Session("EdgePresent") = txtEdgePresent.Value

        ' bPasswordExpired is set to True only for password logins below. It then means the
        ' expiration must be checked, not that the password has expired.
        bPasswordExpired = False

        ' Typed credentials are stored only when the boxes are shown; under OS security the user
        ' name was already set from the integrated identity. Session.Add replaces any existing
        ' value under the same key.
        If txtUserName.Visible() Then

            Session.Add("UserName", txtUserName.Text)
            Session.Add("Password", txtPassword.Text)

        End If

        ' The selected site's code and text become the session site. GetSiteInfo then reloads
        ' SI_ID and the group flags for that code, replacing the first-site values that
        ' SetOSSecurity wrote.
        Session.Add("Site", lstSites.SelectedItem.Value)
        Session.Add("SiteDesc", lstSites.SelectedItem.Text)

        ' GetSiteInfo reports its own errors, so only the image-category failure needs m_LastError
        ' shown here.
        ReturnCode = GetSiteInfo()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ReturnCode = GetImageCategory()

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        ' OS security applies only when the database reported it on and the chosen site uses
        ' local, global or LDAP groups. In that case group memberships are adjusted for the
        ' integrated user and no password is checked. Otherwise the typed name and password are
        ' verified against the site.
        If Session("OSSecurity") = True AndAlso (Session("Site_LocalGroup") = 1 Or Session("Site_GlobalGroup") = 1 Or Session("Site_LDAPGroup") = 1) Then

            oPMOS = New PMOS.clsPMOS
            oPMOS.DSN = Session("DSN")
            oPMOS.DBUserName = Session("DBUserName")
            oPMOS.DBPassword = Session("DBPassword")
            oPMOS.UserName = Session("UserName")
            ReturnCode = oPMOS.Init()

            If ReturnCode <> 0 Then
                SetErrorMessage(oPMOS.LastError, True)
                Exit Sub
            End If

            ' AdjustUserGroups receives the SI_ID that GetSiteInfo just refreshed for the chosen
            ' site, not the first site's value.
            ReturnCode = oPMOS.AdjustUserGroups(Session("SI_ID"))

            If ReturnCode <> 0 Then
                SetErrorMessage(oPMOS.LastError, True)
                Exit Sub
            End If
        Else

            ReturnCode = Verify_User()

            If ReturnCode <> 0 Then
                Exit Sub
            End If

            bPasswordExpired = True

        End If

        ' Retrieve_U_ID stores U_ID and then calls Increment_License, which records a licence
        ' connection for that U_ID. Any failure in either is reported inside it.
        ReturnCode = Retrieve_U_ID()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ' GetDefaultDatabase needs SI_ID and UserName from the session. It fills the database list
        ' and sets the default D_ID, description and procedures.
        ReturnCode = GetDefaultDatabase()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ReturnCode = RetrieveModes()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ReturnCode = RetrieveDatabaseModes()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ReturnCode = RetrieveLanguageCode()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ' The view-all, extra-field, SSRS, IPSS and block checks each call an optional stored
        ' procedure with the site and user. When the procedure name is not configured, the check
        ' keeps its default flag and returns 0.
        ReturnCode = CheckViewAll()

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        ' Has no return code: a failure inside is treated as not allowed, and the extra fields are
        ' cleared instead of stopping the logon.
        ClearExtraFieldsIfNotAllowed()

        ReturnCode = CheckViewSSRS()

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        ReturnCode = CheckAllowIPSSTurnOn()

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        ' A successful query that returns 1 sets bAccessDenied. It is tested separately from the
        ' return code because a blocked user is not a query error.
        ReturnCode = CheckIfBlocked(bAccessDenied)

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        If bAccessDenied Then
            SetErrorMessage("Your account is not allowed to use this application.", True)
            Exit Sub
        End If

        ' Activity is recorded only after the block check passes. LogOnActivity throws rather than
        ' returning a code, so a logging failure aborts this handler with an exception.
        LogOnActivity()

        SetUpImageDisplay()

        ' CheckIfPoseCorrectionAllowed only decides Session("PoseEnabled"); its failure text comes
        ' from m_LastError.
        ReturnCode = CheckIfPoseCorrectionAllowed()

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If

        ' PasswordExpired is set to FALSE first, so a TRUE left by an earlier attempt in the same
        ' session is cleared. Only password logins whose check reports the password invalid are
        ' sent to PasswordChange.aspx.
        Session("PasswordExpired") = "FALSE"

        If bPasswordExpired Then

            If PasswordExpired() Then
                Session("PasswordExpired") = "TRUE"
                Response.Redirect("PasswordChange.aspx", True)
                Exit Sub
            End If
        End If

        Response.Redirect("Sessions.aspx", True)

    End Sub

    ''' <summary>
    ''' Returns True when the password is no longer valid for Session("Site"). The result starts
    ''' True and is replaced only after the lookup succeeds. Init or lookup failures throw instead
    ''' of returning, so btnOK_Click never acts on a value from a failed check.
    ''' </summary>
    Private Function PasswordExpired() As Boolean

        Dim ReturnCode As Integer
        Dim dtDateExpired As Date
        Dim bPasswordIsValid As Boolean
        Dim oPMOS As New PMOS.clsPMOS

        PasswordExpired = True

        bPasswordIsValid = True

        oPMOS.DSN = Session("DSN")
        oPMOS.DBUserName = Session("DBUserName")
        oPMOS.DBPassword = Session("DBPassword")
        oPMOS.UserName = Session("UserName")
        ReturnCode = oPMOS.Init()

        If ReturnCode <> 0 Then
            Throw New Exception(oPMOS.LastError)
        End If

        ReturnCode = oPMOS.GetPasswordExpiration(Session("Site"), bPasswordIsValid, dtDateExpired)

        If ReturnCode <> 0 Then
            Throw New Exception(oPMOS.LastError)
        End If

        PasswordExpired = Not bPasswordIsValid

    End Function

    ''' <summary>
    ''' Writes a "Logon" entry for the session user and site. With IPLogging ON, the entry also
    ''' carries the client's REMOTE_ADDR prefixed by "FRWeb "; otherwise the plain insert is used.
    ''' </summary>
    Private Sub LogOnActivity()

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim objLogin As New PMLogDB.clsPMLogDB
        Dim ClientIPAddress As String

        objLogin.DSN = Session("DSN")
        objLogin.DBUserName = Session("DBUserName")
        objLogin.DBPassword = Session("DBPassword")
        objLogin.UserName = Session("UserName")
        objLogin.Site = Session("Site")

        ClientIPAddress = ""

        If Session("IPLogging") = "ON" Then
            ClientIPAddress = "FRWeb " & Request.ServerVariables("REMOTE_ADDR")
        End If

        If Len(ClientIPAddress) > 0 Then
            ReturnCode = objLogin.InsertWkst("Logon", ClientIPAddress)
        Else
            ReturnCode = objLogin.Insert("Logon")
        End If

        ' Under On Error GoTo, this Throw is routed to ErrorHandler. The caller therefore sees the
        ' log object's message wrapped as "Error in LogOnActivity." with Err.Number.
        If ReturnCode <> 0 Then
            Throw New Exception(objLogin.LastError)
        End If

        Exit Sub

ErrorHandler:
        Throw New Exception("Error in LogOnActivity. " & Err.Number & " " & Err.Description)

    End Sub

    ''' <summary>
    ''' Clears the typed credentials and selects the first site again. This needs at least one list
    ''' item, which SetOSSecurity guarantees before it returns success.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click

        txtUserName.Text = ""
        txtPassword.Text = ""
        lstSites.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Works out who the caller is and which sites they may use. It returns 1 with a message in
    ''' Session("Error") when the account cannot be initialised, has no sites, or the site columns
    ''' are incomplete. It returns 0 after filling lstSites and deciding whether the credential
    ''' boxes are shown. Identity sources are applied in order, each later one able to override:
    ''' REMOTE_USER, the client certificate, a Basic Authorization header, the FacialRecognitionUser
    ''' cookie, then the external HTML logon values.
    ''' </summary>
    Private Function SetOSSecurity() As Integer

        On Error GoTo ErrorHandler

        Dim ii As Integer
        Dim jj As Integer
        Dim X As Integer
        Dim ColonPos As Integer
        Dim IntegratedUserName As String
        Dim PassWord As String
        Dim iqLocalCodePos As Integer
        Dim OSSecurity As Boolean
        Dim sUserName As String
        Dim NumRecords As Integer
        Dim SiteDesc As String
        Dim certSubject As String
        Dim clientName As String
        Dim pcUserName As String
        Dim strBase64 As String
        Dim DecodedCredentials As String
        Dim Cookie As HttpCookie
        Dim IsCookie As Boolean
        Dim ColumnCount As Integer
        Dim ColumnName() As String
        Dim ColumnData() As String
        Dim SiteCodeCol As Integer
        Dim DescriptionCol As Integer
        Dim LocalGroupCol As Integer
        Dim GlobalGroupCol As Integer
        Dim SICol As Integer
        Dim L_IDCol As Integer
        Dim LDAPGroupCol As Integer
        Dim ExpungeLabelCol As Integer

        SiteCodeCol = 0
        DescriptionCol = 0
        LocalGroupCol = 0
        GlobalGroupCol = 0
        SICol = 0
        L_IDCol = 0
        LDAPGroupCol = 0
        ExpungeLabelCol = 0

        ' Starts at failure so every early Exit Function returns 1.
        SetOSSecurity = 1

        pcUserName = Request.ServerVariables("REMOTE_USER")
        IntegratedUserName = Request.ServerVariables("LOGON_USER")
        certSubject = Request.ClientCertificate("Subject")

        ' When LogCertificate is "true", the raw subject and the configured prefix and postfix are
        ' appended to the debug file before parsing, and the parsed name after it.
        If Session("LogCertificate") = "true" Then
            DebugStr("Certificate Subject: " & certSubject)
            DebugStr("Certificate UserPrefix: " & Session("CertificateUserPrefix"))
            DebugStr("Certificate UserPostfix: " & Session("CertificateUserPostfix"))
        End If

        ' ParseUserName extracts the text between the configured prefix and postfix; when the
        ' prefix is not found, the whole subject is kept.
        certSubject = ParseUserName(certSubject)

        If Session("LogCertificate") = "true" Then
            DebugStr("Certificate UserName: " & certSubject)
        End If

        ' A certificate name is used when there is no REMOTE_USER or when UseCertificate is
        ' "true"; otherwise the server-authenticated name wins.
        If Len(Trim(certSubject)) > 0 Then
            If Len(Trim(pcUserName)) <= 0 Or Session("UseCertificate") = "true" Then
                pcUserName = Trim(certSubject)
            End If
        End If

        If Len(Trim(pcUserName)) = 0 Then
            sUserName = "ANONYMOUS"
        Else
            iqLocalCodePos = InStr(1, pcUserName, "\")
            If iqLocalCodePos > 0 Then
                sUserName = Mid(pcUserName, iqLocalCodePos + 1)
            Else
                sUserName = pcUserName
            End If
        End If

        If Session("HTTP_AUTHORIZATIONLogon") = True Then

            'check if basic authentication is passed.
            strBase64 = Request.ServerVariables("HTTP_AUTHORIZATION")
            ' The header must be longer than six characters and start with "basic" in any case.
            ' Mid from position 7 skips "Basic " before decoding. The decoded text is split at the
            ' first colon; a colon in position 1 (empty name) is ignored, so the earlier name
            ' stays.
            If Len(strBase64) > 6 Then
                If LCase(Left(strBase64, 5)) = "basic" Then
                    strBase64 = Mid(strBase64, 7)
                    ii = Base64Decode(strBase64, DecodedCredentials)
                    If ii = 0 AndAlso DecodedCredentials <> "" Then
                        ColonPos = InStr(DecodedCredentials, ":")
                        If ColonPos > 1 Then
                            clientName = Left(DecodedCredentials, ColonPos - 1)
                            PassWord = Mid(DecodedCredentials, ColonPos + 1)
                            sUserName = clientName
                        End If
                    End If
                End If
            End If
        End If

        ' When cookie reading is on, the first FacialRecognitionUser cookie with a non-blank value
        ' supplies the user name and ends the scan.
        If Session("ReadCookie") = True Then
            IsCookie = False

            'Read cookie to determine UserName/Password controls
            X = 0
            While X < Request.Cookies.Count And Not IsCookie
                If Request.Cookies.Item(X).Name = "FacialRecognitionUser" Then
                    Cookie = Request.Cookies.Item(X)
                    If Len(Trim(Cookie.Value)) > 0 Then
                        sUserName = Cookie.Value
                        IsCookie = True
                    End If
                End If
                X = X + 1
            End While

            'If required cookie was not created, relogin to application
            If Session("LogonURL") IsNot Nothing And Not IsCookie Then
                ' When that cookie is missing and a LogonURL is configured, the session is
                ' abandoned and the browser is sent to LogonURL. Abandon takes effect when the
                ' request ends, so LogonURL can still be read for the redirect.
                Session.Abandon()
                Response.Redirect(Session("LogonURL"), True)
                SetOSSecurity = 0
                Exit Function
            End If

        End If


        ' During an HTML logon, the external user name and password already stored in the session
        ' replace the name worked out above.
        If Session("WaitingForHTMLLogon") = False Then
            Session("IntegratedUserName") = sUserName
        Else
            Session("IntegratedUserName") = Session("ExtUserName")
            Session.Add("Password", Session("ExtPassword"))
        End If

        ' UserName is set here so the PMOS lookups below run for this identity. It is removed
        ' again at the end if the site needs typed credentials.
        Session("UserName") = Session("IntegratedUserName")

        'test for the user account being registered in database
        Dim oPMOS As New PMOS.clsPMOS

        oPMOS.DSN = Session("DSN")
        oPMOS.DBUserName = Session("DBUserName")
        oPMOS.DBPassword = Session("DBPassword")
        oPMOS.UserName = Session("UserName")
        ii = oPMOS.Init()

        If ii <> 0 Then
            ' The user name is appended to the message so the account that failed is visible on
            ' the page.
            Session("Error") = oPMOS.LastError & " (UserName: " & Session("UserName") & ")"
            Exit Function
        End If
        'get a list of sites that this user is associated with
        ii = oPMOS.RetrieveSites(ColumnName, ColumnData, NumRecords, OSSecurity)
        ' RetrieveSites returns the user's sites as a flat row-major string array plus the
        ' database's OSSecurity flag. That flag is kept in the session for btnOK_Click and
        ' lstSites_SelectedIndexChanged.
        If ii <> 0 Then
            Session("Error") = oPMOS.LastError & " (UserName: " & Session("UserName") & ")"
            Exit Function
        End If
        'if NumRecords=0, then there are no sites, set the error message and exit.
        If NumRecords = 0 Then
            Session("Error") = "No sites or access denied. (UserName: " & Session("UserName") & ")"
            Exit Function
        End If

        Session.Add("OSSecurity", OSSecurity)   'get the security value for OS Security for later use.

        ' ColumnCount is the upper bound of the name array. It is used both as the loop limit and
        ' as the row stride into ColumnData. Positions are stored one-based so that 0 means the
        ' column was not seen.
        ColumnCount = UBound(ColumnName)

        For jj = 0 To ColumnCount - 1
            Select Case ColumnName(jj)
                Case "SI_ID"
                    SICol = jj + 1
                Case "L_ID"
                    L_IDCol = jj + 1
                Case "Code"
                    SiteCodeCol = jj + 1
                Case "Description"
                    DescriptionCol = jj + 1
                Case "LocalGroup"
                    LocalGroupCol = jj + 1
                Case "GlobalGroup"
                    GlobalGroupCol = jj + 1
                Case "LDAP"
                    LDAPGroupCol = jj + 1
                Case "ExpungeLabel"
                    ExpungeLabelCol = jj + 1
            End Select
        Next

        ' Code, Description, both group flags, SI_ID and L_ID are required; LDAP and ExpungeLabel
        ' are not part of this check.
        If SiteCodeCol = 0 Or DescriptionCol = 0 Or LocalGroupCol = 0 Or GlobalGroupCol = 0 Or SICol = 0 Or L_IDCol = 0 Then
            Session("Error") = "Missing columns during retrieve of Sites."
            Exit Function
        End If

        ' set the user's sites & group membership
        If NumRecords = 1 And OSSecurity = True Then
            ' With exactly one site under OS security, group memberships are adjusted now, using
            ' that site's SI_ID from the first row.
            ii = oPMOS.AdjustUserGroups(ColumnData(SICol - 1))
            If ii <> 0 Then
                Session("Error") = oPMOS.LastError
                Exit Function
            End If
        End If

        ' Adds one list entry per site: the text is the Description, or the code when the
        ' description is blank, and the value is the site code. Field k of row r is at index r *
        ' ColumnCount + k - 1. For example, with ColumnCount 8 and DescriptionCol 4, row 2's
        ' description is ColumnData(19).
        jj = 0
        While jj < NumRecords

            SiteDesc = ColumnData(jj * ColumnCount + DescriptionCol - 1)

            If Len(Trim(SiteDesc)) <= 0 Then
                SiteDesc = ColumnData(jj * ColumnCount + SiteCodeCol - 1)
            End If

            lstSites.Items.Add(New ListItem(SiteDesc, ColumnData(jj * ColumnCount + SiteCodeCol - 1)))

            ' Only the first row's SI_ID, group flags and expunge label go into the session,
            ' matching SelectedIndex 0 below. btnOK_Click and lstSites_SelectedIndexChanged
            ' refresh them for the site actually chosen.
            If jj = 0 Then
                Session.Add("SI_ID", ColumnData(jj * ColumnCount + SICol - 1))
                Session.Add("Site_LocalGroup", ColumnData(jj * ColumnCount + LocalGroupCol - 1))
                Session.Add("Site_GlobalGroup", ColumnData(jj * ColumnCount + GlobalGroupCol - 1))
                Session.Add("Site_LDAPGroup", ColumnData(jj * ColumnCount + LDAPGroupCol - 1))
                Session.Add("SiteExpungeLabel", ColumnData(jj * ColumnCount + ExpungeLabelCol - 1))
            End If

            jj = jj + 1
        End While

        lstSites.SelectedIndex = 0

        ' When OS security applies to the first site, the credential boxes are hidden and the
        ' integrated name stays as UserName. Otherwise UserName is removed, so btnOK_Click must
        ' take it from the text box.
        If OSSecurity And (Session("Site_LocalGroup") = 1 Or Session("Site_GlobalGroup") = 1 Or Session("Site_LDAPGroup") = 1) Then
            Session("UserName") = Session("IntegratedUserName")
            lblUserName.Visible = False
            txtUserName.Visible = False
            lblPassword.Visible = False
            txtPassword.Visible = False
        Else
            Session.Remove("UserName")
            lblUserName.Visible = True
            txtUserName.Visible = True
            lblPassword.Visible = True
            txtPassword.Visible = True
        End If

        SetOSSecurity = 0

        Exit Function

' Runtime errors are rethrown with the function name, and Page_Load's handler wraps them once
' more.
ErrorHandler:

        Throw New Exception("Error in SetOSSecurity. " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Extracts the user name from a certificate subject using the session's CertificateUserPrefix
    ''' and CertificateUserPostfix. The prefix is searched in an upper-cased copy of the subject;
    ''' the postfix is searched in the original, starting at the prefix position. Example: subject
    ''' "CN=user1, O=Org", prefix "CN=" and postfix "," give a prefix at 1 of length 3 and a postfix
    ''' at 9, so Mid(subject, 4, 5) returns "user1". With no postfix, everything after the prefix is
    ''' returned.
    ''' </summary>
    Private Function ParseUserName(ByRef ConnectionString As String) As String

        On Error GoTo ErrorHandler

        Dim PrefixIndexStart As Integer
        Dim PostfixIndexStart As Integer
        Dim LenUserPrefix As Integer
        Dim UserName As String

        UserName = ""

        LenUserPrefix = Len(Session("CertificateUserPrefix"))

        PrefixIndexStart = InStr(1, UCase(ConnectionString), Session("CertificateUserPrefix"))

        If PrefixIndexStart <= 0 Then

            'Return full certificatesubject as the username 
            UserName = ConnectionString
            Return (Trim(UserName))

        End If

        PostfixIndexStart = InStr(PrefixIndexStart, ConnectionString, Session("CertificateUserPostfix"))

        If PostfixIndexStart <= 0 Then
            UserName = Mid(ConnectionString, PrefixIndexStart + LenUserPrefix)
            Return (Trim(UserName))
        End If

        UserName = Mid(ConnectionString, PrefixIndexStart + LenUserPrefix, PostfixIndexStart - (PrefixIndexStart + LenUserPrefix))

        Return (Trim(UserName))

ErrorHandler:

        Throw New Exception("Error in ParseUserName. " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Appends one line to debugw.out in the application's physical root. Errors are ignored; the
    ''' ErrorHandler label also follows the normal path and simply exits.
    ''' </summary>
    Private Sub DebugStr(ByRef Message As String)

        On Error GoTo ErrorHandler

        Dim strm As StreamWriter

        strm = File.AppendText(Request.PhysicalApplicationPath & "debugw.out")
        strm.WriteLine(Message)
        strm.Close()

ErrorHandler:

        Exit Sub

    End Sub

    ''' <summary>
    ''' Decodes standard Base64 into a string with one Chr character per decoded byte; the Basic
    ''' Authorization header uses this. It returns 0 with DecodedString set, or 1 when the cleaned
    ''' length is not a multiple of 4 or a character is outside the alphabet. Line breaks, tabs and
    ''' spaces are removed before the length check.
    ''' </summary>
    Public Function Base64Decode(ByVal base64String As String, ByRef DecodedString As String) As Short

        Dim i, B64, Bits, Base64Len
        Dim BinOut, B, RetVal, Char64, DecodedOut

        'RFC Test Vectors
        '--------------------------------------------------
        '                            Hello World => Base64Decode(SGVsbG8gV29ybGQ=)

        DecodedString = ""
        Base64Decode = 1

        base64String = Replace(base64String, vbCrLf, "")
        base64String = Replace(base64String, vbTab, "")
        base64String = Replace(base64String, " ", "")

        'Make sure the length of the base64 string is devisable by 4 (Crude validata
        Base64Len = Len(base64String)
        If (Base64Len Mod 4) <> 0 Then
            Exit Function       'Incorrect length of base64 encoded data
        End If

        ' Each group of four characters becomes a 24-bit number, ((c1*64 + c2)*64 + c3)*64 + c4,
        ' where each "=" counts as 0 and lowers Bits. Example: "QQ==" gives 16, 16, 0, 0, which is
        ' 4259840 or hex 410000, so the bytes are 41 00 00. Bits is 1, so only the first
        ' character, "A", is kept.
        For B = 1 To Base64Len Step 4
            Bits = 3            'The number of bytes we need from the last block of data read
            B64 = 0

            For i = 0 To 3
                Char64 = Mid(base64String, B + i, 1)
                If Char64 = "=" Then
                    Bits = Bits - 1
                    RetVal = 0
                Else
                    RetVal = InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", Char64) - 1
                End If
                If RetVal = -1 Then
                    Exit Function       'Illegal character in base64 encoded data
                End If
                B64 = 64 * B64 + RetVal
            Next i
            ' The number is written as hex and left-padded to six digits, so every group yields
            ' exactly three two-digit bytes. Left(BinOut, Bits) then drops the bytes that came
            ' from padding.
            B64 = Hex(B64)
            B64 = (New String("0"c, 6 - Len(B64))) & B64
            BinOut = Chr(CByte("&H" & Mid(B64, 1, 2))) & Chr(CByte("&H" & Mid(B64, 3, 2))) & Chr(CByte("&H" & Mid(B64, 5, 2)))
            DecodedOut = DecodedOut & Left(BinOut, Bits)
        Next B
        ' Empty input skips the loop and produces no characters, so a caller testing for "" treats
        ' it as nothing decoded.
        DecodedString = DecodedOut
        Base64Decode = 0

    End Function

    ''' <summary>
    ''' Loads the site row for Session("Site") and stores its SI_ID, group flags and expunge label
    ''' in the session, taken from the first returned row. Failures are reported here and return 1,
    ''' so callers just exit. Only a missing SI_ID column is reported; the other positions are
    ''' whatever the column scan found.
    ''' </summary>
    Private Function GetSiteInfo() As Integer

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim ii As Integer
        Dim ColumnData() As String
        Dim ColumnName() As String
        Dim SI_IDPos As Integer
        Dim NumRecords As Integer
        Dim ExpungeLabelPos As Integer
        Dim GlobalGroupPos As Integer
        Dim LDAPGroupPos As Integer
        Dim LocalGroupPos As Integer

        GetSiteInfo = 1

        Dim objSite As New PMSitesDB.clsPMSitesDB

        objSite.DSN = Session("DSN")
        objSite.DBUserName = Session("DBUserName")
        objSite.DBPassword = Session("DBPassword")

        ReturnCode = objSite.RetrieveByCode(Session("Site"), ColumnName, ColumnData, NumRecords)

        If ReturnCode <> 0 Then
            SetErrorMessage(objSite.LastError, True)
            Exit Function
        End If

        If NumRecords < 1 Then
            SetErrorMessage("There are no Site IDs for site code:  " & Session("Site") & ".", True)
            Exit Function
        End If

        SI_IDPos = -1

        For ii = 0 To UBound(ColumnName)
            Select Case ColumnName(ii)
                Case "SI_ID"
                    SI_IDPos = ii
                Case "LocalGroup"
                    LocalGroupPos = ii
                Case "GlobalGroup"
                    GlobalGroupPos = ii
                Case "LDAP"
                    LDAPGroupPos = ii
                Case "ExpungeLabel"
                    ExpungeLabelPos = ii
            End Select
        Next

        If SI_IDPos = -1 Then
            SetErrorMessage("Column not found in result set", True, "SI_ID")
            Exit Function
        End If

        ' Session.Add overwrites the first-site values that SetOSSecurity stored.
        Session.Add("SI_ID", ColumnData(SI_IDPos))
        Session.Add("Site_LocalGroup", ColumnData(LocalGroupPos))
        Session.Add("Site_GlobalGroup", ColumnData(GlobalGroupPos))
        Session.Add("Site_LDAPGroup", ColumnData(LDAPGroupPos))
        Session.Add("SiteExpungeLabel", ColumnData(ExpungeLabelPos))

        GetSiteInfo = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error retrieving Site ID. " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Checks the session user name and password against the session site. On failure, the name,
    ''' password, site code and site description are blanked in the session before the error is
    ''' reported.
    ''' </summary>
    Private Function Verify_User() As Integer

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim objUser As PMUsersDB.clsPMUsersDB

        Verify_User = 1

        objUser = New PMUsersDB.clsPMUsersDB

        objUser.DSN = Session("DSN")
        objUser.DBUserName = Session("DBUserName")
        objUser.DBPassword = Session("DBPassword")
        objUser.Site = Session("Site")

        ReturnCode = objUser.PasswordVerify(Session("UserName"), Session("Password"))

        If ReturnCode <> 0 Then
            Session("UserName") = ""
            Session("Password") = ""
            Session("Site") = ""
            Session("SiteDesc") = ""
            SetErrorMessage("Unable to logon.  Please verify Username and Password.", False)
            Exit Function
        End If

        Verify_User = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error verifying Username/Password:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Reads the user's U_ID from the first matching row into the session, then takes a licence
    ''' connection through Increment_License. Failures, including no user row, are reported here and
    ''' return 1.
    ''' </summary>
    Private Function Retrieve_U_ID() As Integer

        On Error GoTo ErrorHandler

        Dim objUser As PMUsersDB.clsPMUsersDB
        Dim ReturnCode As Integer
        Dim ColumnData As String()
        Dim ColumnName As String()
        Dim ii As Integer
        Dim NumOfRecords As Integer
        Dim U_IDPos As Integer

        Retrieve_U_ID = 1

        objUser = New PMUsersDB.clsPMUsersDB

        objUser.DSN = Session("DSN")
        objUser.DBUserName = Session("DBUserName")
        objUser.DBPassword = Session("DBPassword")
        objUser.Site = Session("Site")

        ReturnCode = objUser.Retrieve(Session("UserName"), ColumnName, ColumnData, NumOfRecords)

        If ReturnCode <> 0 Then
            SetErrorMessage(objUser.LastError, False)
            Exit Function
        End If

        U_IDPos = -1

        For ii = 0 To UBound(ColumnName)
            Select Case ColumnName(ii)
                Case "U_ID"
                    U_IDPos = ii
                    Exit For
            End Select
        Next

        If NumOfRecords > 0 Then
            Session("U_ID") = ColumnData(U_IDPos)
        Else
            SetErrorMessage("Unable to find U_ID.", False, Session("UserName"))
            Exit Function
        End If

        ReturnCode = Increment_License()

        If ReturnCode <> 0 Then
            Exit Function
        End If

        Retrieve_U_ID = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error retrieving U_ID:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Decides whether the user may use database D_ID. A nonzero result from CheckUserEx for the
    ''' FacePlus action only means not permitted: FacePlus becomes False and the function still
    ''' returns 0. For a permitted database, the rights are loaded and stored in the session.
    ''' Runtime errors return 1 with m_LastError set.
    ''' </summary>
    Private Function CheckUserRights(ByRef D_ID As String, ByRef FacePlus As Boolean) As Integer

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim UserRights As clsUserRights
        Dim LastError As String

        CheckUserRights = 1

        Dim objGroupActions As New PMGroupActionsDB.clsPMGroupActionsDB()

        objGroupActions.DSN = Session("DSN")
        objGroupActions.DBUserName = Session("DBUserName")
        objGroupActions.DBPassword = Session("DBPassword")
        objGroupActions.Site = Session("Site")


        FacePlus = True
        ReturnCode = objGroupActions.CheckUserEx(Session("UserName"), "FacePlus", D_ID)
        If ReturnCode <> 0 Then
            FacePlus = False
        End If

        If FacePlus Then
            ReturnCode = modDatabases.CheckUserRights(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), D_ID, UserRights, LastError)
            If ReturnCode <> 0 Then
                If Len(Trim(LastError)) <= 0 Then
                    LastError = "CheckUserRights failed."
                End If
                SetErrorMessage(LastError, False)
                Exit Function
            End If

            ' Each permitted database overwrites UserRights, so after GetDefaultDatabase's loop it
            ' holds the rights of the last permitted database checked.
            Session.Add("UserRights", UserRights)
        End If

        CheckUserRights = 0

        Exit Function

ErrorHandler:
        m_LastError = "CheckUserRights failed. " & Err.Number & " " & Err.Description
        Exit Function


    End Function

    ''' <summary>
    ''' Builds the list of databases the user may open at this site and makes the first permitted
    ''' one the default. RetrieveTopUserAppEx is called with SI_ID and 1. Each row's D_ID goes
    ''' through CheckUserRights, and permitted rows become clsDB entries in the session list.
    ''' Failures, including having no permitted database, are reported here and return 1.
    ''' </summary>
    Private Function GetDefaultDatabase() As Integer

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim ColumnData() As String
        Dim ColumnName() As String
        Dim ii As Integer
        Dim jj As Integer
        Dim D_IDPos As Integer
        Dim DescriptionPos As Integer
        Dim NumOfRecords As Integer
        Dim ColumnCount As Integer
        Dim SearchProcPos As Integer
        Dim AlertProcPos As Integer
        Dim SearchDefaultProc As String
        Dim AlertProc As String
        Dim D_ID As String
        Dim FacePlusSecurity As Boolean
        Dim objDB As clsDB

        GetDefaultDatabase = 1

        Dim objDatabasesDB As New PMDatabasesDB.clsPMDatabasesDB

        objDatabasesDB.DSN = Session("DSN")
        objDatabasesDB.DBUserName = Session("DBUserName")
        objDatabasesDB.DBPassword = Session("DBPassword")
        objDatabasesDB.Site = Session("Site")
        objDatabasesDB.UserName = Session("UserName")

        ReturnCode = objDatabasesDB.RetrieveTopUserAppEx(Session("SI_ID"), 1, ColumnName, ColumnData, NumOfRecords)

        If ReturnCode <> 0 Then
            SetErrorMessage(objDatabasesDB.LastError, False)
            Exit Function
        End If

        If NumOfRecords <= 0 Then
            SetErrorMessage("There are no databases defined for this user with this site.", False, "Site:  " & Session("Site"))
            Exit Function
        End If

        'Initialize the D_IDPos - determine if D_ID exists
        D_IDPos = -1
        ' SearchProc and AlertProc are optional columns; a position of -1 leaves the matching
        ' field empty. D_ID is required, while DescriptionPos is not checked and starts at 0.
        SearchProcPos = -1
        AlertProcPos = -1

        For ii = 0 To UBound(ColumnName)
            Select Case ColumnName(ii)
                Case "D_ID"
                    D_IDPos = ii
                Case "Description"
                    DescriptionPos = ii
                Case "SearchProc"
                    SearchProcPos = ii
                Case "AlertProc"
                    AlertProcPos = ii
            End Select
        Next

        If D_IDPos = -1 Then
            SetErrorMessage("Column not found in result set.", False, "D_ID")
            Exit Function
        End If

        ' Default database values are cleared before the scan, so a previous attempt's choice does
        ' not remain if nothing qualifies.
        Session("D_ID") = ""
        Session("DB_Description") = ""

        SearchDefaultProc = ""
        AlertProc = ""

        ' GetDBList must run before Clear so that m_DBList is the session's list. Clearing it
        ' keeps entries from accumulating across retries.
        GetDBList()

        m_DBList.Clear()

        'For all records, check if user access to security classes
        ii = 0
        jj = 0

        'Get the upper bound of the array
        ColumnCount = UBound(ColumnName)

        ' jj is the start offset of the current row and advances by ColumnCount per record.
        ' Example: ColumnCount 4 and D_IDPos 1 read D_ID from indexes 1, 5 and 9 for rows 0, 1 and
        ' 2.
        While ii < NumOfRecords
            D_ID = ColumnData((jj + D_IDPos))

            FacePlusSecurity = False

            ReturnCode = CheckUserRights(D_ID, FacePlusSecurity)

            ' Only a return of 1 is treated as an error. A database the user may not use just
            ' leaves FacePlusSecurity False and is skipped.
            If ReturnCode = 1 Then
                'Error occurred with security
                SetErrorMessage(m_LastError, False, "D_ID")
                Exit Function
            End If

            If FacePlusSecurity Then

                objDB = New clsDB
                objDB.D_ID = ColumnData(jj + D_IDPos)
                objDB.Description = ColumnData(jj + DescriptionPos)
                objDB.SearchDefaultProc = ""
                If SearchProcPos >= 0 Then
                    objDB.SearchDefaultProc = ColumnData(jj + SearchProcPos)
                End If
                objDB.AlertProc = ""
                If AlertProcPos >= 0 Then
                    objDB.AlertProc = ColumnData(jj + AlertProcPos)
                End If

                m_DBList.Add(objDB)

                ' The first permitted database, not necessarily the first row, sets the session's
                ' default D_ID, description, search procedure and alert procedure.
                If m_DBList.Count = 1 Then
                    Session("D_ID") = ColumnData(jj + D_IDPos)
                    Session("DB_Description") = ColumnData(jj + DescriptionPos)
                    If SearchProcPos >= 0 Then
                        SearchDefaultProc = ColumnData(jj + SearchProcPos)
                    End If
                    SearchDefaultProc = ""
                    If SearchProcPos >= 0 Then
                        SearchDefaultProc = ColumnData(jj + SearchProcPos)
                    End If
                    Session("SearchDefaultProc") = SearchDefaultProc
                    AlertProc = ""
                    If AlertProcPos >= 0 Then
                        AlertProc = ColumnData(jj + AlertProcPos)
                    End If
                    Session("AlertProc") = AlertProc
                End If
            End If

            jj = jj + ColumnCount
            ii = ii + 1
        End While

        ' Every row may have been rejected by CheckUserRights, which is reported as its own
        ' failure.
        If m_DBList.Count = 0 Then
            SetErrorMessage("There is no database for your user account that allows Facial Recognition.", False, "Security Check")
            Exit Function
        End If

        GetDefaultDatabase = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error retrieving default database:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' When the site changes, SI_ID, the group flags and the image category are reloaded for the
    ''' new code. The credential boxes are then shown or hidden using the same rule as
    ''' SetOSSecurity, and in the hidden case UserName is reset to the integrated identity.
    ''' </summary>
    Private Sub lstSites_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles lstSites.SelectedIndexChanged

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer

        Session("Site") = lstSites.SelectedValue

        ReturnCode = GetSiteInfo()

        If ReturnCode <> 0 Then
            Exit Sub
        End If

        ReturnCode = GetImageCategory()

        If ReturnCode <> 0 Then
            SetErrorMessage(m_LastError, True)
            Exit Sub
        End If

        If Session("OSSecurity") = True AndAlso (Session("Site_LocalGroup") = 1 Or Session("Site_GlobalGroup") = 1 Or Session("Site_LDAPGroup") = 1) Then
            Session("UserName") = Session("IntegratedUserName")
            lblUserName.Visible = False
            txtUserName.Visible = False
            lblPassword.Visible = False
            txtPassword.Visible = False
        Else
            lblUserName.Visible = True
            txtUserName.Visible = True
            lblPassword.Visible = True
            txtPassword.Visible = True
        End If

        Exit Sub

ErrorHandler:
        Throw New Exception("Error lstSites_SelectedIndexChanged:  " & Err.Number & " " & Err.Description)

    End Sub

    ''' <summary>
    ''' Looks up the user's language code for the site; a lookup failure is reported and stops the
    ''' logon chain.
    ''' </summary>
    Private Function RetrieveLanguageCode() As Integer

        Dim ReturnCode As Integer
        Dim objUserDBPrefDB As PMUserDBPrefDB.clsPMUserDBPrefDB
        Dim strLanguageCode As String

        On Error GoTo ErrorHandler

        RetrieveLanguageCode = 1

        objUserDBPrefDB = New PMUserDBPrefDB.clsPMUserDBPrefDB

        objUserDBPrefDB.DSN = Session("DSN")
        objUserDBPrefDB.DBUserName = Session("DBUserName")
        objUserDBPrefDB.DBPassword = Session("DBPassword")
        objUserDBPrefDB.Site = Session("Site")
        objUserDBPrefDB.UserName = Session("UserName")

        ReturnCode = objUserDBPrefDB.UserLanguageCode(strLanguageCode)

        If ReturnCode <> 0 Then
            SetErrorMessage(objUserDBPrefDB.LastError, False)
            Exit Function
        End If

        RetrieveLanguageCode = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error retrieving User Language Code:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Gets the site code and description for SI_ID, then the user name for U_ID at that site, each
    ''' from the first returned row. FindIndex results are treated as one-based, with values below 1
    ''' meaning the column is absent; hence the ii - 1 indexing.
    ''' </summary>
    Private Function GetUserInfo(ByRef U_ID As String, ByRef SI_ID As String, ByRef UserName As String, _
                ByRef SiteCode As String, ByRef SiteDescription As String) As Integer

        'gathers information needed for password change screen

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim ColumnName() As String
        Dim ColumnData() As String
        Dim ii As Integer
        Dim NumOfRows As Integer

        Dim objSite As New PMSitesDB.clsPMSitesDB
        Dim objUser As New PMUsersDB.clsPMUsersDB

        GetUserInfo = 1

        With objSite
            .DBPassword = Session("DBPassword")
            .DBUserName = Session("DBUserName")
            .DSN = Session("DSN")
        End With

        'get the site code and description using the SI_ID
        ReturnCode = objSite.Retrieve(SI_ID, ColumnName, ColumnData, NumOfRows)
        If ReturnCode <> 0 Then
            SetErrorMessage("GetUserInfo failed. " & objSite.LastError, False)
            Exit Function
        End If

        If NumOfRows <= 0 Then
            SetErrorMessage("GetUserInfo failed. Invalid Site.", False)
            Exit Function
        End If

        ii = FindIndex(ColumnName, "Code")

        If ii <= 0 Then
            SetErrorMessage("GetUserInfo failed. Unable to find the site code.", False)
            Exit Function
        End If
        SiteCode = ColumnData(ii - 1)

        ii = FindIndex(ColumnName, "Description")

        If ii <= 0 Then
            SetErrorMessage("GetUserInfo failed. Unable to find the site description.", False)
            Exit Function
        End If
        SiteDescription = ColumnData(ii - 1)


        'screen requires the user name, use U_ID to get username
        With objUser
            .DBPassword = Session("DBPassword")
            .DBUserName = Session("DBUserName")
            .DSN = Session("DSN")
            .Site = SiteCode

        End With

        ReturnCode = objUser.RetrieveById(U_ID, ColumnName, ColumnData, NumOfRows)
        If ReturnCode <> 0 Then
            SetErrorMessage("GetUserInfo failed. " & objUser.LastError, False)
            Exit Function
        End If

        If NumOfRows <= 0 Then
            SetErrorMessage("GetUserInfo failed. Invalid User.", False)
            Exit Function
        End If

        ii = FindIndex(ColumnName, "UserName")
        If ii <= 0 Then
            SetErrorMessage("GetUserInfo failed. Unable to find the username column.", False)
            Exit Function
        End If

        UserName = ColumnData(ii - 1)

        GetUserInfo = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error in Logon.GetUserInfo. " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Loads the description of database D_ID from its first row. Only a missing Description column
    ''' is reported; failures return 1 after SetErrorMessage.
    ''' </summary>
    Private Function GetDatabaseInfo(ByRef D_ID As String, ByRef DatabaseDesc As String) As Integer

        On Error GoTo ErrorHandler

        Dim ReturnCode As Integer
        Dim ColumnData() As String
        Dim ColumnName() As String
        Dim ii As Integer
        Dim D_IDPos As Integer
        Dim DescriptionPos As Integer
        Dim NumOfRecords As Integer

        GetDatabaseInfo = 1

        Dim objDatabasesDB As New PMDatabasesDB.clsPMDatabasesDB

        objDatabasesDB.DSN = Session("DSN")
        objDatabasesDB.DBUserName = Session("DBUserName")
        objDatabasesDB.DBPassword = Session("DBPassword")
        objDatabasesDB.Site = Session("Site")
        objDatabasesDB.UserName = Session("UserName")

        ReturnCode = objDatabasesDB.Retrieve(D_ID, ColumnName, ColumnData, NumOfRecords)

        If ReturnCode <> 0 Then
            SetErrorMessage(objDatabasesDB.LastError, False)
            Exit Function
        End If

        If NumOfRecords <= 0 Then
            SetErrorMessage("The are no databases defined for this D_ID.", False, "D_ID:  " & D_ID)
            Exit Function
        End If

        D_IDPos = -1
        DescriptionPos = -1

        For ii = 0 To UBound(ColumnName)
            Select Case ColumnName(ii)
                Case "D_ID"
                    D_IDPos = ii
                Case "Description"
                    DescriptionPos = ii
            End Select
        Next

        If DescriptionPos = -1 Then
            SetErrorMessage("Column not found in result set.", False, "Description")
            Exit Function
        End If

        DatabaseDesc = ColumnData(DescriptionPos)


        GetDatabaseInfo = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error retrieving database info:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Sets Session("CheckViewAll") from the stored procedure named in Session("CheckViewAllProc").
    ''' The flag is reset to False first, so a missing procedure name, a failure, or an output that
    ''' is not numeric 1 all leave it False. Success returns the function's default 0; failures
    ''' return 1 with m_LastError set.
    ''' </summary>
    Function CheckViewAll() As Integer

        Dim oDB As DB.DB
        Dim ReturnCode As Integer
        Dim ViewAll As String

        Session.Item("CheckViewAll") = False

        On Error GoTo ErrorHandler

        If Len(Session("CheckViewAllProc")) <= 0 Then
            CheckViewAll = 0
            Exit Function
        End If

        oDB = New DB.DB

        ReturnCode = oDB.Connect(Session("DSN"), Session("DBUserName"), Session("DBPassword"))

        If ReturnCode <> 0 Then
            m_LastError = "CheckViewAll Failed. " & oDB.LastError
            CheckViewAll = 1
            Exit Function
        End If

        ' The procedure is called with ODBC call syntax. The site and user name are bound as
        ' 128-character inputs, and a 2048-character output is read back after execution. Every
        ' failure after connecting disconnects before returning.
        ReturnCode = oDB.OpenQuery("{? = call " & Session("CheckViewAllProc") & "(?, ?, ?)}")

        If ReturnCode <> 0 Then
            m_LastError = "CheckViewAll Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckViewAll = 1
            Exit Function
        End If

        oDB.SetParameterByNumber(1, Session("Site"), 128, "")
        oDB.SetParameterByNumber(2, Session("UserName"), 128, "")
        oDB.SetParameterOutByNumber(3, 2048, "")

        ReturnCode = oDB.ExecuteQuery()

        If ReturnCode <> 0 Then
            m_LastError = "CheckViewAll Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckViewAll = 1
            Exit Function
        End If

        ViewAll = oDB.GetParameterByNumber(3)

        ' Only a numeric output equal to 1 grants view-all.
        If IsNumeric(ViewAll) Then
            If CInt(ViewAll) = 1 Then
                Session.Item("CheckViewAll") = True
            End If
        End If

        oDB.Disconnect()

        Exit Function

ErrorHandler:

        m_LastError = "CheckViewAll failed. " & Err.Description
        CheckViewAll = 1
        Exit Function


    End Function

    ''' <summary>
    ''' Follows the same pattern as CheckViewAll. The procedure name comes from the
    ''' CheckViewSSRSProc application setting, and the result goes to Session("CheckViewSSRS"),
    ''' defaulting to False.
    ''' </summary>
    Private Function CheckViewSSRS() As Integer

        Dim oDB As DB.DB
        Dim ReturnCode As Integer
        Dim ViewSSRS As String

        Session.Item("CheckViewSSRS") = False

        On Error GoTo ErrorHandler

        Dim CheckViewSSRSProc As String

        CheckViewSSRSProc = System.Configuration.ConfigurationManager.AppSettings("CheckViewSSRSProc")

        If Len(CheckViewSSRSProc) <= 0 Then
            CheckViewSSRS = 0
            Exit Function
        End If

        oDB = New DB.DB

        ReturnCode = oDB.Connect(Session("DSN"), Session("DBUserName"), Session("DBPassword"))

        If ReturnCode <> 0 Then
            m_LastError = "CheckViewSSRS Failed. " & oDB.LastError
            CheckViewSSRS = 1
            Exit Function
        End If

        ReturnCode = oDB.OpenQuery("{? = call " & CheckViewSSRSProc & "(?, ?, ?)}")

        If ReturnCode <> 0 Then
            m_LastError = "CheckViewSSRS Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckViewSSRS = 1
            Exit Function
        End If

        oDB.SetParameterByNumber(1, Session("Site"), 128, "")
        oDB.SetParameterByNumber(2, Session("UserName"), 128, "")
        oDB.SetParameterOutByNumber(3, 2048, "")

        ReturnCode = oDB.ExecuteQuery()

        If ReturnCode <> 0 Then
            m_LastError = "CheckViewSSRS Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckViewSSRS = 1
            Exit Function
        End If

        ViewSSRS = oDB.GetParameterByNumber(3)

        If IsNumeric(ViewSSRS) Then
            If CInt(ViewSSRS) = 1 Then
                Session.Item("CheckViewSSRS") = True
            End If
        End If

        oDB.Disconnect()

        Exit Function

ErrorHandler:

        m_LastError = "CheckViewSSRS failed. " & Err.Description
        CheckViewSSRS = 1
        Exit Function


    End Function


    ''' <summary>
    ''' Inverse default: Session("CheckAllowIPSSTurnOn") starts True, and only an explicit numeric 0
    ''' from the CheckAllowIPSSTurnOnProc procedure turns it off. No configured procedure, or any
    ''' failure, leaves it True, although failures still return 1.
    ''' </summary>
    Private Function CheckAllowIPSSTurnOn() As Integer

        Dim oDB As DB.DB
        Dim ReturnCode As Integer
        Dim AllowIPSSTurnOn As String

        Session.Item("CheckAllowIPSSTurnOn") = True

        On Error GoTo ErrorHandler

        Dim CheckAllowIPSSTurnOnProc As String

        CheckAllowIPSSTurnOnProc = System.Configuration.ConfigurationManager.AppSettings("CheckAllowIPSSTurnOnProc")

        If Len(CheckAllowIPSSTurnOnProc) <= 0 Then
            CheckAllowIPSSTurnOn = 0
            Exit Function
        End If

        oDB = New DB.DB

        ReturnCode = oDB.Connect(Session("DSN"), Session("DBUserName"), Session("DBPassword"))

        If ReturnCode <> 0 Then
            m_LastError = "CheckAllowIPSSTurnOn Failed. " & oDB.LastError
            CheckAllowIPSSTurnOn = 1
            Exit Function
        End If

        ReturnCode = oDB.OpenQuery("{? = call " & CheckAllowIPSSTurnOnProc & "(?, ?, ?)}")

        If ReturnCode <> 0 Then
            m_LastError = "CheckAllowIPSSTurnOn Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckAllowIPSSTurnOn = 1
            Exit Function
        End If

        oDB.SetParameterByNumber(1, Session("Site"), 128, "")
        oDB.SetParameterByNumber(2, Session("UserName"), 128, "")
        oDB.SetParameterOutByNumber(3, 2048, "")

        ReturnCode = oDB.ExecuteQuery()

        If ReturnCode <> 0 Then
            m_LastError = "CheckAllowIPSSTurnOn Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckAllowIPSSTurnOn = 1
            Exit Function
        End If

        AllowIPSSTurnOn = oDB.GetParameterByNumber(3)

        If IsNumeric(AllowIPSSTurnOn) Then
            If CInt(AllowIPSSTurnOn) = 0 Then
                Session.Item("CheckAllowIPSSTurnOn") = False
            End If
        End If

        oDB.Disconnect()

        Exit Function

ErrorHandler:

        m_LastError = "CheckAllowIPSSTurnOn failed. " & Err.Description
        CheckAllowIPSSTurnOn = 1
        Exit Function


    End Function

    ''' <summary>
    ''' Sets Blocked only when the CheckIfBlockedProc procedure returns numeric 1; with no procedure
    ''' configured, nobody is blocked. Blocked is cleared before any work, so a failed query returns
    ''' 1 with Blocked False, and btnOK_Click stops on the error instead.
    ''' </summary>
    Function CheckIfBlocked(ByRef Blocked As Boolean) As Integer

        Dim oDB As DB.DB
        Dim ReturnCode As Integer
        Dim IfBlockedBit As String

        Blocked = False

        On Error GoTo ErrorHandler

        Dim CheckIfBlockedProc As String

        CheckIfBlockedProc = System.Configuration.ConfigurationManager.AppSettings("CheckIfBlockedProc")

        If Len(CheckIfBlockedProc) <= 0 Then
            CheckIfBlocked = 0
            Exit Function
        End If

        oDB = New DB.DB

        ReturnCode = oDB.Connect(Session("DSN"), Session("DBUserName"), Session("DBPassword"))

        If ReturnCode <> 0 Then
            m_LastError = "CheckIfBlocked Failed. " & oDB.LastError
            CheckIfBlocked = 1
            Exit Function
        End If

        ReturnCode = oDB.OpenQuery("{? = call " & CheckIfBlockedProc & "(?, ?, ?)}")

        If ReturnCode <> 0 Then
            m_LastError = "CheckIfBlocked Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckIfBlocked = 1
            Exit Function
        End If

        oDB.SetParameterByNumber(1, Session("Site"), 128, "")
        oDB.SetParameterByNumber(2, Session("UserName"), 128, "")
        oDB.SetParameterOutByNumber(3, 2048, "")

        ReturnCode = oDB.ExecuteQuery()

        If ReturnCode <> 0 Then
            m_LastError = "CheckIfBlocked Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckIfBlocked = 1
            Exit Function
        End If

        IfBlockedBit = oDB.GetParameterByNumber(3)

        If IsNumeric(IfBlockedBit) Then
            If CInt(IfBlockedBit) = 1 Then
                Blocked = True
            End If
        End If

        oDB.Disconnect()

        Exit Function

ErrorHandler:

        m_LastError = "CheckIfBlocked failed. " & Err.Description
        CheckIfBlocked = 1
        Exit Function


    End Function

    ''' <summary>
    ''' Clears the three extra-field session values unless the check both succeeded and allowed
    ''' them. A failed check therefore hides the fields rather than stopping the logon.
    ''' </summary>
    Private Sub ClearExtraFieldsIfNotAllowed()

        'turn off Extra Field stuff if user is not allowed to view it
        Dim AllowedExtraFields As Boolean
        Dim ReturnCode As Integer

        ReturnCode = CheckIfAllowedExtraFields(AllowedExtraFields)

        If ReturnCode = 0 And AllowedExtraFields Then
            Exit Sub
        End If

        Session.Item("SessionInvestigativeLeadReport") = ""
        Session.Item("SessionRequestAgency") = ""
        Session.Item("SessionRequester") = ""

    End Sub

    ''' <summary>
    ''' Uses the same stored-procedure pattern, with the result in the Allowed argument. Allowed
    ''' starts False, so with no CheckIfAllowedExtraFieldsProc setting the call returns 0 and the
    ''' caller clears the extra fields.
    ''' </summary>
    Private Function CheckIfAllowedExtraFields(ByRef Allowed As Boolean) As Integer

        Dim oDB As DB.DB
        Dim ReturnCode As Integer
        Dim IfAllowedBit As String

        Allowed = False

        On Error GoTo ErrorHandler

        Dim CheckIfAllowedExtraFieldsProc As String

        CheckIfAllowedExtraFieldsProc = System.Configuration.ConfigurationManager.AppSettings("CheckIfAllowedExtraFieldsProc")

        If Len(CheckIfAllowedExtraFieldsProc) <= 0 Then
            CheckIfAllowedExtraFields = 0
            Exit Function
        End If

        oDB = New DB.DB

        ReturnCode = oDB.Connect(Session("DSN"), Session("DBUserName"), Session("DBPassword"))

        If ReturnCode <> 0 Then
            m_LastError = "CheckIfAllowedExtrasFields Failed. " & oDB.LastError
            CheckIfAllowedExtraFields = 1
            Exit Function
        End If

        ReturnCode = oDB.OpenQuery("{? = call " & CheckIfAllowedExtraFieldsProc & "(?, ?, ?)}")

        If ReturnCode <> 0 Then
            m_LastError = "CheckIfAllowedExtraFields Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckIfAllowedExtraFields = 1
            Exit Function
        End If

        oDB.SetParameterByNumber(1, Session("Site"), 128, "")
        oDB.SetParameterByNumber(2, Session("UserName"), 128, "")
        oDB.SetParameterOutByNumber(3, 2048, "")

        ReturnCode = oDB.ExecuteQuery()

        If ReturnCode <> 0 Then
            m_LastError = "CheckIfAllowedExtraFields Failed. " & oDB.LastError
            oDB.Disconnect()
            CheckIfAllowedExtraFields = 1
            Exit Function
        End If

        IfAllowedBit = oDB.GetParameterByNumber(3)

        If IsNumeric(IfAllowedBit) Then
            If CInt(IfAllowedBit) = 1 Then
                Allowed = True
            End If
        End If

        oDB.Disconnect()

        Exit Function

ErrorHandler:

        m_LastError = "CheckIfAllowedExtraFields failed. " & Err.Description
        CheckIfAllowedExtraFields = 1
        Exit Function


    End Function


    ''' <summary>
    ''' Uses the licence object shared across sessions in Application("License"). CheckLicense for
    ''' "FR" must pass before AddConnection records a connection for Session("U_ID"). Licence
    ''' failures are reported here and return 1; runtime errors, such as no licence object in the
    ''' application, are rethrown.
    ''' </summary>
    Private Function Increment_License() As Integer

        ' Purpose: Increments connection count for license

        Dim lcStatus As Integer
        Dim licObj As clsLicense
        Dim ErrMsg As String

        On Error GoTo ErrorHandler

        Increment_License = 1

        licObj = Application.Item("License")

        lcStatus = licObj.CheckLicense("FR")

        If lcStatus <> 0 Then
            ErrMsg = licObj.LastError
            SetErrorMessage(ErrMsg, False)
            Exit Function
        End If

        lcStatus = licObj.AddConnection("FR", Session.Item("U_ID"))

        If lcStatus <> 0 Then
            ErrMsg = licObj.LastError
            SetErrorMessage(ErrMsg, False)
            Exit Function
        End If

        Increment_License = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error incrementing Bridelor Plus FR License:  " & Err.Number & " " & Err.Description)

    End Function

    Private Function CheckIfPoseCorrectionAllowed() As Integer

        'CheckIfPoseCorrectionAllowed requires CheckRegistration, which queries the device properties
        'registered for "PC" followed by the machine name.
        '
        'Property_Status:
        '   0: Disabled
        '   1: Enabled
        '   2: Not Registered

        Dim ReturnCode As Integer

        ' When CheckPoseRegistration is not ON, pose correction is simply enabled. Otherwise
        ' CheckRegistration decides, and its failure returns 1 with m_LastError set by it.
        CheckIfPoseCorrectionAllowed = 1

        'Set Session.PoseEnabled to false or true based on CheckRegistration procedure
        If Session("CheckPoseRegistration") = "ON" Then
            ReturnCode = CheckRegistration()
            If ReturnCode <> 0 Then
                Exit Function
            End If
        Else
            Session("PoseEnabled") = "TRUE"
        End If

        CheckIfPoseCorrectionAllowed = 0

    End Function

    ''' <summary>
    ''' Sets Session("PoseEnabled") from the device registration for the client machine. A value
    ''' already TRUE or FALSE is kept, so the lookup runs once per session unless that value is
    ''' cleared. Database errors and a missing Status column return 1 with m_LastError set; runtime
    ''' errors propagate to the caller.
    ''' </summary>
    Private Function CheckRegistration() As Integer

        Dim objDeviceRegDB As PMDeviceRegDB.clsPMDeviceRegDB
        Dim ReturnCode As Integer
        Dim ColumnData() As String
        Dim ColumnName() As String
        Dim NumRecords As Integer
        Dim StatusPos As Integer
        Dim Status As Integer
        Dim NewRegKey As String

        CheckRegistration = 1

        If Session("PoseEnabled") = "FALSE" Or Session("PoseEnabled") = "TRUE" Then
            CheckRegistration = 0
            Exit Function
        End If

        ' With no host name value, the device cannot be looked up, so pose correction is turned
        ' off.
        If Len(lblHostName.Value) <= 0 Then
            Session("PoseEnabled") = "FALSE"
            CheckRegistration = 0
            Exit Function
        End If

        objDeviceRegDB = New PMDeviceRegDB.clsPMDeviceRegDB

        With objDeviceRegDB
            .DBPassword = Session("DBPassword")
            .DBUserName = Session("DBUserName")
            .DSN = Session("DSN")
        End With

        'Use PC + the machine name and lookup the properties for Pose
        ReturnCode = objDeviceRegDB.Retrieve("PC" & lblHostName.Value, ColumnName, ColumnData, NumRecords)

        If ReturnCode <> 0 Then
            m_LastError = objDeviceRegDB.LastError
            Exit Function
        End If

        ' An unknown device is registered with its host name, type "PC", the local user name value
        ' and the key "PC" plus host name. Pose correction then stays off for this session.
        If NumRecords <= 0 Then
            'if no property values are found, register the device and leave pose correction disabled
            ReturnCode = objDeviceRegDB.Insert(lblHostName.Value, "PC", lblLocalUserName.Value, "PC" & lblHostName.Value, _
                                               "", NewRegKey)
            If ReturnCode <> 0 Then
                m_LastError = objDeviceRegDB.LastError
                Exit Function
            End If
            Session("PoseEnabled") = "FALSE"
            CheckRegistration = 0
            Exit Function
        End If

        StatusPos = FindIndex(ColumnName, "Status")

        If StatusPos <= 0 Then
            m_LastError = "The Status Column could not be found."
            Exit Function
        End If

        ' FindIndex's one-based result is shifted to a zero-based index into the first row; the
        ' Status assignment converts the string implicitly under Option Strict Off.
        StatusPos = StatusPos - 1

        Status = ColumnData(StatusPos)

        If Status < 0 Or Status > 2 Then
            'if the value of the status is greater than 2 or less than zero, set session("PoseEnabled") to false
            Session("PoseEnabled") = "FALSE"
        ElseIf Status = 0 Then
            'if the value of the status is 0, set session("PoseEnabled") to false
            Session("PoseEnabled") = "FALSE"
        ElseIf Status = 1 Then
            'if the value of the status is 1, set session("PoseEnabled") to true
            Session("PoseEnabled") = "TRUE"
        Else
            'if the value of the status is 2, set session("PoseEnabled") to false
            Session("PoseEnabled") = "FALSE"
        End If

        CheckRegistration = 0

    End Function


    ''' <summary>
    ''' Finds the C_ID of the first enabled object category with code FaceFront at the session site,
    ''' and stores it with the code in the session. All four columns are required. Failures set
    ''' m_LastError and return 1 for the caller to report.
    ''' </summary>
    Private Function GetImageCategory() As Integer

        Dim ColumnData() As String
        Dim ColumnName() As String
        Dim ReturnCode As Integer
        Dim ii As Integer
        Dim jj As Integer
        Dim ColumnCount As Integer
        Dim RecNumber As Integer
        Dim C_IDPos As Integer
        Dim DescriptionPos As Integer
        Dim CodePos As Integer
        Dim C_ID As String
        Dim Code As String
        Dim DisabledPos As Integer

        On Error GoTo ErrorHandler


        'For R1 Architecture, get the C_ID for image catetory code = "FaceFront"
        GetImageCategory = 1

        Dim objObjectCtgyDB As New PMObjectCtgyDB.clsPMObjectCtgyDB()

        With objObjectCtgyDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
        End With

        ReturnCode = objObjectCtgyDB.RetrieveAll(Session.Item("Site"), ColumnName, ColumnData, RecNumber)

        If ReturnCode <> 0 Then
            m_LastError = objObjectCtgyDB.LastError
            Exit Function
        End If

        If RecNumber <= 0 Then
            m_LastError = "Not able to find object category code."
            Exit Function
        End If

        'Get the C_ID from PMDM_Object_Category for the Code
        C_IDPos = -1
        CodePos = -1
        DescriptionPos = -1
        DisabledPos = -1

        ColumnCount = UBound(ColumnName)

        For ii = 0 To ColumnCount
            Select Case ColumnName(ii)
                Case "C_ID"
                    C_IDPos = ii
                Case "Description"
                    DescriptionPos = ii
                Case "Code"
                    CodePos = ii
                Case "Disabled"
                    DisabledPos = ii
            End Select
        Next

        If C_IDPos = -1 Then
            m_LastError = "Column C_ID not found in result set."
            Exit Function
        End If

        If DescriptionPos = -1 Then
            m_LastError = "Column Description not found in result set."
            Exit Function
        End If

        If CodePos = -1 Then
            m_LastError = "Column Code not found in result set."
            Exit Function
        End If

        If DisabledPos = -1 Then
            m_LastError = "Column Disabled not found in result set."
            Exit Function
        End If

        'Code will always be "FaceFront"
        Code = "FaceFront"
        C_ID = ""
        jj = 0

        ' jj advances by UBound(ColumnName) for each row. A row is taken when its Disabled value
        ' is not 1 and its Code equals FaceFront. Example: UBound 3 and CodePos 2 compare indexes
        ' 2, 5 and 8 for rows 0, 1 and 2.
        For ii = 0 To (RecNumber - 1)
            If ColumnData(jj + DisabledPos) <> 1 AndAlso ColumnData(jj + CodePos) = Code Then
                C_ID = ColumnData(jj + C_IDPos)
                Exit For
            Else
                jj = jj + UBound(ColumnName)
            End If
        Next

        If C_ID = "" Then
            m_LastError = "Unable to find C_ID for code:  " & Code
            Exit Function
        End If

        ' The session key is spelled ImageCatogoryCode, and readers must use that exact key.
        Session("ImageCatogoryCode") = Code
        Session("ImageCategoryC_ID") = C_ID

        GetImageCategory = 0

        Exit Function

ErrorHandler:
        m_LastError = "GetImageCategory failed. " & Err.Description
        GetImageCategory = 1
        Exit Function


    End Function

    ''' <summary>
    ''' Loads the lineup captions and button preference for the site, then counts the user's enabled
    ''' search modes at SI_ID. Up to three enabled modes are stored as id/description pairs in a
    ''' six-slot array. LineupMode becomes the LineupSM_ID setting if any enabled mode has that id,
    ''' and "0" otherwise. Missing columns are reported and return 1.
    ''' </summary>
    Private Function RetrieveModes() As Integer

        Dim objSite As PMSitesDB.clsPMSitesDB
        Dim objSearchModesDB As PMSearchModesDB.clsPMSearchModesDB
        Dim ReturnCode As Integer
        Dim LineupMode As String
        Dim ColumnName() As String
        Dim ColumnData() As String
        Dim LineupModes() As String
        Dim ii As Integer
        Dim FullModeIDPos As Integer
        Dim ModeDescript As Integer
        Dim FullLinupModeNamePos As Integer
        Dim NumRecords As Integer
        Dim UseButtonsPos As Integer
        Dim RecNumber As Integer
        Dim LinupLabelPos As Integer
        Dim LineupSM_ID As String

        On Error GoTo ErrorHandler

        objSite = New PMSitesDB.clsPMSitesDB

        LineupModes = New String(5) {}

        RetrieveModes = 1

        With objSite
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
        End With

        ReturnCode = objSite.RetrieveLineupName(Session.Item("Site"), ColumnName, ColumnData, NumRecords)

        If ReturnCode <> 0 Then
            SetErrorMessage(objSite.LastError, False)
            objSite = Nothing
            Exit Function
        End If

        'Get the lineup labels
        LinupLabelPos = FindIndex(ColumnName, "Label")
        ' FindIndex returns 0 for a missing column here; a found position is one-based, so values
        ' are read at pos - 1 from the first row. A blank label falls back to the fixed caption.
        If LinupLabelPos = 0 Then
            SetErrorMessage("Column not found in result set.", False, "Label")
            objSite = Nothing
            Exit Function
        End If

        If ColumnData(LinupLabelPos - 1) <> "" Then
            Session.Add("LineupFindCaption", ColumnData(LinupLabelPos - 1))
        Else
            Session.Add("LineupFindCaption", "Find Lineup")
        End If

        LinupLabelPos = FindIndex(ColumnName, "NewLabel")
        If LinupLabelPos = 0 Then
            SetErrorMessage("Column not found in result set.", False, "New Menu Label")
            objSite = Nothing
            Exit Function
        End If

        If ColumnData(LinupLabelPos - 1) <> "" Then
            Session.Add("NewLineupCaption", ColumnData(LinupLabelPos - 1))
        Else
            Session.Add("NewLineupCaption", "New Lineup")
        End If

        'get the button preference for Lineup
        UseButtonsPos = FindIndex(ColumnName, "UseButtons")
        If UseButtonsPos = 0 Then
            SetErrorMessage("Column not found in result set.", False, "Use Buttons")
            objSite = Nothing
            Exit Function
        End If
        ' UseButtons must convert to a number, and only 1 turns lineup buttons on.
        If CLng(ColumnData(UseButtonsPos - 1)) = 1 Then
            Session.Add("LineupUseButtons", 1)
        Else
            Session.Add("LineupUseButtons", 0)
        End If

        objSite = Nothing

        objSearchModesDB = New PMSearchModesDB.clsPMSearchModesDB()

        objSearchModesDB.DSN = Session("DSN")
        objSearchModesDB.DBUserName = Session("DBUserName")
        objSearchModesDB.DBPassword = Session("DBPassword")
        objSearchModesDB.Site = Session("Site")
        objSearchModesDB.UserName = Session("UserName")

        ' LineupSM_ID comes from application settings and is compared as a string with each
        ' enabled mode's SM_ID.
        LineupSM_ID = System.Configuration.ConfigurationManager.AppSettings("LineupSM_ID")

        ReturnCode = objSearchModesDB.RetrieveTopUser(Session("SI_ID"), ColumnName, ColumnData, NumRecords)

        If ReturnCode <> 0 Then
            SetErrorMessage(objSearchModesDB.LastError, False)
            objSearchModesDB = Nothing
            Exit Function
        End If

        LineupMode = "0"

        If NumRecords > 0 Then

            'get search mode id, name, desc and title position in ColumnName array.
            FullModeIDPos = FindIndex(ColumnName, "SM_ID")
            If FullModeIDPos = 0 Then
                SetErrorMessage("Column not found in result set", False, "SM_ID")
                objSearchModesDB = Nothing
                Exit Function
            End If
            FullModeIDPos = FullModeIDPos - 1

            ModeDescript = FindIndex(ColumnName, "ModeDesc")
            If ModeDescript = 0 Then
                SetErrorMessage("Column not found in result set", False, "Mode Description")
                objSearchModesDB = Nothing
                Exit Function
            End If
            ModeDescript = ModeDescript - 1

            ' FullLinupModeNamePos holds the position of the Disabled column.
            FullLinupModeNamePos = FindIndex(ColumnName, "Disabled")
            If FullLinupModeNamePos = 0 Then
                SetErrorMessage("Column not found in result set", False, "Disabled")
                objSearchModesDB = Nothing
                Exit Function
            End If
            FullLinupModeNamePos = FullLinupModeNamePos - 1

            'Always start the Session.NumLineupModes at 0, increment this by 1 for each mode that is not disabled.
            Session.Add("NumLineupModes", 0)
            LineupModes(0) = ""
            LineupModes(1) = ""
            LineupModes(2) = ""
            LineupModes(3) = ""
            LineupModes(4) = ""
            LineupModes(5) = ""

            RecNumber = 0

            'Loop through the lineup modes (PR and PRS).  
            'If we find a the mode we are looking for, set it as the lineupmode
            For ii = 0 To (NumRecords - 1)

                ' Disabled rows are skipped but still advance RecNumber by UBound(ColumnName).
                ' Example: mode A enabled, B disabled and C enabled give NumLineupModes 2 and
                ' LineupModes {A id, A desc, C id, C desc, "", ""}.
                If CInt(ColumnData(RecNumber + FullLinupModeNamePos)) <> 1 Then

                    If ColumnData(RecNumber + FullModeIDPos) = LineupSM_ID Then
                        LineupMode = LineupSM_ID
                    End If

                    ' The session item itself is the counter; under Option Strict Off the stored
                    ' object is incremented as a number.
                    Session.Item("NumLineupModes") = Session.Item("NumLineupModes") + 1

                    If Session.Item("NumLineupModes") = 1 Then
                        LineupModes(0) = ColumnData(RecNumber + FullModeIDPos)
                        LineupModes(1) = ColumnData(RecNumber + ModeDescript)
                    ElseIf Session.Item("NumLineupModes") = 2 Then
                        LineupModes(2) = ColumnData(RecNumber + FullModeIDPos)
                        LineupModes(3) = ColumnData(RecNumber + ModeDescript)
                    ElseIf Session.Item("NumLineupModes") = 3 Then
                        LineupModes(4) = ColumnData(RecNumber + FullModeIDPos)
                        LineupModes(5) = ColumnData(RecNumber + ModeDescript)
                    End If

                End If
                RecNumber = RecNumber + UBound(ColumnName)
            Next

            ' The array is stored only for one to three enabled modes. With more, NumLineupModes
            ' holds the full count but no LineupModes value is added here.
            If Session.Item("NumLineupModes") >= 1 And Session.Item("NumLineupModes") <= 3 Then
                Session.Add("LineupModes", LineupModes)
            End If
        Else
            Session.Add("NumLineupModes", 0)
        End If

        objSearchModesDB = Nothing

        Session("LineupMode") = LineupMode

        RetrieveModes = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error RetrieveModes:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Stores a new database-modes object in the session before loading, so
    ''' Session("DatabaseModes") holds a fresh object even when retrieval or Init fails. On success
    ''' the initialised object is stored again under the same key.
    ''' </summary>
    Private Function RetrieveDatabaseModes() As Integer

        Dim strColumnName() As String
        Dim strColumnData() As String
        Dim lngNumRows As Integer
        Dim intRetVal As Integer
        Dim objDatabaseMode As PMDatabaseModes.clsPMDatabaseMode

        On Error GoTo ErrorHandler

        Dim objDatabaseModesDB As New PMDatabaseModesDB.clsPMDatabaseModesDB

        RetrieveDatabaseModes = 1

        objDatabaseMode = Nothing

        objDatabaseMode = New PMDatabaseModes.clsPMDatabaseMode

        Session("DatabaseModes") = objDatabaseMode

        With objDatabaseModesDB
            .DBPassword = Session("DBPassword")
            .DBUserName = Session("DBUserName")
            .DSN = Session("DSN")
            .Site = Session("Site")
        End With
        intRetVal = objDatabaseModesDB.RetrieveAll(strColumnName, strColumnData, lngNumRows)
        If intRetVal <> 0 Then
            SetErrorMessage("Unable to retrieve database modes. " & objDatabaseModesDB.LastError, False, "Disabled")
            Exit Function
        End If

        'Initialize the database modes object
        intRetVal = objDatabaseMode.Init(strColumnName, strColumnData, lngNumRows)
        If intRetVal <> 0 Then
            SetErrorMessage("Unable to initialize database modes.", False)
            Exit Function
        End If

        Session("DatabaseModes") = objDatabaseMode

        RetrieveDatabaseModes = 0

        Exit Function

ErrorHandler:
        Throw New Exception("Error RetrieveDatabaseModes:  " & Err.Number & " " & Err.Description)

    End Function


    ''' <summary>
    ''' Gives the session a new image-display helper carrying the connection settings, site and user
    ''' name taken from the session as strings.
    ''' </summary>
    Private Sub SetUpImageDisplay()

        Dim sessionImageDisplay As clsImageDisplay = New clsImageDisplay

        With sessionImageDisplay

            .DSN = CStr(Session.Item("DSN"))
            .DBUserName = CStr(Session.Item("DBUserName"))
            .DBPassword = CStr(Session.Item("DBPassword"))
            .Site = CStr(Session.Item("Site"))
            .UserName = CStr(Session.Item("UserName"))

        End With

        Session.Item("ImageDisplay") = sessionImageDisplay

    End Sub

    ''' <summary>
    ''' Server-side half of the delayed automatic logon; it runs exactly the same chain as the OK
    ''' button.
    ''' </summary>
    Private Sub HitOKClick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HitOKClick.Click
        btnOK_Click(sender, e)
    End Sub
End Class
