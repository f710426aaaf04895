Option Strict Off
Option Explicit On 
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Printing
Imports System.Web.Mail

Imports PMFRDB
Imports PMDatabasesDB
Imports PMSearchDB
Imports PMRecordDB
Imports PMRecord

Partial Public Class Relational
	Inherits clsBasePage

	''' <summary>
	''' Runs on every request. Any request without a live session, Site or UserName is sent back to
	''' FacialRecognition.aspx before the page touches session data. Len of a missing session item
	''' is 0, so absent keys are caught too.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		If Me.Session.IsNewSession Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If

		If Len(Session("Site")) <= 0 Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If

		If Len(Session("UserName")) <= 0 Then
			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub
		End If

		' The error label is cleared on each request, so a message from SetErrorMessage shows only
		' for the request that raised it.
		lblError.Text = ""
		lblError.Visible = False

		If Not Page.IsPostBack Then
			Dim lRet As Integer
			Dim aDBLevel As New clsDBLevel
			Dim oDBLevels As New Collection

			' DB_Search_Level holds the stack of clsDBLevel entries that the relational drill-down
			' pushes and pops. Without it the form frame is hidden and nothing else loads.
			If Session.Item("DB_Search_Level") IsNot Nothing Then
				oDBLevels = CType(Session("DB_Search_Level"), Collection)
			Else
				SetErrorMessage("Unable to retrieve database information for session.", True, Nothing)
				frameForm.Visible = False
				Exit Sub
			End If

			' Collection is 1-based, so Item(Count) is the last level pushed, which is the
			' database this page currently edits.
			aDBLevel = CType(oDBLevels.Item(oDBLevels.Count), clsDBLevel)

			' Frame size follows the client screen width: 2000 gives 790x592, 1600 gives 745x559,
			' and 1200 gives 655x491. At 1100 or less no size attributes are added.
			If Session.Item("ScreenWidth") > 1890 Then
				frameForm.Attributes.Add("height", "790")
				frameForm.Attributes.Add("width", "592")
			ElseIf Session.Item("ScreenWidth") > 1500 Then
				frameForm.Attributes.Add("height", "745")
				frameForm.Attributes.Add("width", "559")
			ElseIf Session.Item("ScreenWidth") > 1100 Then
				frameForm.Attributes.Add("height", "655")
				frameForm.Attributes.Add("width", "491")
			End If

			' The embedded TabbedForm page renders the search form for the current level's D_ID.
			frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & aDBLevel.D_ID)
			' The client handler's return value decides whether the postback to btnFind_Click goes
			' ahead.
			btnFind.Attributes.Add("onclick", "return btnFind_onclick();")
			' The current D_ID is copied into a hidden field for client script.
			txttempD_ID.Value = aDBLevel.D_ID

			' Retrieve_DBInfo shows its own error message, so a nonzero result only stops further
			' setup.
			lRet = Retrieve_DBInfo(aDBLevel.D_ID)
			If lRet <> 0 Then
				Exit Sub
			End If
		End If
	End Sub

	''' <summary>
	''' Looks up the database record for D_ID and shows its Description in lblDBDesc. Returns 0 on
	''' success and 1 after showing an error. Runtime errors jump to ErrorHandler and are rethrown
	''' as an exception.
	''' </summary>
	Private Function Retrieve_DBInfo(ByVal D_ID As String) As Integer

		On Error GoTo ErrorHandler
		Dim lRet As Integer
		Dim sFields() As String
		Dim sFilled() As String
		Dim lFilled As Long
		Dim alIndex As Long
		Dim lDescIndex As Long

		Dim oDatabases As New PMDatabasesDB.clsPMDatabasesDB

		oDatabases.DSN = Session.Item("DSN")
		oDatabases.DBUserName = Session.Item("DBUserName")
		oDatabases.DBPassword = Session.Item("DBPassword")

		oDatabases.Site = Session.Item("Site")
		oDatabases.UserName = Session.Item("UserName")
		' Retrieve fills sFields with field names and sFilled with the matching values at the same
		' index, and sets lFilled to the number of rows found.
		lRet = oDatabases.Retrieve(D_ID, sFields, sFilled, lFilled)

		If lRet <> 0 Then
			SetErrorMessage(oDatabases.LastError.ToString, True, Nothing)
			Return 1
		End If

		' Exactly one matching database is required; zero rows and several rows are both reported
		' as errors.
		If lFilled < 1 Then
			SetErrorMessage("No database found for D_ID:  " & D_ID & ".", True, Nothing)
			Return 1
		End If

		If lFilled > 1 Then
			SetErrorMessage("More than one database found for D_ID:  " & D_ID & ".", True, Nothing)
			Return 1
		End If

		' Finds the index of the Description field. If no field has that name, lDescIndex stays 0
		' and the first value is used.
		For alIndex = 0 To UBound(sFields)
			If sFields(alIndex) = "Description" Then
				lDescIndex = alIndex
				Exit For
			End If
		Next

		If sFilled(lDescIndex) = "" Then
			lblDBDesc.Visible = False
		Else
			lblDBDesc.Text = sFilled(lDescIndex)
		End If

		Return 0
ErrorHandler:
		Throw New Exception("Error retrieving database information:  " & CStr(Err.Number) & " " & Err.Description)
	End Function

	''' <summary>
	''' Drills into a related database. It saves the current level's search values, pushes a new
	''' level for the chosen context, and reloads this page so Page_Load shows the new level's form.
	''' </summary>
	Public Sub Relational_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Dim lRet As Integer
		Dim lSearchID As Integer
		Dim aDBLevel As clsDBLevel
		Dim oDBLevels As Collection
		Dim oRecord As clsPMRecord
		Dim oRecordDB As PMRecordDB.clsPMRecordDB
		Dim oSearchDB As PMSearchDB.clsPMSearchDB
		Dim sErrorDescription As String
		Dim sD_ID As String
		Dim sContext As String = ""
		Dim sDatabase As String = ""
		Dim sValue As String
		Dim alIndex As Long
		Dim sXMLData As String
		Dim D_ID_Name As String

		sValue = txttempRelational.Value

		' The hidden field carries "context;database", split at the first semicolon: "A;B" gives
		' context "A" and database "B". With no semicolon both parts stay empty and the error
		' below is shown.
		alIndex = sValue.IndexOf(";")
		If alIndex > -1 Then
			sContext = sValue.Substring(0, alIndex)
			sDatabase = sValue.Substring(alIndex + 1)
		End If

		If sContext = "" Or sDatabase = "" Then
			SetErrorMessage("Unable to retrieve relational information from template.", True, Nothing)
			Exit Sub
		End If

		oDBLevels = CType(Session("DB_Search_Level"), Collection)
		' A relational level exists only when the stack holds more than one entry. The top level's
		' Top_D_ID and D_ID become the new level's top and parent.
		If oDBLevels.Count > 1 Then
			aDBLevel = CType(oDBLevels.Item(oDBLevels.Count), clsDBLevel)
			sD_ID = aDBLevel.Top_D_ID
			D_ID_Name = aDBLevel.D_ID

		Else
			SetErrorMessage("Unable to retrieve current relational database information.", True, Nothing)
			Exit Sub
		End If

		lSearchID = Session("SearchID")

		' CreateSearch prepares the search, record and record-database objects for the current
		' level. lSearchID is then written back to the session, so every level shares one search.
		lRet = CreateSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("SI_ID"), Session("UserName"), Session("Password"), oSearchDB, oRecordDB, oRecord, lSearchID, aDBLevel.D_ID, aDBLevel.Top_D_ID, aDBLevel.Parent_D_ID, sErrorDescription)
		If lRet <> 0 Then
			SetErrorMessage(sErrorDescription, True, Nothing)
			Exit Sub
		End If

		' Session.Add replaces any existing SearchID value.
		Session.Add("SearchID", lSearchID)


		' The search values entered in the frame arrive as XML in a hidden field and are saved
		' against the current level before it is left.
		sXMLData = txttempXMLData.Value.ToString

		lRet = SaveSearchValues(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Password"), Session("Language"), oRecordDB, oRecord, oSearchDB, sXMLData, lSearchID, sErrorDescription)
		If lRet <> 0 Then
			SetErrorMessage(sErrorDescription, True, Nothing)
			Exit Sub
		End If

		' The new level is identified only by database IDs; its record IDs start empty.
		aDBLevel = New clsDBLevel
		aDBLevel.D_ID = sContext
		aDBLevel.Parent_D_ID = D_ID_Name
		aDBLevel.Top_D_ID = sD_ID
		aDBLevel.R_ID = ""
		aDBLevel.Parent_R_ID = ""
		aDBLevel.Top_R_ID = ""

		If oDBLevels Is Nothing Then
			SetErrorMessage("Unable to retrieve top level database information.", True, Nothing)
			Exit Sub
		End If

		' Collection keys must be unique, so if sContext is already a key, the level is added
		' without one rather than raising a duplicate-key error.
		If oDBLevels.Contains(sContext) Then
			oDBLevels.Add(aDBLevel)
		Else
			oDBLevels.Add(aDBLevel, sContext,  ,)
		End If

		Response.Redirect("Relational.aspx", True)

	End Sub

	''' <summary>
	''' Pops the current level without saving. If more than one level remains, the page reloads for
	''' the level below. Otherwise the user goes back to Lineup.aspx in the stored search mode,
	''' using "0" when SM_ID is empty.
	''' </summary>
	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Dim aDBLevel As New clsDBLevel
		Dim oDBLevels As New Collection

		If Session.Item("DB_Search_Level") IsNot Nothing Then
			oDBLevels = CType(Session("DB_Search_Level"), Collection)
		Else
			SetErrorMessage("Unable to retrieve database information for session.", True, Nothing)
			frameForm.Visible = False
			Exit Sub
		End If

		If oDBLevels.Count > 1 Then
			oDBLevels.Remove(oDBLevels.Count)
			If oDBLevels.Count > 1 Then
				Response.Redirect("Relational.aspx", True)
			Else
				Dim aSearchMode As clsSearchMode

				aSearchMode = CType(Session("SearchMode"), clsSearchMode)
				Dim SM_ID As String
				If aSearchMode.SM_ID <> "" Then
					SM_ID = aSearchMode.SM_ID
				Else
					SM_ID = "0"
				End If
				Response.Redirect("Lineup.aspx?Mode=" & SM_ID, True)
			End If
		Else
			SetErrorMessage("Database Search Level status incorrect.", True, Nothing)
			Exit Sub
		End If
	End Sub

	''' <summary>
	''' Saves the current level's search values through Search_DB, then pops the level exactly as
	''' btnClose_Click does. A failed save leaves the stack unchanged, and the error shown by
	''' Search_DB stays on the page.
	''' </summary>
	Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
		Dim lRet As Integer
		Dim aDBLevel As New clsDBLevel
		Dim oDBLevels As New Collection

		If Session.Item("DB_Search_Level") IsNot Nothing Then
			oDBLevels = CType(Session("DB_Search_Level"), Collection)
		Else
			SetErrorMessage("Unable to retrieve database information for session.", True, Nothing)
			frameForm.Visible = False
			Exit Sub
		End If

		If oDBLevels.Count > 1 Then
			aDBLevel = CType(oDBLevels.Item(oDBLevels.Count), clsDBLevel)
		Else
			SetErrorMessage("Unable to retrieve relational database information.", True, Nothing)
			Exit Sub
		End If

		lRet = Search_DB(aDBLevel.D_ID, aDBLevel.Parent_D_ID, aDBLevel.Top_D_ID)

		If lRet <> 0 Then
			Exit Sub
		End If

		If oDBLevels.Count > 1 Then
			oDBLevels.Remove(oDBLevels.Count)
			If oDBLevels.Count > 1 Then
				Response.Redirect("Relational.aspx", True)
			Else
				Dim aSearchMode As clsSearchMode

				aSearchMode = CType(Session("SearchMode"), clsSearchMode)
				Dim SM_ID As String
				If aSearchMode.SM_ID <> "" Then
					SM_ID = aSearchMode.SM_ID
				Else
					SM_ID = "0"
				End If
				Response.Redirect("Lineup.aspx?Mode=" & SM_ID, True)
			End If
		Else
			SetErrorMessage("Unable to retrieve relational database information.", True, Nothing)
			Exit Sub
		End If
	End Sub

	''' <summary>
	''' Creates or reuses the session search for the given level and saves the frame's XML values
	''' into it. Returns 0 on success and 1 after showing an error. Runtime errors are rethrown with
	''' their number and description.
	''' </summary>
	Private Function Search_DB(ByVal D_ID As String, ByVal Parent_D_ID As String, ByVal Top_D_ID As String) As Integer
		On Error GoTo ErrorHandler
		Dim lRet As Integer
		Dim lSearchID As Integer
		Dim oRecord As PMRecord.clsPMRecord
		Dim oRecordDB As PMRecordDB.clsPMRecordDB
		Dim oSearchDB As PMSearchDB.clsPMSearchDB
		Dim sErrorDescription As String
		Dim sXMLData As String

		lSearchID = Session("SearchID")

		lRet = CreateSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("SI_ID"), Session("UserName"), Session("Password"), oSearchDB, oRecordDB, oRecord, lSearchID, D_ID, Top_D_ID, Parent_D_ID, sErrorDescription)
		If lRet <> 0 Then
			SetErrorMessage(sErrorDescription, True, Nothing)
			Return 1
		End If

		Session.Add("SearchID", lSearchID)


		sXMLData = txttempXMLData.Value.ToString

		lRet = SaveSearchValues(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Password"), Session("Language"), oRecordDB, oRecord, oSearchDB, sXMLData, lSearchID, sErrorDescription)
		If lRet <> 0 Then
			SetErrorMessage(sErrorDescription, True, Nothing)
			Return 1
		End If

		Return 0

ErrorHandler:
		Throw New Exception("Error creating search:  " & CStr(Err.Number) & " " & Err.Description)
	End Function

	''' <summary>
	''' Builds a fresh record and record-database pair for a level and primes each record field by
	''' its type code. Returns 1 unless oRecordDB.Init succeeds, in which case it returns 0.
	''' </summary>
	Private Function RefreshDataTypes(ByVal D_ID As String, ByVal Parent_D_ID As String, ByVal Top_D_ID As String, ByRef oRecord As PMRecord.clsPMRecord, ByRef oRecordDB As PMRecordDB.clsPMRecordDB) As Integer

		Dim lRet As Integer
		Dim lINLoop As Long
		Dim lNumFields As Long
		Dim sFieldName As String
		Dim sType As String
		Dim sDatabase As String

		RefreshDataTypes = 1

		oRecord = New PMRecord.clsPMRecord
		oRecord.Site = Session.Item("Site")
		oRecord.D_ID = D_ID
		oRecord.Top_D_ID = Top_D_ID

		oRecordDB = New PMRecordDB.clsPMRecordDB
		oRecordDB.DSN = Session.Item("DSN")
		oRecordDB.DBUserName = Session.Item("DBUserName")
		oRecordDB.DBPassword = Session.Item("DBPassword")
		oRecordDB.Site = Session.Item("Site")
		oRecordDB.SI_ID = Session.Item("SI_ID")
		oRecordDB.UserName = Session.Item("UserName")
		oRecordDB.Password = Session.Item("Password")

		oRecordDB.D_ID = D_ID
		oRecordDB.Parent_D_ID = Parent_D_ID
		oRecordDB.Top_D_ID = Top_D_ID
		lRet = oRecordDB.Init

		If lRet <> 0 Then
			SetErrorMessage(oRecordDB.LastError.ToString, True, Nothing)
		Else
			lNumFields = oRecordDB.GetNumFields
			' Field tags are read by a 1-based index up to GetNumFields.
			For lINLoop = 1 To lNumFields
				sFieldName = oRecordDB.GetFieldTag(lINLoop)
				oRecordDB.GetFieldTypeCode(sFieldName, sType)
				' List fields are marked as coded. Date and numeric types get an empty range, text
				' and YesNo get an empty value (YesNo also gets its type code), and RelationalList
				' fields get their linked database name only when one exists. Any other type is
				' left as is.
				If sType = "SingleSelectList" Or sType = "MultiSelectList" Then
					oRecord.SetFieldCoded(sFieldName)
				ElseIf sType = "Date" Or sType = "DateTime" Or sType = "Numeric" Then
					oRecord.SetFieldRange(sFieldName, "", "")
				ElseIf sType = "Alphanumeric" Then
					oRecord.SetFieldVal(sFieldName, "")
				ElseIf sType = "YesNo" Then
					oRecord.SetFieldTypeCode(sFieldName, sType)
					oRecord.SetFieldVal(sFieldName, "")
				ElseIf sType = "RelationalList" Then
					oRecordDB.GetFieldDatabase(sFieldName, sDatabase)
					If sDatabase <> "" Then
						oRecord.SetFieldDatabase(sFieldName, sDatabase)
					End If
				End If
			Next lINLoop
			RefreshDataTypes = 0
		End If
	End Function

	''' <summary>
	''' Deletes the saved search values for the current level's D_ID, then reloads the page so the
	''' form shows empty. With no search ID yet there is nothing to delete, and only the reload
	''' happens.
	''' </summary>
	Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
		Dim lRet As Integer
		Dim lSearchID As Integer
		Dim oSearchDB As PMSearchDB.clsPMSearchDB
		Dim aDBLevel As New clsDBLevel
		Dim oDBLevels As New Collection

		lSearchID = Session("SearchID")

		If lSearchID > 0 Then
			If Session.Item("DB_Search_Level") IsNot Nothing Then
				oDBLevels = CType(Session("DB_Search_Level"), Collection)
			Else
				SetErrorMessage("Unable to retrieve database information for session.", True, Nothing)
				frameForm.Visible = False
				Exit Sub
			End If

			' With one level or none, aDBLevel stays the freshly created clsDBLevel, and its D_ID
			' is what DeleteByD_ID receives.
			If oDBLevels.Count > 1 Then
				aDBLevel = CType(oDBLevels.Item(oDBLevels.Count), clsDBLevel)
			End If

			oSearchDB = New PMSearchDB.clsPMSearchDB
			oSearchDB.DSN = Session.Item("DSN")
			oSearchDB.DBUserName = Session.Item("DBUserName")
			oSearchDB.DBPassword = Session.Item("DBPassword")
			oSearchDB.Site = Session.Item("Site")
			oSearchDB.UserName = Session.Item("UserName")
			lRet = oSearchDB.DeleteByD_ID(lSearchID, aDBLevel.D_ID)
			If lRet <> 0 Then
				SetErrorMessage(oSearchDB.LastError.ToString, True, Nothing)
				Exit Sub
			End If
		End If

		Response.Redirect("Relational.aspx", True)

	End Sub

End Class
