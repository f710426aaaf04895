''' <summary>
''' Marks one probe as selected in the current session, using the SS_ID and FP_ID query values, then
''' returns to Session.aspx. Without a started session it sends the user to FacialRecognition.aspx
''' instead. A missing query value also returns to Session.aspx without selecting anything.
''' </summary>
Public Class ProbeSelect
    Inherits clsBasePage

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Dim SS_ID As String
        Dim FP_ID As String
        Dim lErr As Integer

        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            ReturnToCaller()
            Exit Sub
        End If
        FP_ID = Request.QueryString("FP_ID")
        If Len(FP_ID) <= 0 Then
            ReturnToCaller()
            Exit Sub
        End If
        lErr = SelectProbe(SS_ID, FP_ID)
        If lErr <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If

        ReturnToCaller()
    End Sub

    Private Function SelectProbe(ByRef SS_ID As String, ByRef FP_ID As String) As Integer

        Dim objProbe As clsProbe
        Dim objSession As clsSession

        SelectProbe = 1

        '------------------------------------------------------------------
        '-    if no session, create one                                   -
        '------------------------------------------------------------------
        If Session("SessionState") Is Nothing Then
            objSession = New clsSession
            Session("SessionState") = objSession
        End If
        objSession = CType(Session("SessionState"), clsSession)

        ' The request's SS_ID and the session's own SS_ID are compared after both pass through
        ' StripBrackets. A mismatch ends quietly with 0 and leaves the selection unchanged.
        If StripBrackets(objSession.SS_ID) <> StripBrackets(SS_ID) Then
            SelectProbe = 0
            Exit Function
        End If

        ' The bare query value is wrapped in braces before lookup, e.g. "ABC" becomes "{ABC}". An
        ' id not found in the session's probes also returns 0 without selecting anything.
        objProbe = objSession.Probes.ItemByFP_ID("{" & FP_ID & "}")
        If objProbe Is Nothing Then
            SelectProbe = 0
            Exit Function
        End If
        objSession.Probes.SelectByFP_ID("{" & FP_ID & "}")
        SelectProbe = 0

    End Function

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Writes a script that closes the top-level browser window.
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Private Sub ReturnToCaller()
        Response.Redirect("Session.aspx", True)
    End Sub
End Class
