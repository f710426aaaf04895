' Code-behind for the lineup page that arranges three iframes (review, lineup images and a
' retrieval form) and handles the buttons that switch between them. Most handlers first read user
' preferences, search mode and lineup panel info from session, then send any pending lineup edits
' in txtLineupImagesInfo to UpdateLineupImages before acting, so edits made on the client are not
' lost when the page redirects or relayouts. Frame sizes come from the screen size held in
' session, with the face-display flags deciding how tall the form frame is. Face saving writes the
' cropped and original images as objects and then links both in a face collection record.
Imports System.IO
Imports System.Configuration
Imports FaceFinder
Imports ImageTools
Imports System.Drawing

Partial Public Class Lineup
	Inherits clsBasePage

	''' <summary>
	''' Toggles full view for whichever panel the postback event argument names ("Review" or
	''' "Lineup"); any other argument changes no layout. When txtSelectedO_ID is filled, a pending
	''' image selection is applied first, and a failure there stops the handler.
	''' </summary>
	Public Sub FullViewSwitch(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim tstrTemp() As String
		Dim lngReturn As Integer
		Dim pclsLineupPanelInfo As clsLineupPanelInfo
		Dim pclsSearchMode As clsSearchMode
		Dim pclsUserPref As clsUserPref
		Dim ptmpMsg As String
		Dim O_ID As String
		Dim ptmpEventArgumentID As String
		Dim strL_S_ID As String
		Dim strSelect_L_IL_ID As String
		Dim pstrSplitter(0) As Char
		'check to see if this is the first click in single review
		If Me.txtSelectedO_ID.Value.ToString <> "" Then
			pstrSplitter(0) = ","
			' The hidden field holds "O_ID,L_IL_ID", so "12,7" gives O_ID "12" and
			' strSelect_L_IL_ID "7"; a value without a comma has no second element.
			tstrTemp = Me.txtSelectedO_ID.Value.Split(pstrSplitter)
			Me.txtSelectedO_ID.Value = ""
			O_ID = tstrTemp(0)
			strSelect_L_IL_ID = tstrTemp(1)
			lngReturn = Set_Selected_Image(O_ID, strSelect_L_IL_ID)

			If lngReturn <> 0 Then
				Exit Sub
			Else
				Me.txtSelectedO_ID.Value = ""
			End If
		End If

		If Me.Session("User_Preferences") IsNot Nothing Then
			pclsUserPref = Me.Session("User_Preferences")
		Else
			Me.SetErrorMessage("Unable to retrieve User Preferences.", True)
			Exit Sub
		End If

		If Me.Session("SearchMode") IsNot Nothing Then
			pclsSearchMode = Me.Session("SearchMode")

			strL_S_ID = pclsSearchMode.SM_ID
		Else
			' Without a session search mode, an empty one is used and the search id falls back to
			' "0".
			pclsSearchMode = New clsSearchMode
			strL_S_ID = "0"
		End If

		If Me.Session("LineupPanelInfo") IsNot Nothing Then
			pclsLineupPanelInfo = Me.Session("LineupPanelInfo")
		Else
			Me.SetErrorMessage("Unable to retrieve lineup panel information.", True)
			Exit Sub
		End If

		' Pending client-side lineup edits are flushed before the layout changes; the field is
		' cleared only on success, so a failed update keeps the data.
		If Me.txtLineupImagesInfo.Value.ToString <> "" Then
			lngReturn = UpdateLineupImages(Me.txtLineupImagesInfo.Value.ToString, pclsUserPref, pclsSearchMode, pclsLineupPanelInfo, ptmpMsg)
			If lngReturn <> 0 Then
				'Could not update the selected images
				Me.SetErrorMessage(ptmpMsg, True)
				Exit Sub
			End If
			Me.txtLineupImagesInfo.Value = ""
		End If

		ptmpEventArgumentID = Request.Params(postEventArgumentID)

		' Cleared so the branch below reads the panel info for the panel being toggled: the review
		' panel uses ReviewPanelInfo rather than LineupPanelInfo.
		pclsLineupPanelInfo = Nothing

		If ptmpEventArgumentID = "Review" Then
			If Me.Session("ReviewPanelInfo") IsNot Nothing Then
				pclsLineupPanelInfo = Me.Session("ReviewPanelInfo")
			Else
				Me.SetErrorMessage("Unable to retrieve review panel information.", True)
				Exit Sub
			End If

			' The FullView flag on the panel info read from session picks the direction: false
			' maximizes this panel, true restores the normal three-frame layout.
			If Not pclsLineupPanelInfo.FullView Then
				pclsLineupPanelInfo.FullView = True
				Me.SetFrameFullView("Review")
			Else
				pclsLineupPanelInfo.FullView = False
				Me.Reset_Frames()
			End If
		ElseIf ptmpEventArgumentID = "Lineup" Then
			If Me.Session("LineupPanelInfo") IsNot Nothing Then
				pclsLineupPanelInfo = Me.Session("LineupPanelInfo")
			Else
				Me.SetErrorMessage("Unable to retrieve lineup panel information.", True)
				Exit Sub
			End If

			If Not pclsLineupPanelInfo.FullView Then
				pclsLineupPanelInfo.FullView = True
				Me.SetFrameFullView("Lineup")
			Else
				pclsLineupPanelInfo.FullView = False
				Me.Reset_Frames()
			End If
		End If

	End Sub
	''' <summary>
	''' Restores the normal layout: review and lineup frames side by side on top, the form frame
	''' below, and the search controls visible again. With the 1024x768 defaults, the top frames get
	''' height CInt(768*0.43)=330 and width 512.
	''' </summary>
	Private Sub Reset_Frames()

		Dim intTopHeight As Integer
		Dim intActualHeight As Integer
		Dim intActualWidth As Integer
		Dim intLeftWidth As Integer
		Dim intSepWidth As Integer
		Dim intSepHeight As Integer

		If Me.Session("ScreenHeight") IsNot Nothing Then
			' Screen size comes from session, with 768x1024 used when it was never recorded.
			intActualHeight = CLng(Me.Session("ScreenHeight"))
		Else
			intActualHeight = 768
		End If

		If Me.Session("ScreenWidth") IsNot Nothing Then
			intActualWidth = CLng(Me.Session("ScreenWidth"))
		Else
			intActualWidth = 1024
		End If

		intTopHeight = CInt(intActualHeight * 0.43)
		intLeftWidth = CInt(intActualWidth * 0.5)

		Me.frameReview.Attributes.Add("src", "./Review.aspx")
		Me.frameReview.Attributes.Add("height", intTopHeight)
		Me.frameReview.Attributes.Add("width", intLeftWidth)

		Me.frameLineup.Attributes.Add("src", "./LineupImages.aspx")
		Me.frameLineup.Attributes.Add("height", intTopHeight)
		Me.frameLineup.Attributes.Add("width", intLeftWidth)

		' The form frame height follows the face state: with no face loaded it is 0.87 of the
		' screen (668 at 768), with the face shown it is 0 so the face area takes its place, and
		' otherwise it is 0.8 (614).
		If Not Me.Session("FaceLoaded") Then
			intTopHeight = CInt(intActualHeight * 0.87)
		Else
			If Me.Session("ShowFace") Then
				intTopHeight = 0
			Else
				intTopHeight = CInt(intActualHeight * 0.8)
			End If

		End If
		' CInt rounds, so 1024*0.45=460.8 gives a form width of 461.
		intLeftWidth = CInt(intActualWidth * 0.45)

		Me.frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & Me.Session("D_ID"))
		Me.frameForm.Attributes.Add("height", intTopHeight)
		Me.frameForm.Attributes.Add("width", intLeftWidth)

		Me.btnFind.Disabled = False

		' The control row swaps spans with SetFrameFullView: the first cell spans two columns
		' here, and the second cell does so in full view.
		Me.tblControl.Rows(0).Cells(0).ColSpan = 2
		Me.tblControl.Rows(0).Cells(1).ColSpan = 0

		Me.lblDatabase.Visible = True
		Me.lstDatabases.Visible = True
		Me.lblCustomSearch.Visible = True
		Me.lstCustomSearch.Visible = True

		Me.btnCrop.Enabled = True
		Me.btnRemoveImage.Enabled = True
		Me.btnMarkCandidate.Enabled = True

	End Sub
	''' <summary>
	''' Gives the named frame about the whole screen (668x922 at the 768x1024 defaults) and sets the
	''' other two frames to 0x0, hiding the search and find controls. Any value other than "Review"
	''' maximizes the lineup frame. The image buttons are disabled only in review full view.
	''' </summary>
	Private Sub SetFrameFullView(ByRef Frame As String)
		Dim intTopHeight As Integer
		Dim intActualHeight As Integer
		Dim intActualWidth As Integer
		Dim intLeftWidth As Integer
		Dim intSepWidth As Integer
		Dim intSepHeight As Integer

		If Me.Session("ScreenHeight") IsNot Nothing Then
			intActualHeight = CLng(Me.Session("ScreenHeight"))
		Else
			intActualHeight = 768
		End If

		If Me.Session("ScreenWidth") IsNot Nothing Then
			intActualWidth = CLng(Me.Session("ScreenWidth"))
		Else
			intActualWidth = 1024
		End If

		intTopHeight = CInt(intActualHeight * 0.87)
		intLeftWidth = CInt(intActualWidth * 0.9)

		If Frame = "Review" Then
			Me.frameReview.Attributes.Add("src", "./Review.aspx")
			Me.frameReview.Attributes.Add("height", intTopHeight)
			Me.frameReview.Attributes.Add("width", intLeftWidth)

			Me.frameLineup.Attributes.Add("src", "./LineupImages.aspx")
			' The frame keeps its src at zero size, so its page still loads but takes no room.
			Me.frameLineup.Attributes.Add("height", "0")
			Me.frameLineup.Attributes.Add("width", "0")

			Me.btnCrop.Enabled = False
			Me.btnRemoveImage.Enabled = False
			Me.btnMarkCandidate.Enabled = False
		Else
			Me.frameReview.Attributes.Add("src", "./Review.aspx")
			Me.frameReview.Attributes.Add("height", "0")
			Me.frameReview.Attributes.Add("width", "0")

			Me.frameLineup.Attributes.Add("src", "./LineupImages.aspx")
			Me.frameLineup.Attributes.Add("height", intTopHeight)
			Me.frameLineup.Attributes.Add("width", intLeftWidth)
		End If

		Me.frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & Me.Session("D_ID"))
		Me.frameForm.Attributes.Add("height", "0")
		Me.frameForm.Attributes.Add("width", "0")

		Me.btnFind.Disabled = True

		Me.tblControl.Rows(0).Cells(0).ColSpan = 0
		Me.tblControl.Rows(0).Cells(1).ColSpan = 2

		Me.lblDatabase.Visible = False
		Me.lstDatabases.Visible = False
		Me.lblCustomSearch.Visible = False
		Me.lstCustomSearch.Visible = False

		Me.btnFace.Enabled = False

	End Sub

	''' <summary>
	''' Toggles the face image. Before that it flushes pending lineup edits and builds a search from
	''' the current search id and D_ID, saving the values from txttempXMLData, so the toggle goes
	''' through only if both database steps succeed.
	''' </summary>
	Private Sub btnHideFace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHideFace.Click
		Dim intNewSearchID As Integer
		Dim lngReturn As Integer
		Dim pclsLineupPanelInfo As clsLineupPanelInfo
		Dim pclsSearchMode As clsSearchMode
		Dim pclsUserPref As clsUserPref
		Dim pclsSearch As PMSearchDB.clsPMSearchDB
		Dim pclsRecord As PMRecord.clsPMRecord
		Dim pclsRecordDB As PMRecordDB.clsPMRecordDB
		Dim strD_ID As String
		Dim ptmpMsg As String
		Dim blnPopUpView As Boolean

		If Me.Session("User_Preferences") IsNot Nothing Then
			pclsUserPref = Me.Session("User_Preferences")
		Else
			Me.SetErrorMessage("Unable to retrieve User Preferences.", True)
			Exit Sub
		End If

		If Me.Session("SearchMode") IsNot Nothing Then
			pclsSearchMode = Me.Session("SearchMode")
		Else
			pclsSearchMode = Nothing
		End If

		If Me.Session("LineupPanelInfo") IsNot Nothing Then
			pclsLineupPanelInfo = Me.Session("LineupPanelInfo")
		Else
			Me.SetErrorMessage("Unable to retrieve lineup panel information.", True)
			Exit Sub
		End If

		If Me.txtLineupImagesInfo.Value.ToString <> "" Then
			lngReturn = UpdateLineupImages(Me.txtLineupImagesInfo.Value.ToString, pclsUserPref, pclsSearchMode, pclsLineupPanelInfo, ptmpMsg)
			If lngReturn <> 0 Then
				'Could not update the selected images
				Me.SetErrorMessage(ptmpMsg, True)
				Exit Sub
			End If
		End If

		pclsUserPref = Nothing
		pclsSearchMode = Nothing

		Me.txtLineupImagesInfo.Value = ""

		intNewSearchID = Me.Session("SearchID")
		strD_ID = Me.Session("D_ID")


		' CreateSearch receives intNewSearchID and the data id three times, and the resulting id
		' is then stored in session.
		lngReturn = CreateSearch(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("SI_ID"), Me.Session("UserName"), Me.Session("Password"), pclsSearch, pclsRecordDB, pclsRecord, intNewSearchID, strD_ID, strD_ID, strD_ID, ptmpMsg)

		If lngReturn <> 0 Then
			'Could not create the search
			Me.SetErrorMessage(ptmpMsg, True)
			Exit Sub
		Else

			'save the Search ID in the session
			Me.Session.Add("SearchID", intNewSearchID)

			'save the search values
			lngReturn = SaveSearchValues(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("UserName"), Me.Session("Password"), Me.Session("Language"), pclsRecordDB, pclsRecord, pclsSearch, Me.txttempXMLData.Value.ToString, intNewSearchID, ptmpMsg)

			If lngReturn <> 0 Then
				'Could not save the search values
				Me.SetErrorMessage(ptmpMsg, True)
				Exit Sub
			End If
		End If

		' ShowProbe marks the popup view, which uses shorter button labels and never shows the
		' face edit and save controls.
		If Me.Session("ShowProbe") IsNot Nothing Then
			blnPopUpView = Me.Session("ShowProbe")
		Else
			blnPopUpView = False
		End If

		' All face edit and save controls are hidden first; only the non-popup "show" branch below
		' turns them back on.
		btnEditFace.Visible = False
		faceeditcontainer.Visible = False
		btnSaveFace.Visible = False
		lblFaceId.Visible = False
		txtFaceId.Visible = False
		lblFaceDescription.Visible = False
		txtFaceDescription.Visible = False
		lblFaceError.Visible = False
		facesavecontainer.Visible = False

		If Me.Session("ShowFace") Then
			Me.imgFace.Visible = False
			If blnPopUpView Then
				Me.btnHideFace.Text = "Show"
			Else
				Me.btnHideFace.Text = "Show Face"
			End If
			Me.Session("ShowFace") = False
			Me.imgcontainer.Visible = False
		Else
			Me.imgFace.Visible = True
			If blnPopUpView Then
				Me.btnHideFace.Text = "Hide"
			Else
				Me.btnHideFace.Text = "Hide Face"
				' The edit button appears only when ShouldUseImageEdit allows the image
				' manipulation control.
				Me.btnEditFace.Visible = Me.ShouldUseImageEdit()

				faceeditcontainer.Visible = True
				btnSaveFace.Visible = True
				lblFaceId.Visible = True
				txtFaceId.Visible = True
				lblFaceDescription.Visible = True
				txtFaceDescription.Visible = True
				lblFaceError.Visible = True
				facesavecontainer.Visible = True
			End If
			Me.Session("ShowFace") = True
			Me.imgcontainer.Visible = True
		End If

		' The frames are recomputed because the form frame height depends on the ShowFace value
		' just changed.
		Me.Reset_Frames()

	End Sub

	''' <summary>
	''' Sends the user to InsertFace.aspx to add an image, after flushing pending lineup edits and
	''' enforcing the single-insert right.
	''' </summary>
	Public Sub AddTo_Lineup(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Dim pclsLineupImage As clsLineupImage
		Dim pclsLineupPanelInfo As clsLineupPanelInfo
		Dim pclsSearchMode As clsSearchMode
		Dim pclsUserPref As clsUserPref
		Dim pmyUserRights As clsUserRights
		Dim ptmpMsg As String
		Dim lngReturn As Integer

		If Me.Session("User_Preferences") IsNot Nothing Then
			pclsUserPref = Me.Session("User_Preferences")
		Else
			Me.SetErrorMessage("Unable to retrieve User Preferences.", True)
			Exit Sub
		End If

		If Me.Session("SearchMode") IsNot Nothing Then
			pclsSearchMode = Me.Session("SearchMode")
		Else
			pclsSearchMode = Nothing
		End If

		If Me.Session("LineupPanelInfo") IsNot Nothing Then
			pclsLineupPanelInfo = Me.Session("LineupPanelInfo")
		Else
			Me.SetErrorMessage("Unable to retrieve lineup panel information.", True)
			Exit Sub
		End If

		If Me.Session("UserRights") IsNot Nothing Then
			pmyUserRights = Me.Session("UserRights")
		Else
			Me.SetErrorMessage("Unable to retrieve user rights.", True)
			Exit Sub
		End If

		If Me.txtLineupImagesInfo.Value.ToString <> "" Then
			lngReturn = UpdateLineupImages(Me.txtLineupImagesInfo.Value.ToString, pclsUserPref, pclsSearchMode, pclsLineupPanelInfo, ptmpMsg)
			If lngReturn <> 0 Then
				'Could not update the selected images
				Me.SetErrorMessage(ptmpMsg, True)
				Exit Sub
			End If
		End If

		' Not binds tighter than And, so the check runs only for users who lack the general insert
		' right but have the insert-one right. For them, any image with an inserted O_ID that is
		' not marked "Delete" blocks a second insert.
		If Not pmyUserRights.LineupImageInsert And pmyUserRights.LineupImageInsertOne Then
			For Each pclsLineupImage In pclsLineupPanelInfo.ImageCollection
				If Len(pclsLineupImage.InsertedO_ID) > 0 And pclsLineupImage.Status <> "Delete" Then
					Me.SetErrorMessage("You may not insert a second image in a lineup.", False)
					Exit Sub
				End If
			Next
		End If

		pclsUserPref = Nothing
		pclsSearchMode = Nothing

		Me.txtLineupImagesInfo.Value = ""

		' Passing True ends the response, so nothing after the redirect runs.
		Response.Redirect("InsertFace.aspx", True)
	End Sub


	''' <summary>
	''' Creates and fills a default search once per session, returning 0 when there is nothing to do
	''' or on success and 1 when Create fails. Runtime errors are rethrown with the Err number and
	''' description.
	''' </summary>
	Private Function SetDefaultSearch() As Integer


		Dim intSearchID As Integer
		Dim strD_ID As String
		Dim lngReturn As Integer
		Dim pclsSearch As PMSearchDB.clsPMSearchDB
		Dim strSearchProc As String
		Dim pblnSearchMode As Boolean
		Dim ptmpSearchMode As clsSearchMode
		Dim intRetVal As Integer = 1


		On Error GoTo ErrHandler


		pblnSearchMode = False
		ptmpSearchMode = Me.Session("SearchMode")
		'get the default search proc from the property page
		If Not ptmpSearchMode Is Nothing Then
			If Len(ptmpSearchMode.SearchProc) > 0 Then
				strSearchProc = ptmpSearchMode.SearchProc
				pblnSearchMode = True
			End If
		End If
		'get the default search proc from the main page
		If Len(strSearchProc) <= 0 Then
			strSearchProc = Me.Session("SearchDefaultProc")
		End If

		'Check that there is a default search proc
		If Len(strSearchProc) <= 0 Then
			Return 0
		End If

		If Me.Session("SearchID") Is Nothing Then
			intSearchID = 0
		Else
			intSearchID = Me.Session("SearchID")
		End If

		'If a default search was already executed then don't execute again
		If intSearchID > 0 Then
			Return 0
		End If

		pclsSearch = New PMSearchDB.clsPMSearchDB
		pclsSearch.DSN = Me.Session("DSN")
		pclsSearch.DBUserName = Me.Session("DBUserName")
		pclsSearch.DBPassword = Me.Session("DBPassword")
		pclsSearch.Site = Me.Session("Site")
		pclsSearch.UserName = Me.Session("UserName")

		strD_ID = Me.Session("D_ID")

		' The id that Create leaves in intSearchID is the one stored in session below.
		lngReturn = pclsSearch.Create(Me.Session("D_ID"), intSearchID)
		If lngReturn <> 0 Then
			Me.SetErrorMessage(pclsSearch.LastError.ToString, True)
			Return intRetVal
		End If

		' The old key is removed before Add, so exactly one SearchID remains in session.
		If Not Me.Session("SearchID") Is Nothing Then Me.Session.Remove("SearchID")
		'save the Search ID in the session
		Me.Session.Add("SearchID", intSearchID)

		' The search-mode variant also receives the data id; the page default variant receives
		' only the procedure and search id.
		If pblnSearchMode Then
			lngReturn = pclsSearch.SetDefaultSearchMode(strSearchProc, intSearchID, Me.Session("D_ID"))
		Else
			lngReturn = pclsSearch.SetDefaultSearch(strSearchProc, intSearchID)
		End If


		Return 0

ErrHandler:
		Throw New Exception("Error setting default search:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Returns True only when three things hold: session flag UseImgManipulateCtl is true, the user
	''' has ImageModify (if user rights are in session), and the browser reports ActiveX support.
	''' When no user rights are in session, the rights check is skipped instead of blocking.
	''' </summary>
	Private Function ShouldUseImageEdit() As Boolean

		Dim pclsUserRights As clsUserRights
		Dim pbrowse As System.Web.HttpBrowserCapabilities
		Dim rtnval As Boolean = False

		On Error GoTo ErrHandler

		pbrowse = Request.Browser

		If Not Me.Session("UseImgManipulateCtl") Is Nothing Then
			If CBool(Me.Session("UseImgManipulateCtl")) Then
				'use the img manipulation control
			Else
				Return False
			End If
		Else
			Return False
		End If

		'check to see if user is allowed to modify images
		If Not Me.Session("UserRights") Is Nothing Then
			pclsUserRights = Me.Session("UserRights")

			If Not pclsUserRights.ImageModify Then
				Return False
			End If
		End If

		If Not pbrowse.ActiveXControls Then
			Return False
		End If

		Return True

ErrHandler:
		Throw New Exception("Error deciding to use the ImgManipulate control:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Flushes pending lineup edits, then goes to FaceCrop.aspx to edit the face image; a failed
	''' flush keeps the user on this page with the error.
	''' </summary>
	Private Sub btnEditFace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditFace.Click

		Dim pclsLineupPanelInfo As clsLineupPanelInfo
		Dim pclsSearchMode As clsSearchMode
		Dim pclsUserPref As clsUserPref
		Dim lngReturn As Integer
		Dim ptmpMsg As String

		If Me.Session("User_Preferences") IsNot Nothing Then
			pclsUserPref = Me.Session("User_Preferences")
		Else
			Me.SetErrorMessage("Unable to retrieve User Preferences.", True)
			Exit Sub
		End If

		If Me.Session("SearchMode") IsNot Nothing Then
			pclsSearchMode = Me.Session("SearchMode")
		Else
			pclsSearchMode = Nothing
		End If

		If Me.Session("LineupPanelInfo") IsNot Nothing Then
			pclsLineupPanelInfo = Me.Session("LineupPanelInfo")
		Else
			Me.SetErrorMessage("Unable to retrieve lineup panel information.", True)
			Exit Sub
		End If

		If Me.txtLineupImagesInfo.Value.ToString <> "" Then
			lngReturn = UpdateLineupImages(Me.txtLineupImagesInfo.Value.ToString, pclsUserPref, pclsSearchMode, pclsLineupPanelInfo, ptmpMsg)
			If lngReturn <> 0 Then
				'Could not update the selected images
				Me.SetErrorMessage(ptmpMsg, True)
				Exit Sub
			End If
		End If

		pclsUserPref = Nothing
		pclsSearchMode = Nothing

		Me.txtLineupImagesInfo.Value = ""

		Response.Redirect("FaceCrop.aspx", True)

	End Sub


	''' <summary>
	''' Saves the current face with the entered description and shows the new face id. A blank or
	''' all-space description is rejected before any database work.
	''' </summary>
	Private Sub btnSaveFace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFace.Click

		Dim lngReturn As Integer
		Dim strFaceId As String

		Me.txtFaceId.Text = ""
		Me.lblFaceError.Text = ""

		If Len(Trim(Me.txtFaceDescription.Text)) <= 0 Then
			Me.lblFaceError.Text = "Please fill in description."
			Me.lblFaceError.Visible = True
			Exit Sub
		End If

		lngReturn = Me.SaveFace(strFaceId, Me.txtFaceDescription.Text)
		If lngReturn <> 0 Then
			' SaveFace reports failures through m_LastError, which is shown inline rather than
			' through SetErrorMessage.
			Me.lblFaceError.Text = m_LastError
			Me.lblFaceError.Visible = True
			Exit Sub
		Else
			Me.txtFaceId.Text = strFaceId
		End If

	End Sub


	''' <summary>
	''' Stores the cropped face (FacePath) and the original image (FaceOrigPath) as two image
	''' objects, then inserts a face collection record that links their ids with the eye positions.
	''' It returns 0 on success and 1 on any failure, runtime errors included, with the reason in
	''' m_LastError. FaceId is passed ByRef to the collection insert, and the caller shows it as the
	''' new id.
	''' </summary>
	Private Function SaveFace(ByRef FaceId As String, ByRef FaceDescription As String) As Integer

		Const MODULE_NAME As String = "SaveFace"

		Dim pclsObject As PMObjectDB.clsPMObjectDB
		Dim pclsFaceColl As PMFaceCollDB.clsPMFaceCollDB
		Dim strO_ID As String
		Dim strIL_ID As String
		Dim strNotGroupable As String
		Dim ptmpO_ID As String
		Dim ptmpFile As String
		Dim pFileData() As Byte
		Dim pintFileLength As Integer
		Dim pintReturn As Integer
		Dim intRetVal As Integer = 1
		Dim intLeftEyeX As Integer
		Dim intLeftEyeY As Integer
		Dim intRightEyeX As Integer
		Dim intRightEyeY As Integer


		On Error GoTo ErrHandler

		pclsObject = New PMObjectDB.clsPMObjectDB

		'write the cropped image to the database
		ptmpFile = Server.MapPath(Me.Session("FacePath"))

		' ReadFile fills pFileData from the mapped path; pFileData is then reused for the second
		' image.
		pintReturn = ReadFile(ptmpFile, pFileData, pintFileLength, m_LastError)
		If pintReturn <> 0 Then
			Return intRetVal
		End If

		With pclsObject
			.DBPassword = Me.Session("DBPassword")
			.DBUserName = Me.Session("DBUserName")
			.DSN = Me.Session("DSN")
			.Site = Me.Session("Site")
			.UserName = Me.Session("UserName")
		End With

		' The first insert yields strO_ID for the cropped face image.
		pintReturn = pclsObject.InsertLlNoSecurity(pFileData, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, ptmpO_ID, "", "", 0, 0, "", strO_ID)
		If pintReturn <> 0 Then
			m_LastError = pclsObject.LastError
			Return intRetVal
		End If

		ptmpFile = Server.MapPath(Me.Session("FaceOrigPath"))

		pintReturn = ReadFile(ptmpFile, pFileData, pintFileLength, m_LastError)
		If pintReturn <> 0 Then
			Return intRetVal
		End If

		' ptmpO_ID was passed to the first insert and is reset to empty before the second, whose
		' id lands in strIL_ID.
		ptmpO_ID = ""
		pintReturn = pclsObject.InsertLlNoSecurity(pFileData, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, ptmpO_ID, "", "", 0, 0, "", strIL_ID)
		If pintReturn <> 0 Then
			m_LastError = pclsObject.LastError
			Return intRetVal
		End If

		'now create a record of both images in the face collection database
		pclsFaceColl = New PMFaceCollDB.clsPMFaceCollDB

		With pclsFaceColl
			.DBPassword = Me.Session("DBPassword")
			.DBUserName = Me.Session("DBUserName")
			.DSN = Me.Session("DSN")
			.Site = Me.Session("Site")
			.UserName = Me.Session("UserName")
		End With

		intLeftEyeX = 0
		intLeftEyeY = 0
		intRightEyeX = 0
		intRightEyeY = 0

		' Each eye coordinate stays 0 unless its session value is numeric, so a missing or
		' non-numeric value is stored as 0.
		If IsNumeric(Me.Session("LeftEyeX")) Then
			intLeftEyeX = Me.Session("LeftEyeX")
		End If
		If IsNumeric(Me.Session("LeftEyeY")) Then
			intLeftEyeY = Me.Session("LeftEyeY")
		End If

		If IsNumeric(Me.Session("RightEyeX")) Then
			intRightEyeX = Me.Session("RightEyeX")
		End If
		If IsNumeric(Me.Session("RightEyeY")) Then
			intRightEyeY = Me.Session("RightEyeY")
		End If

		pintReturn = pclsFaceColl.Insert(FaceId, FaceDescription, intLeftEyeX, intLeftEyeY, intRightEyeX, intRightEyeY, strO_ID, strIL_ID, strNotGroupable)

		If pintReturn <> 0 Then
			m_LastError = pclsFaceColl.LastError
			Return intRetVal
		End If

		Return 0

ErrHandler:
		m_LastError = "Save Face failed. " & Err.Description

		Return intRetVal

	End Function

	''' <summary>
	''' Loads the user's rights for the given data id and caches them in session as UserRights,
	''' where AddTo_Lineup and ShouldUseImageEdit read them. It returns 1 with a page error when the
	''' lookup fails and rethrows runtime errors.
	''' </summary>
	Private Function CheckUserRights(ByRef D_ID As String) As Integer

		Dim pmyUserRights As clsUserRights
		Dim ptmpMsg As String
		Dim lngReturn As Integer
		Dim intRetVal As Integer = 1

		On Error GoTo ErrHandler

		lngReturn = modDatabases.CheckUserRights(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("UserName"), D_ID, pmyUserRights, ptmpMsg)
		If lngReturn <> 0 Then
			Me.SetErrorMessage(ptmpMsg, True)
			Return intRetVal
		Else
			Me.Session("UserRights") = pmyUserRights
		End If

		Return 0

ErrHandler:
		Throw New Exception("Error retrieving user rights:  " & Err.Number & " " & Err.Description)

	End Function

	''' <summary>
	''' Prepares the candidate insert for O_ID and, when that succeeds, runs the similar-images
	''' search. A failure shows m_LastError as an error that does not end the page.
	''' </summary>
	Private Sub SetupInsertCandidateSimilar(ByRef O_ID As String)
		Dim lngReturn As Integer

		lngReturn = Me.SetupInsertCandidateSimilarLl(O_ID)

		If lngReturn <> 0 Then
			Me.SetErrorMessage(Me.m_LastError, False)
			Exit Sub
		Else
			btnSimilarImages_ClickLl()
		End If
	End Sub
	''' <summary>
	''' Runs the same candidate setup as SetupInsertCandidateSimilar but stops there, without the
	''' similar-images search.
	''' </summary>
	Private Sub SetupInsertCandidate(ByRef O_ID As String)
		Dim lngReturn As Integer

		lngReturn = Me.SetupInsertCandidateSimilarLl(O_ID)

		If lngReturn <> 0 Then
			Me.SetErrorMessage(Me.m_LastError, False)
			Exit Sub
		End If

	End Sub

End Class
