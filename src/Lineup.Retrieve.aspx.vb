' Loads the lineup page's lists and the user's preferences from the database layer, and handles
' closing the page and jumping to a related database. Each Retrieve function builds a database
' object from the connection values held in Session, makes one fetch, finds the columns it needs
' by name in the returned name array, then reads the flat value array row by row into a list box
' or a session object. A failed fetch sets an error message and hides the form, review and lineup
' frames, so the page shows only the error. Runtime errors jump to a ProcedureError label that
' rethrows them as exceptions with Err details. Session keys link the methods:
' Retrieve_ImageCategories reads the User_Preferences object stored by Retrieve_UserPref,
' Reset_Search deletes the SearchID that Relational_Click stores, and Reset_Search also clears the
' face keys that DisableButtons reads.
Imports PMObjCollDB

Imports PMGlobals.Constants

Imports PMFaceFind.Pose
Imports PMChartDB.Constants
Imports PMSearchModesDB.Constants
Imports PMUserDBPrefDB.Constants
Imports System.Web.UI.WebControls

Partial Public Class Lineup
	Inherits clsBasePage


#Region " Web Form Designer Generated Code "

	'Do not modify the following lines

	'Do not modify the following line
#End Region


	''' <summary>
	''' Stores a clsUserPref in Session under User_Preferences. It calls Fill and then Retrieve on
	''' the user preference object, requires exactly one row, and copies each named column into the
	''' matching property, converting the numeric ones with CInt.
	''' </summary>
	Private Function Retrieve_UserPref() As Integer
		'******************************************************************************
		'Purpose:	Retrieves the User_Preferences and stores the information in
		'			a User_Pref object, which it stores in the Session object.
		'
		'Inputs:	None
		'Returns:	0 = function completed successfully, user preferences found
		'			1 = no user preferences found, or an error occurred
		'Assumes:   None
		'Effects:	sets User_Preferences in the Session Object
		'
		'****************************************************************************

		On Error GoTo ProcedureError

		Dim objPMUserPref As PMUserPrefDB.clsPMUserPrefDB
		Dim objUserPref As clsUserPref
		Dim strColumnNames() As String
		Dim strColumnValues() As String
		' Each of these locals holds the position of one named column, set by the name scan below.
		' A name the result does not contain leaves its position at the Integer default of 0, so
		' that property is read from the first column.
		Dim lngLineup As Integer
		Dim lngReview As Integer
		Dim lngRows As Integer
		Dim lngIndex As Integer
		Dim lngNumRows As Integer
		Dim lngViewLeft As Integer
		Dim lngViewRight As Integer
		Dim lngReviewRows As Integer
		Dim lngReviewCols As Integer
		Dim lngLineupRows As Integer
		Dim lngLineupCols As Integer
		Dim lngSearchType As Integer
		Dim lngImgCat As Integer
		Dim lngCheckLink As Integer
		Dim lngImageType As Integer
		Dim lngLanguage As Integer
		Dim lngUPPos As Integer
		Dim lngUserPos As Integer

		' Any Exit Function before the Return below leaves this 1. That includes the no-row path,
		' which still stores a default preference object.
		Retrieve_UserPref = 1

		'retrieve the available user preferences from the db
		objPMUserPref = New PMUserPrefDB.clsPMUserPrefDB

		' The DSN, database login and site come from Session. They must be set before Fill or
		' Retrieve is called.
		objPMUserPref.DSN = Session.Item("DSN")
		objPMUserPref.DBUserName = Session.Item("DBUserName")
		objPMUserPref.DBPassword = Session.Item("DBPassword")
		objPMUserPref.Site = Session.Item("Site")
		objPMUserPref.UserName = Session.Item("UserName")
		objPMUserPref.Password = Session.Item("Password")
		' Fill must return gintNORMAL before Retrieve is called. Any other status is treated as a
		' failure and reported with LastError.
		lngRows = objPMUserPref.Fill

		'if no userpref for this user
		If lngRows <> gintNORMAL Then
			' This failure pattern repeats throughout the file: show the error text, hide all
			' three frames so no partly loaded form is shown, and return 1.
			SetErrorMessage(objPMUserPref.LastError.ToString, True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			objPMUserPref = Nothing
			Exit Function
		End If

		'retrieve userpref
		lngRows = objPMUserPref.Retrieve(strColumnNames, strColumnValues, lngNumRows)

		If lngRows <> gintNORMAL Then
			SetErrorMessage(objPMUserPref.LastError.ToString, True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			objPMUserPref = Nothing
			Exit Function
		End If

		' Zero rows and several rows are handled the same way. An empty clsUserPref is stored, so
		' later readers of User_Preferences always find an object, but the function still returns
		' 1.
		If lngNumRows <> 1 Then
			'no user preferences found
			objUserPref = New clsUserPref
			Session.Add("User_Preferences", objUserPref)
			Exit Function
		End If

		' Maps each column name to its index in strColumnNames. The row loop reads strColumnValues
		' at the row offset plus that index.
		For lngIndex = 0 To UBound(strColumnNames)
			Select Case strColumnNames(lngIndex)
				Case "UP_ID"
					lngUPPos = lngIndex
				Case "U_ID"
					lngUserPos = lngIndex
				Case "Review_Left_Click"
					lngViewLeft = lngIndex
				Case "Review_Right_Click"
					lngViewRight = lngIndex
				Case "Lineup_Left_Click"
					lngLineup = lngIndex
				Case "Lineup_Right_Click"
					lngReview = lngIndex
				Case "Review_Rows"
					lngReviewRows = lngIndex
				Case "Review_Columns"
					lngReviewCols = lngIndex
				Case "Lineup_Rows"
					lngLineupRows = lngIndex
				Case "Lineup_Columns"
					lngLineupCols = lngIndex
				Case "TopReturn"
					lngSearchType = lngIndex
				Case "ObjectCategoryCode"
					lngImgCat = lngIndex
				Case "CheckLink"
					lngCheckLink = lngIndex
				Case "ImageType"
					lngImageType = lngIndex
				Case "Language"
					lngLanguage = lngIndex
			End Select
		Next lngIndex

		Dim lngRecsUsed As Integer
		lngRecsUsed = 0

		' Runs once here, because lngNumRows has to be 1 to reach this loop. A non-numeric value
		' in a CInt column raises an error that goes to ProcedureError.
		For lngIndex = 0 To (lngNumRows - 1)
			objUserPref = New clsUserPref
			objUserPref.UP_ID = strColumnValues(lngRecsUsed + lngUPPos)
			objUserPref.U_ID = strColumnValues(lngRecsUsed + lngUserPos)
			objUserPref.Review_Left_Click = strColumnValues(lngRecsUsed + lngViewLeft)
			objUserPref.Review_Right_Click = strColumnValues(lngRecsUsed + lngViewRight)
			objUserPref.Lineup_Left_Click = strColumnValues(lngRecsUsed + lngLineup)
			objUserPref.Lineup_Right_Click = strColumnValues(lngRecsUsed + lngReview)
			objUserPref.Review_Rows = CInt(strColumnValues(lngRecsUsed + lngReviewRows))
			objUserPref.Review_Cols = CInt(strColumnValues(lngRecsUsed + lngReviewCols))
			objUserPref.Lineup_Rows = CInt(strColumnValues(lngRecsUsed + lngLineupRows))
			objUserPref.Lineup_Cols = CInt(strColumnValues(lngRecsUsed + lngLineupCols))
			objUserPref.SearchType = CInt(strColumnValues(lngRecsUsed + lngSearchType))
			objUserPref.ImgCategory = strColumnValues(lngRecsUsed + lngImgCat)
			objUserPref.CheckLink = CInt(strColumnValues(lngRecsUsed + lngCheckLink))
			objUserPref.ImageType = CInt(strColumnValues(lngRecsUsed + lngImageType))
			objUserPref.Language = strColumnValues(lngRecsUsed + lngLanguage)
			' Moves the row offset on by UBound(strColumnNames). With 16 columns, UBound is 15.
			lngRecsUsed = lngRecsUsed + UBound(strColumnNames)
		Next lngIndex

		objPMUserPref = Nothing
		' Session.Add replaces any User_Preferences value already stored under that key.
		Session.Add("User_Preferences", objUserPref)
		Return gintNORMAL

ProcedureError:
		Throw New System.Exception("Error retrieving User Preferences:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Fills lstDatabases with the site's databases that the current search mode allows. It then
	''' preselects the entry whose value equals Session D_ID, or the first entry if none matches.
	''' </summary>
	Private Function Retrieve_DBList() As Integer


		'****************************************************************************
		'Purpose:	retrieves the list of available databases for this site
		'
		'Inputs:	none
		'Returns:	0 = function completed successfuly
		'			error otherwise
		'Assumes:   None
		'Effects:	fills lisbox on the screen
		'Calls		RetrieveTopUserAppEx
		'****************************************************************************

		On Error GoTo ProcedureError

		Dim lngRows As Integer
		Dim objDB As PMDatabasesDB.clsPMDatabasesDB
		Dim strColumnNames() As String
		Dim strColumnValues() As String
		Dim lngIndex As Integer
		Dim lngNumRows As Integer
		Dim lngDBIDIndex As Integer
		Dim lngDescrIndex As Integer
		Dim lngTableNameIndex As Integer
		Dim lngIDIndex As Integer
		Dim strDescr As String
		Dim objDBModes As PMDatabaseModes.clsPMDatabaseMode
		Dim objSMode As clsSearchMode
		Dim strSM_ID As String

		Retrieve_DBList = 1

		objDB = New PMDatabasesDB.clsPMDatabasesDB

		objDB.DSN = Session.Item("DSN")
		objDB.DBUserName = Session.Item("DBUserName")
		objDB.DBPassword = Session.Item("DBPassword")
		objDB.Site = Session.Item("Site")
		objDB.UserName = Session.Item("UserName")
		' The site ID from Session and the literal 1 are passed through unchanged. Names, values
		' and the row count come back through the three output arguments.
		lngRows = objDB.RetrieveTopUserAppEx(Session.Item("SI_ID"), 1, strColumnNames, strColumnValues, lngNumRows)
		If lngRows <> gintNORMAL Then
			SetErrorMessage(objDB.LastError.ToString, True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		' A successful call with no rows is still an error here, because the page cannot run
		' without at least one database.
		If lngNumRows <= 0 Then
			SetErrorMessage("There are no databases defined for this site", True, "Site:  " & Session.Item("Site"))
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		'get index locatio for database table name
		lngDBIDIndex = -1
		lngDescrIndex = -1
		lngTableNameIndex = -1
		' The three indexes start at -1 so that a column missing from the result can be detected
		' and reported by name below.
		For lngIndex = 0 To UBound(strColumnNames)
			Select Case strColumnNames(lngIndex)
				Case "D_ID"
					lngDBIDIndex = lngIndex
				Case "Description"
					lngDescrIndex = lngIndex
				Case "TableName"
					lngTableNameIndex = lngIndex
			End Select
		Next lngIndex

		If lngDBIDIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "D_ID")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngDescrIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "Description")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngTableNameIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "DB_Table")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If


		'add to the listbox
		lstDatabases.Items.Clear()
		' "0" is the search mode ID used when Session has no SearchMode or its SM_ID is empty.
		strSM_ID = "0"

		If Not Session.Item("SearchMode") Is Nothing Then

			'get the Search Mode for the user
			objSMode = Session.Item("SearchMode")
			If objSMode.SM_ID <> "" Then strSM_ID = objSMode.SM_ID
		End If

		'get a list of the allowed databases for this SM_ID
		objDBModes = Session.Item("DatabaseModes")

		'add the databases to the listbox
		lngIDIndex = 0
		' Each row's label is its Description, or its TableName when the description is blank. The
		' row is added only if DatabaseModes.IsAllowed accepts its D_ID for strSM_ID. If
		' DatabaseModes is missing from Session, this call raises an error that goes to
		' ProcedureError.
		For lngIndex = 0 To (lngNumRows - 1)
			strDescr = strColumnValues(lngIDIndex + lngDescrIndex)
			If Len(Trim(strDescr)) <= 0 Then strDescr = strColumnValues(lngIDIndex + lngTableNameIndex)
			If objDBModes.IsAllowed(strColumnValues(lngIDIndex + lngDBIDIndex), strSM_ID) = True Then
				lstDatabases.Items.Add(New ListItem(strDescr, strColumnValues(lngIDIndex + lngDBIDIndex)))
			End If
			lngIDIndex = lngIDIndex + UBound(strColumnNames)
		Next lngIndex

		lstDatabases.SelectedIndex = 0


		' Keeps index 0 unless an item's value equals the D_ID stored in Session.
		For lngIndex = 0 To (lstDatabases.Items.Count - 1)
			If lstDatabases.Items(lngIndex).Value.ToString = Session.Item("D_ID") Then
				lstDatabases.SelectedIndex = lngIndex
				Exit For
			End If
		Next lngIndex

		Retrieve_DBList = gintNORMAL
		Exit Function

ProcedureError:
		Throw New System.Exception("Error retrieving databases list:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Fills lstCategories with an "All Views" entry followed by each enabled object category from
	''' the site. It then preselects the category saved in the user's preferences.
	''' </summary>
	Private Function Retrieve_ImageCategories() As Integer
		'******************************************************************************
		'Purpose:	loades the listbox with image catagories from the database
		'
		'Inputs:	none
		'Returns:	0 if successful
		'Assumes:	None
		'Effects:	sets the user's image view in lstCatagory
		'
		'****************************************************************************

		On Error GoTo ProcedureError

		Dim objDB As PMObjectCtgyDB.clsPMObjectCtgyDB
		Dim lngRows As Integer
		Dim strColumnNames() As String
		Dim strColumnValues() As String
		Dim lngIndex As Integer
		Dim lngNumRows As Integer
		Dim lngDBIDIndex As Integer
		Dim lngDescrIndex As Integer
		Dim lngIDIndex As Integer
		Dim lngDisabled As Integer
		Dim lngCategoryIDIndex As Integer
		Dim strImageCat As String
		Dim objUserPref As clsUserPref


		Retrieve_ImageCategories = 1

		objDB = New PMObjectCtgyDB.clsPMObjectCtgyDB

		objDB.DSN = Session.Item("DSN")
		objDB.DBUserName = Session.Item("DBUserName")
		objDB.DBPassword = Session.Item("DBPassword")
		' Unlike the other fetches, this one takes the site as an argument instead of a property.
		lngRows = objDB.RetrieveAll(Session.Item("Site"), strColumnNames, strColumnValues, lngNumRows)


		If lngRows <> gintNORMAL Then
			SetErrorMessage(objDB.LastError.ToString, True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngNumRows <= 0 Then
			SetErrorMessage("Not able to find object category code.", True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		'get index location of inportant column information
		lngDBIDIndex = -1
		lngDescrIndex = -1
		lngCategoryIDIndex = -1
		lngDisabled = -1
		' All four columns are required. A missing column is reported by name and the function
		' exits with 1.
		For lngIndex = 0 To UBound(strColumnNames)
			Select Case strColumnNames(lngIndex)
				Case "C_ID"
					lngDBIDIndex = lngIndex
				Case "Description"
					lngDescrIndex = lngIndex
				Case "Code"
					lngCategoryIDIndex = lngIndex
				Case "Disabled"
					lngDisabled = lngIndex
			End Select
		Next lngIndex

		If lngDBIDIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "C_ID")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngDescrIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "Description")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngCategoryIDIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "Code")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngDisabled = -1 Then
			SetErrorMessage("Column not found in result set", True, "Disabled")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		'add to listbox
		lstCategories.Items.Clear()
		' Added first, so it sits at index 0 and is the selection whenever no saved preference
		' matches.
		lstCategories.Items.Add(New ListItem("All Views", ""))
		lngIDIndex = 0

		For lngIndex = 0 To (lngNumRows - 1)
			' The text value is compared with the number 1 through VB conversion. Rows whose
			' Disabled equals 1 are skipped.
			If strColumnValues(lngIDIndex + lngDisabled) <> 1 Then
				strImageCat = strColumnValues(lngIDIndex + lngDescrIndex)
				' Falls back to the category Code as the label when the description is blank. The
				' Code is always the item value.
				If Len(Trim(strImageCat)) <= 0 Then strImageCat = strColumnValues(lngIDIndex + lngCategoryIDIndex)
				lstCategories.Items.Add(New ListItem(strImageCat, strColumnValues(lngIDIndex + lngCategoryIDIndex)))
			End If
			lngIDIndex = lngIDIndex + UBound(strColumnNames)
		Next lngIndex

		lstCategories.SelectedIndex = 0

		'set user preference, if they exist
		If Not Session.Item("User_Preferences") Is Nothing Then
			objUserPref = Session.Item("User_Preferences")
			For lngIndex = 0 To lstCategories.Items.Count - 1
				If lstCategories.Items(lngIndex).Value.ToString = objUserPref.ImgCategory Then
					lstCategories.SelectedIndex = lngIndex
					Exit For
				End If
			Next lngIndex
		End If

		Retrieve_ImageCategories = gintNORMAL
		Exit Function


ProcedureError:
		Throw New System.Exception("Error retrieving image categories list:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Fills lstCustomSearch with a "&lt;None&gt;" entry followed by the custom searches for the
	''' current database. It then preselects the value stored in Session under CustomSearch.
	''' </summary>
	Private Function Retrieve_CustomSearches() As Integer
		'******************************************************************************
		'Purpose:	loades the listbox with custom searches from the database
		'
		'Inputs:	none
		'Returns:	0 if successful
		'Assumes:	None
		'Effects:	sets the user's custom search in lstCustomSearch
		'
		'****************************************************************************
		Dim objDB As New PMSrchCustomDB.clsPMSrchCustomDB
		Dim lngRows As Integer
		Dim strColumnNames() As String
		Dim strColumnValues() As String
		Dim lngIndex As Integer
		Dim lngNumRows As Integer
		Dim lngDBIDIndex As Integer
		Dim lngDescrIndex As Integer
		Dim lngSPIndex As Integer
		Dim lngIDIndex As Integer

		On Error GoTo ProcedureError

		Retrieve_CustomSearches = 1

		objDB = New PMSrchCustomDB.clsPMSrchCustomDB

		objDB.DSN = Session.Item("DSN")
		objDB.DBUserName = Session.Item("DBUserName")
		objDB.DBPassword = Session.Item("DBPassword")
		objDB.Site = Session.Item("Site")
		' The D_ID from Session and the literal 0 are passed through unchanged. The results come
		' back through the output arguments.
		lngRows = objDB.RetrieveType(Session.Item("D_ID"), 0, strColumnNames, strColumnValues, lngNumRows)

		If lngRows <> gintNORMAL Then
			SetErrorMessage(objDB.LastError.ToString, True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		lstCustomSearch.Items.Clear()
		' Added before the row check, so a database with no custom searches still leaves a
		' one-item list, and the function returns success.
		lstCustomSearch.Items.Add(New ListItem("<None>", ""))

		If lngNumRows < 1 Then
			Retrieve_CustomSearches = gintNORMAL
			Exit Function
		End If

		'column names for searches
		lngDBIDIndex = -1
		lngDescrIndex = -1
		lngSPIndex = -1
		For lngIndex = 0 To UBound(strColumnNames)
			Select Case strColumnNames(lngIndex)
				Case "SD_ID"
					lngDBIDIndex = lngIndex
				Case "Description"
					lngDescrIndex = lngIndex
				Case "SearchingProc"
					lngSPIndex = lngIndex
			End Select
		Next lngIndex

		If lngDBIDIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "SD_ID")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		If lngDescrIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "Description")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		' SearchingProc is required in the result even though only SD_ID and Description are used
		' to build items.
		If lngSPIndex = -1 Then
			SetErrorMessage("Column not found in result set", True, "Search_Proc")
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If


		lngIDIndex = 0

		'add custom searches to listbox
		For lngIndex = 0 To (lngNumRows - 1)
			' Item text is the Description and item value is the SD_ID, so the preselect below
			' compares against SD_ID values.
			lstCustomSearch.Items.Add(New ListItem(strColumnValues(lngIDIndex + lngDescrIndex), strColumnValues(lngIDIndex + lngDBIDIndex)))
			lngIDIndex = lngIDIndex + UBound(strColumnNames)
		Next lngIndex

		lstCustomSearch.SelectedIndex = 0

		'set user preference, if they exist
		If Not Session.Item("CustomSearch") Is Nothing Then
			For lngIndex = 0 To lstCustomSearch.Items.Count - 1
				If lstCustomSearch.Items(lngIndex).Value.ToString = Session.Item("CustomSearch") Then
					lstCustomSearch.SelectedIndex = lngIndex
					Exit For
				End If
			Next lngIndex
		End If

		Retrieve_CustomSearches = gintNORMAL
		Exit Function


ProcedureError:
		Throw New System.Exception("Error retrieving custom search list:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Opens a related database from the current search. It creates or reuses the search, saves the
	''' posted XML values into it, pushes a new level onto the DB_Search_Level collection, and
	''' redirects to Relational.aspx.
	''' </summary>
	Sub Relational_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim lngStatus As Integer
		Dim lngSearchID As Integer
		Dim strCFND_ID As String
		Dim objColl As Collection
		Dim lvl As clsDBLevel
		Dim objRecords As PMRecord.clsPMRecord
		Dim objRecordDB As PMRecordDB.clsPMRecordDB
		Dim objSearchDB As PMSearchDB.clsPMSearchDB
		Dim strNULL As String
		Dim strMessage As String = ""
		Dim strRelationalID As String = ""
		Dim strName As String
		Dim lngPos As Integer

		' The hidden field is expected to hold "id;message". For "12;Name", lngPos is 2, so the ID
		' is "12" and the message is "Name".
		strName = txttempRelational.Value.ToString
		lngPos = strName.IndexOf(";")
		If lngPos > -1 Then
			strRelationalID = strName.Substring(0, lngPos)
			strMessage = strName.Substring(lngPos + 1)
		End If
		' With no semicolon, or with nothing on either side of it, the action stops with an error
		' before any search is touched.
		If strRelationalID = "" Or strMessage = "" Then
			SetErrorMessage("Unable to retrieve relational information from template.", True)
			Exit Sub
		Else

			' CInt of a missing SearchID gives 0.
			lngSearchID = CInt(Session.Item("SearchID"))

			strCFND_ID = Session.Item("D_ID")
			' The current D_ID is passed in all three D_ID positions. strNULL is passed in and its
			' content after the call is shown as the message on failure.
			lngStatus = modSearch.CreateSearch(Session.Item("DSN"), Session.Item("DBUserName"), Session.Item("DBPassword"), _
										Session.Item("Site"), Session.Item("SI_ID"), Session.Item("UserName"), _
										Session.Item("Password"), objSearchDB, objRecordDB, objRecords, lngSearchID, _
										strCFND_ID, strCFND_ID, strCFND_ID, strNULL)
			If lngStatus <> gintNORMAL Then
				SetErrorMessage(strNULL, True)
				Exit Sub
			Else
				' Stores the search ID as it stands after CreateSearch, so Reset_Search can delete
				' that search later.
				Session.Add("SearchID", lngSearchID)
				'save results of R_ID
				lngStatus = modSearch.SaveSearchValues(Session("DSN"), _
													Session("DBUserName"), _
													Session("DBPassword"), _
													Session("Site"), _
													Session("UserName"), _
													Session("Password"), _
													Session("Language"), _
													objRecordDB, objRecords, objSearchDB, _
													txttempXMLData.Value.ToString, lngSearchID, strNULL)
				If lngStatus <> gintNORMAL Then
					SetErrorMessage(strNULL, True)
					Exit Sub
				End If

				'set up the db_search_level collection
				objColl = Session.Item("DB_Search_Level")
				' The new level points at the related database. Its parent and top are both the
				' current D_ID, and all record IDs start empty.
				lvl = New clsDBLevel
				lvl.D_ID = strRelationalID
				lvl.Parent_D_ID = Session.Item("D_ID")
				lvl.Top_D_ID = Session.Item("D_ID")
				lvl.R_ID = ""
				lvl.Parent_R_ID = ""
				lvl.Top_R_ID = ""
				If objColl Is Nothing Then
					SetErrorMessage("Unable to retrieve top level database information.", True)
					Exit Sub
				Else
					' The level is keyed by the related database ID, and a Collection throws if
					' that key is already present. Passing True to Redirect ends the current
					' response, so nothing after it runs.
					objColl.Add(lvl, strRelationalID, Nothing, Nothing)
					Response.Redirect("Relational.aspx", True)
					Exit Sub
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Sets the visibility of the face, probe and search-reason controls from Session flags and the
	''' user's rights. It returns 1 and hides the frames when UserRights is missing.
	''' </summary>
	Private Function DisableButtons() As Integer
		'  disables button as necessary based on the user's action rights

		On Error GoTo ProcedureError

		Dim objSrchMode As clsSearchMode
		Dim blnFaceLoaded As Boolean
		Dim blnShowFace As Boolean
		Dim objUserRights As clsUserRights
		Dim blnShowProbe As Boolean

		DisableButtons = 1

		'Get User Rights
		If Not Session.Item("UserRights") Is Nothing Then
			objUserRights = Session.Item("UserRights")
		Else
			SetErrorMessage("Unable to retrieve user rights.", True)
			frameForm.Visible = False
			frameReview.Visible = False
			frameLineup.Visible = False
			Exit Function
		End If

		' btnFace is disabled on every call, whatever the flags.
		btnFace.Enabled = False
		If Not Session.Item("FaceLoaded") Is Nothing Then
			blnFaceLoaded = True
		Else
			blnFaceLoaded = False
		End If

		If Not Session.Item("ShowFace") Is Nothing Then
			' Only the presence of FaceLoaded matters, but ShowFace and ShowProbe are read as
			' Boolean values.
			blnShowFace = Session.Item("ShowFace")
		Else
			blnShowFace = False
		End If

		If Not Session.Item("FaceLoaded") Is Nothing Then
			blnFaceLoaded = True
		Else
			blnFaceLoaded = False
		End If

		If Not Session.Item("ShowProbe") Is Nothing Then
			blnShowProbe = Session.Item("ShowProbe")
		Else
			blnShowProbe = False
		End If

		'reset all buttons to invisible
		btnEditFace.Visible = False
		' Every face-edit control is hidden first, so only the branch below decides which ones are
		' shown again.
		faceeditcontainer.Visible = False
		btnSaveFace.Visible = False
		lblFaceId.Visible = False
		txtFaceId.Visible = False
		lblFaceDescription.Visible = False
		txtFaceDescription.Visible = False
		lblFaceError.Visible = False
		facesavecontainer.Visible = False


		'set probe  visiblity if there is a face
		If blnFaceLoaded = True Then
			' When a face is loaded, its image path and the toggle button are set whether or not
			' the face is shown.
			imgFace.ImageUrl = Session.Item("FacePath")
			btnHideFace.Visible = True

			If blnShowFace Then
				imgFace.Visible = True
				imgcontainer.Visible = True
				' In probe mode the button reads "Hide" and no edit or save controls appear. In
				' face mode, the save fields appear, and the edit button appears only when
				' ShouldUseImageEdit allows it.
				If blnShowProbe Then
					btnHideFace.Text = "Hide"
				Else

					If ShouldUseImageEdit() Then
						btnEditFace.Visible = True
					Else
						btnEditFace.Visible = False
					End If

					faceeditcontainer.Visible = True
					btnHideFace.Text = "Hide Face"
					btnSaveFace.Visible = True
					lblFaceId.Visible = True
					txtFaceId.Visible = True
					lblFaceDescription.Visible = True
					txtFaceDescription.Visible = True
					lblFaceError.Visible = True
					facesavecontainer.Visible = True
				End If
			Else
				imgFace.Visible = False
				imgcontainer.Visible = False
				' The hidden state shows "Show" or "Show Face" to match the "Hide" or "Hide Face"
				' wording used in the shown state.
				If blnShowProbe Then
					btnHideFace.Text = "Show"
				Else
					btnHideFace.Text = "Show Face"
				End If
			End If
		Else
			imgFace.Visible = False
			' Clears the image path so that no earlier face is rendered when none is loaded.
			imgFace.ImageUrl = String.Empty
			btnHideFace.Visible = False
			imgcontainer.Visible = False
		End If

		If Not Session.Item("SearchMode") Is Nothing Then
			'get the Search Mode for the user
			objSrchMode = Session.Item("SearchMode")
		Else
			objSrchMode = New clsSearchMode
		End If

		' The reason label and text box appear only when the user's rights require a search
		' reason.
		If objUserRights.SearchReason = True Then
			lblSearchReason.Visible = True
			txtSearchReason.Visible = True
		Else
			lblSearchReason.Visible = False
			txtSearchReason.Visible = False
		End If

		DisableButtons = gintNORMAL
		Exit Function

ProcedureError:
		Throw New System.Exception("Error setting user rights:  " & Err.Number & " " & Err.Description)
	End Function

	''' <summary>
	''' Clears the current search and session keys before leaving the page. If Reset_Search fails,
	''' the user stays here with its error message shown.
	''' </summary>
	Private Sub btnClose_Click(ByVal sender As System.Object, _
	   ByVal e As System.EventArgs) Handles btnClose.Click
		'  deletes any searches run in this search, then returns the
		'  user to LineupList.aspx or Session.aspx
		Dim lngReturn As Integer
		Dim strErrorMessage As String
		Dim objLicense As clsLicense

		lngReturn = Reset_Search()
		If lngReturn <> gintNORMAL Then
			Exit Sub
		End If

		' With FindLineup set, the user returns to the lineup list. Otherwise the extra "Plus"
		' connection is released before the user returns to Session.aspx.
		If Session.Item("FindLineup") = True Then
			Response.Redirect("LineupList.aspx", True)
		Else
			'Make sure that we mark the fact that the user no longer is using another connection:
			Session("LicensePlus") = 0

			' The License object lives in Application, so RemoveConnection changes a count shared
			' by all sessions. LicensePlus is zeroed first, so this session no longer counts as
			' holding one.
			objLicense = Application.Item("License")
			lngReturn = objLicense.RemoveConnection("Plus")
			' A failed release only records LastError; the redirect to Session.aspx still happens.
			If lngReturn <> gintNORMAL Then
				strErrorMessage = objLicense.LastError
			End If
			Response.Redirect("Session.aspx", True)
		End If
	End Sub

	Private Function Reset_Search() As Integer
		'******************************************************************************
		'Purpose: Resets any presently running searches
		'
		'Inputs: None
		'Returns: 0 = successful
		'         > 0 if not successful
		'Assumes: None
		'Effects: Deletes any search information presently stored in:
		'				Search, Records, and $$RecYYYYMMDD$$ db tables
		'				Removes SearchID from the Session object
		'
		'Calls:	PMSearchDB.Delete
		'****************************************************************************

		On Error GoTo ProcedureError

		Dim lngStatus As Integer
		Dim lngSearchID As Integer
		Dim objSearchDB As PMSearchDB.clsPMSearchDB

		Reset_Search = 1

		'delete any search information presently stored
		lngSearchID = CInt(Session.Item("SearchID"))
		' CInt of a missing SearchID is 0, so the delete is skipped when no search was created.
		If lngSearchID > 0 Then
			objSearchDB = New PMSearchDB.clsPMSearchDB

			objSearchDB.DSN = Session.Item("DSN")
			objSearchDB.DBUserName = Session.Item("DBUserName")
			objSearchDB.DBPassword = Session.Item("DBPassword")
			objSearchDB.Site = Session.Item("Site")
			objSearchDB.UserName = Session.Item("UserName")

			lngStatus = objSearchDB.Delete(lngSearchID)
			If lngStatus <> gintNORMAL Then
				SetErrorMessage(objSearchDB.LastError.ToString, True)
				' On a failed delete, SearchID and the session keys below are kept and the
				' function returns 1.
				Exit Function
			Else
				Session.Remove("SearchID")
			End If
		End If

		'remove session variables
		' were previously in DisABLEButtons
		Session.Remove("ReviewPanelInfo")
		' With FaceLoaded and FacePath removed, the next DisableButtons call takes its no-face
		' branch and hides the image.
		Session.Remove("LineupPanelInfo")
		Session.Remove("SearchMode")
		Session.Remove("FaceLoaded")
		Session.Remove("SearchFace")
		Session.Remove("FacePath")
		Session.Remove("UpdateOne")

		Reset_Search = gintNORMAL
		Exit Function

ProcedureError:
		Throw New System.Exception("Error resetting search information:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Looks up the record ID and database ID for an object ID. On success both are written back
	''' through the ByRef arguments.
	''' </summary>
	Private Function Retrieve_R_ID_D_ID(ByVal O_ID As String, _
									  ByRef R_ID As String, _
									  ByRef D_ID As String) As Integer
		'****************************************************************************
		'Purpose:	retrieves the R_ID and the D_ID from the objects table
		'			based on the O_ID
		'
		'Inputs:	O_ID
		'Returns:	0 = function completed successfuly
		'			1 if not succcessful
		'Assumes:   None
		'Effects:
		'
		'****************************************************************************

		On Error GoTo ProcedureError

		Dim objPMObjectDB As PMObjectDB.clsPMObjectDB
		Dim lngStatus As Integer

		Retrieve_R_ID_D_ID = 1

		'get R_ID for O_ID
		objPMObjectDB = New PMObjectDB.clsPMObjectDB

		objPMObjectDB.DSN = Session.Item("DSN")
		objPMObjectDB.DBUserName = Session.Item("DBUserName")
		objPMObjectDB.DBPassword = Session.Item("DBPassword")
		objPMObjectDB.Site = Session.Item("Site")
		objPMObjectDB.UserName = Session.Item("UserName")
		objPMObjectDB.Password = Session.Item("Password")

		' R_ID and D_ID are passed on to the object database call, which fills them.
		lngStatus = objPMObjectDB.RetrieveR_ID_D_ID(O_ID, R_ID, D_ID)

		If lngStatus <> gintNORMAL Then
			SetErrorMessage(objPMObjectDB.LastError.ToString, True)
			Exit Function
		End If

		Retrieve_R_ID_D_ID = gintNORMAL
		Exit Function

ProcedureError:
		' The O_ID is included in the rethrown message so the failing object can be identified.
		Throw New System.Exception("Error retrieving R_ID/D_ID from O_ID:  " & O_ID & ":  " & Err.Number & " " & Err.Description)
	End Function


End Class
