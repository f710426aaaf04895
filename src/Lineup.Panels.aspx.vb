' Handles the Lineup page's postback actions: resetting the search, copying review images into the
' lineup, saving and printing the lineup, loading a face image, going to cropping and switching
' databases. Most handlers follow the same order. They apply any pending selection from the hidden
' txtSelectedO_ID field through Set_Selected_Image. They read User_Preferences, SearchMode and
' LineupPanelInfo from Session. They merge the edits waiting in txtLineupImagesInfo into the
' lineup panel with UpdateLineupImages. Only then do they do their own work. Session is the shared
' state: SearchID, D_ID, the panel objects, the face keys and the display-level collections are
' read and replaced across these handlers.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging


Partial Public Class Lineup
    Inherits clsBasePage


    ''' <summary>
    ''' Loads the image records for record R_ID of database D_ID into a Collection stored in Session
    ''' under Record_Images. Through the ByRef Offset it reports the 1-based number of the record
    ''' whose O_ID matches O_ID. It returns 0 when the collection was built and 1 on any handled
    ''' failure.
    ''' </summary>
    Private Function Retrieve_Record_Images(ByVal D_ID As String, ByVal R_ID As String, ByVal O_ID As String, ByRef Offset As Integer) As Integer
        'retreives the images for the given record
        'returns 0 if successfull, otherwise return error code

        On Error GoTo ProcError

        Dim alColumns() As String
        Dim alData() As String
        Dim lngRecordCount As Integer
        Dim lngErrNumber As Integer
        Dim lngMaxIndex As Integer
        Dim lngDataIndex As Integer
        Dim i As Integer
        Dim colImagesLocal As Collection
        Dim objImage As clsObjectRec
        Dim lngOIDIndex As Integer
        Dim lngObjCtgyCodeIndex As Integer
        Dim lngObjCtgyDescIndex As Integer
        Dim lngPromptIndex As Integer
        Dim objTempImages As PMObjectDB.clsPMObjectDB

        ' The result starts at 1 so every early Exit Function below reports failure; only a full
        ' pass reaches the line that sets 0. Runtime errors jump to ProcError and come back to the
        ' caller as a thrown exception, not as a return code.
        Retrieve_Record_Images = 1

        objTempImages = New PMObjectDB.clsPMObjectDB
        With objTempImages
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
            .Password = CStr(Session("Password"))

            ' RetrieveRecordViewsSR fills the column-name array, the flat data array and the
            ' record count by reference; a nonzero return means its LastError text is shown and
            ' the function returns 1.
            lngErrNumber = .RetrieveRecordViewsSR(D_ID, R_ID, alColumns, alData, lngRecordCount)
            If lngErrNumber Then
                Call SetErrorMessage(.LastError.ToString, True)
                Exit Function
            End If
        End With

        ' With no records the control table is hidden and 1 is returned, and any Record_Images
        ' already in Session is left as it was.
        If lngRecordCount < 1 Then
            tblControl.Visible = False
            Exit Function
        End If

        ' -1 marks a column that has not been found yet; all four columns must be present or the
        ' function stops with a message.
        lngOIDIndex = -1
        lngObjCtgyCodeIndex = -1
        lngObjCtgyDescIndex = -1
        lngPromptIndex = -1

        ' Select Case compares the names exactly, which is case-sensitive under the default binary
        ' comparison; if a name appeared twice, its later index would win.
        lngMaxIndex = UBound(alColumns)
        For lngDataIndex = 0 To lngMaxIndex
            Select Case alColumns(lngDataIndex)
                Case "O_ID"
                    lngOIDIndex = lngDataIndex

                Case "ObjectCategoryCode"
                    lngObjCtgyCodeIndex = lngDataIndex

                Case "ObjectCategoryDesc"
                    lngObjCtgyDescIndex = lngDataIndex

                Case "Prompt"
                    lngPromptIndex = lngDataIndex
            End Select
        Next lngDataIndex

        If lngOIDIndex = -1 Then
            Call SetErrorMessage("O_ID index is not valid.", True)
            Exit Function
        End If

        If lngObjCtgyCodeIndex = -1 Then
            Call SetErrorMessage("Object Category Code index is not valid.", True)
            Exit Function
        End If

        If lngObjCtgyDescIndex = -1 Then
            Call SetErrorMessage("Object Category Description index is not valid.", True)
            Exit Function
        End If

        If lngPromptIndex = -1 Then
            Call SetErrorMessage("Prompt index is not valid.", True)
            Exit Function
        End If

        ' Each field is read at the current row start plus that column's index; for example, with
        ' O_ID as column 2 the first record's O_ID is alData(2).
        lngDataIndex = 0

        colImagesLocal = New Collection
        ' Records are numbered from 1, and that number, as a string ("1", "2", ...), is each
        ' item's collection key. If several records share the wanted O_ID, the last one sets
        ' Offset. If none matches, Offset keeps whatever value the caller passed in.
        For i = 1 To lngRecordCount
            objImage = New clsObjectRec

            objImage.O_ID = alData(lngDataIndex + lngOIDIndex)
            objImage.ObjectCategoryCode = alData(lngDataIndex + lngObjCtgyCodeIndex)
            objImage.ObjectCategoryDesc = alData(lngDataIndex + lngObjCtgyDescIndex)
            objImage.Prompt = alData(lngDataIndex + lngPromptIndex)

            lngDataIndex = lngDataIndex + lngMaxIndex

            Call colImagesLocal.Add(objImage, CStr(i))

            If objImage.O_ID = O_ID Then
                Offset = i
            End If
        Next

        ' Remove does nothing when the key is absent, so this pair replaces any earlier image
        ' collection with the new one.
        Call Me.Session.Remove("Record_Images")
        Call Me.Session.Add("Record_Images", colImagesLocal)

        Retrieve_Record_Images = 0
        Exit Function

ProcError:
        Throw New System.Exception("Error retrieving images for record:  " & Err.Number & " " & Err.Description)
    End Function
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        'new search button was clicked
        'reset the application

        Dim alData() As String
        Dim lngErrNumber As Integer
        Dim lngSearchID As Integer
        Dim objSearch As PMSearchDB.clsPMSearchDB
        Dim objSearchMode As clsSearchMode
        Dim objUserPref As clsUserPref
        Dim strD_ID As String
        Dim strErrMessage As String
        Dim strDefaultProcedureName As String
        Dim strSM_ID As String
        Dim objLineupPanel As clsLineupPanelInfo

        ' The hidden field holds "O_ID,SM_ID" and must split into at least two parts. It is
        ' cleared before use so the same selection is not applied again on a later postback. A
        ' nonzero result from Set_Selected_Image ends the handler.
        If txtSelectedO_ID.Value.ToString <> "" Then
            alData = (txtSelectedO_ID.Value).Split(",")
            txtSelectedO_ID.Value = ""

            lngErrNumber = Set_Selected_Image(alData(0), alData(1))
            If lngErrNumber Then
                Exit Sub
            End If
        End If

        'retreive user preferences
        If Not (Session.Item("User_Preferences") Is Nothing) Then
            objUserPref = CType(Session.Item("User_Preferences"), clsUserPref)
        Else
            Call SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        'retreive search mode object
        If Not (Session.Item("SearchMode") Is Nothing) Then
            objSearchMode = CType(Session.Item("SearchMode"), clsSearchMode)
            ' An empty SM_ID becomes "0"; when no SearchMode is in Session, strSM_ID stays
            ' Nothing.
            If objSearchMode.SM_ID <> "" Then
                strSM_ID = objSearchMode.SM_ID
            Else
                strSM_ID = "0"
            End If
        End If

        'retrieve the Review panel information object
        If Not (Session.Item("ReviewPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
            ' Only the "ImageReview" search type is cleared on the review panel object; any other
            ' value is left as it is.
            If objLineupPanel.SearchType = "ImageReview" Then
                objLineupPanel.SearchType = ""
            End If
        End If

        'retrieve lineup panel information object from session variable
        If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If

        'update objLineupPanel based on images contained in hidden control txtLineupImagesInfo
        If txtLineupImagesInfo.Value.ToString <> "" Then
            ' Pending lineup edits are merged before the search is reset, so edits made on the
            ' page reach the session panel object first.
            lngErrNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, objUserPref, objSearchMode, objLineupPanel, strErrMessage)
            If lngErrNumber Then
                Call SetErrorMessage(strErrMessage, True)
                Exit Sub
            End If
        End If

        'clean up local variables
        objUserPref = Nothing
        objSearchMode = Nothing

        'reset the value of txtLineupImagesInfo
        txtLineupImagesInfo.Value = ""

        'Retrieve the database id from the session object
        If Not (Session.Item("D_ID") Is Nothing) Then
            strD_ID = CStr(Session.Item("D_ID"))
        Else
            Call SetErrorMessage("Unable to find Database ID.", True)
            Exit Sub
        End If

        objSearch = New PMSearchDB.clsPMSearchDB
        With objSearch
            'set credentials
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))

            'delete the current search criteria
            lngSearchID = 0
            ' With no SearchID in Session, Delete is called with 0.
            If Not (Session.Item("SearchID") Is Nothing) Then
                lngSearchID = CInt(Session.Item("SearchID"))
                'need to remove this so it does not get remove by the DeleteByD_ID call
                Call Session.Remove("SearchID")
            End If

            lngErrNumber = .Delete(lngSearchID)
            If lngErrNumber Then
                Call SetErrorMessage(objSearch.LastError.ToString, True)
                Exit Sub
            End If

            'create new search criteria for the current d_id
            lngSearchID = 0
            ' Create returns the new search number through lngSearchID. It is stored as SearchID,
            ' which Print_Lineup later uses as the vote ID when it saves.
            lngErrNumber = .Create(strD_ID, lngSearchID)
            If lngErrNumber Then
                Call SetErrorMessage(objSearch.LastError.ToString, True)
                Exit Sub
            End If

            Call Session.Add("SearchID", lngSearchID)

            'get the default procedure from the session object
            strDefaultProcedureName = CStr(Session("SearchDefaultProc"))

            'if there is a default procedure then set it
            If Len(strDefaultProcedureName) > 0 Then
                ' The default procedure comes from the database selection (see
                ' lstDatabases_SelectedIndexChanged); when the session value is missing, CStr
                ' gives an empty string and this step is skipped.
                lngErrNumber = .SetDefaultSearch(strDefaultProcedureName, lngSearchID)
            End If
        End With

        'Clear the session variables and UI controls that are not needed at this point.
        Call Session.Remove("FaceLoaded")
        ' Clearing these keys drops the loaded face; ShowProbe is set to False rather than
        ' removed.
        Call Session.Remove("SearchFace")
        Call Session.Remove("FacePath")
        Session.Item("ShowProbe") = False

        ' Every face-related control is hidden to match the cleared session state, and only then
        ' are the frames reset.
        imgFace.Visible = False
        imgFace.ImageUrl = String.Empty
        btnHideFace.Visible = False
        btnEditFace.Visible = False
        faceeditcontainer.Visible = False
        btnSaveFace.Visible = False
        lblFaceId.Visible = False
        txtFaceId.Visible = False
        lblFaceDescription.Visible = False
        txtFaceDescription.Visible = False
        lblFaceError.Visible = False
        facesavecontainer.Visible = False
        imgcontainer.Visible = False

        Call Reset_Frames()
    End Sub

    ''' <summary>
    ''' Appends every image in the review panel to the end of the lineup panel as a new "Insert"
    ''' entry, after applying the pending selection and lineup edits.
    ''' </summary>
    Public Sub ReviewSelectAll(ByVal sender As Object, ByVal byvale As EventArgs)
        Dim alData() As String
        Dim lngErrNumber As Integer
        Dim lngPosition As Integer
        Dim objImage As clsLineupImage
        Dim objLineupPanelInfo As clsLineupPanelInfo
        Dim objReviewPanel As clsLineupPanelInfo
        Dim objNewImage As clsLineupImage
        Dim objSearchMode As clsSearchMode
        Dim objUserPref As clsUserPref
        Dim strErrMessage As String
        Dim strO_ID As String
        Dim strPosition As String

        'retrieve the Review panel information object
        If Not (Session.Item("ReviewPanelInfo") Is Nothing) Then
            ' If there is no review panel, or it has no images, nothing else runs, so the pending
            ' selection and lineup edits in the hidden fields are not processed on this postback.
            objReviewPanel = CType(Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)

            'if there are no images in the ReviewPanel Then exit this sub
            If objReviewPanel.ImageCollection.Count < 1 Then Exit Sub

            'retrieve lineup panel information object from session variable
            If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
                objLineupPanelInfo = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
            Else
                ' With no lineup panel in Session, a new empty panel object is used as the target.
                objLineupPanelInfo = New clsLineupPanelInfo
            End If

            If txtSelectedO_ID.Value.ToString <> "" Then
                alData = (txtSelectedO_ID.Value).Split(",")
                txtSelectedO_ID.Value = ""

                lngErrNumber = Set_Selected_Image(alData(0), alData(1))
                If lngErrNumber Then
                    Exit Sub
                End If
            End If

            'retreive user preferences
            If Not (Session.Item("User_Preferences") Is Nothing) Then
                objUserPref = CType(Session.Item("User_Preferences"), clsUserPref)
            Else
                Call SetErrorMessage("Unable to retrieve User Preferences.", True)
                Exit Sub
            End If

            'retreive search mode object
            If Not (Session.Item("SearchMode") Is Nothing) Then
                ' SearchMode may be Nothing here, and is passed to UpdateLineupImages that way.
                objSearchMode = CType(Session.Item("SearchMode"), clsSearchMode)
            Else
                objSearchMode = Nothing
            End If

            'update objLineupPanel based on images contained in hidden control txtLineupImagesInfo 
            If txtLineupImagesInfo.Value.ToString <> "" Then
                lngErrNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, objUserPref, objSearchMode, objLineupPanelInfo, strErrMessage)
                If lngErrNumber Then
                    Call SetErrorMessage(strErrMessage, True)
                    Exit Sub
                End If
            End If

            'clean up local variables
            objUserPref = Nothing
            objSearchMode = Nothing

            'reset the value of txtLineupImagesInfo
            txtLineupImagesInfo.Value = ""

            'get the current position of the last image in the ObjectCategory lineup panel
            lngPosition = 0
            ' Finds the position after which new images go. Each image with an O_ID and position 0
            ' adds one to the running value. An image with a nonzero position that is not marked
            ' "Delete" sets the value to its own position. For example, images at positions 0, 5
            ' and 0, in that order, give 1, then 5, then 6.
            For Each objImage In objLineupPanelInfo.ImageCollection
                If objImage.O_ID <> "" And objImage.Position = 0 Then
                    lngPosition = lngPosition + 1
                ElseIf objImage.O_ID <> "" And objImage.Position <> 0 And objImage.Status <> "Delete" Then
                    lngPosition = objImage.Position
                End If
            Next

            'add the images found in objReviewPanel to objLineupPanel
            For Each objImage In objReviewPanel.ImageCollection
                ' Continuing the example, two review images would get positions 7 and 8.
                lngPosition = lngPosition + 1

                'add the image to the collection
                objNewImage = New clsLineupImage
                ' Only O_ID, Id and ImageCategory are copied from the review image; other fields
                ' keep a new clsLineupImage's defaults.
                objNewImage.O_ID = objImage.O_ID
                objNewImage.Id = objImage.Id
                objNewImage.ImageCategory = objImage.ImageCategory
                objNewImage.Position = lngPosition
                objNewImage.Status = "Insert"
                ' The position doubles as the collection key (converted to a string under Option
                ' Strict Off), so a position already used as a key would make Add raise an error.
                Call objLineupPanelInfo.ImageCollection.Add(objNewImage, objNewImage.Position)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prepares the lineup for printing. It may save the lineup first, then records on the last
    ''' display level where printing returns, and redirects to Print.aspx.
    ''' </summary>
    Public Sub Print_Lineup(ByVal sender As Object, ByVal e As EventArgs)
        Dim alData() As String
        Dim blnSaved As Boolean = False
        Dim lngErrNumber As Integer
        Dim colDBLevels As Collection
        Dim objDBLevel As clsDBLevel
        Dim objLineupPanel As clsLineupPanelInfo
        Dim objSearchModes As clsSearchMode
        Dim objUserPref As clsUserPref
        Dim strErrMessage As String
        Dim strO_ID As String
        Dim strSM_ID As String
        Dim voteID As Integer, matchs As Integer
        Dim totalimages As Integer
        Dim objReviewDetails As clsLineupPanelInfo

        If txtSelectedO_ID.Value.ToString <> "" Then
            alData = (txtSelectedO_ID.Value).Split(",")
            txtSelectedO_ID.Value = ""

            lngErrNumber = Set_Selected_Image(alData(0), alData(1))
            If lngErrNumber Then
                Exit Sub
            End If
            txtSelectedO_ID.Value = ""
        End If

        'retreive user preferences
        If Not (Session.Item("User_Preferences") Is Nothing) Then
            objUserPref = CType(Session.Item("User_Preferences"), clsUserPref)
        Else
            Call SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        'retreive search mode object
        If Not (Session.Item("SearchMode") Is Nothing) Then
            ' With no SearchMode in Session, a new clsSearchMode with its default LineupSave and
            ' LineupSaveAs values drives the save decision below, and the search mode ID is "0".
            objSearchModes = CType(Session.Item("SearchMode"), clsSearchMode)
            strSM_ID = objSearchModes.SM_ID
        Else
            objSearchModes = New clsSearchMode
            strSM_ID = "0"
        End If

        'retrieve lineup panel information object from session variable
        If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If

        If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
            ' The hidden txtLineupUpdate field sets SaveNeeded, compared without regard to case;
            ' any value other than "TRUE", including empty, gives False.
            If txtLineupUpdate.Value.ToUpper = "TRUE" Then
                objLineupPanel.SaveNeeded = True
            Else
                objLineupPanel.SaveNeeded = False
            End If
        End If

        'update objLineupPanel based on images contained in hidden control txtLineupImagesInfo 
        If txtLineupImagesInfo.Value.ToString <> "" Then
            lngErrNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, objUserPref, objSearchModes, objLineupPanel, strErrMessage)
            If lngErrNumber Then
                Call SetErrorMessage(strErrMessage, True)
                Exit Sub
            End If
        End If

        ' Three cases. With no OC_ID and neither save option set on the search mode, the lineup is
        ' saved here. With no OC_ID but a save option set, or with an OC_ID and SaveNeeded True,
        ' printing is refused. With an OC_ID and SaveNeeded False, printing goes ahead with no
        ' save.
        If objLineupPanel.OC_ID Is Nothing And objSearchModes.LineupSave = 0 And objSearchModes.LineupSaveAs = 0 Then
            'save the lineup

            'retrieve the search id number from the session object
            If Not (Session.Item("SearchID") Is Nothing) Then
                ' The current search number serves as the vote ID; 0 when none is in Session.
                voteID = CInt(Session.Item("SearchID"))
            Else
                voteID = 0
            End If

            If Not (Session.Item("ReviewPanelInfo") Is Nothing) Then
                objReviewDetails = CType(Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
                ' Match and universe counts come from the review panel; both are 0 when there is
                ' no review panel.
                matchs = objReviewDetails.Matches
                totalimages = objReviewDetails.Universe
                objReviewDetails = Nothing
            Else
                matchs = 0
                totalimages = 0
            End If

            ' Save_Lineup gets the session credentials and the counts above; a failure is shown
            ' directly in lblError rather than through SetErrorMessage.
            lngErrNumber = Save_Lineup(CStr(Session("DSN")), CStr(Session("DBUserName")),
             CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")),
             CStr(Session("Password")), voteID, strSM_ID, matchs, totalimages, objLineupPanel, "", "", "", strErrMessage)
            If lngErrNumber Then
                lblError.Text = strErrMessage
                lblError.Visible = True
                Exit Sub
            Else
                ' blnSaved later marks the display level with DeleteAfterPrint, so only a lineup
                ' saved by this handler gets that flag.
                blnSaved = True
            End If
        ElseIf objLineupPanel.OC_ID Is Nothing Or objLineupPanel.SaveNeeded Then
            ' Reached when OC_ID is missing while a search-mode save option is set, or when the
            ' page reported unsaved changes.
            Call SetErrorMessage("Lineup must be saved before printing.", False)
            Exit Sub
        End If

        'clean up local variables
        objUserPref = Nothing
        objSearchModes = Nothing

        'reset the value of txtLineupImagesInfo
        txtLineupImagesInfo.Value = ""

        If Not (Session.Item("DB_Display_Level") Is Nothing) Then
            colDBLevels = CType(Session.Item("DB_Display_Level"), Collection)
            ' Collection indexes start at 1, so Count gives the last, most recent display level,
            ' which is updated in place.
            objDBLevel = CType(colDBLevels.Item(colDBLevels.Count), clsDBLevel)
            objDBLevel.PrintReturnPage = "Lineup"
            objDBLevel.DisplayType = "Lineup"
            objDBLevel.PrintReturnPage = "Lineup"
            objDBLevel.D_ID = CStr(Session("D_ID"))
            If blnSaved Then
                objDBLevel.DeleteAfterPrint = True
            End If
        Else
            ' With no display-level history, a one-item collection is created and stored under
            ' DB_Display_Level.
            objDBLevel = New clsDBLevel
            objDBLevel.ReturnPage = "Lineup"
            objDBLevel.DisplayType = "Lineup"
            objDBLevel.PrintReturnPage = "Lineup"
            colDBLevels = New Collection
            Call colDBLevels.Add(objDBLevel)
            If blnSaved Then
                objDBLevel.DeleteAfterPrint = True
            End If

            Call Session.Add("DB_Display_Level", colDBLevels)
        End If
        ' Session.Add replaces an existing item of the same name. The redirect that follows passes
        ' True, which ends the response, so no code after it runs on this request.
        Call Session.Add("PrintType", "WebLineup")

        'Move to Print page
        Response.Redirect("Print.aspx?PrintReturnPage=Lineup&PrintType=WebLineup&D_ID=" & StripBrackets(CStr(Me.Session.Item("D_ID"))) & "&OC_ID=" & StripBrackets(objLineupPanel.OC_ID), True)
    End Sub


    ''' <summary>
    ''' Loads the image of the selected O_ID as the search face. It writes two copies of the image
    ''' to files under images/, records the paths and reset eye coordinates in Session, and shows
    ''' the face controls.
    ''' </summary>
    Public Sub Insert_Face(ByVal sender As Object, ByVal e As EventArgs)

        Dim blnFaceLoaded As Boolean
        Dim blnShowFace As Boolean
        Dim alData() As String
        Dim bytData() As Byte
        Dim bytDataOrig() As Byte
        Dim intFreeFile As Integer
        Dim objLineupPanel As clsLineupPanelInfo
        Dim objSearchModes As clsSearchMode
        Dim objUserPref As clsUserPref
        Dim strErrMessage As String
        Dim strFileName As String
        Dim strOrigFileName As String
        Dim strO_ID As String
        Dim strSM_ID As String
        Dim lngErrNumber As Integer

        ' strO_ID is only filled from this hidden field, and it names the image loaded further
        ' down.
        If txtSelectedO_ID.Value.ToString <> "" Then
            alData = (txtSelectedO_ID.Value).Split(",")
            txtSelectedO_ID.Value = ""

            strO_ID = alData(0)
            strSM_ID = alData(1)
            lngErrNumber = Set_Selected_Image(strO_ID, strSM_ID)
            If lngErrNumber Then
                Exit Sub
            End If
            txtSelectedO_ID.Value = ""
        End If

        'retreive user preferences
        If Not (Session.Item("User_Preferences") Is Nothing) Then
            objUserPref = CType(Session.Item("User_Preferences"), clsUserPref)
        Else
            Call SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        'retreive search mode object
        If Not (Session.Item("SearchMode") Is Nothing) Then
            objSearchModes = CType(Session.Item("SearchMode"), clsSearchMode)
            ' The search mode's SM_ID replaces the value taken from the hidden field.
            strSM_ID = objSearchModes.SM_ID
        Else
            objSearchModes = New clsSearchMode
            strSM_ID = "0"
        End If

        'retrieve lineup panel information object from session variable
        If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If

        'update objLineupPanel based on images contained in hidden control txtLineupImagesInfo 
        If txtLineupImagesInfo.Value.ToString <> "" Then
            lngErrNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, objUserPref, objSearchModes, objLineupPanel, strErrMessage)
            If lngErrNumber Then
                Call SetErrorMessage(strErrMessage, True)
                Exit Sub
            End If
        End If

        'read the facial image into a byte array

        lngErrNumber = RetrieveImageByO_ID(CStr(Session("DSN")), CStr(Session("DBUserName")),
         CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")),
         CStr(Session("Password")), strO_ID, bytData, strErrMessage)
        ' RetrieveImageByO_ID returns the image bytes by reference; on failure its message is
        ' shown and no files or session keys are written.
        If lngErrNumber Then
            Call SetErrorMessage(strErrMessage, True)
            Exit Sub
        End If

        ' FreeFile gives a file number not in use; the same number serves both writes because the
        ' first file is closed before the second is opened.
        intFreeFile = FreeFile()

        ' A new GUID names each load, so every call writes its own pair of files; Server.MapPath
        ' resolves the path under the application folder.
        strFileName = System.Guid.NewGuid.ToString()
        Dim newFile As String = Server.MapPath("images/" + strFileName + ".jpg")

        'write the image into the images folder
        FileOpen(intFreeFile, newFile, OpenMode.Binary)
        FilePut(intFreeFile, bytData)
        ' FileClose with no arguments closes every file opened with FileOpen.
        FileClose()

        strOrigFileName = Server.MapPath("images/" + strFileName + ".org.jpg")

        'write the image into the images folder
        bytDataOrig = bytData
        FileOpen(intFreeFile, strOrigFileName, OpenMode.Binary)
        FilePut(intFreeFile, bytDataOrig)
        FileClose()

        ' FacePath and FaceOrigPath store the relative URLs of the two files; each eye coordinate
        ' is reset to "0" for the new face.
        Session.Add("FaceLoaded", True)
        Session.Add("ShowFace", True)
        Session.Item("ShowProbe") = False
        Session.Add("SearchFace", bytData)
        Session.Add("FacePath", "images/" + strFileName + ".jpg")
        Session.Item("FaceOrigPath") = "images/" + strFileName + ".org.jpg"
        Session.Item("LeftEyeX") = "0"
        Session.Item("LeftEyeY") = "0"
        Session.Item("RightEyeX") = "0"
        Session.Item("RightEyeY") = "0"

        'set the local variables to what is stored in the session when this doget called.
        If Not (Me.Session.Item("FaceLoaded") Is Nothing) Then
            ' FaceLoaded and ShowFace were both stored just above, so the loaded branch below is
            ' the one taken on this path.
            blnFaceLoaded = True
        Else
            blnFaceLoaded = False
        End If

        If Not (Me.Session.Item("ShowFace") Is Nothing) Then
            blnShowFace = CBool(Me.Session.Item("ShowFace"))
        Else
            blnShowFace = False
        End If

        ' Every face control is first hidden and cleared, then the ones that apply are shown again
        ' below.
        btnEditFace.Visible = False
        faceeditcontainer.Visible = False
        btnSaveFace.Visible = False
        lblFaceId.Visible = False
        txtFaceId.Visible = False
        lblFaceDescription.Visible = False
        txtFaceDescription.Visible = False
        lblFaceError.Visible = False
        lblFaceError.Text = ""

        facesavecontainer.Visible = False

        If blnFaceLoaded Then

            imgFace.ImageUrl = CStr(Session("FacePath"))
            imgcontainer.Visible = True
            imgFace.Visible = True
            ' The edit button is the only control here whose visibility depends on
            ' ShouldUseImageEdit rather than being set outright.
            btnEditFace.Visible = ShouldUseImageEdit()
            faceeditcontainer.Visible = True
            btnHideFace.Visible = True
            btnSaveFace.Visible = True
            lblFaceId.Visible = True
            txtFaceId.Visible = True
            lblFaceDescription.Visible = True
            txtFaceDescription.Visible = True
            lblFaceError.Visible = True
            facesavecontainer.Visible = False

        Else
            imgFace.Visible = False
            imgFace.ImageUrl = String.Empty
            btnHideFace.Visible = False
            imgcontainer.Visible = False
        End If

        Call Reset_Frames()

    End Sub

    ''' <summary>
    ''' Merges pending lineup edits into the session panel and then redirects to Crop.aspx; without
    ''' the merge, edits held only in txtLineupImagesInfo would not reach the panel before the page
    ''' is left.
    ''' </summary>
    Private Sub btnCrop_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCrop.Click
        Dim lngErrNumber As Integer
        Dim objLineupPanel As clsLineupPanelInfo
        Dim objSearchModes As clsSearchMode
        Dim objUserPref As clsUserPref
        Dim strErrMessage As String

        'retreive user preferences
        If Not (Session.Item("User_Preferences") Is Nothing) Then
            objUserPref = CType(Session.Item("User_Preferences"), clsUserPref)
        Else
            Call SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        'retreive search mode object
        If Not (Session.Item("SearchMode") Is Nothing) Then
            objSearchModes = CType(Session.Item("SearchMode"), clsSearchMode)
        Else
            ' SearchMode may be Nothing and is passed to UpdateLineupImages that way.
            objSearchModes = Nothing
        End If

        'retrieve lineup panel information object from session variable
        If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If

        'update objLineupPanel based on images contained in hidden control txtLineupImagesInfo 
        If txtLineupImagesInfo.Value.ToString <> "" Then
            lngErrNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, objUserPref, objSearchModes, objLineupPanel, strErrMessage)
            If lngErrNumber Then
                Call SetErrorMessage(strErrMessage, True)
                Exit Sub
            End If
        End If

        'clean up local variables
        objUserPref = Nothing
        objSearchModes = Nothing

        'reset the value of txtLineupImagesInfo
        txtLineupImagesInfo.Value = ""

        ' True ends the response, so nothing after the redirect runs.
        Response.Redirect("Crop.aspx", True)
    End Sub

    ''' <summary>
    ''' Switches the session to the database chosen in lstDatabases. It deletes the current search,
    ''' replaces D_ID and the search-level collection, creates a new search, and then reruns the
    ''' rights, button and custom-search setup.
    ''' </summary>
    Private Sub lstDatabases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDatabases.SelectedIndexChanged
        'a new database type has been selected

        Dim alData() As String
        Dim lngSearchID As Integer
        Dim lngErrNumber As Integer
        Dim objDBLevel As clsDBLevel
        Dim colDBLevels As Collection
        Dim strAlertStoredProcedure As String
        Dim strDefaultProcedureName As String
        Dim strDatabaseDescription As String
        Dim strDatabaseType As String
        Dim strD_ID As String
        Dim strErrMessage As String
        Dim objSearch As PMSearchDB.clsPMSearchDB
        Dim objLineupPanel As clsLineupPanelInfo
        Dim objSearchModes As clsSearchMode
        Dim objUserPref As clsUserPref
        Dim strO_ID As String
        Dim strSM_ID As String

        If txtSelectedO_ID.Value.ToString <> "" Then
            alData = (txtSelectedO_ID.Value).Split(",")
            txtSelectedO_ID.Value = ""

            strO_ID = alData(0)
            ' This SM_ID is used only for Set_Selected_Image.
            strSM_ID = alData(1)
            lngErrNumber = Set_Selected_Image(strO_ID, strSM_ID)
            If lngErrNumber Then
                Exit Sub
            End If
            txtSelectedO_ID.Value = ""
        End If

        'retreive user preferences
        If Not (Session.Item("User_Preferences") Is Nothing) Then
            objUserPref = CType(Session.Item("User_Preferences"), clsUserPref)
        Else
            Call SetErrorMessage("Unable to retrieve User Preferences.", True)
            Exit Sub
        End If

        'retreive search mode object
        If Not (Session.Item("SearchMode") Is Nothing) Then
            objSearchModes = CType(Session.Item("SearchMode"), clsSearchMode)
        Else
            objSearchModes = New clsSearchMode
        End If

        'retrieve lineup panel information object from session variable
        If Not (Session.Item("LineupPanelInfo") Is Nothing) Then
            objLineupPanel = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Call SetErrorMessage("Unable to retrieve lineup panel information.", True)
            Exit Sub
        End If

        'update objLineupPanel based on images contained in hidden control txtLineupImagesInfo 
        If txtLineupImagesInfo.Value.ToString <> "" Then
            lngErrNumber = UpdateLineupImages(txtLineupImagesInfo.Value.ToString, objUserPref, objSearchModes, objLineupPanel, strErrMessage)
            If lngErrNumber Then
                Call SetErrorMessage(strErrMessage, True)
                Exit Sub
            End If
        End If

        'If the number of items in the list is 1 then exit sub
        If lstDatabases.Items.Count <= 1 Then
            ' With zero or one entry in the list, only the pending selection and lineup edits
            ' above are applied.
            Exit Sub
        End If

        'first get the database information
        lngErrNumber = Retrieve_Database(CStr(Session.Item("DSN")), CStr(Session.Item("DBUserName")),
         CStr(Session.Item("DBPassword")), CStr(Session.Item("Site")), CStr(Session.Item("UserName")),
         lstDatabases.SelectedValue, strDatabaseDescription, strDatabaseType, strDefaultProcedureName, strAlertStoredProcedure, strErrMessage)
        ' Retrieve_Database looks up the selected D_ID and returns its description, type, default
        ' procedure and alert procedure by reference; on failure the session is left unchanged.
        If lngErrNumber Then
            Call SetErrorMessage(strErrMessage, True)
            Exit Sub
        End If

        'store the default and alert procedures in the session object
        Session.Item("SearchDefaultProc") = strDefaultProcedureName
        ' btnReset_Click later reads SearchDefaultProc from Session to set the default on each new
        ' search.
        Session.Item("AlertProc") = strAlertStoredProcedure

        'need to delete the user's current search
        objSearch = New PMSearchDB.clsPMSearchDB
        With objSearch
            'set credentials
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))

            ' The search is deleted under the old D_ID, so this must happen before D_ID is
            ' replaced below; lngSearchID has not been assigned yet, so 0 is passed.
            strD_ID = CStr(Session("D_ID"))
            lngErrNumber = .DeleteByD_ID(lngSearchID, strD_ID)
            If lngErrNumber Then
                Call SetErrorMessage(objSearch.LastError.ToString, True)
                Exit Sub
            End If
        End With

        'remove these session variables since they are no longer relevant
        Call Session.Remove("DB_Description")
        ' The three keys are removed first and then added again with new values further down.
        Call Session.Remove("D_ID")
        Call Session.Remove("DB_Search_Level")

        'set the session variable to the d_id selected in the dropdown list.
        '*NOTE: at this point the d_id from the dropdown list is lstDatabases.SelectedValue
        'the DatabaseDescription is being loaded for developmental purposes and is not used any where on this page or the next.
        Call Session.Add("D_ID", lstDatabases.SelectedValue)
        Call Session.Add("DB_Description", strDatabaseDescription)

        objDBLevel = New clsDBLevel
        objDBLevel.D_ID = CStr(Session.Item("D_ID"))
        ' The new database is its own parent and top level, and the record IDs start empty.
        objDBLevel.Parent_D_ID = CStr(Session.Item("D_ID"))
        objDBLevel.Top_D_ID = CStr(Session.Item("D_ID"))
        objDBLevel.R_ID = ""
        objDBLevel.Parent_R_ID = ""
        objDBLevel.Top_R_ID = ""

        colDBLevels = New Collection
        ' The level is keyed by the selected D_ID in a new one-item collection, replacing the old
        ' search-level history.
        Call colDBLevels.Add(objDBLevel, lstDatabases.SelectedValue)

        Call Session.Add("DB_Search_Level", colDBLevels)
        ' The hidden field carries the new D_ID in the rendered page.
        txttempD_ID.Value = CStr(Session("D_ID"))

        'need to create a new search
        strD_ID = CStr(Session("D_ID"))
        ' objSearch still holds the credentials set in the With block above; Create returns the
        ' new search number through lngSearchID.
        lngErrNumber = objSearch.Create(strD_ID, lngSearchID)
        If lngErrNumber Then
            Call SetErrorMessage(objSearch.LastError.ToString, True)
            Exit Sub
        End If

        ' Session.Add replaces the SearchID item if one already exists.
        Call Me.Session.Add("SearchID", lngSearchID)

        'if there is a default procedure then set it
        If Len(strDefaultProcedureName) > 0 Then
            lngErrNumber = objSearch.SetDefaultSearch(strDefaultProcedureName, lngSearchID)
        End If

        ' The three setup calls run in order, and a nonzero result from any of them stops the
        ' rest.
        lngErrNumber = CheckUserRights(Session.Item("D_ID"))
        If lngErrNumber Then
            Exit Sub
        End If

        lngErrNumber = DisableButtons()
        If lngErrNumber Then
            Exit Sub
        End If

        'retrieve any custom searches for this database type and administrator
        lngErrNumber = Retrieve_CustomSearches()
        If lngErrNumber Then
            Exit Sub
        End If
    End Sub
End Class
