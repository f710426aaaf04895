' Queues a request for the subject and photo named in the query string as a delimited message in
' the request database, then sends the browser to a waiting page. Page_Load checks the session and
' parameters, and PostMessage validates and packs them and calls AddMessage. The message number it
' hands back goes into the redirect.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class AutoPose
	Inherits clsBasePage


	''' <summary>
	''' Failure text set by PostMessage and shown by Page_Load.
	''' </summary>
	Private m_LastError As String
	Private m_Session As clsSession

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim Angle As String
		Dim FPID As String
		Dim SSID As String
		Dim MessageNum As Integer
		Dim lResult As Integer
		If Me.Session.Item("Started") Is Nothing Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If
		SSID = Request.QueryString("SS_ID")
		If Len(SSID) <= 0 Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If
		FPID = Request.QueryString("FP_ID")
		If Len(FPID) <= 0 Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If
		Angle = Request.QueryString("Angle")
		' A missing Angle defaults to "F" instead of redirecting like the two IDs.
		If Len(Angle) <= 0 Then Angle = "F"
		lResult = PostMessage(SSID, FPID, Angle, MessageNum)
		If lResult <> 0 Then
			SetErrorMessage(m_LastError, True)
			Exit Sub
		End If
		' These session flags are written only after a successful post.
		Me.Session.Item("WaitCount") = 1
		Me.Session.Item("Waiting") = "YES"
		Response.Redirect("Waiting.aspx?SS_ID=" & Server.UrlEncode(SSID) & "&MessageId=" & MessageNum)
	End Sub

	Private Function PostMessage(ByRef SS_ID As String, ByRef FP_ID As String, ByRef Angle As String, ByRef MessageNum As Integer) As Integer
		Dim sTemp As String
		Dim oSearchSubjects As PMRequestDB.clsPMRequestDB
		Dim lResponse As Integer
		Const cFunctionName As String = "PostMessage"
		PostMessage = 1
		On Error GoTo ErrorHandler
		' A semicolon or equals sign in any value would break the key=value layout built below, so
		' such values are refused before any database work.
		If HasFieldDelimiter(FP_ID) OrElse HasFieldDelimiter(SS_ID) OrElse HasFieldDelimiter(Angle) Then
			m_LastError = "PostMessage failed. Invalid parameter value."
			PostMessage = 1
			Exit Function
		End If
		oSearchSubjects = New PMRequestDB.clsPMRequestDB
		With oSearchSubjects
			.DSN = Me.Session.Item("DSN")
			.DBUserName = Me.Session.Item("DBUserName")
			.DBPassword = Me.Session.Item("DBPassword")
		End With
		' For example, FP_ID 7, SS_ID 12 and the default angle give "FP_ID=7;SS_ID=12;Angle=F".
		sTemp = "FP_ID=" & FP_ID & ";" & _
		   "SS_ID=" & SS_ID & ";" & _
		   "Angle=" & Angle
		' MessageNum is passed by reference so AddMessage can set it for the redirect, and a
		' nonzero response is a failure.
		lResponse = oSearchSubjects.AddMessage(Me.Session.Item("AutoPoseCorrectionServerId"), Me.Session.Item("AutoPoseCorrectionClient"), sTemp, MessageNum)
		If lResponse <> 0 Then
			m_LastError = oSearchSubjects.LastError
			PostMessage = 1
			Exit Function
		End If
		PostMessage = 0
		Exit Function
ErrorHandler:
		m_LastError = "PostMessage failed. " & Err.Description
		PostMessage = 1
	End Function

	Private Shared Function HasFieldDelimiter(ByVal value As String) As Boolean
		If value Is Nothing Then Return False
		' Nothing counts as having no delimiter.
		Return value.IndexOfAny(New Char() {";"c, "="c}) >= 0
	End Function

End Class
