Public Class ProbeDelete
    Inherits clsBasePage

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        Dim SS_ID As String
        Dim RetVal As Integer
        Dim FP_ID As String

        'get the session id
        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            ReturnToCaller()
            Exit Sub
        End If

        'get the FP_ID
        FP_ID = Request.QueryString("FP_ID")
        If Len(FP_ID) <= 0 Then
            ReturnToCaller()
            Exit Sub
        End If

        If IsPostBack Then Exit Sub

        'delete the probe
        RetVal = DeleteProbe(FP_ID, SS_ID)

        If RetVal <> 0 Then
            SetErrorMessage(m_LastError)
            Exit Sub
        End If

        'everything worked so go back to parent window
        Response.Redirect("SessionDisplay.aspx" & "?SS_ID=" & SS_ID)

    End Sub

    Private Function DeleteProbe(ByRef FP_ID As String, ByRef SS_ID As String) As Integer

        DeleteProbe = 0
        'delete probe
        Dim ProbeDB As New PMFRDB.clsPMFRDB()
        'set the db connection info
        With ProbeDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            'sets convenience methods for setting the username and site
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        DeleteProbe = ProbeDB.ProbeDelete(FP_ID)
        If DeleteProbe <> 0 Then
            m_LastError = ProbeDB.LastError
        Else
            'combine the resultsets
            DeleteProbe = ProbeDB.CombineResultsCalculate(SS_ID, Session.Item("Threshold"))
            If DeleteProbe <> 0 Then
                m_LastError = ProbeDB.LastError
            Else
                DeleteProbe = 0
            End If
        End If

    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'close the window
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Private Sub ReturnToCaller()
        Response.Redirect("Session.aspx", True)
    End Sub
End Class
