#Region " Imports "
Imports PMDeviceRegDB
Imports DB
#End Region

''' <summary>
''' Decides whether this machine may go on to logon by checking its record in the device
''' registration database. Page_Load sends requests without a "Started" session value to
''' FacialRecognition.aspx. On first load, and again on each Check Registration click, it runs
''' CheckRegistration, using the host and user names from two hidden form fields and the database
''' credentials held in session. A zero result redirects to Logon.aspx. Any other result shows
''' m_LastError, which every failing path sets. An unknown host gets a new record inserted but is
''' still refused.
''' </summary>
Public Class RegistrationCheck
	Inherits clsBasePage

#Region " Controls "
	'''<summary>
	'''StyleSheet control.
	'''</summary>
	Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal

	'''<summary>
	'''theBody control.
	'''</summary>
	Protected WithEvents theBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

	'''<summary>
	'''frmRegistrationCheck control.
	'''</summary>
	Protected WithEvents frmRegistrationCheck As Global.System.Web.UI.HtmlControls.HtmlForm

	'''<summary>
	'''tblControl control.
	'''</summary>
	Protected WithEvents tblControl As Global.System.Web.UI.HtmlControls.HtmlTable

	'''<summary>
	'''Logo control.
	'''</summary>
	Protected WithEvents Logo As Global.System.Web.UI.HtmlControls.HtmlImage

	'''<summary>
	'''lblError control.
	'''</summary>
	Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

	'''<summary>
	'''btnRegistrationCheck control.
	'''</summary>
	Protected WithEvents btnRegistrationCheck As Global.System.Web.UI.WebControls.Button

	'''<summary>
	'''btnClose control.
	'''</summary>
	Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button

	'''<summary>
	'''lblLocalUserName control.
	'''</summary>
	Protected WithEvents lblLocalUserName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

	'''<summary>
	'''lblHostName control.
	'''</summary>
	Protected WithEvents lblHostName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
#End Region

#Region " Private Declarations "
	''' <summary>
	''' Set on every path of CheckRegistration that returns 1, and read by the caller straight
	''' afterwards to show the reason.
	''' </summary>
	Private m_LastError As String
#End Region

#Region " Page_Load "
	Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
		If (Me.Session("Started") Is Nothing) Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If

		' The label is cleared on every request, so a message only appears on the request that
		' produced it.
		lblError.Text = ""
		lblError.Visible = False

		If (Me.Page.IsPostBack = False) Then
			Dim intResult As Integer

			intResult = CheckRegistration()
			' The Integer is tested as a Boolean: any non-zero result counts as failure, and only
			' 0 leads to logon.
			If (intResult) Then
				SetErrorMessage(m_LastError, False, Nothing)
			Else
				Response.Redirect("Logon.aspx")
			End If
		End If
	End Sub
#End Region

#Region " Check Registration "
	Private Function CheckRegistration() As Integer
		Dim astrColumns() As String
		Dim astrValues() As String
		Dim iRows As Integer
		Dim iReturn As Integer
		Dim iStatusIndex As Integer
		Dim iStatus As Integer
		Dim iReturnMsgIndex As Integer
		Dim strMessage As String

		' With no host name there is nothing to look up, so the user is asked to click the button
		' and 1 is returned.
		If (Len(lblHostName.Value) <= 0) Then
			m_LastError = "Please click the Check Registration button so that the software can check the registration of this machine."
			Return 1
		End If

		With New clsPMDeviceRegDB
			.DBPassword = CStr(Me.Session("DBPassword"))
			.DBUserName = CStr(Me.Session("DBUserName"))
			.DSN = CStr(Me.Session("DSN"))

			' Records are keyed by "PC" plus the host name, so host "LAB01" is looked up as
			' "PCLAB01". The column names and values come back in two parallel arrays.
			iReturn = .Retrieve("PC" & lblHostName.Value, astrColumns, astrValues, iRows)
			If (iReturn <> 0) Then
				m_LastError = .LastError
				Return 1
			End If

			If (iRows <= 0) Then
				' With no row found, a record is inserted with type "PC", the local user name and
				' the same prefixed key. Even if the insert succeeds, 1 is returned, so access
				' waits until a later check finds an approved status.
				iReturn = .Insert(lblHostName.Value, "PC", lblLocalUserName.Value, "PC" & lblHostName.Value, "", strMessage)
				If (iReturn) Then
					m_LastError = .LastError
					Return 1
				Else
					m_LastError = "This machine ('" & lblHostName.Value & "') is not known."
					Return 1
				End If
			End If

			' The result is treated as one-based: 0 or less means absent, and 1 is subtracted
			' before indexing, so 3 reads astrValues(2).
			iStatusIndex = FindIndex(astrColumns, "Status")
			If iStatusIndex <= 0 Then
				m_LastError = "The Status Column could not be found."
				Return 1
			End If

			iStatusIndex -= 1
			iStatus = CInt(astrValues(iStatusIndex))
			' Status 0 is pending, 1 is the only value that returns 0, 2 is failed, and anything
			' else is unknown. A non-numeric value makes CInt throw before these checks.
			If (iStatus < 0 Or iStatus > 2) Then
				m_LastError = "This machine ('" & lblHostName.Value & "') has an unknown status."
				Return 1
			ElseIf (iStatus = 0) Then
				m_LastError = "The registration for this machine ('" & lblHostName.Value & "') is pending approval."
				Return 1
			ElseIf (iStatus = 1) Then
				Return 0
			Else
				iReturnMsgIndex = FindIndex(astrColumns, "ReturnMsg")
				If iReturnMsgIndex <= 0 Then
					m_LastError = "The ReturnMsg Column could not be found."
					Return 1
				End If

				iReturnMsgIndex -= 1
				' For a failed registration the stored ReturnMsg is shown. If it is empty, a
				' generic failure text naming the host is used instead.
				m_LastError = astrValues(iReturnMsgIndex)
				If (Len(m_LastError) <= 0) Then
					m_LastError = "The registration for this machine ('" & lblHostName.Value & "') has failed."
				End If
				Return 1
			End If
		End With
	End Function
#End Region

#Region " btnRegistrationCheck_Click "
	Private Sub btnRegistrationCheck_Click(sender As System.Object, e As System.EventArgs) Handles btnRegistrationCheck.Click
		Dim intResult As Integer

		intResult = CheckRegistration()
		If (intResult) Then
			SetErrorMessage(m_LastError, False, Nothing)
		Else
			Response.Redirect("Logon.aspx")
		End If
	End Sub
#End Region

#Region " btnClose_Click "
	Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
		' Only writes a script that closes the top browser window; no server state changes.
		Me.Response.Write("<script>window.top.close();</script>")
	End Sub
#End Region

End Class
