''' <summary>
''' Hides, unhides or deletes one stored session for a logged-in user, then returns to the sessions
''' list. Page_Load sends anyone without the Started session flag to FacialRecognition.aspx, and
''' goes straight back to Sessions.aspx when the query string has no SS_ID. Otherwise DeleteSession
''' builds a clsPMFRDB from the DSN, credentials, site and user name held in session state. It picks
''' the call from the Action query value: exactly "Hide" or "UnHide" selects those calls, and any
''' other value, including none, deletes. A nonzero result leaves its text in m_LastError, which
''' Page_Load shows on the page instead of redirecting.
''' </summary>
Public Class SessionDelete
	Inherits clsBasePage

#Region " Web Form Designer Generated Code "

	Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
	Protected WithEvents theBody As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents frmSessionDelete As System.Web.UI.HtmlControls.HtmlForm
	Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents btnClose As System.Web.UI.WebControls.Button

#End Region

	Private m_LastError As String

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		If (Session("Started") Is Nothing) Then

			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub

		End If

		Dim sSS_ID As String
		Dim sAction As String
		Dim lRetVal As Integer

		sSS_ID = Request.QueryString("SS_ID")
		If (Len(sSS_ID) <= 0) Then

			ReturnToCaller()
			Exit Sub

		End If

		sAction = Request.QueryString("Action")

		lRetVal = DeleteSession(sSS_ID, sAction)
		If (lRetVal <> 0) Then

			SetErrorMessage(m_LastError, True)
			Exit Sub

		End If

		ReturnToCaller()

	End Sub

	Private Function DeleteSession(ByRef SS_ID As String, ByRef Action As String) As Integer

		Const THIS_PROC As Integer = 1

		On Error GoTo LocalError

		Dim lRetVal As Integer
		Dim foRet As PMFRDB.clsPMFRDB

		foRet = New PMFRDB.clsPMFRDB
		With foRet

			.DSN = Session("DSN")
			.DBUserName = Session("DBUserName")
			.DBPassword = Session("DBPassword")

			.Site = Session("Site")
			.UserName = Session("UserName")

		End With

		If (Action = "Hide") Then

			lRetVal = foRet.SessionHide(SS_ID)

		ElseIf (Action = "UnHide") Then

			lRetVal = foRet.SessionUnHide(SS_ID)

		Else

			lRetVal = foRet.SessionDelete(SS_ID)

		End If
		If (lRetVal <> 0) Then

			m_LastError = foRet.LastError
			DeleteSession = THIS_PROC
			Exit Function

		End If

		Exit Function

LocalError:

		m_LastError = "SessionDelete.aspx (DeleteSession) failed. " & Err.Description
		DeleteSession = THIS_PROC
		Exit Function

	End Function

	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Response.Write("<script>window.top.close();</script>")
	End Sub

	Private Sub ReturnToCaller()
		Response.Redirect("Sessions.aspx", True)

	End Sub

End Class
