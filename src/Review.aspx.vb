' Shows search-result images for review in a paged grid of rows by columns, keeping all of its
' state in session objects, chiefly a clsLineupPanelInfo stored under "ReviewPanelInfo". Page_Load
' checks the session, prepares or reuses that panel state on the first request, and calls
' DisplayPage. DisplayPage runs four steps in order: GetImagePage fills a position-keyed image
' cache and builds the current page, DisplayStatus writes the status line, DisplayImages draws the
' table, and TranslatePage runs last. The navigation buttons change CurrentPage and call
' DisplayPage again. Clicking an image can replace the results with linked or viewed images of the
' same record; the earlier state is kept under "OrigReviewPanelInfo" so Close or a later click can
' restore it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FacialRecognition.modColumns
Imports FacialRecognition.modLineupFunctions

Partial Public Class Review
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Message from the last failed SaveSearchReason call. Only that function sets it, and
    ''' Page_Load shows it after a nonzero return.
    ''' </summary>
    Private m_LastError As String

    ''' <summary>
    ''' On the first request this sets up the panel state and renders the page. On a button postback
    ''' it hands any queued lineup search on to SearchMessage.aspx. Image clicks are handled by
    ''' ImageSearch_PostBackElement, not here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Similar As Boolean
        Dim screenWidth As Integer
        Dim screenHeight As Integer
        Dim panelWidth As Integer
        Dim panelHeight As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim User_Preferences As clsUserPref
        Dim LastPageErr As String
        Dim LastPage As Integer

        ' Redirect with True ends the response, so the Exit Sub lines after each redirect only act
        ' as guards. A new session, or a missing Site or UserName, sends the user back to the
        ' start page.
        If (Session.IsNewSession) Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Len of a missing session value is 0, so a missing key and an empty string both count as
        ' not logged in.
        If Len(Session("Site")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        If Len(Session("UserName")) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' The label keeps its text and visibility across postbacks, so it is cleared here. Any
        ' error raised later in this request then shows only its own message.
        lblError.Text = ""
        lblError.Visible = False

        ' All setup and rendering happens only on the first display. Postbacks re-render through
        ' the button handlers, which call DisplayPage themselves.
        If Not (Me.Page.IsPostBack) Then
            'first time displaying page
            If Me.Session.Item("ScreenHeight") IsNot Nothing Then
                ' The session may hold the client's screen size. Without it the code falls back to
                ' 768 by 1024.
                screenHeight = CInt(Me.Session.Item("ScreenHeight"))
            Else
                screenHeight = 768
            End If

            If Me.Session.Item("ScreenHeight") IsNot Nothing Then
                screenWidth = CInt(Me.Session.Item("ScreenWidth"))
            Else
                screenWidth = 1024
            End If

            'figure panel dimensions
            panelHeight = screenHeight * 0.34  'these numbers come from maintable.css
            ' The table width is half the screen width. For example, a width of 1024 gives 512.
            panelWidth = screenWidth * 0.50

            tblReview.Width = panelWidth


            ' User preferences are required here because they supply the default rows and columns.
            ' Without them the page stops with a translated error.
            If Me.Session.Item("User_Preferences") IsNot Nothing Then
                User_Preferences = CType(Me.Session.Item("User_Preferences"), clsUserPref)
            Else
                Set_Error("Unable to retrieve User Preferences.")
                Exit Sub
            End If

            ' A panel object may already be in the session from another page. Any missing pieces
            ' are filled in rather than replacing the whole object, so its search object and
            ' counts survive.
            If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
                ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)

                ' A panel without a table definition has never been set up. Its search fields are
                ' reset so later code sees an empty, consistent state.
                If ReviewPanelInfo.TableDef Is Nothing Then
                    'first time loading page, no PanelInfo variables set
                    ReviewPanelInfo.TableDef = New clsImageTableDef
                    ReviewPanelInfo.SearchObject = Nothing
                    ReviewPanelInfo.SearchType = String.Empty
                    ReviewPanelInfo.Matches = 0
                    ReviewPanelInfo.Universe = 0
                End If

                ' If the stored table definition has no table control yet, it is given this page's
                ' tblImages, which GenerateImageTable fills.
                If ReviewPanelInfo.TableDef.ImageTable Is Nothing Then
                    ReviewPanelInfo.TableDef.ImageTable = tblImages
                End If

                ' Rows or columns of zero or less fall back to the user's Review_Rows and
                ' Review_Cols. A stored layout is kept when it is valid.
                If ReviewPanelInfo.TableDef.Rows <= 0 Then
                    ReviewPanelInfo.TableDef.Rows = User_Preferences.Review_Rows
                End If
                If ReviewPanelInfo.TableDef.Cols <= 0 Then
                    ReviewPanelInfo.TableDef.Cols = User_Preferences.Review_Cols
                End If

                ' Calculate_LastPage works from Matches and the rows and columns. A nonzero return
                ' means failure, with the message placed in LastPageErr.
                LastPage = Calculate_LastPage(ReviewPanelInfo.Matches, ReviewPanelInfo.TableDef.Rows, ReviewPanelInfo.TableDef.Cols, ReviewPanelInfo.LastPage, LastPageErr)

                If LastPage <> 0 Then
                    Set_Error(LastPageErr)
                    Exit Sub
                End If
            Else
                'first time loading page, no PanelInfo variables set
                ReviewPanelInfo = New clsLineupPanelInfo
                ' A fresh panel starts on page 1 with the "Review" panel name and the preferred
                ' layout. It is put in the session so that every helper function below reads and
                ' changes this same object.
                ReviewPanelInfo.CurrentPage = 1
                ReviewPanelInfo.TableDef = New clsImageTableDef
                ReviewPanelInfo.TableDef.ImageTable = tblImages
                ReviewPanelInfo.TableDef.Panel = "Review"
                ReviewPanelInfo.TableDef.Rows = User_Preferences.Review_Rows
                ReviewPanelInfo.TableDef.Cols = User_Preferences.Review_Cols
                Me.Session.Add("ReviewPanelInfo", ReviewPanelInfo)
                ' Only the local reference is cleared. The preferences object stays in the
                ' session.
                User_Preferences = Nothing
            End If

            ' DisplayPage has already reported any error it returns, so the load just stops
            ' without setting up buttons or hidden fields.
            LastPage = DisplayPage(ReviewPanelInfo)
            If LastPage <> 0 Then
                Exit Sub
            End If

            'check for search error
            If Me.Session.Item("SearchError") IsNot Nothing Then
                ' A search error left by an earlier page is shown once and then removed, so a
                ' refresh does not show it again.
                Set_Error(CStr(Me.Session.Item("SearchError")))
                Me.Session.Remove("SearchError")
                Exit Sub
            End If

            If Me.Session.Item("SimilarSearch") IsNot Nothing Then
                Similar = CBool(Session.Item("SimilarSearch"))
            Else
                Similar = False
            End If
            Me.Session.Remove("SimilarSearch")

            ' Client-side click handlers are wired up before the visibility rules below decide
            ' which buttons appear.
            Add_Attributes()

            ' Both helpers return 0 on success and report their own errors, so a nonzero result
            ' only stops the load.
            LastPage = DisableButtons()
            If LastPage <> 0 Then
                Exit Sub
            End If

            ' Hidden fields carry the search-mode flags and click preferences to client script.
            ' They must be filled on the first display because postbacks don't refill them.
            LastPage = Fill_Hidden_Values()
            If LastPage <> 0 Then
                Exit Sub
            End If
        Else
            ' A postback whose event source is "PostBackElement" comes from an image click and is
            ' handled elsewhere. Any other postback is treated as a button click.
            If (Not (Request.Params(postEventSourceID).ToString = "PostBackElement")) Then
                'must have clicked a button
                If Not (txttempXMLData.Value = "") Then

                    ' A non-empty txttempXMLData means client script queued a lineup search. The
                    ' find reason must be checked and logged before the criteria are passed on,
                    ' and a failure stops the redirect.
                    LastPage = SaveSearchReason(txtSearchReason.Value.ToString)
                    If LastPage <> 0 Then
                        Set_Error(m_LastError)
                        Exit Sub
                    End If

                    ' Session.Add replaces an existing key, so the latest criteria, category and
                    ' custom search always win. The hidden fields are cleared so a later postback
                    ' cannot resubmit the same search.
                    Session.Add("LineupSearchCriteria", txttempXMLData.Value.ToString)
                    txttempXMLData.Value = String.Empty
                    Session.Add("LineupImageCategory", txttempImageCategory.Value.ToString)
                    txttempImageCategory.Value = String.Empty
                    Session.Add("LineupCustomSearch", txttempCustomSearch.Value.ToString)
                    txttempCustomSearch.Value = String.Empty
                    ' SearchMessage.aspx reads the three session values just stored.
                    Response.Redirect("SearchMessage.aspx?SearchStatus=False&SearchType=Lineup", True)
                    Exit Sub
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the user's rights don't require a find reason, or once the reason has passed
    ''' every check and been logged. Otherwise it returns 1 with the message in m_LastError. The
    ''' checks run in order: rights, not blank, minimum length, not in the disallowed list, then the
    ''' log insert.
    ''' </summary>
    Private Function SaveSearchReason(ByRef SearchReason As String) As Integer
        Dim LastErr As Integer
        Dim ReasonMin As Integer
        Dim ReasonsNA() As String
        Dim I As Integer
        Dim RetVal As Integer
        Dim PMLog As PMLogDB.clsPMLogDB
        Dim UserRights As clsUserRights
        Dim IPAdd As String

        ' Failure is the default, so every early Return reports an error and only the end of the
        ' function reports success.
        RetVal = 1

        ' Missing rights count as a failure. Rights without the SearchReason flag skip all checks
        ' and succeed.
        If Me.Session.Item("UserRights") IsNot Nothing Then
            UserRights = CType(Me.Session.Item("UserRights"), clsUserRights)
            If UserRights.SearchReason = False Then
                RetVal = 0
                Return RetVal
            End If
        Else
            m_LastError = "Unable to retrieve user rights."
            Return RetVal
        End If

        ' The reason is trimmed before measuring, so a reason made only of spaces counts as empty.
        If Len(Trim(SearchReason)) <= 0 Then
            m_LastError = "Please enter a find reason."
            Return RetVal
        End If

        ' A minimum length applies only when the session value is numeric and above zero. With a
        ' minimum of 5, " abc " trims to 3 characters and is rejected.
        If IsNumeric(Session("SearchReasonMinLength")) Then
            ReasonMin = CInt(Session("SearchReasonMinLength"))
            If ReasonMin > 0 Then
                If Len(Trim(SearchReason)) < ReasonMin Then
                    m_LastError = "Please enter a valid find reason."
                    Return RetVal
                End If
            End If
        End If

        ' The disallowed list is separated by semicolons and compared without regard to case
        ' against the untrimmed reason. With a list of "none;test", "TEST" is rejected but "test "
        ' with a trailing space is not. Empty entries from extra semicolons can never match,
        ' because a blank reason was already rejected.
        If Len(Trim(CStr(Session("SearchReasonsNotAllowed")))) > 0 Then
            ReasonsNA = Split(CStr(Session("SearchReasonsNotAllowed")), ";")
            For I = LBound(ReasonsNA) To UBound(ReasonsNA)
                If UCase(SearchReason) = UCase(ReasonsNA(I)) Then
                    m_LastError = "This is an invalid find reason."
                    Return RetVal
                End If
            Next I
        End If

        ' The log component takes its connection and user details from the same session values
        ' used by the other database calls on this page.
        PMLog = New PMLogDB.clsPMLogDB
        With PMLog
            .DBPassword = CStr(Session("DBPassword"))
            .DBUserName = CStr(Session("DBUserName"))
            .DSN = CStr(Session("DSN"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
        End With

        IPAdd = ""
        ' When IP logging is "ON", the client address is recorded with a "Web " prefix through the
        ' workstation variant of the insert. Otherwise the plain insert is used.
        If Session("IPLogging") = "ON" Then
            IPAdd = "Web " & Request.ServerVariables("REMOTE_ADDR")
        End If

        If Len(IPAdd) > 0 Then
            LastErr = PMLog.ReasonInsertWkst("SearchReason", SearchReason, IPAdd)
        Else
            LastErr = PMLog.ReasonInsert("SearchReason", SearchReason)
        End If

        ' The log component's own message is kept so Page_Load can show why the insert failed.
        If LastErr <> 0 Then
            m_LastError = PMLog.LastError
            Return RetVal
        End If

        RetVal = 0
        SaveSearchReason = RetVal
    End Function

    ''' <summary>
    ''' btnSave's handler returns the script's result, so a false result from fnSaveSearch cancels
    ''' the postback in the browser. The other two buttons always post or act client-side as their
    ''' scripts decide.
    ''' </summary>
    Private Sub Add_Attributes()
        Me.btnSelectAll.Attributes.Add("onclick", "fnSelectAll();")
        Me.btnSave.Attributes.Add("onclick", "return fnSaveSearch();")
        Me.btnFullView.Attributes.Add("onclick", "fnToggleFullView('Review');")
    End Sub

    ''' <summary>
    ''' Sets button and cell visibility from the user preferences, the search mode and the user
    ''' rights. It returns 0 on success and 1 with a shown error when a required session object is
    ''' missing. Runtime errors jump to the handler at the end.
    ''' </summary>
    Private Function DisableButtons() As Integer
        '*******************************************************************************
        'Function	:	DisableButtons()	
        'Description	:	Disables buttons based on various things	
        '*******************************************************************************
        On Error GoTo DisableButtons_Err
        Dim RV As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim User_Preferences As clsUserPref
        Dim SearchMode As clsSearchMode

        ' Failure is the default until every step has run.
        RV = 1

        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            User_Preferences = CType(Me.Session.Item("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve user prefereneces.")
            Return RV
        End If

        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve review panel information.")
            Return RV
        End If

        ' A missing search mode is replaced by a default object, so the checks below still have
        ' values to read.
        If Me.Session.Item("SearchMode") IsNot Nothing Then
            SearchMode = CType(Me.Session.Item("SearchMode"), clsSearchMode)
        Else
            SearchMode = New clsSearchMode
        End If

        '************Select All*******************
        If User_Preferences.CheckLink = 0 And SearchMode.LineupAllowDups = 1 Then
            ' Select All appears only when CheckLink is 0 and the search mode has LineupAllowDups
            ' set to 1. Otherwise it is both hidden and disabled.
            Me.btnSelectAll.Enabled = True
            Me.btnSelectAll.Visible = True
        Else
            Me.btnSelectAll.Enabled = False
            Me.btnSelectAll.Visible = False
        End If


        '************ Face stuff *******************

        Dim UserRights As clsUserRights
        ' Rights are required for the face controls. Without them the function fails before
        ' changing those controls.
        If Me.Session.Item("UserRights") IsNot Nothing Then
            UserRights = CType(Me.Session.Item("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve user rights.")
            Return RV
        End If

        ' The face cell is shown when the user has either facial recognition or the right to load
        ' facial-recognition images.
        Me.tdFace.Visible = UserRights.FacialRecognition Or UserRights.LoadFacialRecognitionImage
        If UserRights.WitnessEnhanced = True Then
            Me.btnSave.Visible = False
        Else
            Me.btnSave.Visible = False
        End If

        ' The face-compare cell is always hidden here. Fill_Hidden_Values sets its client flag to
        ' "0" to match.
        Me.tdFaceCompare.Visible = False


        '********************************************************************
        RV = 0
        DisableButtons = RV
        Exit Function

' Context.Items carries the message to ErrorDisplay.aspx. Server.Transfer ends this page's
' processing, so the lines after it normally don't run.
DisableButtons_Err:
        Me.Context.Items.Add("Error", "Error setting user rights: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        DisableButtons = RV
        Exit Function
    End Function

    ''' <summary>
    ''' Collects the session credentials, the preferences and the rights, then asks
    ''' GenerateImageTable to draw the table definition that GetImagePage prepared. It returns 0 on
    ''' success and 1 with a shown error.
    ''' </summary>
    Private Function DisplayImages() As Integer
        On Error GoTo DisplayImages_Err
        Dim RV As Integer
        Dim LastErr As Integer
        Dim ErrMsg As String
        Dim ShowFaces As Boolean
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim User_Preferences As clsUserPref
        Dim UserRights As clsUserRights
        Dim IPAdd As String

        '*******************************************************************************
        'Function	:	DisplayImages()	
        'Description	:	Gathers needed information to call GenerateImageTable and passes that on	
        'Returns	:	0=success; else error	
        '*******************************************************************************

        RV = 1

        ' Faces stay off unless both conditions below hold.
        ShowFaces = False

        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            User_Preferences = CType(Me.Session.Item("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve User Preferences.")
            Return RV
        End If
        If Me.Session.Item("UserRights") IsNot Nothing Then
            UserRights = CType(Me.Session.Item("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve User Rights.")
            Return RV
        End If

        ' Without a stored panel, a local default is built only for this call and is not saved to
        ' the session.
        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            'first time loading page, no PanelInfo variables set

            ReviewPanelInfo = New clsLineupPanelInfo
            ReviewPanelInfo.CurrentPage = 1
            ReviewPanelInfo.TableDef = New clsImageTableDef
            ReviewPanelInfo.TableDef.ImageTable = tblImages
            ReviewPanelInfo.TableDef.Panel = "Review"
            ReviewPanelInfo.TableDef.Rows = User_Preferences.Review_Rows
            ReviewPanelInfo.TableDef.Cols = User_Preferences.Review_Cols
        End If

        ' Face data is drawn only when the image-data box is checked and the panel is in full
        ' view. DisplayStatus shows that box only in full view.
        If chkImageData.Checked = True And ReviewPanelInfo.FullView = True Then
            ShowFaces = True
        End If

        ' The address prefix follows the same rule as in SaveSearchReason and is passed along with
        ' UserRights.LogViewing.
        IPAdd = ""
        If Session("IPLogging") = "ON" Then
            IPAdd = "Web " & Request.ServerVariables("REMOTE_ADDR")
        End If

        ' The TableDef passed here holds the current page's images and the tblImages control to
        ' fill. A nonzero result comes back with ErrMsg set.
        LastErr = GenerateImageTable(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), CStr(Session("D_ID")), User_Preferences.ImageType, ReviewPanelInfo.TableDef, UserRights.LogViewing, IPAdd, ErrMsg, ShowFaces)

        If LastErr <> 0 Then
            Set_Error(ErrMsg)
            Return RV
        End If

        ' Success returns here, so the handler below runs only on a runtime error.
        Return 0
        '********************************************************************

DisplayImages_Err:
        ' A runtime error sends the error number and description to the shared error page.
        Me.Context.Items.Add("Error", "Error displaying review images." & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        DisplayImages = RV
        Exit Function
    End Function


    ''' <summary>
    ''' Copies each Review flag of the search mode, as text, into a hidden field for client script,
    ''' along with the left-click and right-click preferences. It returns 0 on success and 1 with a
    ''' shown error.
    ''' </summary>
    Private Function Fill_Hidden_Values() As Integer
        '*******************************************************************************
        'Function	:	Fill_Hidden_Values
        '*******************************************************************************
        On Error GoTo Fill_Hidden_Values_Err

        Dim SearchMode As clsSearchMode
        Dim RV As Integer
        Dim User_Preferences As clsUserPref
        Dim UserRights As clsUserRights

        RV = 1

        ' Unlike DisableButtons, this function treats a missing search mode as an error and does
        ' not use a default.
        If Me.Session.Item("SearchMode") IsNot Nothing Then
            SearchMode = CType(Me.Session.Item("SearchMode"), clsSearchMode)
        Else
            Set_Error("Unable to retrieve search mode information.")
            Return RV
        End If

        If Me.Session.Item("UserRights") IsNot Nothing Then
            UserRights = CType(Me.Session.Item("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve user rights.")
            Return RV
        End If

        ' Each hidden field holds the ToString form of its flag, which client script reads.
        txtReviewDragVal.Value = SearchMode.ReviewDrag.ToString
        txtReviewDataImgVal.Value = SearchMode.ReviewDataImg.ToString
        txtReviewDataVal.Value = SearchMode.ReviewData.ToString
        txtReviewZoomVal.Value = SearchMode.ReviewZoom.ToString
        txtReviewOtherVal.Value = SearchMode.ReviewOther.ToString
        txtReviewLinkedVal.Value = SearchMode.ReviewLinked.ToString
        txtReviewSimilarVal.Value = SearchMode.ReviewSimilar.ToString
        txtReviewInsertRandomVal.Value = SearchMode.ReviewInsertRandom.ToString
        txtReviewInsertPositionVal.Value = SearchMode.ReviewInsertPosition.ToString
        txtReviewInsertCandRandomVal.Value = SearchMode.ReviewInsertCandRandom.ToString
        txtReviewInsertCandSimilarVal.Value = SearchMode.ReviewInsertCandSimilar.ToString
        txtReviewPrintVal.Value = SearchMode.ReviewPrint.ToString

        ' Face compare is always reported as off, matching the hidden compare cell.
        txtReviewFaceCompareVal.Value = "0"

        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            User_Preferences = CType(Me.Session.Item("User_Preferences"), clsUserPref)
        Else
            Set_Error("Unable to retrieve user preferences.")
            Return RV
        End If

        ' The click preferences tell client script what left and right clicks on an image do.
        txtLeftClickVal.Value = User_Preferences.Review_Left_Click
        txtRightClickVal.Value = User_Preferences.Review_Right_Click

        Return 0
        '********************************************************************
Fill_Hidden_Values_Err:
        Me.Context.Items.Add("Error", "Error filling hidden fiedls for mode info: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        Fill_Hidden_Values = RV
    End Function


    ''' <summary>
    ''' Builds the image collection for one page. Images already fetched are cached in
    ''' ReviewPanelInfo.ImageCollection, keyed by their position as text. Missing positions are
    ''' fetched in order from the stored search object. PageNum is passed ByRef and may be stepped
    ''' back one page. On success it replaces TableDef with the page's layout and a collection of
    ''' exactly rows times columns entries.
    ''' </summary>
    Private Function GetImagePage(ByVal SearchMethod As String, ByRef PageNum As Integer) As Integer
        '*******************************************************************************
        'Function	:	GetImagePage()	
        'Returns	:	0=success; else error	
        '*******************************************************************************

        On Error GoTo GetImagePage_Err
        Dim RV As Integer
        Dim Columns() As String
        Dim Data() As String
        Dim MorePages As Boolean
        Dim LastErr As Integer
        Dim SearchID As Integer
        Dim ImagesPerPage As Integer
        Dim TR As Integer
        Dim NewPageNum As Integer
        Dim ColCount As Integer
        Dim CurrentPosition As Integer
        Dim Image As clsLineupImage
        Dim CurrRec As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim User_Preferences As clsUserPref
        Dim PMSrch As PMSearchCDB.clsPMSearchCDB

        Dim IdxSrvDoc As PMISGroup.clsPMISGroup
        Dim CSO_IDIdx As Integer
        Dim CSImageCategoryIdx As Integer
        Dim Ord As String

        ' Failure is the default; only the end of the main path sets 0.
        RV = 1

        ' A missing search id falls back to 0 and is passed on to the custom-search query.
        If Me.Session.Item("SearchID") IsNot Nothing Then
            SearchID = CInt(Me.Session.Item("SearchID"))
        Else
            SearchID = 0
        End If

        ' Missing preferences are replaced by a default object, which is also stored so later
        ' calls find it.
        If Me.Session.Item("User_Preferences") IsNot Nothing Then
            User_Preferences = CType(Me.Session.Item("User_Preferences"), clsUserPref)
        Else
            User_Preferences = New clsUserPref
            Me.Session.Item("User_Preferences") = User_Preferences
        End If

        ' NewPageNum holds the preferred row count, and ColCount the column count.
        NewPageNum = User_Preferences.Review_Rows
        ColCount = User_Preferences.Review_Cols
        User_Preferences = Nothing

        ' With 3 rows and 4 columns there are 12 images per page. Page 2 then starts at position
        ' 2*12 - 11 = 13.
        ImagesPerPage = NewPageNum * ColCount
        CurrentPosition = (PageNum * ImagesPerPage) - (ImagesPerPage - 1)

        ' The panel object holds the search object and the cache, so nothing can be fetched
        ' without it.
        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve search information.")
            Return RV
        End If

        ' The cache is created on first use and keeps growing as more pages are viewed.
        If ReviewPanelInfo.ImageCollection Is Nothing Then
            ReviewPanelInfo.ImageCollection = New Collection
        End If

        'First go out and grab images

        If SearchMethod = "CustomSearch" Then
            ' For custom searches the stored search object is a PMSearchCDB.clsPMSearchCDB whose
            ' cursor persists between requests.
            PMSrch = CType(ReviewPanelInfo.SearchObject, PMSearchCDB.clsPMSearchCDB)
            'fill ImageCollection Collection Object
            'get the starting data row (which row in the database, contact_sheet_order)
            CurrRec = CurrentPosition
            ' One pass runs for each slot on the page, walking positions from the page's first
            ' position upward.
            For TR = 1 To ImagesPerPage
                'Try to get the image from the ImageCollection
                'Note: the key to the ImageCollection collection object is the Position #

                Image = New clsLineupImage
                ' Collection.Item raises an error for an absent key. Resume Next leaves Image as
                ' the new blank object, and normal error handling is restored straight after.
                On Error Resume Next
                Image = CType(ReviewPanelInfo.ImageCollection.Item(CStr(CurrRec)), clsLineupImage)
                On Error GoTo GetImagePage_Err

                ' An empty O_ID marks a position that has not been fetched yet. Cached images skip
                ' the database entirely.
                If Image.O_ID = "" Then
                    'Image is missing from the collection object
                    'Create the image, get the image data
                    If CurrRec = 1 Then
                        'get first record
                        LastErr = PMSrch.RetrieveObjFirst(SearchID, ReviewPanelInfo.ImageCategoryC_ID, ReviewPanelInfo.CustomSearchID, ReviewPanelInfo.SearchProc, Columns, Data, MorePages)
                        If LastErr <> 0 Then
                            Set_Error(PMSrch.LastError)
                            Return RV
                        End If
                        ' Position 1 opens the result set. If the first read finds nothing, the
                        ' whole search has no matches.
                        If MorePages = False Then
                            Set_Error("No matches.")
                            Return RV
                        End If
                        'figure out which column holds the o_id
                        CSO_IDIdx = FindIndex(Columns, "O_ID")
                        ' FindIndex returning 0 means the column is absent. Any other value is
                        ' reduced by one to index the Data row, and both indexes are kept in the
                        ' panel so RetrieveObjNext rows can be read on later requests.
                        If CSO_IDIdx = 0 Then
                            Set_Error("Image id (O_ID) was not returned from procedure.")
                            Return RV
                        End If
                        CSO_IDIdx = CSO_IDIdx - 1
                        ReviewPanelInfo.CSO_IDIndex = CSO_IDIdx

                        Ord = "ObjectCategoryCode"
                        CSImageCategoryIdx = FindIndex(Columns, Ord)
                        If CSImageCategoryIdx = 0 Then
                            Set_Error("Image Category was not returned from procedure.")
                            Return RV
                        End If
                        CSImageCategoryIdx = CSImageCategoryIdx - 1
                        ReviewPanelInfo.CSImageCategoryIndex = CSImageCategoryIdx
                    Else
                        ' get next record
                        LastErr = PMSrch.RetrieveObjNext(Data, MorePages)
                        If LastErr <> 0 Then
                            Set_Error(PMSrch.LastError)
                            Return RV
                        End If
                    End If

                    ' Records are read one after another from the cursor, so positions must be
                    ' filled in order. When MorePages is False the position is left unfilled and
                    ' the page shows a blank there.
                    If MorePages = True Then
                        Image.O_ID = Data(ReviewPanelInfo.CSO_IDIndex)
                        Image.Position = CurrRec
                        Image.ImageCategory = Data(ReviewPanelInfo.CSImageCategoryIndex)

                        ' The key is the position as text, which the cache lookup above relies on.
                        ReviewPanelInfo.ImageCollection.Add(Image, CStr(Image.Position))
                    End If

                End If
                CurrRec = CurrRec + 1
            Next TR
        ElseIf SearchMethod = "IndexServer" Then
            ' Index-server results need a positive match count before any record is read.
            If ReviewPanelInfo.Matches < 1 Then
                Set_Error("No matches.")
                Return RV
            End If

            ' The stored search object is cast to PMISGroup.clsPMISGroup for index-server
            ' searches.
            IdxSrvDoc = CType(ReviewPanelInfo.SearchObject, PMISGroup.clsPMISGroup)

            CurrRec = CurrentPosition
            For TR = 1 To ImagesPerPage
                'Try to get the image from the ImageCollection
                'Note: the key to the ImageCollection collection object is the Position #
                Image = New clsLineupImage
                On Error Resume Next
                Image = CType(ReviewPanelInfo.ImageCollection.Item(CStr(CurrRec)), clsLineupImage)
                On Error GoTo GetImagePage_Err

                ' Index-server records are read in descending order: Last fills position 1 and
                ' Prev fills each later position, writing O_ID and ImageCategory straight into the
                ' new image.
                If Image.O_ID = "" Then
                    'Image is missing from the collection object
                    'Create the image, get the image data
                    If CurrRec = 1 Then
                        'get first record
                        LastErr = IdxSrvDoc.Last(Image.O_ID, Image.ImageCategory)
                        If LastErr <> 0 Then
                            Set_Error(IdxSrvDoc.LastError)
                            Return RV
                        End If
                    Else
                        ' get next record in descending order
                        LastErr = IdxSrvDoc.Prev(Image.O_ID, Image.ImageCategory)
                        If LastErr <> 0 Then
                            Set_Error(IdxSrvDoc.LastError)
                            Return RV
                        End If
                    End If

                    Image.Position = CurrRec

                    ' An empty id after a read means the results are used up. The loop stops and
                    ' the remaining slots become placeholders.
                    If Image.O_ID <> "" Then
                        ReviewPanelInfo.ImageCollection.Add(Image, CStr(Image.Position))
                    Else
                        Exit For
                    End If
                End If

                CurrRec = CurrRec + 1
            Next TR
        End If

        ' If the requested page starts past the cached images, as when Next is pressed on the last
        ' page, the code steps back one page. With 24 cached images and 12 per page, page 3 starts
        ' at position 25, which is over 24, so the page becomes 2 starting at position 13.
        If CurrentPosition > ReviewPanelInfo.ImageCollection.Count And CurrentPosition > 1 Then
            PageNum = PageNum - 1
            CurrentPosition = (PageNum * ImagesPerPage) - (ImagesPerPage - 1)
        End If

        'fill page in with blank images that will act as place holders for drag and drop
        'need to create a new collection that will only contain the images that should display on this page
        Dim TempImageCollection As Collection
        ' The page collection gets one entry per slot: the cached image at that position, or a
        ' blank placeholder whose Position is its slot number on the page, used as a drag-and-drop
        ' target.
        TempImageCollection = New Collection
        CurrRec = CurrentPosition
        For TR = 1 To ImagesPerPage
            Image = New clsLineupImage
            ' Item with an Integer index picks by 1-based order, not by key. This matches the
            ' position because the cache is filled in order from position 1.
            If CurrRec <= ReviewPanelInfo.ImageCollection.Count Then
                'this has been retrieved
                Image = CType(ReviewPanelInfo.ImageCollection.Item(CurrRec), clsLineupImage)
            Else
                Image.Position = TR
            End If

            TempImageCollection.Add(Image, CStr(CurrRec))
            CurrRec = CurrRec + 1
        Next TR

        ' A fresh table definition is built on every call. It is what DisplayImages draws and what
        ' Set_Selected_Status walks.
        ReviewPanelInfo.TableDef = New clsImageTableDef
        ReviewPanelInfo.TableDef.Rows = NewPageNum
        ReviewPanelInfo.TableDef.Cols = ColCount
        ReviewPanelInfo.TableDef.ImageTable = tblImages
        ReviewPanelInfo.TableDef.Panel = "Review"
        ReviewPanelInfo.TableDef.ImageCollection = TempImageCollection

        RV = 0
        GetImagePage = RV
        Exit Function


' A runtime error sends its number and description to the shared error page.
GetImagePage_Err:
        Me.Context.Items.Add("Error", "Error retrieving Image Page: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")

        GetImagePage = RV
        '********************************************************************
    End Function

    ''' <summary>
    ''' Builds the status line and the goto controls for the current search type, using translated
    ''' words when the session language is not English. The page count comes from the images cached
    ''' so far, so for index-server and custom searches it counts pages viewed rather than all
    ''' matches.
    ''' </summary>
    Private Function DisplayStatus(ByVal PanelInfo As clsLineupPanelInfo) As Integer
        '*******************************************************************************
        'Function	:	DisplayStatus()	
        'Description	:	Displays page status and updates menu on page 	
        'Returns	:	0 = success; else = failure
        '*******************************************************************************
        On Error GoTo DisplayStatus_Err

        Dim RV As Integer
        Dim LastErr As Integer
        Dim LastPage As Integer
        Dim Page As PMTranslate.clsPMTranslate
        Dim Language As String
        Dim LastPageErr As String
        Dim MatchTxt As String
        Dim PageTxt As String
        Dim OfTxt As String
        Dim UniverseTxt As String
        Dim ViewedTxt As String
        Dim GotoTxt As String
        Dim RecallTxt As String

        RV = 1

        lblCurrentStatus.Visible = True


        ' The image-data box is offered only in full view, since DisplayImages shows faces only
        ' then.
        If PanelInfo.FullView = True Then
            chkImageData.Visible = True
        Else
            chkImageData.Visible = False
        End If

        ' The last page is worked out from the cached image count, so it grows as more pages are
        ' fetched.
        LastErr = Calculate_LastPage(PanelInfo.ImageCollection.Count, PanelInfo.TableDef.Rows, PanelInfo.TableDef.Cols, LastPage, LastPageErr)
        If LastErr <> 0 Then
            Set_Error(LastPageErr)
            Return RV
        End If

        ' A missing language setting is treated as English.
        If Me.Session.Item("Language") IsNot Nothing Then
            Language = CStr(Me.Session.Item("Language"))
        Else
            Language = "English"
        End If

        ' The translator object is created only for languages other than English. The tooltip
        ' branches below call it only under the same condition.
        If Not Language = "English" Then

            Page = New PMTranslate.clsPMTranslate
            With Page
                .DSN = CStr(Session("DSN"))
                .DBUserName = CStr(Session("DBUserName"))
                .DBPassword = CStr(Session("DBPassword"))
                .Site = CStr(Session("Site"))
                .UserName = CStr(Session("UserName"))
                .LanguageCode = CStr(Session("Language"))

                MatchTxt = .TranslateByEnglish("Matches")
                MatchTxt = MatchTxt & ":"
                PageTxt = .TranslateByEnglish("Page")
                PageTxt = PageTxt & ":"
                OfTxt = .TranslateByEnglish("of")
                UniverseTxt = .TranslateByEnglish("Universe")
                UniverseTxt = UniverseTxt & ":"
                ViewedTxt = .TranslateByEnglish("Viewed")
                ViewedTxt = ViewedTxt & ":"
                GotoTxt = .TranslateByEnglish("Goto")
                RecallTxt = .TranslateByEnglish("Recall")
            End With
            ' Translated labels use a separate CSS class, and colons are added after translation
            ' so they are never sent to the translator.
            Me.lblCurrentStatus.CssClass = "spanWhiteSmallLang"
        Else
            MatchTxt = "Matches:"
            PageTxt = "Page:"
            OfTxt = "of"
            UniverseTxt = "Universe:"
            ViewedTxt = "Viewed:"
            GotoTxt = "Goto"
            RecallTxt = "Recall"
        End If

        ' SQLSearch shows matches, universe, current page and pages viewed, with a Goto button.
        ' IndexServer shows the same fields with Recall. CustomSearch shows only the page and
        ' pages viewed. FaceFind shows "page of last page". Any other type hides the status.
        If PanelInfo.SearchType = "SQLSearch" Then
            lblCurrentStatus.Text = MatchTxt & "  " & CStr(PanelInfo.Matches)
            lblCurrentStatus.Text = lblCurrentStatus.Text & "  " & UniverseTxt & "  " & CStr(PanelInfo.Universe)
            lblCurrentStatus.Text = lblCurrentStatus.Text & "  " & PageTxt & "  " & CStr(PanelInfo.CurrentPage) & "  " & ViewedTxt & "  " & CStr(LastPage)
            btnGoto.Text = GotoTxt
            If Language <> "English" Then
                ' Tooltips for search types with a known total allow any page number. Recall-style
                ' types allow only pages already viewed.
                Me.txtGotoPage.ToolTip = Page.TranslateByEnglish("A value up to the number of pages will be accepted.")
            Else
                Me.txtGotoPage.ToolTip = "A value up to the number of pages will be accepted."
            End If
        ElseIf PanelInfo.SearchType = "IndexServer" Then
            lblCurrentStatus.Text = MatchTxt & "  " & CStr(PanelInfo.Matches) & "  " & UniverseTxt & "  " & CStr(PanelInfo.Universe) & "  " & PageTxt & "  " & CStr(PanelInfo.CurrentPage) & "  " & ViewedTxt & "  " & CStr(LastPage)
            btnGoto.Text = RecallTxt
            If Language <> "English" Then
                Me.txtGotoPage.ToolTip = Page.TranslateByEnglish("A value up to the number of pages viewed will be accepted.")
            Else
                Me.txtGotoPage.ToolTip = "A value up to the number of pages viewed will be accepted."
            End If

        ElseIf PanelInfo.SearchType = "CustomSearch" Then
            lblCurrentStatus.Text = PageTxt & "  " & CStr(PanelInfo.CurrentPage) & "  " & ViewedTxt & "  " & CStr(LastPage)
            btnGoto.Text = RecallTxt
            If Language <> "English" Then
                Me.txtGotoPage.ToolTip = Page.TranslateByEnglish("A value up to the number of pages viewed will be accepted.")
            Else
                Me.txtGotoPage.ToolTip = "A value up to the number of pages viewed will be accepted."
            End If
        ElseIf PanelInfo.SearchType = "FaceFind" Then
            lblCurrentStatus.Text = MatchTxt & "  " & CStr(PanelInfo.Matches) & "  " & PageTxt & "  " & CStr(PanelInfo.CurrentPage) & "  " & OfTxt & "  " & CStr(LastPage)
            btnGoto.Text = GotoTxt
            If Language <> "English" Then
                Me.txtGotoPage.ToolTip = Page.TranslateByEnglish("A value up to the number of pages will be accepted.")
            Else
                Me.txtGotoPage.ToolTip = "A value up to the number of pages will be accepted."
            End If
        Else
            ' An unknown search type, including an empty one, shows no status line.
            lblCurrentStatus.Visible = False
        End If


        ' The goto box and button appear only once something is cached, and the box starts at the
        ' current page.
        If PanelInfo.ImageCollection.Count > 0 Then
            txtGotoPage.Text = CStr(PanelInfo.CurrentPage)
            txtGotoPage.Enabled = True
            txtGotoPage.Visible = True
            btnGoto.Enabled = True
            btnGoto.Visible = True
        Else
            txtGotoPage.Enabled = False
            txtGotoPage.Visible = False
            btnGoto.Enabled = False
            btnGoto.Visible = False
        End If

        '********************************************************************
        RV = 0
        DisplayStatus = RV
        Exit Function
' A runtime error sends its number and description to the shared error page.
DisplayStatus_Err:
        Me.Context.Items.Add("Error", "Error calculating pages: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        DisplayStatus = RV
    End Function


    ''' <summary>
    ''' Shows an error in the session language, falling back to the untranslated text when
    ''' translation fails. An optional code is appended after ":  ". The status line is hidden,
    ''' though a later DisplayStatus call makes it visible again while the error stays shown.
    ''' </summary>
    Private Sub Set_Error(ByVal ErrorMsg As String, Optional ByVal Code As String = Nothing)

        Dim lastErr As Integer
        Dim lastErrTxt As String
        Dim newError As String

        ' TranslateString returns nonzero on failure. In that case newError is replaced by the
        ' original message.
        lastErr = TranslateString(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Language")), ErrorMsg, newError, lastErrTxt)
        If lastErr <> 0 Then
            newError = ErrorMsg
        End If

        If Code IsNot Nothing Then
            lblError.Text = newError & ":  " & Code
        Else
            lblError.Text = newError
        End If
        ' The error label is cleared at the start of each request in Page_Load, so the message
        ' lasts one response.
        lblError.Visible = True
        lblCurrentStatus.Visible = False
    End Sub

    ''' <summary>
    ''' Clears the image selection, moves forward one page and redraws. GetImagePage steps back if
    ''' the new page starts past the end of the cache.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
        Dim RV As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim ErrMsg As String

        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)

            ' The selection is cleared before the page changes.
            RV = Reset_Selected_Status(ReviewPanelInfo, ErrMsg)
            If RV <> 0 Then
                Set_Error(ErrMsg)
                Exit Sub
            End If

            ReviewPanelInfo.CurrentPage = ReviewPanelInfo.CurrentPage + 1
            RV = DisplayPage(ReviewPanelInfo)
            If RV <> 0 Then
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the image selection, moves back one page with a floor of 1, and redraws.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrevious.Click
        Dim RV As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim ErrMsg As String

        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)

            RV = Reset_Selected_Status(ReviewPanelInfo, ErrMsg)
            If RV <> 0 Then
                Set_Error(ErrMsg)
                Exit Sub
            End If

            If ReviewPanelInfo.CurrentPage > 1 Then
                ReviewPanelInfo.CurrentPage = ReviewPanelInfo.CurrentPage - 1
            Else
                ReviewPanelInfo.CurrentPage = 1
            End If
            RV = DisplayPage(ReviewPanelInfo)
            If RV <> 0 Then
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles postbacks raised by clicking an image. The argument holds at least four
    ''' comma-separated fields: for A,B,C,Linked, A is the image id, C the image category, and the
    ''' fourth field the command. B is not read.
    ''' </summary>
    Sub ImageSearch_PostBackElement(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim args() As String
        Dim RV As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo

        ' If related images are on show, the original results are restored first, so a click
        ' always starts from the original set.
        If Me.Session.Item("OrigReviewPanelInfo") IsNot Nothing Then
            'this only happens if a related record was clicked
            RV = Retrieve_OriginalResults()
            If RV <> 0 Then
                Exit Sub
            End If
        End If

        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to find Review configuration.")
            Exit Sub
        End If

        ' The click is processed only when the current panel is not itself a related set.
        ' Otherwise the page is just redrawn.
        If ReviewPanelInfo.ReturnStatus = False Then
            'if not already returning to Review...do the normal processing
            If Not (Request.Params(postEventArgumentID) = "") Then
                'want to call function that will set this record in the collection to selected
                args = (Request.Params(postEventArgumentID).Split(","c))

                'check that args were passed in
                If args.Length < 4 Then
                    ' Fewer than four fields cannot be read, so the click is reported and ignored.
                    Set_Error("Error retrieving information to preform Image search.")
                    Exit Sub
                End If

                Dim ImgCat As String
                Dim O_ID As String
                ' The clicked image is marked selected on the current panel, which the retrieve
                ' calls below then save as the original set, so the mark is still there on return.
                O_ID = args(0)
                ImgCat = args(2)
                RV = Set_Selected_Status(O_ID)
                If RV <> 0 Then
                    Exit Sub
                End If

                ' "Linked" shows images linked to the record and "Other" shows images viewed for
                ' it. Any other command is reported.
                If args(3) = "Linked" Then
                    RV = Retrieve_AssociatedImages(O_ID, ImgCat)
                    If RV <> 0 Then
                        Exit Sub
                    End If
                ElseIf args(3) = "Other" Then
                    RV = Retrieve_OtherImages(O_ID)
                    If RV <> 0 Then
                        Exit Sub
                    End If
                Else
                    ' The command text comes from the request, so it is HTML-encoded before it
                    ' goes into the label.
                    Set_Error("Unable to process command:  " & HttpUtility.HtmlEncode(args(3)))
                    Exit Sub
                End If

            Else
                Set_Error("Unable to retrieve Image Information.")
                Exit Sub
            End If

            ' The retrieve functions put a new panel object in the session, so the local reference
            ' is refreshed to the related set before drawing.
            ReviewPanelInfo = Nothing
            If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
                ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
            Else
                Set_Error("Unable to find Review configuration.")
                Exit Sub
            End If
        End If

        ' Draws either the new related set or the current set unchanged.
        RV = DisplayPage(ReviewPanelInfo)
        If RV <> 0 Then
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Replaces the displayed results with the images linked to the record of the clicked image.
    ''' The current panel is saved as the original set, and a new panel with ReturnStatus set is put
    ''' in its place. It returns 0 on success and 1 with a shown error.
    ''' </summary>
    Private Function Retrieve_AssociatedImages(ByVal O_ID As String, ByVal ImageCategory As String) As Integer
        On Error GoTo Retrieve_AssociatedImages_Err
        Dim RV As Integer
        Dim I As Integer
        Dim LastErr As Integer
        Dim R_ID As String
        Dim D_ID As String
        Dim PSCol() As String
        Dim PSData() As String
        Dim iO_ID As Integer
        Dim iImageCat As Integer
        Dim ImageCollection As Collection
        Dim PRow As Integer
        Dim ImageCount As Integer
        Dim Image As clsLineupImage
        Dim LinkDB As PMLinkDB.clsPMLinkDB
        Dim ObjectDB As PMObjectDB.clsPMObjectDB
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim NewReviewPanelInfo As clsLineupPanelInfo
        Dim ErrMsg As String
        Dim TableDef As clsImageTableDef
        Dim NewTableDef As clsImageTableDef
        Dim s_ImageCategory As String
        Dim ErrText As String

        '*******************************************************************************
        'Function	:	Retrieve_AssociatedImages()	
        'Description	:	Shows the images linked to the record of an image in place
        '		of the current results
        'Returns	:	0=success; else error	
        '*******************************************************************************

        RV = 1

        ' The object component finds the record ids R_ID and D_ID that own the clicked image.
        ObjectDB = New PMObjectDB.clsPMObjectDB
        With ObjectDB
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
            .Password = CStr(Session("Password"))
        End With

        ' Both ids are filled by this call and used for the link lookup.
        LastErr = ObjectDB.RetrieveR_ID_D_ID(O_ID, R_ID, D_ID)
        If LastErr <> 0 Then
            Set_Error(ObjectDB.LastError)
            Return RV
        End If

        ' The link component needs only connection details, not user or site.
        LinkDB = New PMLinkDB.clsPMLinkDB
        With LinkDB
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
        End With

        ' With no category every linked object is returned. Otherwise the category value is first
        ' converted to the id RetrieveObjectByCat expects.
        If ImageCategory = "" Then
            LastErr = LinkDB.RetrieveObject(D_ID, R_ID, PSCol, PSData, ImageCount)
        Else
            ' if ImageCategory is passed and not "" than it is the LIST_VALUE not C_ID
            ' must convert it to the C_ID since the RetrieveObjectByCat only uses CC_ID
            LastErr = Retrieve_ImageCategory(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Password")), ImageCategory, s_ImageCategory, ErrText)
            If LastErr <> 0 Then
                Set_Error(ErrText)
                Return RV
            End If


            LastErr = LinkDB.RetrieveObjectByCat(D_ID, R_ID, s_ImageCategory, PSCol, PSData, ImageCount)
        End If

        ' Both lookup paths report failure through the same LastError check.
        If LastErr <> 0 Then
            Set_Error(LinkDB.LastError)
            Return RV
        End If

        'Fill ImageCollection Collection Object
        'Find the column positions for important columns
        For I = LBound(PSCol) To UBound(PSCol)
            ' The column positions for the id and the category are found by name. A column not
            ' returned leaves its index at 0.
            Select Case PSCol(I)
                Case "O_ID"
                    iO_ID = I
                Case "ObjectCategoryCode"
                    iImageCat = I
                Case Else
            End Select
        Next I

        'setup a collection object to store the results
        ImageCollection = New Collection

        ' PSData is one flat array, so each row's fields are read at PRow plus the column index.
        PRow = 0
        ' Images are numbered from 1 and keyed by that number as text, the same scheme
        ' GetImagePage uses for its cache.
        For I = 1 To ImageCount
            'Get the images and images properties
            Image = New clsLineupImage
            Image.O_ID = PSData(PRow + iO_ID)
            Image.ImageCategory = PSData(PRow + iImageCat)
            Image.Position = I
            ImageCollection.Add(Image, CStr(I))
            PRow = PRow + UBound(PSCol)
        Next I

        ' The swap needs the current panel so its layout and view mode can be copied.
        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ' The current panel is kept under "OrigReviewPanelInfo" so Close or the next image
            ' click can bring it back.
            Me.Session.Add("OrigReviewPanelInfo", Session.Item("ReviewPanelInfo"))
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
            TableDef = ReviewPanelInfo.TableDef
            NewTableDef = New clsImageTableDef

            NewReviewPanelInfo = New clsLineupPanelInfo
            NewReviewPanelInfo.CurrentPage = 1
            ' GetImagePage fetches only for CustomSearch and IndexServer types, so an SQLSearch
            ' panel pages straight through the collection built here. DisplayStatus shows its
            ' matches and universe format.
            NewReviewPanelInfo.SearchType = "SQLSearch"
            NewReviewPanelInfo.ImageCollection = ImageCollection
            NewReviewPanelInfo.Matches = ImageCount
            ' ReturnStatus makes DisplayPage show the Close button and stops the next image click
            ' from treating this set as the original.
            NewReviewPanelInfo.ReturnStatus = True
            NewReviewPanelInfo.FullView = ReviewPanelInfo.FullView
            NewReviewPanelInfo.TableDef = New clsImageTableDef

            ' The layout and table control are copied from the current panel. The image collection
            ' is left empty because GetImagePage builds one for each page.
            NewTableDef.Cols = TableDef.Cols
            NewTableDef.Rows = TableDef.Rows
            NewTableDef.ImageTable = TableDef.ImageTable
            NewTableDef.Panel = TableDef.Panel
            NewTableDef.ImageCollection = Nothing

            NewReviewPanelInfo.TableDef = NewTableDef
            NewTableDef.ImageCollection = Nothing

            ' The last page is worked out from the linked image count before the panel is stored.
            LastErr = Calculate_LastPage(NewReviewPanelInfo.Matches, NewReviewPanelInfo.TableDef.Rows, NewReviewPanelInfo.TableDef.Cols, NewReviewPanelInfo.LastPage, ErrMsg)
            If LastErr <> 0 Then
                Set_Error(ErrMsg)
                Return RV
            End If
            ' The new panel replaces the old one in the session, and the later code reads it from
            ' there.
            Me.Session.Remove("ReviewPanelInfo")
            Me.Session.Add("ReviewPanelInfo", NewReviewPanelInfo)
        Else
            Set_Error("Unable to find Review configuration.")
            Return RV
        End If


        '********************************************************************
        RV = 0
        Retrieve_AssociatedImages = RV
        Exit Function
Retrieve_AssociatedImages_Err:
        Me.Context.Items.Add("Error", "Error retrieving associated images: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        Retrieve_AssociatedImages = RV
    End Function
    ''' <summary>
    ''' Replaces the displayed results with the images recorded as viewed for the clicked image's
    ''' record. It follows the same save-and-swap pattern as Retrieve_AssociatedImages. It returns 0
    ''' on success and 1 with a shown error.
    ''' </summary>
    Private Function Retrieve_OtherImages(ByVal O_ID As String) As Integer
        On Error GoTo Retrieve_OtherImages_Err
        Dim RV As Integer
        Dim ErrMsg As String
        Dim ViewedColumns() As String
        Dim ViewedData() As String
        Dim iViewedImage As Integer
        Dim ObjectDB As PMObjectDB.clsPMObjectDB
        Dim I As Integer
        Dim R_ID As String
        Dim D_ID As String
        Dim LastErr As Integer
        Dim ViewedCols As Integer
        Dim ImageCollection As Collection
        Dim PSData As Integer
        Dim Image As clsLineupImage
        Dim ImageCategory As Integer
        Dim ColCount As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim NewReviewPanelInfo As clsLineupPanelInfo
        Dim TableDef As clsImageTableDef
        Dim NewTableDef As clsImageTableDef

        '*******************************************************************************
        'Function	:	Retrieve_OtherImages()	
        'Description	:	
        '	Forms a query to return other images that have been viewed for this record

        'Returns	:	0=success; else error	
        '*******************************************************************************

        RV = 1

        ObjectDB = New PMObjectDB.clsPMObjectDB
        With ObjectDB
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
            .Password = CStr(Session("Password"))
        End With

        ' The owning record ids are found first, as for linked images.
        LastErr = ObjectDB.RetrieveR_ID_D_ID(O_ID, R_ID, D_ID)
        If LastErr <> 0 Then
            Set_Error(ObjectDB.LastError)
            Return RV
        End If

        ' RetrieveRecordViewsSR returns column names, flat data and ViewedCols, which the code
        ' below uses as the number of rows to read.
        LastErr = ObjectDB.RetrieveRecordViewsSR(D_ID, R_ID, ViewedColumns, ViewedData, ViewedCols)
        If LastErr <> 0 Then
            Set_Error(ObjectDB.LastError)
            Return RV
        End If

        'set the colCount
        ColCount = UBound(ViewedColumns) - LBound(ViewedColumns)

        'Fill ImageCollection Collection Object
        'Find the column positions for important columns
        For I = LBound(ViewedColumns) To UBound(ViewedColumns)
            ' The id and category column positions are found by name. Missing columns leave the
            ' index at 0.
            Select Case ViewedColumns(I)
                Case "O_ID"
                    iViewedImage = I
                Case "ObjectCategoryCode"
                    ImageCategory = I
                Case Else
            End Select
        Next I

        'setup a collection object to store the results
        ImageCollection = New Collection

        PSData = 0
        ' Each row becomes an image numbered from 1 and keyed by that number as text.
        For I = 1 To ViewedCols
            'Get the images and images properties
            Image = New clsLineupImage
            Image.O_ID = ViewedData(PSData + iViewedImage)
            Image.ImageCategory = ViewedData(PSData + ImageCategory)
            Image.Position = I
            ImageCollection.Add(Image, CStr(I))
            PSData = PSData + ColCount
        Next I

        ' The swap works as in Retrieve_AssociatedImages: the old panel is saved as the original
        ' and a new one takes its place.
        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then

            Me.Session.Add("OrigReviewPanelInfo", Session.Item("ReviewPanelInfo"))
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
            TableDef = ReviewPanelInfo.TableDef
            NewTableDef = New clsImageTableDef

            NewReviewPanelInfo = New clsLineupPanelInfo
            NewReviewPanelInfo.CurrentPage = 1
            ' As with linked images, the SQLSearch type means GetImagePage serves pages from this
            ' collection without fetching.
            NewReviewPanelInfo.SearchType = "SQLSearch"
            NewReviewPanelInfo.ImageCollection = ImageCollection
            NewReviewPanelInfo.Matches = ViewedCols
            NewReviewPanelInfo.ReturnStatus = True
            NewReviewPanelInfo.FullView = ReviewPanelInfo.FullView
            NewReviewPanelInfo.TableDef = New clsImageTableDef

            NewTableDef.Cols = TableDef.Cols
            NewTableDef.Rows = TableDef.Rows
            NewTableDef.ImageTable = TableDef.ImageTable
            NewTableDef.Panel = TableDef.Panel
            NewTableDef.ImageCollection = Nothing


            NewReviewPanelInfo.TableDef = NewTableDef
            NewTableDef.ImageCollection = Nothing

            ' The last page comes from the viewed-image count.
            LastErr = Calculate_LastPage(NewReviewPanelInfo.Matches, NewReviewPanelInfo.TableDef.Rows, NewReviewPanelInfo.TableDef.Cols, NewReviewPanelInfo.LastPage, ErrMsg)
            If LastErr <> 0 Then
                Set_Error(ErrMsg)
                Return RV
            End If

            Me.Session.Remove("ReviewPanelInfo")
            Me.Session.Add("ReviewPanelInfo", NewReviewPanelInfo)
        Else
            Set_Error("Unable to find Review configuration.")
            Return RV
        End If


        '********************************************************************
        RV = 0
        Retrieve_OtherImages = RV
        Exit Function
Retrieve_OtherImages_Err:
        Me.Context.Items.Add("Error", "Error retrieving other images: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        Retrieve_OtherImages = RV
    End Function


    ''' <summary>
    ''' Puts the saved original panel back as "ReviewPanelInfo" and removes the saved copy, so only
    ''' one level of swapping is kept. It fails with an error when there is no saved set.
    ''' </summary>
    Private Function Retrieve_OriginalResults() As Integer
        '*******************************************************************************
        'Function	:	Retrieve_OriginalResults()	
        'Description	:	
        ' If there is an OrigReviewPanelInfo retrieve it and delete ReviewPanelInfo 
        '	Add OrigReviewPanelInfo to ReviewPanelInfo
        'Returns	:	0=success; else error	
        '*******************************************************************************
        On Error GoTo Retrieve_OriginalResults_Err

        Dim RV As Integer
        Dim OrigReviewPanelInfo As clsLineupPanelInfo
        Dim ReviewPanelInfo As clsLineupPanelInfo

        RV = 1

        ' The saved key is removed as it is read, so a second restore in a row fails.
        If Me.Session.Item("OrigReviewPanelInfo") IsNot Nothing Then
            OrigReviewPanelInfo = CType(Me.Session.Item("OrigReviewPanelInfo"), clsLineupPanelInfo)
            Me.Session.Remove("OrigReviewPanelInfo")
        Else
            Set_Error("Unable to find original result set.")
            Return RV
        End If

        ' The related set is dropped from the session before the original takes its place.
        Me.Session.Remove("ReviewPanelInfo")
        ReviewPanelInfo = New clsLineupPanelInfo
        ReviewPanelInfo = OrigReviewPanelInfo
        Me.Session.Add("ReviewPanelInfo", ReviewPanelInfo)

        '********************************************************************
        RV = 0
        Retrieve_OriginalResults = RV
        Exit Function
Retrieve_OriginalResults_Err:
        Me.Context.Items.Add("Error", "Error retrieving original results: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        Retrieve_OriginalResults = RV
    End Function


    ''' <summary>
    ''' Closes the related view by restoring the original results, then redraws them at their own
    ''' current page.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Dim RV As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo

        ' Any failure has already been reported, so the handler stops without drawing.
        RV = Retrieve_OriginalResults()
        If RV <> 0 Then
            Exit Sub
        End If

        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to find review panel information.")
            Exit Sub
        End If

        RV = DisplayPage(ReviewPanelInfo)
        If RV <> 0 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Marks as selected every image on the current page whose id equals O_ID and clears the mark
    ''' on the rest. It returns 0 on success and 1 with a shown error.
    ''' </summary>
    Private Function Set_Selected_Status(ByVal O_ID As String) As Integer
        On Error GoTo Set_Selected_Status_Err

        ' This function loops through the current collection object(ImageCollection)
        ' and sets the fields appropriately

        Dim RV As Integer
        Dim Image As clsLineupImage
        Dim c As Collection
        Dim PanelInfo As clsLineupPanelInfo

        RV = 1

        ' Only the current session panel is changed.
        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            PanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
        Else
            Set_Error("Unable to retrieve search images.")
            Return RV
        End If

        ' Only the current page's collection is walked, not the whole cache. Placeholders have
        ' empty ids and so match only an empty O_ID.
        c = PanelInfo.TableDef.ImageCollection
        For Each Image In c
            ' If the same id appears more than once on the page, each copy is marked.
            If Image.O_ID = O_ID Then
                Image.Selected = True
            Else
                Image.Selected = False
            End If
        Next

        '********************************************************************
        RV = 0
        Set_Selected_Status = RV
        Exit Function

Set_Selected_Status_Err:
        Me.Context.Items.Add("Error", "Error setting selected status: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        Set_Selected_Status = RV
    End Function


    ''' <summary>
    ''' Redraws the current page in a fixed order. GetImagePage builds TableDef and may correct
    ''' CurrentPage. DisplayStatus uses the corrected page and the cached count. DisplayImages draws
    ''' the table, and TranslatePage runs last over the finished page. It returns 0 on success and 1
    ''' after a step has reported its error.
    ''' </summary>
    Private Function DisplayPage(ByRef PanelInfo As clsLineupPanelInfo) As Integer
        '*******************************************************************************
        'Function	:	DisplayPage()	
        'Description	:	Displays images on current page	
        'Returns	:	0 = success; else error	
        '*******************************************************************************
        On Error GoTo DisplayPage_Err

        Dim RV As Integer
        Dim LastPage As Integer
        Dim LastErr As String

        RV = 1

        ' CurrentPage is passed ByRef, so a step back in GetImagePage is written to the panel
        ' before the status is built.
        LastPage = GetImagePage(PanelInfo.SearchType, PanelInfo.CurrentPage)
        If LastPage <> 0 Then
            Return RV
        End If

        ' The status must follow GetImagePage so the page count includes any images just fetched.
        LastPage = DisplayStatus(PanelInfo)
        If LastPage <> 0 Then
            Return RV
        End If

        ' Only related sets created by the retrieve functions set ReturnStatus, so Close appears
        ' only there.
        If PanelInfo.ReturnStatus = True Then
            btnClose.Visible = True
        Else
            btnClose.Visible = False
        End If

        ' Drawing uses the TableDef that GetImagePage has just replaced.
        LastPage = DisplayImages()
        If LastPage <> 0 Then
            Return RV
        End If


        ' TranslatePage gets this page object and the session language after all text has been
        ' set.
        LastPage = TranslatePage(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Language")), Me.Page, LastErr)

        '********************************************************************

        RV = 0
        DisplayPage = RV
        Exit Function
DisplayPage_Err:
        Me.Context.Items.Add("Error", "Error displaying page: " & " " & CStr(Err.Number) & " " & Err.Description)
        Server.Transfer("ErrorDisplay.aspx")
        '********************************************************************
        DisplayPage = RV
    End Function

    ''' <summary>
    ''' Jumps to the page typed in the goto box, limited to the range of cached pages. Non-numeric
    ''' text shows an error with the button's caption as the code and redraws the current page.
    ''' </summary>
    Private Sub btnGoto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGoto.Click
        Dim RV As Integer
        Dim LastPage As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim LastPageErr As String

        ' IsNumeric accepts text such as "2.6", which CLng below rounds to 3.
        If IsNumeric(txtGotoPage.Text) Then
            If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
                ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)

                ' The upper limit comes from the cached count, so for recall-style searches only
                ' viewed pages can be reached.
                RV = Calculate_LastPage(ReviewPanelInfo.ImageCollection.Count, ReviewPanelInfo.TableDef.Rows, ReviewPanelInfo.TableDef.Cols, LastPage, LastPageErr)

                If RV <> 0 Then
                    Set_Error(LastPageErr)
                    Exit Sub
                End If

                ' Values are clamped: with a last page of 3, "7" gives 3, "0" or "-2" gives 1, and
                ' "2" gives 2.
                If CLng(txtGotoPage.Text) > LastPage Then
                    ReviewPanelInfo.CurrentPage = LastPage
                ElseIf CLng(txtGotoPage.Text) > 0 Then
                    ReviewPanelInfo.CurrentPage = CLng(txtGotoPage.Text)
                Else
                    ReviewPanelInfo.CurrentPage = 1
                End If
                ' The selection is cleared after the page number is set and before redrawing.
                RV = Reset_Selected_Status(ReviewPanelInfo, LastPageErr)
                If RV <> 0 Then
                    Set_Error(LastPageErr)
                    Exit Sub
                End If
                RV = DisplayPage(ReviewPanelInfo)
                If RV <> 0 Then
                    Exit Sub
                End If
            End If
        Else
            ' The button caption, Goto or Recall, is appended so the message names the control.
            Set_Error("This field must be a number", btnGoto.Text.ToString)
            If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
                ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
                RV = DisplayPage(ReviewPanelInfo)
                If RV <> 0 Then
                    Exit Sub
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any unhandled page exception is passed to the shared error page as its full text.
    ''' </summary>
    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
        Me.Context.Items.Add("Error", "Error on Page: " & Server.GetLastError.ToString)
        Server.Transfer("ErrorDisplay.aspx")
    End Sub

    ''' <summary>
    ''' Saves the current review with its description, counts, search mode and the hidden category
    ''' and custom-search values. It then redraws the page.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim RV As Integer
        Dim LastErr As Integer
        Dim SearchID As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim SearchMode As clsSearchMode
        Dim Matches As Integer
        Dim Universe As Integer
        Dim ErrMsg As String

        'Save button was clicked

        If Me.Session.Item("SearchID") IsNot Nothing Then
            ' Saving needs an existing search id.
            SearchID = CInt(Me.Session.Item("SearchID"))
        Else
            Set_Error("A search must be created before saving.")
            Exit Sub
        End If

        ' A missing search mode falls back to a default object, whose SM_ID is passed to the save.
        If Me.Session.Item("SearchMode") IsNot Nothing Then
            SearchMode = CType(Me.Session.Item("SearchMode"), clsSearchMode)
        Else
            SearchMode = New clsSearchMode
        End If

        ' The description from the page is written onto the session panel before saving, so
        ' Save_Search receives it with the panel.
        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
            ReviewPanelInfo.Description = txtSearchDesc.Value
        Else
            Set_Error("Unable to retrieve review panel information.")
            Exit Sub
        End If

        ' A panel whose type is ImageReview is treated as already saved and is refused.
        If ReviewPanelInfo.SearchType = "ImageReview" Then
            Set_Error("This review is already saved.")
            Exit Sub
        End If

        If ReviewPanelInfo IsNot Nothing Then
            Matches = ReviewPanelInfo.Matches
            Universe = ReviewPanelInfo.Universe
        Else
            Matches = 0
            Universe = 0
        End If

        Dim ImgCat As String
        ImgCat = String.Empty

        ' Save_Search takes the session connection details, the search id, the counts, the
        ' search-mode id, the two hidden values and the whole panel. A nonzero return comes with
        ' ErrMsg set.
        LastErr = Save_Search(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Password")), CStr(Session("D_ID")), SearchID, Matches, Universe, SearchMode.SM_ID, Me.txttempImageCategory.Value.ToString, Me.txttempCustomSearch.Value.ToString, ReviewPanelInfo, ErrMsg)
        If LastErr <> 0 Then
            ' This error is written to the label directly, so unlike Set_Error it is not
            ' translated and leaves the status line visible.
            lblError.Text = ErrMsg
            lblError.Visible = True
            Exit Sub
        End If


        ' The page is redrawn after a successful save, so the status and images reflect the saved
        ' panel.
        RV = DisplayPage(ReviewPanelInfo)
        If RV <> 0 Then
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Toggling the image-data box only needs a redraw, because DisplayImages reads the box to
    ''' decide whether faces are shown.
    ''' </summary>
    Private Sub chkImageData_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkImageData.CheckedChanged
        Dim RV As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo

        If Me.Session.Item("ReviewPanelInfo") IsNot Nothing Then
            ReviewPanelInfo = CType(Me.Session.Item("ReviewPanelInfo"), clsLineupPanelInfo)
            RV = DisplayPage(ReviewPanelInfo)
            If RV <> 0 Then
                Exit Sub
            End If
        End If
    End Sub
End Class
