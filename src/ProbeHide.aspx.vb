''' <summary>
''' Toggles one probe's visibility in the current session. It requires a started session and an
''' SS_ID query value. It passes the brace-wrapped FP_ID to the session object, then returns to
''' Session.aspx.
''' </summary>
Public Class ProbeHide
    Inherits clsBasePage

    Private m_Session As clsSession

    Private Sub GetSessionState()
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If
        m_Session = CType(Session("SessionState"), clsSession)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Dim SS_ID As String
        Dim FP_ID As String

        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If
        FP_ID = Request.QueryString("FP_ID")
        GetSessionState()
        ' FP_ID is not checked, so a missing value reaches ShowHideProbe as "{}".
        m_Session.ShowHideProbe("{" & FP_ID & "}")

        Response.Redirect("Session.aspx", True)

    End Sub


End Class
