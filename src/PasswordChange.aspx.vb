' Lets a signed-in user change their password, and keeps them on this page while the session marks
' the password as expired. Page_Load checks the session and prepares the form. btnOK_Click checks
' that the two new entries match and passes the change to clsPMOS. btnClose_Click goes back to
' Sessions.aspx only when no expiry is pending. The session string "PasswordExpired" is the shared
' state: "TRUE" hides the old-password box and blocks closing, and a successful change sets it to
' "FALSE".
Imports PMOS.clsPMOS
Imports PMTranslate.clsPMTranslate

Imports System.Web.Mail
Imports System.Configuration.ConfigurationSettings
Imports PMUsersDB.clsPMUsersDB
Imports PMUserDBPrefDB.clsPMUserDBPrefDB
Imports PMGroupActionsDB.clsPMGroupActionsDB
Imports PMObjCollDB.clsPMObjCollDB
Imports PMUserPrefDB.clsPMUserPrefDB
Imports PMSitesDB.clsPMSitesDB
Imports PMDeviceRegDB.clsPMDeviceRegDB


Public Class PasswordChange
    Inherits clsBasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Session.IsNewSession Then
            'Start a new FaceFinder Session
            'This avoids an exploit where a request is submitted with a valid SessionID
            Response.Redirect("FacialRecognition.aspx", True)
        End If
        ' A session with no site or user name cannot say whose password to change, so it is sent
        ' back to the start page.
        If Len(Session("Site")) <= 0 Then Response.Redirect("FacialRecognition.aspx", True)
        If Len(Session("UserName")) <= 0 Then Response.Redirect("FacialRecognition.aspx", True)
        lblError.Text = ""
        lblError.Visible = False

        If Not Page.IsPostBack Then
            txtUsername.Text = Session("UserName")
            txtUsername.Enabled = False
            If Session("PasswordExpired") = "TRUE" Then
                txtOldPswd.Visible = False
                lblError.Text = "Your password has expired."
                lblError.Visible = True
            Else
                txtOldPswd.Focus()
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If Session("PasswordExpired") = "TRUE" Then
            lblError.Text = "You must change your password. It has expired."
            lblError.Visible = True
        Else
            Response.Redirect("Sessions.aspx", True)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim iReturn As Integer

        On Error GoTo SubError


        ' The mismatch is caught before clsPMOS is created or initialised, so the check needs no
        ' database work.
        If txtNewPswd.Text <> txtConfirmPswd.Text Then
            SetErrorMessage("The new passwords do not match.  Please retype them.")
            Exit Sub
        End If
        Dim oPMOS As New PMOS.clsPMOS

        oPMOS.DSN = Session("DSN")
        oPMOS.DBUserName = Session("DBUserName")
        oPMOS.DBPassword = Session("DBPassword")
        oPMOS.UserName = Session("UserName")

        If Session("PasswordExpired") = "TRUE" Then
            oPMOS.AppType = "Admin"
        End If
        iReturn = oPMOS.Init()

        If iReturn <> 0 Then
            SetErrorMessage(oPMOS.LastError.ToString, True)
            Exit Sub
        End If

        iReturn = oPMOS.ChangeUserPassword(Session("Site"), txtOldPswd.Text, txtNewPswd.Text)

        If iReturn <> 0 Then
            SetErrorMessage(oPMOS.LastError.ToString)
            Exit Sub
        End If

        Session("PasswordExpired") = "FALSE"
        ' Error trapping is switched off first because Redirect with True ends the response by
        ' raising an abort exception, which the handler would otherwise rethrow as a
        ' password-change failure.
        On Error GoTo 0
        Response.Redirect("Sessions.aspx", True)
        Exit Sub
SubError:
        Throw New Exception("Error changing user password:  " & Err.Number & " " & Err.Description)
    End Sub
End Class
