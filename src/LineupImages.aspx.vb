#Region "Imports"
Imports PMObjCollDB.clsObjColl
Imports PMObjCollDB.clsObjCollInfo
Imports PMObjectCtgyDB.clsObjectCtgy
Imports PMObjectDB.clsObjectInfo
Imports PMChartDB.clsChartDB
Imports PMUserDBPrefDB.clsUserDBPref

Imports PMRecordDB.clsRecord

Imports PMTranslate.modTranslate
Imports PMSearchDB.modSearchFunctions
Imports PMThumbnailTypeDB.clsThumbnailType
Imports PMUsersDB.clsUsers
Imports PMUserPrefDB.clsUserPref
Imports PMDatabasesDB.clsDatabases
Imports PMSessionDB.clsSession
Imports PMRequestDB.clsRequest
Imports PMDatabaseModesDB.clsDatabaseModes

Imports PMLogDB.clsLog
Imports PMLogActionDB.clsLogAction

Imports PMFaceFind.clsFaceFind
Imports PMAddressDB.clsAddress
Imports PMPagesDB.clsPages
Imports PMLayoutsDB.clsLayouts
Imports PMPageFormatsDB.clsPageFormats
Imports PMReportsDB.clsReports
Imports System.Text
Imports PMDeviceRegDB.clsDeviceReg
Imports PMFieldSecurityDB.clsFieldSecurity
Imports PMFRDB
#End Region

Partial Class LineupImages
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim retval As Integer
        Dim CurrentPage As Integer
        Dim ScreenHeight As Integer
        Dim ScreenWidth As Integer
        Dim TblHgt As Integer
        Dim TblWidth As Integer
        Dim TranslatedText As String
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim SearchMode As clsSearchMode
        Dim UserPref As clsUserPref
        Dim ErrorMsg As String

        'make sure the session is still good
        If Session.IsNewSession = True Then
            ' Redirect with True ends the request, so the Exit Sub after it is never reached.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        'Check the session variables
        'site
        If Len(Session("Site")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        Else
            If Len(Session("UserName")) <= 0 Then
                Response.Redirect("FacialRecognition.aspx", True)
                Exit Sub
            Else
                tblNarrative.Visible = False
                tblError.Visible = False

                If Session("ScreenHeight") IsNot Nothing Then
                    ScreenHeight = CInt(CType(Session("ScreenHeight"), Long))
                Else
                    ScreenHeight = 768
                End If
                If Session("ScreenWidth") IsNot Nothing Then
                    ScreenWidth = CInt(CType(Session("ScreenWidth"), Long))
                Else
                    ScreenWidth = 1024
                End If
                ' With the default 768 by 1024 screen, the lineup table is 1024 * 0.5 = 512 wide.
                TblHgt = CInt(ScreenHeight * 0.34)
                TblWidth = CInt(ScreenWidth * 0.5)
                tblLineup.Width = CStr(TblWidth)

                'Go ahead and display whatever has been passed
                'in with this form already on the first pass,
                'but do not display additional images until
                'the NEXT and PREV paging buttons are pushed.
                If Session("SearchMode") IsNot Nothing Then
                    SearchMode = CType(Session("SearchMode"), clsSearchMode)

                    If SearchMode.ModeDesc <> "" Then
                        lblModeDesc.Text = SearchMode.ModeDesc
                        lblModeDesc.Style.Add("background-color", SearchMode.LineupBGColor)

                        'FR 3184518
                        If UCase(SearchMode.LineupBGColor) = "BLACK" Then
                            lblModeDesc.Style.Add("color", "white")
                        Else
                            lblModeDesc.Style.Add("color", "black")
                        End If

                        ' Only English captions get the mode name added; other languages keep the
                        ' captions as they are.
                        If Session("Language") = "English" Then
                            btnSave.AlternateText = "Save " & SearchMode.ModeDesc
                            btnSave.ToolTip = btnSave.AlternateText

                            btnSaveAs.AlternateText = "Save " & SearchMode.ModeDesc & " As New"
                            btnSaveAs.ToolTip = btnSaveAs.AlternateText
                        End If
                    Else
                        lblModeDesc.Text = ""
                    End If
                End If

                'Also need the user preferences to know what
                'size thumbnails they want to see
                If Session("User_Preferences") IsNot Nothing Then
                    UserPref = CType(Session("User_Preferences"), clsUserPref)
                Else
                    UserPref = New clsUserPref
                    Session("User_Preferences") = UserPref
                End If

                'See if this form is being opened up with the lineup
                'accessed from the Lineup button or from a link button
                'linked out of a report.  Or, if it is being opened
                'up after coming back from another screen ( Narrative),
                'do not search again, just display what was in here
                'before.
                If Session("LineupPanelInfo") IsNot Nothing Then
                    LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)

                    'This is a fresh post page, so save what we
                    'had on the last page and use the NEXT and Prev buttons
                    'text to determine which page to get.
                    If Page.IsPostBack = True Then
                        'Save the value of the narrative and description field since sometime
                        'when images are dragged or right clicked the postback will occur and
                        'the text fields will be displayed with the last value that was saved
                        'into them, removing any changes since the last save.
                        LineupPanelInfo.Description = txtDescription.Text
                        LineupPanelInfo.Narrative = txtNarrative.Value

                        'save the update flag
                        If txtLineupUpdate.Value = True Then
                            LineupPanelInfo.SaveNeeded = True
                        Else
                            LineupPanelInfo.SaveNeeded = False
                        End If

                        'Get the images that are in the Lineup and insert them into the
                        'correct place in the Lineup Collection.
                        If txtLineupImagesInfo.Value.ToString() <> "" Then
                            Dim SearchMode2 As clsSearchMode
                            If Session("SearchMode") IsNot Nothing Then
                                SearchMode2 = CType(Session("SearchMode"), clsSearchMode)
                            Else
                                SearchMode2 = Nothing
                            End If
                            retval = UpdateLineupImages(txtLineupImagesInfo.Value.ToString(), UserPref, SearchMode2, LineupPanelInfo, ErrorMsg)
                            If retval <> 0 Then
                                Set_Error(ErrorMsg)
                                Exit Sub
                            End If
                        End If
                        ' Clearing the field here means the click handlers, which run after
                        ' Page_Load, find it empty and do not apply the same image changes a
                        ' second time. The empty value is also what goes back to the browser.
                        txtLineupImagesInfo.Value = ""
                    End If
                Else
                    LineupPanelInfo = New clsLineupPanelInfo()


                    'This is a fresh post page, so we need to run the search
                    'collection.   Set the CurrentPage = 1.
                    LineupPanelInfo.TableDef = New clsImageTableDef()
                    LineupPanelInfo.CurrentPage = 1
                    LineupPanelInfo.TableDef.Panel = "Lineup"
                    LineupPanelInfo.ImageCollection = New Collection
                End If


                If LineupPanelInfo.TableDef.ImageTable Is Nothing Then
                    LineupPanelInfo.TableDef.ImageTable = tblImages
                End If

                ' Rows and Cols kept in the session panel win; user preferences fill them only
                ' when they are 0 or less.
                If LineupPanelInfo.TableDef.Rows <= 0 Then
                    LineupPanelInfo.TableDef.Rows = UserPref.Lineup_Rows
                End If

                If LineupPanelInfo.TableDef.Cols <= 0 Then
                    LineupPanelInfo.TableDef.Cols = UserPref.Lineup_Cols
                End If

                ' The hidden flag is rewritten from the panel on every load so the page sent back
                ' reflects the server's save state.
                If LineupPanelInfo.SaveNeeded = True Then
                    txtLineupUpdate.Value = True
                Else
                    txtLineupUpdate.Value = False
                End If

                'FR 3138940 - overwrite the user pref if on single mode search
                'and the lineup size is set to 1x1
                If Session("SearchMode") IsNot Nothing Then
                    'Save the search mode in the form to check for paging limits
                    'This one will use the latest collection.
                    Dim SearchMode2 As clsSearchMode
                    SearchMode2 = CType(Session("SearchMode"), clsSearchMode)

                    ' A single-image search mode overrides the user's grid size. The same override
                    ' is repeated wherever a panel is built (GetImagePage, DisplayImages,
                    ' Delete_Lineup); without it, a rebuilt panel would revert to the user
                    ' preference size.
                    If SearchMode2.LineupSize = 1 Then
                        LineupPanelInfo.TableDef.Rows = SearchMode2.LineupRows
                        LineupPanelInfo.TableDef.Cols = SearchMode2.LineupCols
                    End If
                End If

                ' The panel is stored in Session only once. Later changes to the object taken from
                ' Session are never written back, so every handler relies on edits to that same
                ' object persisting.
                If Me.Session("LineupPanelInfo") Is Nothing Then
                    Me.Session.Add("LineupPanelInfo", LineupPanelInfo)
                End If

                retval = DisableButtons(LineupPanelInfo)
                If retval <> 0 Then
                    Exit Sub
                End If

                Add_Attributes()

                retval = Fill_Hidden_Values()
                If retval <> 0 Then
                    Exit Sub
                End If

                'If screen is small, set the narrative box to small
                If ScreenHeight < 600 Then
                    txtNarrative.Rows = 8
                    txtNarrative.Cols = 40
                Else
                    txtNarrative.Rows = 10
                    txtNarrative.Cols = 50
                End If

                retval = DisplayPage(LineupPanelInfo)
                If retval <> 0 Then
                    Exit Sub
                End If
            End If
        End If

        Dim pdb As String
        Dim lduid As String
        Dim ldp As String
        Dim site_name As String
        Dim user_name As String
        Dim lang As String
        pdb = Session("DSN")
        lduid = Session("DBUserName")
        ldp = Session("DBPassword")
        site_name = Session("Site")
        user_name = Session("UserName")
        lang = Session("Language")
        ' Translation runs last so every caption set above exists. Any earlier Exit Sub in this
        ' method skips it, leaving the page untranslated.
        retval = modTranslate.TranslatePage(pdb, lduid, ldp, site_name, user_name, lang, Me.Page, TranslatedText)
        If retval <> 0 Then
            Exit Sub
        End If
    End Sub
#End Region

#Region "Display Page Components"

    ''' <summary>
    ''' Hides or disables controls according to the search mode and user rights. Returns 0 on
    ''' success and 1 after showing an error.
    ''' </summary>
    Private Function DisableButtons(ByVal PanelInfo As clsLineupPanelInfo) As Integer

        Dim SearchMode As clsSearchMode
        Dim UserRights As clsUserRights
        Dim LineupStatus As Integer
        Dim retval As Integer

        On Error GoTo ErrorHandler
        DisableButtons = 1

        'Get the user preferences and search mode for this Records screen
        If Session("SearchMode") IsNot Nothing Then
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
        Else
            Set_Error("Unable to retrieve search mode information.")
            Return 1
        End If

        '**************************
        'Hide the Identifier if not allowed
        '**************************
        If SearchMode.LineupIdentifier = 0 Then
            lblIdentifier.Visible = False
            lblIdentifierVal.Visible = False
        End If

        '**************************
        'Disable Description Field if not allowed
        '**************************
        If SearchMode.LineupDescription = 0 Then
            lblDescription.Visible = False
            txtDescription.Visible = False
        End If

        '**************************
        'Disable Save button if not allowed
        '**************************
        If SearchMode.LineupSave = 0 Then
            btnSave.Enabled = False
        End If

        '**************************
        'Disable Save As button if not allowed
        '**************************
        If SearchMode.LineupSaveAs = 0 Then
            btnSaveAs.Enabled = False
        End If

        '**************************
        'Disable Narrative button if not allowed
        '**************************
        If SearchMode.LineupNarrative = 0 Then
            btnNarrative.Enabled = False
        End If

        '**************************
        'Disable Next and previous button if not allowed
        '**************************
        If SearchMode.LineupSize = 1 Then
            ' A single-image mode has nothing to page through, so Next and Previous are disabled.
            btnNext.Enabled = False
            btnPrevious.Enabled = False
        End If

        '**************************
        'Disable Description Field if not allowed when a Lineup
        'is already displayed
        '**************************
        If PanelInfo.OC_ID <> "" And ((SearchMode.LineupUpdate = 0) And (SearchMode.LineupSaveAs = 0)) Then
            txtDescription.Enabled = False
        End If


        'Get user rights
        If Session("UserRights") IsNot Nothing Then
            UserRights = CType(Session("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve user rights.")
            Return 1
        End If

        '*****************************
        'Disable the Delete button
        'if not allowed in the search mode
        'or in the user options
        '***************************** 
        If SearchMode.LineupDelete = 0 Or UserRights.LineupDelete = False Then
            ' Delete needs both the search mode and the user right. The confirm prompt is attached
            ' only when the button is enabled.
            btnDelete.Enabled = False
        Else
            btnDelete.Enabled = True
            btnDelete.Attributes.Add("onclick", "return fnConfirmDelete();")
        End If

        ' The manual lineup button, face compare cell, Add and Export are hidden first. Only the
        ' insert rights below can turn Add back on.
        btnManualLineup.Visible = False

        'if they have face
        If UserRights.FacialRecognition = True Or UserRights.LoadFacialRecognitionImage = True Then
            tdFace.Visible = True
        Else
            tdFace.Visible = False
        End If

        tdFaceCompare.Visible = False

        btnAdd.Visible = False
        btnAdd.Enabled = False

        btnExport.Visible = False
        btnExport.Enabled = False

        'Set the SendImages buttons depending on
        'the user preference
        If UserRights.LineupImageInsert = True Or UserRights.LineupImageInsertOne = True Then
            btnAdd.Visible = True
            btnAdd.Enabled = True
        End If

        Return 0
ErrorHandler:
        Context.Items.Add("Error", "Error setting user rights:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return DisableButtons

    End Function

    ''' <summary>
    ''' Copies search mode and user preference settings into hidden fields on every request. Returns
    ''' 0, or 1 when a session object is missing.
    ''' </summary>
    Private Function Fill_Hidden_Values() As Integer

        Dim UserPref As clsUserPref
        Dim SearchMode As clsSearchMode
        Dim UserRights As clsUserRights

        On Error GoTo ErrorHandler

        Fill_Hidden_Values = 1

        'Save the search mode in the form to check for paging limits
        'This one will use the latest collection.
        If Session("SearchMode") IsNot Nothing Then
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
        Else
            Set_Error("Unable to retrieve search mode information.")
            Return 1
        End If

        'Also need the user preferences to know what
        'size thumbnails they want to see
        If Session("User_Preferences") IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve user preferences.")
            Return 1
        End If

        'Get user rights
        If Session("UserRights") IsNot Nothing Then
            UserRights = CType(Session("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve user rights.")
            Return 1
        End If

        txtLineupDragVal.Value = SearchMode.LineupDrag.ToString
        txtLineupDataImgVal.Value = SearchMode.LineupDataImg.ToString
        txtLineupDataVal.Value = SearchMode.LineupData.ToString
        txtLineupZoomVal.Value = SearchMode.LineupZoom.ToString
        txtLineupOtherVal.Value = SearchMode.LineupOther.ToString
        txtLineupLinkedVal.Value = SearchMode.LineupLinked.ToString
        txtLineupSimilarVal.Value = SearchMode.LineupSimilar.ToString
        txtLineupCropVal.Value = SearchMode.LineupCrop.ToString
        txtLineupRemoveVal.Value = SearchMode.LineupRemove.ToString
        txtLineupMarkVal.Value = SearchMode.LineupMark.ToString
        txtLineupPrintVal.Value = SearchMode.LineupPrint.ToString
        txtLineupAllowDupsVal.Value = SearchMode.LineupAllowDups.ToString
        ' Duplicate prevention comes from the user preference CheckLink, not the search mode.
        txtLineupPreventDupsVal.Value = UserPref.CheckLink
        txtLineupRandomDragVal.Value = SearchMode.LineupRandomDrag.ToString
        txtLineupUpdateVal.Value = SearchMode.LineupUpdate.ToString
        txtLineupRequireFullVal.Value = SearchMode.LineupRequireFull.ToString
        txtLineupRandomizeFinalVal.Value = SearchMode.LineupRandomizeFinal.ToString
        txtSaveAsVal.Value = SearchMode.LineupSaveAs.ToString
        txtSaveVal.Value = SearchMode.LineupSave.ToString
        txtAllowOnlyOneCandidate.Value = SearchMode.AllowOnlyOneCandidate.ToString
        txtLeftClickVal.Value = UserPref.Lineup_Left_Click
        txtRightClickVal.Value = UserPref.Lineup_Right_Click
        ' Face compare is always sent as off.
        txtLineupFaceCompareVal.Value = "0"
        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error filling hidden fiedls for search mode info:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return Fill_Hidden_Values
    End Function

    Private Sub Add_Attributes()
        ' Narrative, Next and Previous all run the same client function first; a false return
        ' cancels the postback. Full view has no return, so its click always proceeds.
        btnNarrative.Attributes.Add("onclick", "return fnUpdatePanelImages();")
        btnSave.Attributes.Add("onclick", "return fnSaveLineup();")
        btnSaveAs.Attributes.Add("onclick", "return fnSaveAsLineup();")
        btnPrint.Attributes.Add("onclick", "return fnPrintLineup();")
        btnNext.Attributes.Add("onclick", "return fnUpdatePanelImages();")
        btnPrevious.Attributes.Add("onclick", "return fnUpdatePanelImages();")
        btnAdd.Attributes.Add("onclick", "return fnAddToLineup();")
        btnFullView.Attributes.Add("onclick", "fnToggleFullView('Lineup');")
    End Sub

    ''' <summary>
    ''' Fills the identifier, description, narrative and page count from the panel. Returns 0 on
    ''' success.
    ''' </summary>
    Private Function DisplayStatus(ByRef PanelInfo As clsLineupPanelInfo) As Integer

        Dim Identifier As String
        Dim Description As String
        Dim Narrative As String
        Dim retval As Integer

        On Error GoTo ErrorHandler

        DisplayStatus = 1

        Identifier = PanelInfo.Identifier
        Description = PanelInfo.Description
        Narrative = PanelInfo.Narrative

        lblIdentifierVal.Text = Identifier
        ' The identifier is also written to a hidden field so its value is posted back with the
        ' form.
        txtIdentifier.Value = Identifier
        txtDescription.Text = Description
        txtNarrative.Value = Narrative

        ' The last page is recalculated on every display, so the status always reflects the
        ' current collection, for example "2/3".
        retval = Calculate_LineupLastPage(PanelInfo)
        If retval <> 0 Then
            Exit Function
        End If
        lblStatus.Text = CStr(PanelInfo.CurrentPage) & "/" & CStr(PanelInfo.LastPage)
        lblStatus.CssClass = "spanWhite"
        lblPage.Text = "Page:"

        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error calculating pages:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return DisplayStatus

    End Function

    ''' <summary>
    ''' Builds TableDef.ImageCollection for one page from the full ImageCollection. Returns 0 on
    ''' success.
    ''' </summary>
    Private Function GetImagePage(ByVal PageNum As Integer) As Integer

        Dim TmpColl As Collection
        Dim retval As Integer
        Dim Start As Integer
        Dim Count As Integer
        Dim Total As Integer
        Dim TotalPerPage As Integer
        Dim Stop1 As Integer
        Dim Cols As Integer
        Dim Rows As Integer
        Dim LineupImage As clsLineupImage
        Dim UserPref As clsUserPref
        Dim LineupPanelInfo As clsLineupPanelInfo

        On Error GoTo ErrorHandler

        GetImagePage = 1

        'Also need the user preferences to know what
        'size thumbnails they want to see
        If Session("User_Preferences") IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            UserPref = New clsUserPref
            Session("User_Preferences") = UserPref
        End If

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)

            ' We can assume that it will actually use the Rows and Cols properties.
            ' It will only use this object's properties to determine where the images
            ' will be placed, not how many images there should be in the table
        Else
            'If this is the first time then this should be created otherwise it will be empty
            LineupPanelInfo = New clsLineupPanelInfo()
            LineupPanelInfo.TableDef = New clsImageTableDef
            LineupPanelInfo.TableDef.ImageTable = tblImages
            LineupPanelInfo.TableDef.Panel = "Lineup"
            LineupPanelInfo.TableDef.Rows = UserPref.Lineup_Rows
            LineupPanelInfo.TableDef.Cols = UserPref.Lineup_Cols

            LineupPanelInfo.ImageCollection = New Collection()

            If Session("SearchMode") IsNot Nothing Then
                Dim SearchMode As clsSearchMode
                SearchMode = CType(Session("SearchMode"), clsSearchMode)
                If SearchMode.LineupSize = 1 Then
                    LineupPanelInfo.TableDef.Rows = SearchMode.LineupRows
                    LineupPanelInfo.TableDef.Cols = SearchMode.LineupCols
                End If
            End If
        End If

        'Get the number of rows and columns on a page
        Rows = LineupPanelInfo.TableDef.Rows
        Cols = LineupPanelInfo.TableDef.Cols
        UserPref = Nothing 'Free memory

        'Now get the images that go on this page
        Start = PageNum * (Rows * Cols) - ((Rows * Cols) - 1)
        Count = PageNum * (Rows * Cols)

        'Create a collection of only the images that
        'go on this particular page, starting with
        'image Start and quiting with Image = Count
        TotalPerPage = Rows * Cols
        ' The first key on a page is its absolute position in the whole lineup, not 1. With 2 rows
        ' and 3 columns, page 2 gives TotalPerPage = 6 and Total = 2 * 6 - 5 = 7, so keys "7" to
        ' "12" are read.
        Total = PageNum * TotalPerPage - (TotalPerPage - 1)

        TmpColl = New Collection
        For Stop1 = 1 To TotalPerPage
            LineupImage = Nothing
            ' A key that is not in ImageCollection raises an error. Resuming here leaves
            ' LineupImage as Nothing, and the slot is then filled with a blank image. So every
            ' page always holds exactly Rows * Cols entries, whatever the collection holds.
            On Error Resume Next
            LineupImage = CType(LineupPanelInfo.ImageCollection(CStr(Total)), clsLineupImage)
            On Error GoTo ErrorHandler
            If LineupImage Is Nothing Then
                LineupImage = New clsLineupImage
            End If

            ' Entries keep their absolute position as the key, so the table builder sees the same
            ' keys the client posts back for that page.
            TmpColl.Add(LineupImage, CStr(Total))

            Total = Total + 1
        Next

        If Session("LineupPanelInfo") Is Nothing Then
            LineupPanelInfo.TableDef = New clsImageTableDef
            LineupPanelInfo.TableDef.ImageCollection = TmpColl
            Me.Session.Add("LineupPanelInfo", LineupPanelInfo)
        Else
            If LineupPanelInfo.TableDef Is Nothing Then
                LineupPanelInfo.TableDef = New clsImageTableDef
                LineupPanelInfo.TableDef.ImageCollection = New Collection
            End If
            LineupPanelInfo.TableDef.ImageCollection = TmpColl
        End If

        GetImagePage = 0
        Exit Function

ErrorHandler:
        Context.Items.Add("Error", "Error retrieving Image Page:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return GetImagePage
    End Function

    ''' <summary>
    ''' Renders the current page's images into tblImages and logs viewing when the user's rights
    ''' require it.
    ''' </summary>
    Private Function DisplayImages() As Integer

        Dim retval As Integer
        Dim Comment As String
        Dim UserPref As clsUserPref
        Dim UserRights As clsUserRights
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim IPAddress As String

        On Error GoTo ErrorHandler

        DisplayImages = 1

        'Also need the user preferences to know what
        'size thumbnails they want to see
        If Session("User_Preferences") IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Return 1
        End If

        'Do we need to log the viewing of the images?
        'Get user rights
        If Session("UserRights") IsNot Nothing Then
            UserRights = CType(Session("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve User Rights.")
            Return 1
        End If

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            LineupPanelInfo = New clsLineupPanelInfo
            LineupPanelInfo.TableDef = New clsImageTableDef
            LineupPanelInfo.TableDef.ImageTable = tblImages
            LineupPanelInfo.TableDef.Panel = "Lineup"
            LineupPanelInfo.TableDef.Rows = UserPref.Lineup_Rows
            LineupPanelInfo.TableDef.Cols = UserPref.Lineup_Cols
            Me.Session.Add("LineupPanelInfo", LineupPanelInfo)
        End If
        If Session("SearchMode") IsNot Nothing Then
            Dim SearchMode As clsSearchMode
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
            If SearchMode.LineupSize = 1 Then
                LineupPanelInfo.TableDef.Rows = SearchMode.LineupRows
                LineupPanelInfo.TableDef.Cols = SearchMode.LineupCols
            End If
        End If

        ' Page controls are created again on each request, so the panel's stored table reference
        ' must be pointed at this request's tblImages before images are generated.
        LineupPanelInfo.TableDef.ImageTable = tblImages

        'Get the IP address for the log of the request, if it is on
        IPAddress = ""
        ' The address is logged, prefixed with "Web ", only when IPLogging is exactly "ON";
        ' otherwise an empty string is passed.
        If Session("IPLogging") = "ON" Then
            IPAddress = "Web " & Request.ServerVariables("REMOTE_ADDR")
        End If

        ' Comment receives the error text shown when the table cannot be built.
        retval = GenerateImageTable(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("SI_ID"),
                                   Session("UserName"), Session("Password"), Session("D_ID"), UserPref.ImageType, LineupPanelInfo.TableDef, UserRights.LogViewing, IPAddress, Comment, False)
        If retval <> 0 Then
            Set_Error(Comment)
            Exit Function
        End If

        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error displaying Lineup images:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return DisplayImages

    End Function

#End Region

#Region "Error Handling and Page Changes"

    ''' <summary>
    ''' Shows a translated error, with an optional code, in place of the lineup and narrative.
    ''' </summary>
    Private Sub Set_Error(ByVal ErrorMsg As String, Optional ByVal Code As String = Nothing)

        Dim UnTranslated As String
        Dim Translated As String
        Dim retVal As Integer

        retVal = modTranslate.TranslateString(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Language"), ErrorMsg, Translated, UnTranslated)
        ' Any non-zero result from translation falls back to the original message text.
        If retVal Then
            Translated = ErrorMsg
        End If
        If Code IsNot Nothing Then
            lblError.Text() = Translated & ":  " & Code
        Else
            lblError.Text() = Translated
        End If
        lblError.Visible = True

        ' Showing an error hides both the lineup and the narrative. A caller that later makes
        ' tblLineup visible again hides the error.
        tblLineup.Visible = False
        tblNarrative.Visible = False
        tblError.Visible = True


    End Sub

    Private Sub btnNarrative_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNarrative.Click

        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim SearchMode As clsSearchMode
        Dim UserPref As clsUserPref
        Dim ErrorMsg As String

        'Get the user preferences
        If (Session("User_Preferences")) IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Exit Sub
        End If

        'Save the search mode in the form to check for paging limits
        'This one will use the latest collection.
        If Session("SearchMode") IsNot Nothing Then
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
        Else
            SearchMode = Nothing
        End If

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If

        'Save the images that are in the Lineup in the collection
        If txtLineupImagesInfo.Value.ToString() <> "" Then
            retval = UpdateLineupImages(txtLineupImagesInfo.Value.ToString(), UserPref, SearchMode, LineupPanelInfo, ErrorMsg)
            If retval <> 0 Then
                Set_Error(ErrorMsg)
                Exit Sub
            End If
        End If
        txtLineupImagesInfo.Value = ""

        'Make the lineup panel invisible and the narrative visible
        tblLineup.Visible = False
        tblError.Visible = False
        tblNarrative.Visible = True

        'Keep the description and show the narrative
        LineupPanelInfo.Description = txtDescription.Text
        txtNarrative.Value = LineupPanelInfo.Narrative
        ' The narrative is read-only under the same rule as the description. Otherwise a startup
        ' script puts the cursor in it.
        If LineupPanelInfo.OC_ID <> "" And ((SearchMode.LineupUpdate = 0) And (SearchMode.LineupSaveAs = 0)) Then
            txtNarrative.Disabled = True
            btnOK.Enabled = False
        Else
            Dim ScriptText As New StringBuilder
            ScriptText.Append("<script language=""JavaScript1.2"">")
            ScriptText.Append("var elmNarrative = document.getElementById(""txtNarrative"");")
            ScriptText.Append("elmNarrative.focus();")

            ScriptText.Append("</script>")
            RegisterStartupScript("Focus", ScriptText.ToString())
        End If
        UserPref = Nothing
        SearchMode = Nothing

    End Sub

    ''' <summary>
    ''' Merges posted image changes, saves the lineup and redisplays it.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click


        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim SearchMode As clsSearchMode
        Dim UserPref As clsUserPref
        Dim retval As Integer
        Dim SearchID As Integer
        Dim SM_ID As String
        Dim ErrorMsg As String
        Dim ChangesMade As String
        Dim Matches As Integer
        Dim Universe As Integer
        ChangesMade = "True"

        'Get the user preferences
        If (Session("User_Preferences")) IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Exit Sub
        End If


        'Save the search mode in the form to check for the Save Lineup
        'info for the history records
        If Session("SearchMode") IsNot Nothing Then
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
            ' With no search mode, "0" is saved as the mode ID.
            SM_ID = SearchMode.SM_ID
        Else
            SearchMode = Nothing
            SM_ID = "0"
        End If

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
            LineupPanelInfo.Description = txtDescription.Text
            LineupPanelInfo.Narrative = txtNarrative.Value
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If

        'Save the images that are in the Lineup in the collection
        If txtLineupImagesInfo.Value.ToString() <> "" Then
            retval = UpdateLineupImages(txtLineupImagesInfo.Value.ToString(), UserPref, SearchMode, LineupPanelInfo, ErrorMsg)
            If retval <> 0 Then
                Set_Error(ErrorMsg)
                Exit Sub
            End If
        End If
        txtLineupImagesInfo.Value = ""

        'Lineup Stuff ******************************************
        'Get the SearchID for the DB Record
        If Session("SearchID") IsNot Nothing Then
            ' With no search in Session, 0 is saved as the SearchID.
            SearchID = CType(Session("SearchID"), Integer)
        Else
            SearchID = 0
        End If


        'MatchCount and SearchRecords count for the History Records
        If Session("ReviewPanelInfo") IsNot Nothing Then
            Dim ReviewPanelInfo As clsLineupPanelInfo
            ReviewPanelInfo = CType(Session("ReviewPanelInfo"), clsLineupPanelInfo)
            Matches = ReviewPanelInfo.Matches
            Universe = ReviewPanelInfo.Universe
            ReviewPanelInfo = Nothing
        Else
            Matches = 0
            Universe = 0
        End If


        'Write the new SearchFR record to the database
        If Len(LineupPanelInfo.OC_ID) > 0 Then
            'This is an update to an existing lineup
            ChangesMade = "False"
        End If
        retval = Save_Lineup(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Password"),
                                SearchID, SM_ID, Matches, Universe, LineupPanelInfo, Session("CheckLineupDLL"), Session("CheckLineupTypeName"), Session("CheckLineupFunctionName"), ErrorMsg)

        If retval <> 0 Then
            Set_Error(ErrorMsg)
            Exit Sub
        End If


        ' SearchMode is the object held in Session, so turning updates off here lasts for the rest
        ' of the session. The hidden field is updated as well so the value sent back this response
        ' matches.
        If SearchMode.AllowOneUpdate = 1 Then
            SearchMode.LineupUpdate = 0
            SearchMode.AllowOneUpdate = 0
            Session("UpdateOne") = "0"
            txtLineupUpdateVal.Value = SearchMode.LineupUpdate.ToString
        End If

        'Redisplay the form with the new images that
        'were just given OC_ID's after saving the search record
        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If
        ' DisableButtons ran in Page_Load, before this save gave the lineup an OC_ID. The
        ' description lock is therefore applied again here once the saved lineup is redisplayed.
        If LineupPanelInfo.OC_ID <> "" And ((SearchMode.LineupUpdate = 0) And (SearchMode.LineupSaveAs = 0)) Then
            txtDescription.Enabled = False
        End If

        ' The save flag is cleared both on the panel and in the hidden field so the next postback
        ' does not set it again.
        LineupPanelInfo.SaveNeeded = False
        txtLineupUpdate.Value = False
        UserPref = Nothing
        SearchMode = Nothing
        ' DisplayPage has already written "n/m" into the status. Setting it afterwards makes
        ' "Saved" replace the page count.
        lblStatus.Text = "Saved"
        lblStatus.CssClass = "spanRed"
        lblPage.Text = ""

    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSaveAs.Click

        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim retval As Integer


        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
            If LineupPanelInfo.OC_ID = "" Then
                retval = DisplayPage(LineupPanelInfo)
                If retval <> 0 Then
                    Exit Sub
                End If
                Set_Error("A lineup must be displayed to use save as.")
                Exit Sub
            End If

            LineupPanelInfo.Description = txtDescription.Text
            LineupPanelInfo.Narrative = txtNarrative.Value
            ' OC_ID is cleared only after the check above. Save As therefore needs a displayed
            ' lineup, yet it reaches btnSave_Click looking like an unsaved one, with no
            ' Identifier.
            LineupPanelInfo.OC_ID = ""
            LineupPanelInfo.Identifier = ""
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If
        btnSave_Click(sender, e)

    End Sub

    '******************************************************
    'Name: DisplayPage
    'Description:  This function controls the display of a 
    ' page based on the panel information passed into it.
    '
    '******************************************************
    Private Function DisplayPage(ByRef PanelInfo As clsLineupPanelInfo) As Integer

        Dim retval As Integer
        Dim Success As Integer

        On Error GoTo ErrorHandler
        DisplayPage = 1

        'Get the images for this page number
        retval = GetImagePage(PanelInfo.CurrentPage)
        If retval <> 0 Then
            Exit Function
        End If


        'Put the status information up
        retval = DisplayStatus(PanelInfo)
        If retval <> 0 Then
            Exit Function
        End If


        'If a Lineup has been saved for this records O_ID,
        'then retrieve and display the saved Lineup.
        'Also rebuild the collection.
        'The first entry in the collection is the image.
        'Get the result count and set it.
        retval = DisplayImages()
        If retval <> 0 Then
            Exit Function
        End If

        retval = StoreManipulatedOIDs()
        If retval <> 0 Then
            Exit Function
        End If

        txtOC_IDVal.Value = PanelInfo.OC_ID

        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error displaying page:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return DisplayPage

    End Function

    '******************************************************
    'Name: btnNext_Click
    'Description:  This function controls the paging of lineups
    'when the next button is clicked.  It saves the images of the
    'current page, resets the selected flag in the lineup image
    'objects to false and displays the next page.
    '
    '******************************************************
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click

        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim SearchMode As clsSearchMode
        Dim UserPref As clsUserPref
        Dim ErrorMsg As String

        'Get the user preferences
        If Session("User_Preferences") IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Exit Sub
        End If

        'Save the search mode in the form to check for paging limits
        'This one will use the latest collection.
        If Session("SearchMode") IsNot Nothing Then
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
        Else
            SearchMode = Nothing
        End If

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If

        'Save the images that are in the Lineup in the collection
        If txtLineupImagesInfo.Value.ToString() <> "" Then
            retval = UpdateLineupImages(txtLineupImagesInfo.Value.ToString(), UserPref, SearchMode, LineupPanelInfo, ErrorMsg)
            If retval <> 0 Then
                Set_Error(ErrorMsg)
                Exit Sub
            End If
        End If
        UserPref = Nothing
        SearchMode = Nothing

        txtLineupImagesInfo.Value = ""

        'Reset the selected status of each image, so that there
        'are no selected images from another page in this panel info collection
        retval = Reset_Selected_Status(LineupPanelInfo, ErrorMsg)
        If retval <> 0 Then
            Set_Error(ErrorMsg)
            Exit Sub
        End If


        'Get the new page of images and display them.
        LineupPanelInfo.CurrentPage = LineupPanelInfo.CurrentPage + 1

        retval = Calculate_LineupLastPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If


        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If

    End Sub

    '******************************************************
    'Name: btnPrevious_Click
    'Description:  This function controls the paging of lineups
    'when the previous button is clicked.  It saves the images of the
    'current page, resets the selected flag in the lineup image
    'objects to false and displays the previous page.
    '
    '******************************************************
    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrevious.Click

        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim SearchMode As clsSearchMode
        Dim UserPref As clsUserPref
        Dim ErrorMsg As String

        'Get the user preferences
        If Session("User_Preferences") IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Exit Sub
        End If

        'Save the search mode in the form to check for paging limits
        'This one will use the latest collection.
        If Session("SearchMode") IsNot Nothing Then
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
        Else
            SearchMode = Nothing
        End If

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If

        'Save the images that are in the Lineup in the collection
        If txtLineupImagesInfo.Value.ToString() <> "" Then
            retval = UpdateLineupImages(txtLineupImagesInfo.Value.ToString(), UserPref, SearchMode, LineupPanelInfo, ErrorMsg)
            If retval <> 0 Then
                Set_Error(ErrorMsg)
                Exit Sub
            End If
        End If
        UserPref = Nothing
        SearchMode = Nothing

        txtLineupImagesInfo.Value = ""

        'Reset the selected status of each image, so that there
        'are no selected images from another page in this panel info collection
        retval = Reset_Selected_Status(LineupPanelInfo, ErrorMsg)
        If retval <> 0 Then
            Set_Error(ErrorMsg)
            Exit Sub
        End If


        'Get the new page of images and display them.
        If LineupPanelInfo.CurrentPage > 1 Then
            LineupPanelInfo.CurrentPage = LineupPanelInfo.CurrentPage - 1
        Else
            LineupPanelInfo.CurrentPage = 1
        End If

        retval = Calculate_LineupLastPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If

        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Sets LastPage from the image count and the grid size. Returns 0, or transfers to the error
    ''' page.
    ''' </summary>
    Private Function Calculate_LineupLastPage(ByRef PanelInfo As clsLineupPanelInfo) As Integer

        Dim Pos As Integer
        Dim Remainder As Integer
        Dim Last As Integer
        Dim i As Integer
        Dim cnt As Integer
        Dim LineupImage As clsLineupImage
        On Error GoTo ErrorHandler

        Calculate_LineupLastPage = 1
        cnt = 0
        ' An image with no Position adds one to the count. A positioned image that is not being
        ' deleted sets the count to its Position. Because later entries overwrite cnt, the result
        ' depends on collection order and is not the largest position.
        For Each LineupImage In PanelInfo.ImageCollection
            If LineupImage.O_ID <> "" And LineupImage.Position = 0 Then
                cnt = cnt + 1
            ElseIf LineupImage.O_ID <> "" And LineupImage.Position <> 0 And LineupImage.Status <> "Delete" Then
                cnt = LineupImage.Position
            End If
        Next
        Pos = PanelInfo.TableDef.Rows * PanelInfo.TableDef.Cols
        ' "/" is floating-point division and Fix truncates, so a count of 7 with 6 slots per page
        ' gives 1, then the remainder of 1 makes it 2 pages. A count of 12 gives exactly 2, and a
        ' count of 0 still gives 1 page. A Rows or Cols of 0 raises an error in Mod and ends on
        ' the error page.
        Last = Fix(cnt / Pos)
        Remainder = cnt Mod Pos
        If Remainder > 0 Then
            Last = Last + 1
        ElseIf Last = 0 Then
            Last = 1
        End If
        PanelInfo.LastPage = Last
        ' LastPage never drops below CurrentPage. Paging with Next past the filled pages therefore
        ' shows, for example, "3/3" on an empty page instead of failing.
        If PanelInfo.CurrentPage > Last Then
            PanelInfo.LastPage = PanelInfo.CurrentPage
        End If
        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error calculating lineup last page:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return 1
    End Function

    ''' <summary>
    ''' Deleting only happens when a saved lineup is shown. The page is redisplayed in either case.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelete.Click
        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)

            If LineupPanelInfo.OC_ID <> "" Then
                retval = Delete_Lineup(LineupPanelInfo)
                If retval <> 0 Then
                    Exit Sub
                End If

                ' Delete_Lineup takes the panel ByRef and replaces it with a new empty panel. The
                ' session entry still holds the deleted lineup, so it is removed and the new
                ' object is stored in its place.
                Session.Remove("LineupPanelInfo")
                LineupPanelInfo.SaveNeeded = True
                txtLineupUpdate.Value = True
                'Unlock the description field until a new search is retrieved.
                txtDescription.Enabled = True
                Session.Add("LineupPanelInfo", LineupPanelInfo)

            End If

        End If
        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Deletes the lineup in the database, then resets PanelInfo to an empty first page.
    ''' </summary>
    Private Function Delete_Lineup(ByRef PanelInfo As clsLineupPanelInfo) As Integer

        Dim retval As Integer
        Dim UserPref As clsUserPref
        Dim ErrorMsg As String
        Dim Recore As String

        On Error GoTo ErrorHandler
        Delete_Lineup = 1

        retval = modLineupFunctions.Delete_Lineup(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Password"), PanelInfo, ErrorMsg)

        If retval <> 0 Then
            lblError.Text() = ErrorMsg
            lblError.Visible = True
            Exit Function
        End If

        'Set the panel info object to create an empty screen
        'We can assume that it will actually use the Rows and Cols properties.
        ' It will only use this object's properties to determine where the images
        If Session("User_Preferences") IsNot Nothing Then
            UserPref = CType(Session("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Exit Function
        End If

        'If this is the first time then this should be created otherwise it will be empty
        PanelInfo = New clsLineupPanelInfo
        PanelInfo.TableDef = New clsImageTableDef
        PanelInfo.CurrentPage = 1
        PanelInfo.TableDef.ImageTable = tblImages
        PanelInfo.TableDef.Panel = "Lineup"
        PanelInfo.TableDef.Rows = UserPref.Lineup_Rows
        PanelInfo.TableDef.Cols = UserPref.Lineup_Cols

        PanelInfo.TableDef.ImageCollection = New Collection()
        PanelInfo.ImageCollection = New Collection()

        If Session("SearchMode") IsNot Nothing Then
            Dim SearchMode As clsSearchMode
            SearchMode = CType(Session("SearchMode"), clsSearchMode)
            If SearchMode.LineupSize = 1 Then
                PanelInfo.TableDef.Rows = SearchMode.LineupRows
                PanelInfo.TableDef.Cols = SearchMode.LineupCols
            End If
        End If


        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error deleting lineup:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return Delete_Lineup
    End Function

#End Region

#Region "Narrative Ok/Cancel"

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If
        tblLineup.Visible = True
        tblNarrative.Visible = False

        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If


        tblLineup.Visible = True
        tblNarrative.Visible = False
        tblError.Visible = False
        LineupPanelInfo.Narrative = txtNarrative.Value
        ' Accepting the narrative marks the lineup as changed, both on the server and in the
        ' hidden field.
        LineupPanelInfo.SaveNeeded = True
        txtLineupUpdate.Value = True
        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If

    End Sub
#End Region

#Region "Store Manipulated OIDs"

    ''' <summary>
    ''' Records the O_IDs of edited or inserted images that are not yet in a saved lineup.
    ''' </summary>
    Private Function StoreManipulatedOIDs() As Integer

        Dim LineupPanelInfo As clsLineupPanelInfo
        Dim LineupImage As clsLineupImage
        Dim cnt As Integer
        Dim ManipulatedOIDs As Collection

        On Error GoTo ErrorHandler

        StoreManipulatedOIDs = 1

        ' With no panel in Session, nothing is recorded and success is returned.
        If Session("LineupPanelInfo") Is Nothing Then
            Return 0
        End If
        If Session("ManipulatedOIDs") IsNot Nothing Then
            ManipulatedOIDs = CType(Session("ManipulatedOIDs"), Collection)
        Else
            ManipulatedOIDs = New Collection
        End If

        LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)

        For cnt = 1 To LineupPanelInfo.ImageCollection.Count
            LineupImage = CType(LineupPanelInfo.ImageCollection.Item(cnt), clsLineupImage)
            'For FR on LINEUP, if an old FR image was replaced by a man manip,
            'you need a new OI_ID tagged to that collection.

            ' If the lineup image doesn't have an OCI_ID and it does have a manipulated O_ID then add it to the collection.
            'this is for the new test result manual lineup images only
            If LineupImage.OCI_ID = "" And LineupImage.ManipulatedO_ID <> "" Then
                AddToManipulatedOIDsCollection(ManipulatedOIDs, LineupImage.ManipulatedO_ID)
            ElseIf LineupImage.OCI_ID <> "" And LineupImage.ManipulatedO_ID <> "" Then
                ' If the lineup image has an OCI_ID and it does have a manipulated O_ID then remove it from the collection.
                RemoveFromManipulatedOIDsCollection(ManipulatedOIDs, LineupImage.ManipulatedO_ID)
            End If
            If LineupImage.OCI_ID = "" And LineupImage.InsertedO_ID <> "" Then
                AddToManipulatedOIDsCollection(ManipulatedOIDs, LineupImage.InsertedO_ID)
            ElseIf LineupImage.OCI_ID <> "" And LineupImage.InsertedO_ID <> "" Then
                RemoveFromManipulatedOIDsCollection(ManipulatedOIDs, LineupImage.InsertedO_ID)
            End If
        Next

        ' The collection stored in Session is replaced on every display, including the first time,
        ' when a new empty collection may be stored.
        Session.Remove("ManipulatedOIDs")
        Me.Session.Add("ManipulatedOIDs", ManipulatedOIDs)

        Return 0

ErrorHandler:
        Context.Items.Add("Error", "Error storing Manipulated O_IDs:  " & Err.Number & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        Return StoreManipulatedOIDs
    End Function


    '******************************************************
    'Name: AddToManipulatedOIDsCollection
    'Description:  This function adds an OID to the manipulated OID collection,
    'only if it is not already in it.
    '
    '******************************************************
    Private Sub AddToManipulatedOIDsCollection(ByRef ManipulatedOIDs As Collection, ByVal OID As String)

        Dim idx As Integer
        Dim AlreadyInCollection As Boolean
        AlreadyInCollection = False

        ' The scan keeps going after a match; only whether a match exists matters, and the OID is
        ' added only when none was found.
        For idx = 1 To ManipulatedOIDs.Count
            If ManipulatedOIDs.Item(idx) = OID Then
                AlreadyInCollection = True
            End If
        Next
        If Not AlreadyInCollection Then
            ManipulatedOIDs.Add(OID)
        End If

    End Sub

    '******************************************************
    'Name: RemoveFromManipulatedOIDsCollection
    'Description:  This function removes an OID from the manipulated OID collection.
    '
    '******************************************************
    Private Sub RemoveFromManipulatedOIDsCollection(ByRef ManipulatedOIDs As Collection, ByVal OID As String)

        Dim idx As Integer
        Dim OIDFound As Boolean
        OIDFound = False

        For idx = 1 To ManipulatedOIDs.Count
            If ManipulatedOIDs.Item(idx) = OID Then
                OIDFound = True
                ' Exit For leaves idx on the match. Without it, idx would end at Count + 1 and
                ' Remove would fail. One removal is enough because AddToManipulatedOIDsCollection
                ' never stores duplicates.
                Exit For
            End If
        Next
        If OIDFound Then
            ManipulatedOIDs.Remove(idx)
        End If

    End Sub


#End Region

#Region "Page Error"

    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
        'Display error if one has not been handled yet
        Context.Items.Add("Error", "Error on Page: " & Server.GetLastError.ToString)
        Server.Transfer("ErrorDisplay.aspx")
    End Sub

    Private Sub btnOKError_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOKError.Click
        Dim retval As Integer
        Dim LineupPanelInfo As clsLineupPanelInfo

        If Session("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve lineup panel information.")
            Exit Sub
        End If
        tblLineup.Visible = True
        tblNarrative.Visible = False
        tblError.Visible = False

        retval = DisplayPage(LineupPanelInfo)
        If retval <> 0 Then
            Exit Sub
        End If

    End Sub
#End Region

End Class
