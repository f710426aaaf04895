' Runs a lineup search in two requests: the first response shows a wait table and a meta refresh,
' and the refreshed request runs the search and redirects to Review.aspx. LineupSearch reads the
' criteria from session, creates, saves and optionally logs a search record, and then chooses one
' of several paths: image review, face find, custom search, index server or SQL. Whatever the
' path, the result is a clsLineupPanelInfo stored in session under "ReviewPanelInfo" for the
' review page. Expected failures do not throw; Set_Error writes a translated message to session
' key "SearchError", and the On Error handlers rethrow runtime errors as exceptions.
' RetrieveSearch builds flat column and row arrays in a similar way and passes them to
' Fill_SearchArrays, which stores display-ready data in session keys prefixed with the database
' id.
Partial Public Class SearchMessage

    Inherits clsBasePage


#Region "Page Events"
    ''' <summary>
    ''' The first pass arrives with SearchStatus False and only renders the wait page. The browser's
    ''' refresh then brings a second pass with SearchStatus True, which does the work, so a long
    ''' search runs while the wait table is already on screen.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ErrorMessage As String
        Dim SearchStatus As Boolean = CBool(Request.QueryString("SearchStatus"))
        Dim SearchType As String = Request.QueryString("SearchType")
        Dim ReturnCode As Integer

        'Check to see if the search has been executed.
        If SearchStatus = False Then
            ' Content 0 makes the browser re-request this page immediately. SearchType is
            ' URL-encoded so it survives the round trip unchanged.
            mtaRefresh.Text = "<meta http-equiv=""Refresh"" content=""0;url=SearchMessage.aspx?SearchStatus=True&SearchType=" & Server.UrlEncode(SearchType) & """>"
            tblWait.Visible = True
        Else
            ' The second response emits no refresh, so the page does not request itself again.
            mtaRefresh.Text = ""
            'Perform the search.
            If SearchType = "Lineup" Then
                ' The redirect follows whatever LineupSearch returns. A failed search reaches
                ' Review.aspx carrying only the "SearchError" session value that Set_Error wrote.
                ReturnCode = LineupSearch()
                ' Passing True ends the response here, so no page output follows the redirect.
                Response.Redirect("Review.aspx", True)
            End If
        End If

    End Sub
#End Region

#Region "Functions"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Process for performing a lineup search.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Function LineupSearch() As Integer

        ' Base is the failure result. Each early Exit Function returns 1, and 0 is assigned only
        ' after the panel info has been stored.
        Const Base As Integer = 1
        Dim ReturnCode As Integer
        Dim ObjectList() As String
        Dim RecordList() As String
        Dim UniverseSize As Integer
        Dim Matches As Integer
        Dim LastPage As Integer
        Dim ReviewPanelInfo As clsLineupPanelInfo
        Dim DB As PMRecordDB.clsPMRecordDB
        Dim RecordDBase As PMRecord.clsPMRecord
        Dim SearchDB As PMSearchDB.clsPMSearchDB
        Dim SearchID As Integer
        Dim CustomSearch As String
        Dim ImageCategoryC_ID As String
        Dim ErrorMessage As String
        Dim OC_ID As String
        Dim ImageCategory As String = ""
        Dim SearchType As String
        Dim SearchProc As String
        Dim LineupSearchCriteria As String = ""
        Dim UserRights As clsUserRights
        Dim AllDatabases As Boolean
        Dim Multiple As Boolean
        Dim Idx As Integer
        Dim User_Preferences As clsUserPref
        Dim DBID As String
        Dim FaceLoaded, ShowProbe As Boolean
        Dim rImage() As Byte
        Dim fFind As PMFaceFind.clsPMFaceFind
        Dim fImage As clsLineupImage
        Dim bImagesFound As Integer
        Dim Images() As String
        Dim NextImage As Integer
        ' Any runtime error, including an exception thrown by a called method, jumps to ErrHandler
        ' and is rethrown with the error number and description.
        On Error GoTo ErrHandler

        ' The result is preset to failure, so every Exit Function before the end reports 1.
        LineupSearch = Base

        'Set up the search object.
        If Not (Session("LineupSearchCriteria") Is Nothing) Then
            ' The three criteria keys are read here and removed only on the success path near the
            ' end, so a failed search leaves them in session.
            LineupSearchCriteria = CStr(Session("LineupSearchCriteria"))
        End If

        If Not (Session("LineupImageCategory") Is Nothing) Then
            ImageCategory = CStr(Session("LineupImageCategory"))
        End If

        If Not (Session("LineupCustomSearch") Is Nothing) Then
            CustomSearch = CStr(Session("LineupCustomSearch"))
        End If

        ' A previous panel supplies its SearchType and OC_ID. When it was an image review for an
        ' object, the same object's images are rebuilt below instead of running a new search.
        If Not (Session("ReviewPanelInfo") Is Nothing) Then
            'Get information for redisplaying lineup review.
            ReviewPanelInfo = CType(Session("ReviewPanelInfo"), clsLineupPanelInfo)

            SearchType = ReviewPanelInfo.SearchType
            OC_ID = ReviewPanelInfo.OC_ID
        End If
        ' The old panel is removed even when absent, so an early exit leaves no "ReviewPanelInfo"
        ' in session at all.
        Session.Remove("ReviewPanelInfo")
        'Create the new Review Panel object.

        ReviewPanelInfo = New clsLineupPanelInfo
        ReviewPanelInfo.TableDef = New clsImageTableDef

        ' CInt of a missing session value gives 0.
        SearchID = CInt(Session("SearchID"))

        ReviewPanelInfo.CurrentPage = 1

        DBID = CStr(Session("D_ID"))
        ' SearchID is handed to CreateSearch and then written back to session at the next step, so
        ' whatever value it holds afterwards becomes the session's search id. The database id is
        ' passed in three argument positions.
        ReturnCode = CreateSearch(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), SearchDB, DB, RecordDBase, SearchID, DBID, DBID, DBID, ErrorMessage)
        If ReturnCode <> 0 Then
            Set_Error(ErrorMessage)
            Exit Function
        End If

        ' Session.Add replaces any existing value under the same key.
        Session.Add("SearchID", SearchID)

        ' Stores the lineup criteria against the search id. The SQL and index server counts below
        ' read by this id.
        ReturnCode = SaveSearchValues(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Password")), CStr(Session("Language")), DB, RecordDBase, SearchDB, LineupSearchCriteria.ToString, SearchID, ErrorMessage)
        If ReturnCode <> 0 Then
            Set_Error(ErrorMessage)
            Exit Function
        End If

        ' Logging runs only when the session flag is exactly "ON". Its return code is not tested,
        ' so a logging failure does not stop the search.
        If Session("SearchLog") = "ON" Then
            ReturnCode = LogSearch(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), SearchDB, SearchID, ErrorMessage)
        End If

        ' The category name is resolved to ImageCategoryC_ID. Every later path copies or filters
        ' by that id.
        If ImageCategory.ToString <> "" Then
            ReturnCode = Retrieve_ImageCategory(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Password")), ImageCategory.ToString, ImageCategoryC_ID, ErrorMessage)
            If ReturnCode <> 0 Then
                Set_Error(ErrorMessage)
                Exit Function
            End If
        End If

        ' Missing rights end the search, even on paths that never read them.
        If Not (Session("UserRights") Is Nothing) Then
            UserRights = CType(Session("UserRights"), clsUserRights)
        Else
            Set_Error("Unable to retrieve user rights.")
            Exit Function
        End If

        ' VB's And evaluates both sides. Len of an unset OC_ID is 0, so this branch needs both a
        ' prior "ImageReview" panel and a non-empty object id.
        If (SearchType = "ImageReview" And Len(OC_ID) > 0) Then
            'Populate the object with the database information.
            ReviewPanelInfo.OC_ID = OC_ID

            ReturnCode = Retrieve_Review_Images(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), SearchID, ReviewPanelInfo, ErrorMessage)

            If ReturnCode <> 0 Then
                Set_Error(ErrorMessage)
                Exit Function
            End If
        Else


            ' Only the presence of "FaceLoaded" counts, not its value.
            If Session("FaceLoaded") IsNot Nothing Then
                FaceLoaded = True
            Else
                FaceLoaded = False
            End If

            ' A missing "ShowProbe" counts as False, which lets the face search run.
            If Not (Session("ShowProbe") Is Nothing) Then
                ShowProbe = CBool(Session("ShowProbe"))
            Else
                ShowProbe = False
            End If
            'Create an image object and fill it with the values.
            If UserRights.FacialRecognition = True And FaceLoaded = True And ShowProbe = False Then

                ' The face search runs only when the user has the facial recognition right, a face
                ' is loaded and the probe is not shown. Otherwise control falls to the custom,
                ' index server or SQL paths.
                fFind = New PMFaceFind.clsPMFaceFind
                fFind.DSN = CStr(Session("DSN"))
                fFind.DBUserName = CStr(Session("DBUserName"))
                fFind.DBPassword = CStr(Session("DBPassword"))
                fFind.Site = CStr(Session("Site"))
                fFind.UserName = CStr(Session("UserName"))
                ' Eye coordinates travel to the face finder as strings taken straight from
                ' session.
                fFind.LeftEyeX = CStr(Session("LeftEyeX"))
                fFind.LeftEyeY = CStr(Session("LeftEyeY"))
                fFind.RightEyeX = CStr(Session("RightEyeX"))
                fFind.RightEyeY = CStr(Session("RightEyeY"))
                If Session("SearchFace") IsNot Nothing Then
                    ' The probe image must be a Byte array in session. Without it the search ends
                    ' with an error before anything is logged.
                    rImage = CType(Session("SearchFace"), Byte())
                Else
                    Set_Error("Unable to retrieve image for facial search.")
                    Exit Function
                End If
                'log the activity
                FacePlusActivity()
                ' The activity is logged before the search. If logging throws, the exception
                ' reaches this method's handler and no face search happens. FindFace fills the
                ' zero-based Images array and the count bImagesFound.
                ReturnCode = fFind.FindFace(rImage, Session("D_ID"), SearchID, Images, bImagesFound)
                If ReturnCode <> 0 Then
                    Set_Error(fFind.LastError)
                    fFind = Nothing
                    Exit Function
                End If
                ' A zero or negative count is treated as no result, and no panel is stored.
                If bImagesFound <= 0 Then
                    'No image found.
                    Set_Error("No images found.")
                    fFind = Nothing
                    Exit Function
                End If

                ' The collection is keyed by position. For example, the third match comes from
                ' Images(2), gets Position 3, and is added under key "3", so the order is the
                ' order FindFace returned.
                ReviewPanelInfo.ImageCollection = New Collection

                For NextImage = 1 To bImagesFound
                    fImage = New clsLineupImage
                    fImage.O_ID = Images(NextImage - 1)
                    fImage.Position = NextImage
                    fImage.ImageCategory = "FaceFront"

                    ReviewPanelInfo.ImageCollection.Add(fImage, fImage.Position)
                Next NextImage
                fFind = Nothing
                ' The matches are already in ImageCollection, so no search object is kept. Matches
                ' equals the number of images added.
                ReviewPanelInfo.SearchType = "FaceFind"
                ReviewPanelInfo.SearchObject = Nothing
                ReviewPanelInfo.ImageCategoryC_ID = ImageCategoryC_ID
                ReviewPanelInfo.Matches = ReviewPanelInfo.ImageCollection.Count
            ElseIf CustomSearch.ToString <> "" Then
                ' The custom search id is looked up in the lineup module to get its stored
                ' procedure name.
                ReturnCode = modLineupFunctions.Retrieve_CustomSearchInfo(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("D_ID")), CustomSearch.ToString, SearchProc, ErrorMessage)
                If ReturnCode <> 0 Then
                    Set_Error(ErrorMessage)
                    Exit Function
                End If
                ' No query runs here. The configured object, the procedure and the custom search
                ' id are placed in the panel, and Matches is not set on this path.
                Dim CustomSearchDB As New PMSearchCDB.clsPMSearchCDB
                CustomSearchDB.DSN = CStr(Session("DSN"))
                CustomSearchDB.DBUserName = CStr(Session("DBUserName"))
                CustomSearchDB.DBPassword = CStr(Session("DBPassword"))
                CustomSearchDB.Site = CStr(Session("Site"))
                CustomSearchDB.UserName = CStr(Session("UserName"))
                ReviewPanelInfo.SearchType = "CustomSearch"
                ReviewPanelInfo.SearchObject = CustomSearchDB
                ReviewPanelInfo.ImageCategoryC_ID = ImageCategoryC_ID
                ReviewPanelInfo.SearchProc = SearchProc
                ReviewPanelInfo.CustomSearchID = CustomSearch.ToString
            Else
                'Check if SearchType is 0 (It should be a valid searchtype value (1,2,3))
                If Not (Session("User_Preferences") Is Nothing) Then
                    ' Preferences are required. A SearchType of 0 tries the index server first,
                    ' and any other value goes straight to the SQL path.
                    User_Preferences = CType(Session("User_Preferences"), clsUserPref)
                Else
                    Set_Error("Unable to retrieve user preferences.")
                    Exit Function
                End If
                If User_Preferences.SearchType = 0 Then

                    Dim ISGroup As New PMISGroup.clsPMISGroup
                    ISGroup.DSN = CStr(Session("DSN"))
                    ISGroup.DBUserName = CStr(Session("DBUserName"))
                    ISGroup.DBPassword = CStr(Session("DBPassword"))
                    ISGroup.Site = CStr(Session("Site"))
                    ISGroup.UserName = CStr(Session("UserName"))
                    ISGroup.Password = CStr(Session("Password"))
                    ISGroup.D_ID = DBID
                    ' Init must return 0 for the index server to be used. A failure here falls
                    ' through to the SQL search without setting an error.
                    ReturnCode = ISGroup.Init

                    If ReturnCode = 0 Then
                        If ImageCategory.ToString <> "" Then
                            'Return a count of items matching the object category.
                            ReturnCode = ISGroup.CalculateCategory(SearchID, ImageCategory.ToString, ImageCategoryC_ID, UniverseSize, Matches)
                            If ReturnCode <> 0 Then
                                ' A failed category count falls back to the SQL search rather than
                                ' ending the search.
                                GoTo SQLSearchStart
                            End If
                        Else
                            ' Without a category, the whole image set for the search id is counted
                            ' instead.
                            ReturnCode = ISGroup.CalculateImage(SearchID, UniverseSize, Matches)
                            If ReturnCode <> 0 Then
                                GoTo SQLSearchStart
                            End If
                        End If
                        ' The initialized index server object itself is kept as the panel's search
                        ' object, along with the match and universe counts it reported.
                        ReviewPanelInfo.SearchType = "IndexServer"
                        ReviewPanelInfo.SearchObject = ISGroup
                        ReviewPanelInfo.ImageCategoryC_ID = ImageCategoryC_ID
                        ReviewPanelInfo.Matches = Matches
                        ReviewPanelInfo.Universe = UniverseSize
                        ' Skips the SQL path and goes to the common success steps.
                        GoTo FillFromStart
                    End If
                End If
' Reached when the preference SearchType is not 0, when index server Init fails, or when the
' category or image count fails.
SQLSearchStart:
                ' With a category, only objects of that category id are returned. The three ByRef
                ' outputs are the object ids, the record ids and the match count.
                If ImageCategory.ToString <> "" Then
                    ReturnCode = SearchDB.RetrieveObjByCat(SearchID, ImageCategoryC_ID, ObjectList, RecordList, Matches)
                    If ReturnCode <> 0 Then
                        Set_Error(SearchDB.LastError)
                        Exit Function
                    End If
                Else
                    ReturnCode = SearchDB.RetrieveObj(SearchID, ObjectList, RecordList, Matches)
                    If ReturnCode <> 0 Then
                        Set_Error(SearchDB.LastError)
                        Exit Function
                    End If
                End If

                ' An empty result stops the search with a translated "No matches." and no stored
                ' panel.
                If Matches < 1 Then
                    Set_Error("No matches.")
                    Exit Function
                End If

                ' Builds the panel's image collection from the parallel object and record lists
                ' returned above.
                ReturnCode = Fill_Collection(ObjectList, RecordList, Matches, ReviewPanelInfo.ImageCollection, ErrorMessage)
                If ReturnCode <> 0 Then
                    Set_Error(ErrorMessage)
                    Exit Function
                End If
                ' Preferences are read again because the page grid size comes from the review rows
                ' and columns.
                If Not (Session("User_Preferences") Is Nothing) Then
                    User_Preferences = CType(Session("User_Preferences"), clsUserPref)
                Else
                    Set_Error("Unable to retrieve User Preferences")
                    Exit Function
                End If

                ' The last page number is derived from the match count and the grid size chosen in
                ' preferences.
                ReturnCode = Calculate_LastPage(Matches, User_Preferences.Review_Rows, User_Preferences.Review_Cols, LastPage, ErrorMessage)
                If ReturnCode <> 0 Then
                    Set_Error(ErrorMessage)
                    Exit Function
                End If
                ReviewPanelInfo.SearchType = "SQLSearch"
                ReviewPanelInfo.LastPage = LastPage
                ReviewPanelInfo.Matches = Matches
            End If
        End If
FillFromStart:
        ' Every successful path arrives here, including the index server jump. After the panel is
        ' stored, the criteria keys are cleared so the next search starts fresh.
        Session.Add("ReviewPanelInfo", ReviewPanelInfo)
        'Clear out the session variables.
        Session.Remove("LineupSearchCriteria")
        Session.Remove("LineupImageCategory")
        Session.Remove("LineupCustomSearch")

        LineupSearch = 0

        Exit Function
ErrHandler:
        ' Rethrows with the VB error number and description. Page_Load has no handler, so the
        ' exception leaves the page.
        Throw New Exception("Error creating lineup search:  " & Err.Number & " " & Err.Description)

    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Perform the initial database search - this needs to occur in a background page
    '''  so indeterminate searches don't result in browser timeouts.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Function RetrieveSearch() As Integer

        ' Follows the same create, save and log sequence as LineupSearch, but uses the general
        ' "SearchCriteria", "CustomSearch" and "IndexServerStatus" keys and produces flat arrays
        ' instead of a panel.
        Const Base As Integer = 1
        Dim Columns() As String
        Dim Data() As String
        Dim SearchData() As String
        Dim ColumnSizes() As Integer
        Dim Rows As Integer
        Dim SearchProc As String
        Dim OK As Boolean
        Dim Indir() As Integer = New Integer(10) {}    ''stores the actual column index for the imagedblists column index
        Dim RecordList() As String
        Dim IDXUniverseSize As Integer
        Dim IDXMatches As Integer
        Dim SearchDBase As PMSearchDB.clsPMSearchDB
        Dim RecordDBase As PMRecord.clsPMRecord
        Dim DB As PMRecordDB.clsPMRecordDB
        Dim SearchID As Integer
        Dim CustomSearch As String
        Dim IndexServerStatus As Boolean
        Dim ErrorMessage As String
        Dim ReturnCode As Integer
        Dim Cnt As Integer
        Dim SearchCriteria As String
        Dim Idx1 As Integer
        Dim Idx2 As Integer
        Dim cnt3, cnt4 As Integer
        Dim SD_ID As String
        Dim DBID As String
        Dim More As Boolean
        Dim RowNum As Integer
        Dim SessionDBRows As Integer
        Dim BaseRowStartIndex As Integer
        Dim IdxX As Integer
        Dim NewRecordIDList As String
        Dim FoundCols As Boolean
        Dim iRecordIDIndex As Integer
        Dim UserRights As clsUserRights
        On Error GoTo ErrHandler

        ' The result is preset to failure, so every early exit reports 1.
        RetrieveSearch = Base

        'Set up the search object.
        If Not (Session("SearchCriteria") Is Nothing) Then
            SearchCriteria = CStr(Session("SearchCriteria"))
        End If

        If Not (Session("CustomSearch") Is Nothing) Then
            CustomSearch = CStr(Session("CustomSearch"))
        End If

        If Not (Session("IndexServerStatus") Is Nothing) Then
            ' A missing flag leaves IndexServerStatus False, which means the plain database search
            ' is used.
            IndexServerStatus = CBool(Session("IndexServerStatus"))
        End If

        SearchID = CInt(Session("SearchID"))

        DBID = CStr(Session("D_ID"))
        ReturnCode = CreateSearch(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), SearchDBase, DB, RecordDBase, SearchID, DBID, DBID, DBID, ErrorMessage)
        If ReturnCode <> 0 Then
            Set_Error(ErrorMessage)
            Exit Function
        End If

        Session.Add("SearchID", SearchID)

        ReturnCode = SaveSearchValues(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Password")), CStr(Session("Language")), DB, RecordDBase, SearchDBase, SearchCriteria.ToString, SearchID, ErrorMessage)
        If ReturnCode <> 0 Then
            Set_Error(ErrorMessage)
            Exit Function
        End If

        If Session("SearchLog") = "ON" Then
            ReturnCode = LogSearch(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), SearchDBase, SearchID, ErrorMessage)
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so a missing custom search
        ' id takes the Else branch.
        If CustomSearch <> String.Empty Then
            ' This page's own lookup is used here. A nonzero result exits without adding a message
            ' of its own.
            ReturnCode = Retrieve_CustomSearchInfo(CustomSearch.ToString, SearchProc)
            If ReturnCode <> 0 Then
                Exit Function
            End If

            Dim CustomSearchDB As New PMSearchCDB.clsPMSearchCDB
            CustomSearchDB.DSN = CStr(Session("DSN"))
            CustomSearchDB.DBUserName = CStr(Session("DBUserName"))
            CustomSearchDB.DBPassword = CStr(Session("DBPassword"))
            CustomSearchDB.Site = CStr(Session("Site"))
            CustomSearchDB.UserName = CStr(Session("UserName"))

            'Call the custom search.
            'Need to pass in First 10 columns and the information.
            ReturnCode = CustomSearchDB.RetrieveObjFirstCols(SearchID, "", CustomSearch.ToString, SearchProc, Columns, Data, ColumnSizes, More)
            ' RetrieveObjFirstCols returns the column names, the first row in Data and a More flag
            ' for further rows.
            If ReturnCode <> 0 Then
                Set_Error(CustomSearchDB.LastError)
                Exit Function
            End If

            RowNum = 0

            ' Each record occupies Rows slots in SearchData, where Rows is the upper bound of
            ' Columns. Fill_SearchArrays reads rows with the same stride.
            Rows = UBound(Columns, 1)

            ' At most 1000 records are copied. Each pass appends the current row and then fetches
            ' the next one.
            Do While RowNum < 1000 And More = True
                ' Grows the buffer one row at a time. With Rows = 10, the first pass sets upper
                ' bound 10 and fills slots 0 to 9, and the second sets bound 20 and fills slots 10
                ' to 19.
                ReDim Preserve SearchData(Rows * (RowNum + 1))
                BaseRowStartIndex = Rows * RowNum
                For cnt3 = 0 To Rows - 1
                    SearchData(BaseRowStartIndex + cnt3) = Data(cnt3)
                Next cnt3
                RowNum = RowNum + 1
                ReturnCode = CustomSearchDB.RetrieveObjNext(Data, More)
                If ReturnCode <> 0 Then
                    Set_Error(CustomSearchDB.LastError)
                    Exit Function
                End If
            Loop

        Else

            ' On this path the rights only need to exist in session.
            If Not (Session("UserRights") Is Nothing) Then
                UserRights = CType(Session("UserRights"), clsUserRights)
            Else
                Set_Error("Unable to retrieve user rights.")
                Exit Function
            End If

            'Check if the index server is being used and call it if useindexserver is true
            If IndexServerStatus Then
                Dim IdxSrv As New PMISGroup.clsPMISGroup
                IdxSrv.DSN = CStr(Session("DSN"))
                IdxSrv.DBUserName = CStr(Session("DBUserName"))
                IdxSrv.DBPassword = CStr(Session("DBPassword"))
                IdxSrv.Site = CStr(Session("Site"))
                IdxSrv.UserName = CStr(Session("UserName"))
                IdxSrv.Password = CStr(Session("Password"))
                IdxSrv.D_ID = DBID
                ' Init and Calculate must both return 0. Otherwise execution falls through to the
                ' database search below without an error.
                ReturnCode = IdxSrv.Init()
                If ReturnCode = 0 Then
                    ' Calculate fills the match count and the universe size. Records are then
                    ' walked over the universe, not over the match count.
                    ReturnCode = IdxSrv.Calculate(SearchID, IDXMatches, IDXUniverseSize)

                    If ReturnCode = 0 Then
                        RowNum = 0
                        ' Cnt counts the remaining records down from the universe size. Both loops
                        ' stop when it reaches 0.
                        Cnt = IDXUniverseSize
                        ' Ids are fetched in batches of at most 600, and batches stop once 1000
                        ' rows have been gathered.
                        Do While RowNum < 1000 And Cnt > 0
                            NewRecordIDList = ""
                            IdxX = 0
                            Do While IdxX < 600 And Cnt > 0
                                ' Cnt still equals the universe size only on the first fetch, so
                                ' the first id comes from LastRecord and every later one from
                                ' PrevRecord. The list therefore runs from the last record
                                ' backwards.
                                If Cnt = IDXUniverseSize Then
                                    ReturnCode = IdxSrv.LastRecord(Idx1)
                                    If ReturnCode <> 0 Then
                                        Set_Error(IdxSrv.LastError)
                                        IdxSrv = Nothing
                                        Exit Function
                                    End If
                                    ' Builds a comma-separated id list, for example "812,811,809",
                                    ' with no leading comma.
                                    If NewRecordIDList = "" Then
                                        NewRecordIDList = CStr(Idx1)
                                    Else
                                        NewRecordIDList = NewRecordIDList & "," & CStr(Idx1)
                                    End If
                                Else
                                    ReturnCode = IdxSrv.PrevRecord(Idx1)
                                    If ReturnCode <> 0 Then
                                        Set_Error(IdxSrv.LastError)
                                        IdxSrv = Nothing
                                        Exit Function
                                    End If
                                    If NewRecordIDList = "" Then
                                        NewRecordIDList = CStr(Idx1)
                                    Else
                                        NewRecordIDList = NewRecordIDList & "," & CStr(Idx1)
                                    End If
                                End If

                                IdxX = IdxX + 1
                                Cnt = Cnt - 1
                            Loop
                            ' Retrieves the rows for the current batch. SessionDBRows is the
                            ' number of rows returned.
                            ReturnCode = SearchDBase.RetrieveByRecordIdList(DBID, NewRecordIDList, Columns, Data, SessionDBRows)
                            If ReturnCode <> 0 Then
                                Set_Error(SearchDBase.LastError)
                                Exit Function
                            End If
                            If SessionDBRows > 0 Then
                                ' RowNum becomes the running total of rows, which also drives the
                                ' 1000-row limit of the outer loop.
                                RowNum = RowNum + SessionDBRows
                                Rows = UBound(Columns, 1)
                                ' Resizes the buffer to hold all rows so far at a stride of Rows
                                ' slots per row.
                                ReDim Preserve SearchData(Rows * RowNum)
                                BaseRowStartIndex = 0
                                For cnt4 = 0 To SessionDBRows - 1
                                    ' Places each new row after the earlier ones. With 2 rows
                                    ' stored and a batch of 3, RowNum is 5 and the first new row
                                    ' starts at Rows * (5 - 3) = Rows * 2.
                                    BaseRowStartIndex = Rows * (RowNum - (SessionDBRows - cnt4))
                                    For Idx2 = 0 To Rows - 1
                                        ' Rows inside the batch are contiguous in Data at the same
                                        ' stride.
                                        SearchData(BaseRowStartIndex + Idx2) = Data(cnt4 * Rows + Idx2)
                                    Next Idx2
                                Next cnt4
                            End If
                        Loop
                        IdxSrv = Nothing
                        ' Index server results skip the plain database retrieval.
                        GoTo SkipSearchDBase
                    End If
                End If
            End If

            ' RowNum receives the row count, and Data is already in the flat row layout that is
            ' copied as is.
            ReturnCode = SearchDBase.RetrieveCols(SearchID, Columns, Data, ColumnSizes, RowNum)
            If ReturnCode <> 0 Then
                Set_Error(SearchDBase.LastError)
                Exit Function
            End If
            SearchData = Data

        End If
SkipSearchDBase:

        ' Zero rows sets "No matches." and leaves the criteria keys in session.
        If RowNum = 0 Then
            Set_Error("No matches.")
            Exit Function
        Else
            ' FindIndex is treated as returning 0 when R_ID is absent. Any other result becomes a
            ' zero-based index by subtracting one, so a result of 3 means Columns(2).
            iRecordIDIndex = FindIndex(Columns, "R_ID")

            If iRecordIDIndex = 0 Then
                Set_Error("Record Index is not valid.")
                Exit Function
            Else
                iRecordIDIndex = iRecordIDIndex - 1
            End If

            ' Produces the display arrays in session. The R_ID position tells it which column
            ' carries the record id.
            Fill_SearchArrays(Columns, SearchData, iRecordIDIndex, RowNum, DB)
        End If

        'Clear out the session variables.
        Session.Remove("SearchCriteria")
        ' The criteria keys are cleared only after a successful fill.
        Session.Remove("CustomSearch")
        Session.Remove("IndexServerStatus")

        RetrieveSearch = 0

        Exit Function
ErrHandler:
        ' Runtime errors leave this method as an exception carrying the VB error number and
        ' description.
        Throw New Exception("Error creating search:  " & Err.Number & " " & Err.Description)

    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Populates the Images Portion of the Database View information collection with 
    '''  records from the database view.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Sub Fill_SearchArrays(ByVal Columns() As String, ByVal Data() As String, ByVal R_IDIndex As Integer, ByVal Rows As Integer, ByVal RecordDB As PMRecordDB.clsPMRecordDB)
        ' One slot per source column, indexed by source column position.
        Dim BaseCols(UBound(Columns)) As String
        ' Header, size and type arrays all have the same bounds as Columns, so slot N always
        ' describes source column N. Columns that are skipped leave their slots unset.
        Dim BaseColSize(UBound(Columns)) As String
        Dim BaseColDataType(UBound(Columns)) As String
        Dim BaseData() As String
        ' Indir maps display position to source column index. Its 26 slots match the loop limit
        ' below.
        Dim Indir(25) As Integer
        Dim PromptOK As Boolean
        Dim Cnt1 As Integer
        Dim Cnt2 As Integer
        Dim Cnt3 As Integer
        Dim LastColIdx As Integer
        Dim OffSet As Integer
        Dim BaseCol As String
        Dim ColCode As String
        Dim CodeId As String
        Dim CodeDesc As String
        Dim CodeDescOrig As String
        Dim BaseColName As String
        Dim BaseMaxQueryCols As Integer
        ' When either array has an upper bound of 0, nothing is stored in session.
        If UBound(Columns) > 0 And UBound(Data) > 0 Then
            Cnt1 = 0
            Cnt2 = 0
            Cnt3 = 0
            LastColIdx = 0
            BaseMaxQueryCols = 25
            ' Cnt3 counts only the displayed columns. Entering with Cnt3 = 25 fills Indir(25) and
            ' raises it to 26, so at most 26 columns are displayed.
            Do While Cnt1 < UBound(Columns) And Cnt3 <= BaseMaxQueryCols
                ' The record id column is labelled "R_ID" in the header array but never enters
                ' Indir. Each row writes it separately first.
                If Cnt1 <> R_IDIndex Then
                    'Checks if Field prompt is available
                    RecordDB.GetFieldPrompt(Columns(Cnt1), BaseColName)
                    If BaseColName <> "" Then
                        RecordDB.GetFieldTypeCode(Columns(Cnt1), ColCode)
                        If ColCode = "Alphanumeric" Or ColCode = "Numeric" Or ColCode = "YesNo" Or ColCode = "Date" Or ColCode = "DateTime" Or ColCode = "Text" Or ColCode = "SingleSelectList" Then
                            ' LastColIdx tracks the last filled Indir slot. The row loop uses it
                            ' to decide how many values each row gets.
                            Indir(Cnt3) = Cnt1
                            LastColIdx = Cnt3
                            ''if fieldprompt ends with ':' character, remove it(optional)
                            PromptOK = BaseColName.EndsWith(":")
                            If PromptOK Then
                                BaseColName = BaseColName.Substring(0, Len(BaseColName) - 1)
                            End If
                            BaseCols(Cnt2) = BaseColName
                            BaseColDataType(Cnt2) = ColCode

                            'colsize is for row column width
                            Dim sWebType, sColSize As String
                            sWebType = ""
                            sColSize = ""
                            'use the ColSize and WebType == editbox default width
                            RecordDB.GetFieldWebWidth(Columns(Cnt1), sColSize)
                            RecordDB.GetFieldWebType(Columns(Cnt1), sWebType)
                            If Len(sColSize) > 0 Then
                                ' The size is the web width text followed by the web type text. An
                                ' empty width gives an empty size even when a web type exists.
                                BaseColSize(Cnt2) = sColSize & sWebType
                            Else
                                BaseColSize(Cnt2) = ""
                            End If
                            Cnt3 = Cnt3 + 1
                        End If
                    End If
                Else
                    'Populate the R_ID column.
                    BaseCols(Cnt2) = "R_ID"
                End If
                Cnt1 = Cnt1 + 1
                ' Cnt2 advances for every source column, shown or not, which keeps the header
                ' arrays aligned with source positions.
                Cnt2 = Cnt2 + 1
            Loop
            Cnt1 = 0
            Cnt2 = 0
            ' Each output row holds the record id followed by LastColIdx + 1 display values, so
            ' its width is LastColIdx + 2. For example, three displayed columns give four slots
            ' per row.
            Do While Cnt1 < Rows
                ' BaseData grows one row of source columns at a time while it is smaller than Data.
                If BaseData Is Nothing Then
                    ' BaseData starts with UBound(Columns) + 1 slots and grows by the same amount
                    ' per row while it is smaller than Data.
                    ReDim BaseData(UBound(Columns))
                ElseIf BaseData.GetUpperBound(0) < Data.GetUpperBound(0) Then
                    ReDim Preserve BaseData(UBound(BaseData) + UBound(Columns) + 1)
                End If
                ' Source rows are read at a stride of UBound(Columns), the same stride
                ' RetrieveSearch used to write them. With an upper bound of 10, the third row
                ' starts at offset 20.
                OffSet = (Cnt1 * UBound(Columns))
                Cnt3 = 0
                ' The record id always comes first in each output row.
                BaseData(Cnt2) = Data(OffSet + R_IDIndex)
                Do While Cnt3 <= LastColIdx
                    ' Cnt2 is incremented before each write, so the display values follow the
                    ' record id.
                    Cnt2 = Cnt2 + 1
                    BaseCol = Columns(Indir(Cnt3))
                    ' The type code is looked up again for each cell, which lets list and Yes/No
                    ' values be converted per value.
                    RecordDB.GetFieldTypeCode(BaseCol, ColCode)
                    ' A list column stores a code id, which is shown as its description. The
                    ' alternate description is used only when CodeDescDisplay is 1 and that
                    ' description is non-empty. An empty id leaves the cell unset.
                    If ColCode = "SingleSelectList" Then
                        CodeId = Data(OffSet + Indir(Cnt3))
                        If CodeId <> "" Then
                            RecordDB.GetCodeDescById(BaseCol, CodeId, CodeDescOrig, CodeDesc)
                            If RecordDB.CodeDescDisplay = 1 And Len(CodeDesc) > 0 Then
                                CodeDescOrig = CodeDesc
                            End If
                            BaseData(Cnt2) = CodeDescOrig
                        End If
                    ElseIf ColCode = "YesNo" Then
                        ' A Yes/No value of "1" shows as "Y" and "0" as "N". Any other value
                        ' passes through unchanged.
                        If Data(OffSet + Indir(Cnt3)) = "1" Then
                            BaseData(Cnt2) = "Y"
                        ElseIf Data(OffSet + Indir(Cnt3)) = "0" Then
                            BaseData(Cnt2) = "N"
                        Else
                            BaseData(Cnt2) = Data(OffSet + Indir(Cnt3))
                        End If
                    Else
                        BaseData(Cnt2) = Data(OffSet + Indir(Cnt3))
                    End If
                    Cnt3 = Cnt3 + 1
                Loop
                Cnt1 = Cnt1 + 1
                ' Moves past the last value so the next row's record id lands in the next free
                ' slot.
                Cnt2 = Cnt2 + 1
            Loop
            ' Keys are prefixed with the database id, so an id of "7" gives "7Search_Cols".
            ' Repeating a search replaces the earlier arrays.
            Session.Add(Session("D_ID") & "Search_Cols", BaseCols)
            Session.Add(Session("D_ID") & "Search_Data", BaseData)
            Session.Add(Session("D_ID") & "Search_ColsSize", BaseColSize)
            Session.Add(Session("D_ID") & "Search_ColsType", BaseColDataType)
        End If
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Determines the type and structure of a custom search.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Function Retrieve_CustomSearchInfo(ByVal SD_ID As String, ByRef SearchProc As String) As Integer

        ' Returns 0 even when no row matches SD_ID, and SearchProc then keeps the value the caller
        ' passed in. It returns 1 only when the list of custom searches could not be read.
        Const Base As Integer = 1
        Dim Columns() As String
        Dim Data() As String
        Dim Rows As Integer
        Dim SD_ID_Index As Integer
        Dim Desc_Index As Integer
        Dim Proc_Index As Integer
        Dim ReturnCode As Integer
        Dim Idx1 As Integer
        Dim DataRowIdx As Integer

        On Error GoTo ErrExit

        Retrieve_CustomSearchInfo = Base

        ReturnCode = Retrieve_CustomSearches(Columns, Data, Rows, SD_ID_Index, Desc_Index, Proc_Index)
        If ReturnCode <> 0 Then
            Exit Function
        End If

        ' With no searches defined, an error message is set but the result is still success, so
        ' the caller goes on with SearchProc unchanged.
        If Rows < 1 Then
            Set_Error("No custom searches defined.")
            Retrieve_CustomSearchInfo = 0
            Exit Function
        End If

        ' Rows are read from a flat array at a stride of UBound(Columns). With an upper bound of
        ' 3, the third row starts at 6.
        DataRowIdx = 0
        For Idx1 = 0 To Rows - 1
            ' Comparison is an exact string match. The first matching row wins.
            If Data(DataRowIdx + SD_ID_Index) = SD_ID Then
                SearchProc = Data(DataRowIdx + Proc_Index)
                Exit For
            End If
            DataRowIdx = DataRowIdx + UBound(Columns)
        Next Idx1

        Retrieve_CustomSearchInfo = 0
        Exit Function

ErrExit:

        ' Runtime errors are rethrown as an exception with the VB error number and description.
        Throw New Exception("Error retrieving custom search information:  " & Err.Number & " " & Err.Description)

    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves the list of available custom searches from the database.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Function Retrieve_CustomSearches(ByRef Columns() As String, ByRef Data() As String, ByRef Rows As Integer, ByRef SD_ID_Index As Integer, ByRef Desc_Index As Integer, ByRef Proc_Index As Integer) As Integer

        Const Base As Integer = 1
        Dim ReturnCode As Integer
        Dim SearchDB As New PMSrchCustomDB.clsPMSrchCustomDB
        Dim Idx1 As Integer

        On Error GoTo ErrExit

        Retrieve_CustomSearches = Base

        '=== open database connection object ===
        SearchDB = New PMSrchCustomDB.clsPMSrchCustomDB
        SearchDB.DSN = CStr(Session("DSN"))
        SearchDB.DBUserName = CStr(Session("DBUserName"))
        SearchDB.DBPassword = CStr(Session("DBPassword"))
        SearchDB.Site = CStr(Session("Site"))

        ' The list is requested for the session's database id, with 1 passed as the type argument.
        ReturnCode = SearchDB.RetrieveType(Session("D_ID"), 1, Columns, Data, Rows)
        If ReturnCode <> 0 Then
            Set_Error(SearchDB.LastError)
            Exit Function
        End If

        ' An empty list is success, and the three indexes are left as the caller had them. The
        ' caller tests Rows before using them.
        If Rows < 1 Then
            Retrieve_CustomSearches = 0
            Exit Function
        End If

        ' -1 marks a column that has not been found. For duplicate column names, the last
        ' occurrence wins.
        SD_ID_Index = -1
        Desc_Index = -1
        Proc_Index = -1

        For Idx1 = 0 To UBound(Columns)
            Select Case Columns(Idx1)

                Case "SD_ID"
                    SD_ID_Index = Idx1

                Case "Description"
                    Desc_Index = Idx1

                Case "SearchingProc"
                    Proc_Index = Idx1

            End Select
        Next Idx1

        ' Each of the three columns is required. A missing one sets an error naming it and returns
        ' 1.
        If SD_ID_Index = -1 Then
            Set_Error("Column not found in result set", "SD_ID")
            Exit Function
        End If

        If Desc_Index = -1 Then
            Set_Error("Column not found in result set", "Custom Search Description")
            Exit Function
        End If

        If Proc_Index = -1 Then
            Set_Error("Column not found in result set", "Search Proc")
            Exit Function
        End If

        Retrieve_CustomSearches = 0
        Exit Function

ErrExit:
        ' Runtime errors are rethrown as an exception with the VB error number and description.
        Throw New Exception("Error retrieving custom searches:  " & Err.Number & " " & Err.Description)


    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Set error message in session.
    ''' </summary>
    ''' <param name="ErrorMsg">Error message.</param>
    ''' <param name="Code">Optional error code.</param>
    ''' ----------------------------------------------------------------------------
    Private Sub Set_Error(ByVal ErrorMsg As String, Optional ByVal Code As String = Nothing)
        Dim TranslatedMsg As String
        Dim ReturnCode As Integer
        Dim ErrorMessage As String

        ' The message is translated into the session language. If translation fails, the
        ' untranslated text is kept.
        ReturnCode = TranslateString(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("UserName")), CStr(Session("Language")), ErrorMsg, TranslatedMsg, ErrorMessage)
        If ReturnCode <> 0 Then
            TranslatedMsg = ErrorMsg
        End If

        ' A code is appended after a colon and two spaces, as in "Column not found in result set:
        ' SD_ID". Because Session.Add replaces the value, only the last error set survives.
        If Code IsNot Nothing Then
            Session.Add("SearchError", TranslatedMsg & ":  " & Code)
        Else
            Session.Add("SearchError", TranslatedMsg)
        End If

    End Sub

    ''' <summary>
    ''' Writes a "FacePlus" activity entry before each face search. A logging failure throws and
    ''' stops the search.
    ''' </summary>
    Private Sub FacePlusActivity()
        On Error GoTo ErrHandler

        Dim LogDB As New PMLogDB.clsPMLogDB
        Dim ReturnCode As Integer
        Dim Wkst As String

        LogDB.DSN = CStr(Session("DSN"))
        LogDB.DBUserName = CStr(Session("DBUserName"))
        LogDB.DBPassword = CStr(Session("DBPassword"))
        LogDB.UserName = CStr(Session("UserName"))
        LogDB.Site = CStr(Session("Site"))

        Wkst = ""
        ' With IP logging on, the entry records "Web " plus the client address through InsertWkst.
        ' Otherwise the plain Insert is used.
        If Session("IPLogging") = "ON" Then
            Wkst = "Web " & Request.ServerVariables("REMOTE_ADDR")
        End If

        If Len(Wkst) > 0 Then
            ReturnCode = LogDB.InsertWkst("FacePlus", Wkst)
        Else
            ReturnCode = LogDB.Insert("FacePlus")
        End If

        If ReturnCode <> 0 Then
            ' While On Error is active, this Throw is caught by ErrHandler, so the caller sees the
            ' log's error wrapped in the "Error in FacePlusActivity." message.
            Throw New Exception(LogDB.LastError)
        Else
            Exit Sub
        End If

ErrHandler:
        Throw New Exception("Error in FacePlusActivity. " & Err.Number & " " & Err.Description)

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' This function will reset the values in the database to properly execute a search.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Function Reset_Search() As Integer

        ' Deletes the search record for the session's search id and clears that id. Errors go
        ' through SetErrorMessage rather than through the return value.
        Const Base As Integer = 1
        Dim Cnt As Integer
        Dim ReturnCode As Integer
        Dim SearchID As Integer
        Dim SearchDB As PMSearchDB.clsPMSearchDB

        On Error GoTo ErrHandler

        'Set up the search object.
        SearchID = CInt(Session("SearchID"))

        ' Only a positive id is deleted. A missing session value converts to 0 and nothing is
        ' done.
        If SearchID > 0 Then
            SearchDB = New PMSearchDB.clsPMSearchDB
            SearchDB.DSN = CStr(Session("DSN"))
            SearchDB.DBUserName = CStr(Session("DBUserName"))
            SearchDB.DBPassword = CStr(Session("DBPassword"))
            SearchDB.Site = CStr(Session("Site"))
            SearchDB.UserName = CStr(Session("UserName"))

            ReturnCode = SearchDB.Delete(SearchID)
            If ReturnCode <> 0 Then
                SetErrorMessage(SearchDB.LastError.ToString, True, Nothing)
                Exit Function
            Else
                ' The session id is removed only after the delete succeeds, so a failed delete
                ' keeps it for another attempt.
                Session.Remove("SearchID")
            End If
        End If

        Exit Function

ErrHandler:
        Throw New Exception("Error resetting search criteria:  " & Err.Number & " " & Err.Description)

    End Function

#End Region

End Class
