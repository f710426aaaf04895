''' <summary>
''' Lets a user view and edit the comment on one probe, which the FP_ID query value identifies. On
''' the first load it reads the comment from the clsProbe cached in the session's clsSession and
''' fills the text box. On Save it writes the text to the database through clsPMFRDB. Only when that
''' succeeds does it copy the text into the cached probe and return to Session.aspx. The hidden
''' txtFP_ID field carries the FP_ID across postbacks.
''' </summary>
Public Class Comment
    Inherits clsBasePage

    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents theBody As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmComment As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents lblComment As System.Web.UI.WebControls.Label
    Protected WithEvents txtComment As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFP_ID As System.Web.UI.HtmlControls.HtmlInputHidden

    Private m_LastError As String

    Private m_Session As clsSession

    ''' <summary>
    ''' Creates a clsSession and stores it under "SessionState" when none exists, then reads it
    ''' back. m_Session then refers to the object the session holds, so later edits to its probes
    ''' last beyond this request.
    ''' </summary>
    Private Sub GetSessionState()
        If Session.Item("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session.Item("SessionState") = m_Session
        End If

        m_Session = Session.Item("SessionState")
    End Sub


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any runtime error below is rethrown as an exception that carries the VB error number and
        ' description.
        On Error GoTo ErrHandler

        If Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        ' Setup runs on the first request only, so on postbacks the text box keeps what the user
        ' typed instead of being reset to the stored comment.
        If Page.IsPostBack = False Then
            Logo.Src = Session.Item("Logo")

            If Session.Item("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            Dim FP_ID As String
            Dim CommentText As String

            FP_ID = Request.QueryString.Item("FP_ID")
            ' Without an FP_ID there is no probe to edit, so the user is sent back to
            ' Session.aspx.
            If Len(FP_ID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If
            txtFP_ID.Value = FP_ID

            GetSessionState()

            Dim Probe As clsProbe

            ' Probes are keyed with braces around the id, so FP_ID "ABC" is looked up as "{ABC}".
            ' An unknown id leaves the text box empty.
            Probe = m_Session.Probes.ItemByFP_ID("{" & txtFP_ID.Value & "}")
            If Not Probe Is Nothing Then
                CommentText = Probe.Comment
                txtComment.Text = CommentText
            End If
        End If

        Exit Sub
ErrHandler:
        Throw New Exception("Comment.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write(("<script>" & "window.top.close();" & "</script>"))
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim iReturn As Integer
        Dim Probe As clsProbe

        GetSessionState()
        ' SaveComment returns 0 on success, and 1 with m_LastError set on failure.
        iReturn = SaveComment(txtFP_ID.Value, txtComment.Text)
        If iReturn <> 0 Then
            SetErrorMessage(m_LastError, False)
        Else
            ' The cached probe is changed only after the database call reports success, so the
            ' session copy does not show text that failed to save.
            Probe = m_Session.Probes.ItemByFP_ID("{" & txtFP_ID.Value & "}")
            If Not Probe Is Nothing Then
                Probe.Comment = txtComment.Text
            End If

            Response.Redirect("Session.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Sends the comment to the database with connection and user details taken from the session.
    ''' It reads txtFP_ID and txtComment directly. A nonzero database result or a runtime error
    ''' yields 1 with m_LastError set.
    ''' </summary>
    Private Function SaveComment(ByRef FP_ID As String, ByRef Comment As String) As Integer
        On Error GoTo ErrHandler

        Dim PMFRDB As PMFRDB.clsPMFRDB

        PMFRDB = New PMFRDB.clsPMFRDB
        With PMFRDB
            .DSN = Session.Item("DSN")
            .DBUserName = Session.Item("DBUserName")
            .DBPassword = Session.Item("DBPassword")
            .Site = Session.Item("Site")
            .UserName = Session.Item("UserName")
        End With

        Dim iReturn As Integer

        iReturn = PMFRDB.SearchCommentFP_ID(txtFP_ID.Value, txtComment.Text)

        If iReturn <> 0 Then
            m_LastError = PMFRDB.LastError
            Return 1
        End If

        Return 0
ErrHandler:
        m_LastError = "SaveComment failed. " & Err.Description
        Return 1
    End Function
End Class
