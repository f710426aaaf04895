Option Strict Off
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports PMFRDB
Imports PMLogDB

Partial Public Class Remove
	Inherits clsBasePage

	''' <summary>
	''' Holds the clsSession from session state; set by GetSessionState.
	''' </summary>
	Private m_Session As clsSession

	''' <summary>
	''' Creates the clsSession on first use and stores it under SessionState, so later requests
	''' share one instance.
	''' </summary>
	Private Sub GetSessionState()
		Dim aSession As clsSession

		If Session("SessionState") Is Nothing Then

			aSession = New clsSession
			Session("SessionState") = aSession

		End If

		m_Session = CType(Session("SessionState"), clsSession)

	End Sub

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim lRet As Integer
		Dim sSS_ID As String
		Dim sO_ID As String
		Dim oRemove As PMFRDB.clsPMFRDB

		' Requests from sessions that were never started go back to the start page.
		If Session.Item("Started") Is Nothing Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If

		' Both SS_ID and O_ID must be in the query string; if either is missing, the user returns
		' to Session.aspx.
		sSS_ID = Request.QueryString("SS_ID")
		If Len(sSS_ID) <= 0 Then
			Response.Redirect("Session.aspx", True)
			Exit Sub
		End If

		sO_ID = Request.QueryString("O_ID")
		If Len(sO_ID) <= 0 Then
			Response.Redirect("Session.aspx", True)
			Exit Sub
		End If

		oRemove = New PMFRDB.clsPMFRDB
		oRemove.DSN = Session.Item("DSN")
		oRemove.DBUserName = Session.Item("DBUserName")
		oRemove.DBPassword = Session.Item("DBPassword")
		oRemove.Site = Session.Item("Site")
		oRemove.UserName = Session.Item("UserName")
		lRet = oRemove.RemoveImage(sSS_ID, sO_ID)

		GetSessionState()

		' The in-memory session entry is removed using the O_ID wrapped in braces.
		m_Session.RemoveByOID("{" & sO_ID & "}")

		Response.Redirect("Session.aspx", True)
	End Sub

End Class
