Option Strict Off
Option Explicit On

Imports PMFRDB
Imports PMUsersDB

Public Class SharedSessionRemove
	Inherits clsBasePage
	
#Region "PageGlobals"
	Dim m_LastError As String
#End Region

    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents SharedSessionRemove As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage

    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button

	
	''' <summary>
	''' Runs on every request, with no postback check. It reads SS_ID and U_ID from the query
	''' string, removes that user from the shared session, and returns to the SharedSessions list
	''' for the same session.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SessionID As String
        Dim lReturn As Integer
		
		'Ensure that the session variables available.
        If Session("Started") Is Nothing Then
            ' The connection settings used below come from Session, so a request without the
            ' Started marker is redirected away before anything else is read.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        SessionID = Request.QueryString("SS_ID")
		If Len(SessionID) <= 0 Then
			Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        Dim UserID As String
        UserID = Request.QueryString("U_ID")
        If Len(UserID) <= 0 Then
            ' With a session id but no user id, the browser goes back to that session's list and
            ' nothing is deleted.
            Response.Redirect("SharedSessions.aspx?SS_ID=" & Server.UrlEncode(SessionID))
            Exit Sub
        End If

		'Delete the user...
		lReturn = DeleteSharedSession(UserID, SessionID)
		' On failure the page does not redirect; it stays here and shows the message taken from
		' the database library.
		If lReturn <> 0 Then
			SetErrorMessage(m_LastError)
            Exit Sub
        End If

		Response.Redirect("SharedSessions.aspx?SS_ID=" & Server.UrlEncode(SessionID))
	End Sub
	
	''' <summary>
	''' Returns 0 on success and 1 on failure, and on failure copies the library's LastError into
	''' m_LastError. UnSharedUser takes the session id first, the reverse of this function's
	''' parameter order.
	''' </summary>
	Private Function DeleteSharedSession(ByRef U_ID As String, ByRef SS_ID As String) As Integer
		Dim objFR As PMFRDB.clsPMFRDB
		Dim lReturn As Integer
        ' Starts as failure, so the jump to ExitRoutine reports 1; it becomes 0 only after
        ' UnSharedUser succeeds.
        Dim lErrorNumber As Integer = 1

        objFR = New PMFRDB.clsPMFRDB
        With objFR
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        lReturn = objFR.UnSharedUser(SS_ID, U_ID)
        If lReturn <> 0 Then
            m_LastError = objFR.LastError
            GoTo ExitRoutine
        End If

        lErrorNumber = 0

ExitRoutine:
        objFR = Nothing
        DeleteSharedSession = lErrorNumber
    End Function
	
	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Response.Write("<"  & "script>window.top.close();<" & "/script>")
	End Sub
End Class
