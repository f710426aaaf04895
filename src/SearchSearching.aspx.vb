' Runs a polling "Searching" page that prepares a category search and stores it in the shared
' clsSearchSession. Each load first confirms the session has started, then bumps a wait counter
' and calls ProcessMessage. ProcessMessage builds a clsPMISGroup from session credentials, calls
' Init and then CalculateCategory, and saves the counts, reset results and search object. On a
' nonzero result the page shows the error and sets Session("SearchSearching") to "NO". On success
' it clears that flag and redirects to Search.aspx. A meta refresh reloads the page every five
' seconds while waiting stays true.
#Region " Imports "

Imports System
Imports PMISGroup
Imports PMTranslate
Imports System.Data.SqlClient
Imports System.Web.UI

#End Region

Public Class SearchSearching
	Inherits clsBasePage

#Region " Web Form Designer Generated Code "

	Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
	Protected WithEvents mtaRefresh As System.Web.UI.WebControls.Literal
	Protected WithEvents theBody As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents frmSearchSearching As System.Web.UI.HtmlControls.HtmlForm
	Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
	Protected WithEvents btnCtlReturn As System.Web.UI.WebControls.Button
	Protected WithEvents btnClose As System.Web.UI.WebControls.Button

#End Region

	Private m_LastError As String
	Private m_Session As clsSearchSession


#Region " SearchSessionState "
	''' <summary>
	''' Creates the shared state once per session, then always reads it back from Session, so
	''' m_Session is the same instance other pages see.
	''' </summary>
	Private Sub GetSearchSessionState()
		If Session("SearchSessionState") Is Nothing Then
			m_Session = New clsSearchSession
			Session("SearchSessionState") = m_Session
		End If
		m_Session = CType(Session("SearchSessionState"), clsSearchSession)
	End Sub
#End Region

#Region " Page_Load "
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim blnWaiting As Boolean
		Dim lngError As Integer

		On Error GoTo Error_Renamed

		' Redirect with True ends the response, so nothing below runs for an unstarted session.
		If Session("Started") Is Nothing Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If

		If Not Page.IsPostBack Then
			theBody.Style.Add("BACKGROUND-IMAGE", CStr((Session("LogonBackground"))))
			btnCtlReturn.Enabled = False
			If Session("CloseDisable") = "ON" Then
				btnClose.Enabled = False
			End If

		End If

		Call GetSearchSessionState()


		mtaRefresh.Text = ""

		' "NO" marks an aborted search, so later loads, including button postbacks, skip searching
		' and only re-enable the return button.
		If Session("SearchSearching") = "NO" Then
			btnCtlReturn.Enabled = True
			Exit Sub
		End If

		lblError.Text = ""
		lblError.Visible = False

		' The counter grows on every searching load, so the third load shows "Searching ... (3)".
		Session("WaitCount") = Session("WaitCount") + 1
		lblMessage.Text = "Searching ... (" & Session("WaitCount") & ")"

		lngError = ProcessMessage(blnWaiting)
		If lngError <> 0 Then
			lblError.Text = m_LastError
			lblError.Visible = True
			lblMessage.Text = "Searching has aborted."
			Session("SearchSearching") = "NO"
			btnCtlReturn.Enabled = True
			Exit Sub
		End If

		If blnWaiting Then
			mtaRefresh.Text = "<META http-equiv=""Refresh"" content=""5;url=SearchSearching.aspx"">"
		Else
			Session("SearchSearching") = ""
			Response.Redirect("Search.aspx", True)
		End If

		Exit Sub

Error_Renamed:

		' Rethrows with the VB error number and description so the page name appears in the
		' failure.
		Throw New System.Exception("SearchSearching.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

	End Sub
#End Region

#Region " btnClose_Click "
	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Session("SearchSearching") = ""
		Response.Write("<script>window.top.close();</script>")
	End Sub
#End Region

#Region " btnCtlReturn_Click "
	Private Sub btnCtlReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
		Session("SearchSearching") = ""
		Response.Redirect("Search.aspx")
	End Sub
#End Region

#Region " ProcessMessage "
	Private Function ProcessMessage(ByRef Waiting As Boolean) As Integer

		Dim COMCALL__ As Integer
		Dim iSearchId As Integer
		Dim iMatches As Integer
		Dim iUniverse As Integer
		Dim oSearchObj As clsPMISGroup

		' Defaults to failure and waiting, so every early Exit Function reports an error to
		' Page_Load.
		ProcessMessage = 1
		Waiting = True

		On Error GoTo Error_Renamed

		' Clear the results - a search is to begin
		m_Session.Results.Clear()

		oSearchObj = New clsPMISGroup
		With oSearchObj
			.DSN = CStr((Session("DSN")))
			.DBUserName = CStr((Session("DBUserName")))
			.DBPassword = CStr((Session("DBPassword")))
			.Site = CStr((Session("Site")))
			.UserName = CStr((Session("UserName")))
			.D_ID = CStr((Session("SearchD_ID")))
		End With

		' A nonzero code means failure, and LastError holds the reason.
		COMCALL__ = oSearchObj.Init()
		If COMCALL__ <> 0 Then
			m_LastError = "Unable to perform search. " & oSearchObj.LastError
			Exit Function
		End If

		iSearchId = m_Session.SearchId

		' Universe and match counts come back by reference and are copied into the session below.
		COMCALL__ = oSearchObj.CalculateCategory(iSearchId, Session("ImageCatogoryCode"), Session("ImageCategoryC_ID"), iUniverse, iMatches)
		If COMCALL__ <> 0 Then
			m_LastError = "Unable to calculate search. " & oSearchObj.LastError
			Exit Function
		End If

		m_Session.Matches = iMatches
		m_Session.Universe = iUniverse

		' Initialize search status data
		m_Session.Started = False
		m_Session.Finished = False

		m_Session.Results.Clear()
		m_Session.Results.DisplayPosition = 1

		' Keeps the initialized object in the session so later requests can reuse it without
		' calling Init again.
		m_Session.SearchObject = oSearchObj

		Waiting = False
		Return 0

Error_Renamed:

		' Leaves the return value at 1, so Page_Load shows this message and aborts.
		m_LastError = "Searching failed. " & Err.Description

	End Function
#End Region

End Class
