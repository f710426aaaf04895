''' <summary>
''' Hosts a probe upload for one session. On the first request it needs a started session and an
''' SS_ID query value, copies the session id, site and user name into hidden fields, and puts the
''' absolute ProbeInsert.asmx URL and an "ERROR" default into other hidden fields. On a post that
''' carries txtOKCancel, the value "ERROR" shows the error label and enables the return button, and
''' any other value redirects to SessionDisplay.aspx for the same SS_ID.
''' </summary>
Public Class ProbeAddMulti
    Inherits clsBasePage

#Region " Web Form Designer Generated Code "

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents frmProbeAddMulti As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblProbeUpload As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLoadingControl As System.Web.UI.WebControls.Label
    Protected WithEvents btnCtlReturn As System.Web.UI.WebControls.Button
    Protected WithEvents lblErrorCtl As System.Web.UI.WebControls.Label
    Protected WithEvents lblUploading As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblURL As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtOKCancel As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtSS_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtSite As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUserName As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtResultType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtRedirect As System.Web.UI.HtmlControls.HtmlInputHidden

#End Region

    Private m_LastError As String
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session.Item("Started") Is Nothing Then
            ' The page depends on the Session "Site" and "UserName" values, so it leaves before
            ' reading them.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        Dim url As Uri
        Dim AspxServiceUrl As Uri


        'check the OKCancel Val
        If Not Request.Form("txtOKCancel") Is Nothing Then
            ' This check runs before the IsPostBack test, so every post that contains the field
            ' ends here. The field starts as "ERROR", so a post where it was never changed counts
            ' as a failure.
            If Request.Form("txtOKCancel") = "ERROR" Then
                'an error occurred so display the error
                DisplayError("An error occurred while uploading the probe.")
                Exit Sub
            Else
                'every other return is considered a success
                Response.Redirect("SessionDisplay.aspx" & "?SS_ID=" & txtSS_ID.Value)
                Exit Sub
            End If
        End If

        If Not Page.IsPostBack Then
            Dim SS_ID As String

            'get the session id
            SS_ID = Request.QueryString("SS_ID")
            ' Len treats Nothing as length 0, so a missing SS_ID and an empty SS_ID both go back
            ' to Session.aspx.
            If Len(SS_ID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If

            '*********************
            'these 3 variables must be set by every page
            '*********************
            txtSS_ID.Value = SS_ID
            txtSite.Value = Session("Site")
            txtUserName.Value = Session("UserName")
            '*********************

            'Controls
            url = New Uri(Request.Url.GetLeftPart(UriPartial.Authority) + Request.ApplicationPath)
            AspxServiceUrl = New Uri(url, Page.ResolveUrl("ProbeInsert.asmx"))

            lblURL.Value = AspxServiceUrl.ToString
            lblUploading.Value = "UPLOADING"
            txtOKCancel.Value = "ERROR"


            lblErrorCtl.Visible = False

        End If
    End Sub

    Private Sub DisplayError(ByRef Message As String)
        lblErrorCtl.Text = Message
        lblErrorCtl.Visible = True
        ' After a failure, the enabled button is the way back to Session.aspx.
        btnCtlReturn.Enabled = True
    End Sub

    Private Sub btnCtlReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Response.Redirect("Session.aspx", True)
    End Sub
End Class
