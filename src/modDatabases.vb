''' <summary>
''' Runs two lookups against the site's data classes, each configured with the same DSN, credentials
''' and site before any call. Retrieve_Database reads the record for one D_ID and maps its columns
''' by name into ByRef outputs. CheckUserRights builds a clsUserRights object and turns off every
''' right named in the user's rows for that D_ID. It then sets the logging and search-reason flags
''' from the log-action table, and fails if neither object viewing nor web capture remains allowed.
''' Both functions return 0 on success and 1 on failure with ErrorMsg set.
''' </summary>
Module modDatabases

    Public Function Retrieve_Database(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal UserName As String, ByVal D_ID As String, ByRef Description As String, ByRef WebExportLabel As String, ByRef SearchProc As String, ByRef AlertProc As String, ByRef ErrorMsg As String) As Integer
        '----------------------------------------------------------------------------------------------
        '   PURPOSE:    This retrieves all databases that are allowed for the passed user. It then finds
        '                    the name and web export label using the passed D_ID.  For the meaning of the
        '                    arguments, see the clsIRPData class and the Retrieve_User_Databases function.
        '----------------------------------------------------------------------------------------------
        On Error GoTo ERROR_HANDLER

        Dim Columns() As String
        Dim Data_Array() As String
        Dim iRows As Integer
        Dim iCols As Integer
        Dim DatabaseIndex As Integer
        Dim DescriptionIndex As Integer
        Dim WebExportIndex As Integer
        Dim SearchProcIndex As Integer
        Dim AlertProcIndex As Integer

        Dim Status As Integer
        Dim db As PMDatabasesDB.clsPMDatabasesDB

        ' The function value is preset to 1, so the Exit Function in the error handler reports
        ' failure.
        Retrieve_Database = 1

        db = New PMDatabasesDB.clsPMDatabasesDB
        db.DSN = DSN
        db.DBUserName = DBUserName
        db.DBPassword = DBPassword
        db.Site = Site
        db.UserName = UserName
        ' Columns receives the column names. Values are read from Data_Array at the same positions
        ' as those names, so only its leading entries are used.
        Status = db.Retrieve(D_ID, Columns, Data_Array, iRows)
        If Status <> 0 Then
            ErrorMsg = db.LastError
            Return 1
        End If
        If iRows <= 0 Then
            ErrorMsg = "Database Not Found for D_ID:  " & D_ID
            Return 1
        End If

        ' An index of -1 means the column was not returned. If a name appears more than once, the
        ' last matching position wins.
        DatabaseIndex = -1
        WebExportIndex = -1
        SearchProcIndex = -1
        AlertProcIndex = -1
        For iCols = 0 To UBound(Columns)
            Select Case Columns(iCols)
                Case "D_ID"
                    DatabaseIndex = iCols
                Case "Description"
                    DescriptionIndex = iCols
                Case "WebExportLabel"
                    WebExportIndex = iCols
                Case "SearchProc"
                    SearchProcIndex = iCols
                Case "AlertProc"
                    AlertProcIndex = iCols
            End Select
        Next
        ' Only the D_ID column is required. The other columns are copied only when present.
        If DatabaseIndex = -1 Then
            ErrorMsg = "Unable to find column index for D_ID."
            Return 1
        Else
            Description = Data_Array(DescriptionIndex)
            ' WebExportLabel keeps the caller's value when its column is absent, whereas
            ' SearchProc and AlertProc are always cleared to "" first.
            If WebExportIndex >= 0 Then
                WebExportLabel = Data_Array(WebExportIndex)
            End If
            SearchProc = ""
            If SearchProcIndex >= 0 Then
                SearchProc = Data_Array(SearchProcIndex)
            End If
            AlertProc = ""
            If AlertProcIndex >= 0 Then
                AlertProc = Data_Array(AlertProcIndex)
            End If
        End If

        Return 0

' A runtime error lands here with the return value still 1, and ErrorMsg holds the VB error number
' and description.
ERROR_HANDLER:
        ErrorMsg = Err.Number & " " & Err.Description
        Exit Function

    End Function

    Public Function CheckUserRights(ByVal DSN As String, ByVal DBUserName As String, ByVal DBPassword As String, ByVal Site As String, ByVal UserName As String, ByVal D_ID As String, ByRef UserRights As clsUserRights, ByRef ErrorMsg As String) As Integer
        '----------------------------------------------------------------------------------------------
        '   PURPOSE:    This checks the user rights and returns the results in the passed variables.  For the 
        '                   meaning of the arguments, see the clsIRPData class and the Retrieve_User_Databases
        '                   function.
        '----------------------------------------------------------------------------------------------
        On Error GoTo ERROR_HANDLER

        Dim Columns() As String
        Dim Data() As String
        Dim iRows As Integer
        Dim iData As Integer
        Dim lStatus As Integer
        Dim db As PMGroupActionsDB.clsPMGroupActionsDB
        Dim dbLogAction As PMLogActionDB.clsPMLogActionDB

        ' Presetting the return value to 1 makes the error handler's Exit Function report failure.
        CheckUserRights = 1

        db = New PMGroupActionsDB.clsPMGroupActionsDB
        db.DSN = DSN
        db.DBUserName = DBUserName
        db.DBPassword = DBPassword
        db.Site = Site

        ' The loop below only sets rights to False, so any right not named in the returned rows
        ' keeps the value clsUserRights starts with.
        UserRights = New clsUserRights
        lStatus = db.CheckUserAllEx(UserName, D_ID, Columns, Data, iRows)
        If lStatus <> 0 Then
            ErrorMsg = "Unable to determine user rights. " & db.LastError
            Return 1
        End If
        ' Data is read once per row, and each entry is treated as an action name. For example,
        ' rows Lineup and Email turn off Lineup and Email. Names not listed are ignored, and zero
        ' rows leave every right unchanged.
        For iData = 0 To iRows - 1
            Select Case Data(iData)
                Case "ObjectView"
                    UserRights.ObjectView = False
                Case "Lineup"
                    UserRights.Lineup = False
                Case "ObjectExport"
                    UserRights.ObjectExport = False
                Case "FacePlus"
                    UserRights.FacialRecognition = False
                Case "LoadFace"
                    UserRights.LoadFacialRecognitionImage = False
                Case "ObjectPrint"
                    UserRights.Print = False
                Case "WebDataUpdate"
                    UserRights.Update = False
                Case "LineupViewAll"
                    UserRights.LineupViewAll = False
                Case "ObjectCreate"
                    UserRights.Capture = False
                Case "WebCapture"
                    UserRights.WebCapture = False
                Case "ObjectDelete"
                    UserRights.ObjectDelete = False
                Case "ObjectDeleteCapture"
                    UserRights.DeleteCapture = False
                Case "DataCancelUpdate"
                    UserRights.DataCancelUpdate = False
                Case "DataCancelInsert"
                    UserRights.DataCancelInsert = False
                Case "DataDelete"
                    UserRights.DataDelete = False
                Case "DataDeleteUpdate"
                    UserRights.DataDeleteUpdate = False
                Case "DataDeleteCapture"
                    UserRights.DataDeleteCapture = False
                Case "IndexServerChoice"
                    UserRights.IndexServerChoice = False
                Case "PasswordChange"
                    UserRights.PasswordChange = False
                Case "LineupDelete"
                    UserRights.LineupDelete = False
                Case "ActivityView"
                    UserRights.ActivityView = False
                Case "RecordPrint"
                    UserRights.RecordPrint = False
                Case "ExpungeCode"
                    UserRights.ExpungeCode = False
                Case "ImageModify"
                    UserRights.ImageModify = False
                Case "ExtDocumentAdd"
                    UserRights.ExtDocAdd = False
                Case "ExtDocumentDelete"
                    UserRights.ExtDocDelete = False
                Case "ManualLineup"
                    UserRights.ManualLineup = False
                Case "WitnessEnhanced"
                    UserRights.WitnessEnhanced = False
                Case "RetrieveWebFull"
                    UserRights.RetrieveWebFull = False
                Case "CaptureWebFull"
                    UserRights.CaptureWebFull = False
                Case "LineupImageInsert"
                    UserRights.LineupImageInsert = False
                Case "LineupImageInsertOne"
                    UserRights.LineupImageInsertOne = False
                Case "Email"
                    UserRights.Email = False
                Case "WebMainInterface"
                    UserRights.WebMainInterface = False
                Case "OverrideDataCheck"
                    UserRights.OverrideDataCheckRights = False
                Case "FaceCompare"
                    UserRights.FaceCompare = False
                Case "PoseCorrection"
                    UserRights.PoseCorrection = False
                Case "VideoFrameUpload"
                    UserRights.VideoFrameUpload = False
                Case "WitnessAnnotation"
                    UserRights.WitnessAnnotation = False
            End Select
        Next

        '   determine if image views are logged
        dbLogAction = New PMLogActionDB.clsPMLogActionDB
        With dbLogAction
            .DSN = DSN
            .DBUserName = DBUserName
            .DBPassword = DBPassword
            .Site = Site
        End With
        ' Image views are logged only when the ObjectView action has at least one row in the
        ' log-action table. A failed lookup leaves LogViewing False rather than failing the
        ' function.
        UserRights.LogViewing = False
        lStatus = dbLogAction.Retrieve("ObjectView", Columns, Data, iRows)
        If lStatus = 0 And iRows > 0 Then
            '   image views are logged
            UserRights.LogViewing = True
        End If

        '   determine if current user must give a search reason
        UserRights.SearchReason = False
        ' This call reuses and overwrites Columns, Data and iRows from the earlier lookups.
        lStatus = dbLogAction.Retrieve("SearchReason", Columns, Data, iRows)
        If lStatus = 0 And iRows > 0 Then
            '   this action can be defined
            lStatus = db.CheckUserEx(UserName, "SearchReason", D_ID)
            If lStatus = 0 Then
                UserRights.SearchReason = True
            End If
        End If

        ' At least one of ObjectView or WebCapture must remain True. For example, rows ObjectView
        ' and WebCapture clear both, and the call returns 1 even though UserRights has already
        ' been filled in.
        If Not UserRights.ObjectView And Not UserRights.WebCapture Then
            ErrorMsg = "Image display is not allowed. D_ID = " & D_ID & ". UserName = " & UserName & "."
            Return 1
        End If

        Return 0

' Errors from either database object end here with a return value of 1. UserRights may already be
' partly set at that point.
ERROR_HANDLER:
        ErrorMsg = Err.Number & " " & Err.Description
        Exit Function

    End Function


End Module
