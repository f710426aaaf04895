''' <summary>
''' Flips the CombinedHide flag on the user's clsSession and sends the browser back to Session.aspx.
''' Page_Load requires the Started session marker and an SS_ID query value, then GetSessionState
''' fetches or creates the shared session object before the flag is inverted.
''' </summary>
Public Class CombinedHide
    Inherits clsBasePage
    Private m_Session As clsSession

    Private Sub GetSessionState()
        If Me.Session.Item("SessionState") Is Nothing Then
            m_Session = New clsSession()
            Me.Session.Item("SessionState") = m_Session
        End If

        m_Session = CType(Me.Session.Item("SessionState"), clsSession)

    End Sub

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim SS_ID As String

        If Me.Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        SS_ID = Request.QueryString.Item("SS_ID")
        ' Len of a missing query value is 0, so an absent SS_ID and an empty one both redirect.
        If Len(SS_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        GetSessionState()

        If m_Session.CombinedHide = True Then
            m_Session.CombinedHide = False
        Else
            m_Session.CombinedHide = True
        End If

        Response.Redirect("Session.aspx", True)

    End Sub

End Class
