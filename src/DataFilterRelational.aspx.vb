' Drives one relational sub-filter step of a database search whose levels are kept in the session
' as a Collection under "DB_Search_Level", with the last item being the current level. On first
' load it sizes an embedded frame, resolves the level named by the D_ID query value, points the
' frame at TabbedForm.aspx for that level and shows the database description. Relational_Click and
' btnFind_Click save the form's XML search values through CreateSearch and SaveSearchValues and
' store the search ID back in Session("SearchID"). Relational_Click then pushes a new level, while
' Close and Find pop the current one and redirect either to this page for the new last level or to
' DataFilter.aspx once only the top level remains.
Imports System.Web.UI.WebControls
Public Class DataFilterRelational
    Inherits clsBasePage

#Region " Page Events "

    '********************************************************************************
    '*  Page_Load
    '*
    '*  Verifies that the session has been started;
    '*  redirects to FacialRecognition.aspx to start a new session if not started
    '*
    '********************************************************************************

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ReturnCode As Integer
        Dim FrameHeight As Integer
        Dim FrameWidth As Integer

        ' Until the handler is switched at DB_Problem, any runtime error jumps to Page_Load_Err,
        ' which shows the message and hides the frame.
        On Error GoTo Page_Load_Err
        'Check to verify session has been started, redirect to FacialRecognition.aspx to start new session
        If (Session("Started") Is Nothing) Then
            ' Passing True ends the response, so nothing below runs for a session without
            ' "Started".
            Response.Redirect("FacialRecognition.aspx", True)
        Else

            'Initialize messages
            lblError.Text = ""
            lblError.Visible = False

            ' Frame sizing and level resolution happen only on the first request; postbacks skip
            ' this block.
            If Not Page.IsPostBack Then
                Dim sScreenHeight As Integer
                Dim sScreenWidth As Integer

                ' The defaults of 768 by 1024 apply when the session holds no reported screen
                ' size.
                If Not Session("ScreenHeight") Is Nothing Then
                    sScreenHeight = CLng(Session("ScreenHeight"))
                Else
                    sScreenHeight = 768
                End If
                If Not Session("ScreenWidth") Is Nothing Then
                    sScreenWidth = CLng(Session("ScreenWidth"))
                Else
                    sScreenWidth = 1024
                End If

                'Don't use screen center, as the tree view will cover the right side entirely
                FrameWidth = CInt(sScreenWidth * 0.53)
                FrameHeight = 560

                ' Example: width 1024 first gives CInt(542.72) = 543; since 543 > 400 and 1024 >
                ' 800 the frame becomes 420 by 560. Width 800 gives 424 but fails the second test,
                ' so it stays 424 by 560.
                If FrameWidth > 400 And sScreenWidth > 800 Then
                    FrameWidth = 420
                    FrameHeight = 560
                End If
                ' Example: 1280 by 1024 reaches this branch and gives CInt(588.8) = 589 wide and
                ' CInt(1003.52) = 1004 high, overriding the 420 by 560 set just above.
                If sScreenWidth > 1100 Then
                    FrameWidth = CInt(sScreenWidth * 0.46)
                    FrameHeight = CInt(sScreenHeight * 0.98)
                End If

                'Set its width and height
                frameForm.Attributes("Width") = FrameWidth
                frameForm.Attributes("Height") = FrameHeight


                Dim oDBLvl As New clsDBLevel
                Dim oDBLvls As New Collection
                Dim D_ID As String
                ' Without the stored level collection no level can be resolved, so the frame is
                ' hidden and setup stops.
                If (Not Session("DB_Search_Level") Is Nothing) Then
                    oDBLvls = CType(Session("DB_Search_Level"), Collection)
                Else
                    SetErrorMessage("Unable to retrieve database information for session.", True)
                    frameForm.Visible = False
                    Exit Sub
                End If
                ' The requested level is looked up by this value as a key of the level collection.
                D_ID = Request.QueryString("D_ID")

                ' A D_ID that is not a key makes Item raise an error, which jumps to DB_Problem
                ' instead of Page_Load_Err.
                On Error GoTo DB_Problem
                oDBLvl = CType(oDBLvls.Item(D_ID), clsDBLevel)
                GoTo DB_Set

DB_Problem:
                ' Using the last item keeps the page on the current level when the query value
                ' does not match.
                oDBLvl = CType(oDBLvls.Item(oDBLvls.Count), clsDBLevel)    'Fall back on the latest Lvl value
                ' Resume clears the error state and continues at DB_Set with the fallback level.
                Resume DB_Set

DB_Set:
                ' Restores the general handler for the remaining setup.
                On Error GoTo Page_Load_Err

                ' The frame, the hidden field and the description below use the level that was
                ' resolved.
                frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" + Server.UrlEncode(oDBLvl.D_ID))
                ' Returning the script function's result lets a false result cancel the postback.
                btnFind.Attributes.Add("onclick", "return RetrieveSearchData();")
                ' The hidden field gives client script the resolved level's D_ID.
                txttempD_ID.Value = oDBLvl.D_ID

                ReturnCode = Retrieve_DBInfo(oDBLvl.D_ID)

                ' A nonzero code means Retrieve_DBInfo has already shown its error message.
                If ReturnCode <> 0 Then
                    Exit Sub
                End If

            End If

        End If
        ' Exits before the label so the normal path never runs the error handler.
        Exit Sub
Page_Load_Err:
        SetErrorMessage(Err.Description, True)
        frameForm.Visible = False
    End Sub

    ''' <summary>
    ''' Loads the database record for D_ID as parallel Tags and Values arrays with a match count,
    ''' requires exactly one match, and shows its Description value. Returns 0 on success or 1 after
    ''' showing a message. Runtime errors are rethrown, and Page_Load's handler catches them.
    ''' </summary>
    Private Function Retrieve_DBInfo(ByVal D_ID As String) As Integer

        Dim oResultDB As PMDatabasesDB.clsPMDatabasesDB
        Dim Tags() As String
        Dim Values() As String
        Dim ReturnCode As Integer
        Dim I As Long
        Dim DescIndex As Long
        Dim cnt As Long
        Const RetrieveDBInfo_Err As Integer = 1


        On Error GoTo RetrieveDBInfo_Err

        oResultDB = New PMDatabasesDB.clsPMDatabasesDB

        With oResultDB
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
        End With

        ReturnCode = oResultDB.Retrieve(D_ID, Tags, Values, cnt)

        If ReturnCode <> 0 Then
            SetErrorMessage(oResultDB.LastError.ToString, True)
            Retrieve_DBInfo = RetrieveDBInfo_Err   'Failure
            Exit Function
        ElseIf cnt < 1 Then
            SetErrorMessage("No database found for D_ID:  " & D_ID & ".", True)
            Retrieve_DBInfo = RetrieveDBInfo_Err  'Failure
            Exit Function
        ElseIf cnt > 1 Then
            SetErrorMessage("More than one database found for D_ID:  " & D_ID & ".", True)
            Retrieve_DBInfo = RetrieveDBInfo_Err  'Failure
            Exit Function
        Else
            ' If no tag is "Description", DescIndex stays 0 and the first value is displayed.
            For I = 0 To UBound(Tags)
                If Tags(I) = "Description" Then
                    DescIndex = I
                    Exit For
                End If
            Next
            ' An empty description hides the label rather than showing a blank line.
            If Values(DescIndex) = "" Then
                lblDBDesc.Visible = False
            Else
                lblDBDesc.Text = Values(DescIndex)
            End If
            Retrieve_DBInfo = 0 'Success
        End If
        Exit Function

RetrieveDBInfo_Err:
        ' The rethrown exception carries the VB error number and text to the caller.
        Throw New System.Exception("Error retrieving database information:  " & CStr(Err.Number) & " " & Err.Description)
    End Function

    ''' <summary>
    ''' Takes the template's "D_ID;second" pair from a hidden field, saves the current level's
    ''' search values, and pushes the chosen database as a new level before reloading this page for
    ''' it. No Handles clause is present, so the markup must wire this handler.
    ''' </summary>
    Public Sub Relational_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim iReturnCode As Integer
        Dim oCurLvl As clsDBLevel
        Dim oDBLvls As Collection
        Dim R_ID As Integer
        Dim D_ID As String
        Dim Parent_D_ID As String
        Dim Top_D_ID As String
        Dim ErrMsg As String
        Dim xmlInput As String
        Dim newDBLvl As clsDBLevel
        Dim oSearch As PMSearchDB.clsPMSearchDB
        Dim oRecordDB As PMRecordDB.clsPMRecordDB
        Dim oRecord As PMRecord.clsPMRecord
        Dim localnewDBLvl As clsDBLevel
        Dim secondnewD_ID As String


        secondnewD_ID = ""
        D_ID = ""
        On Error GoTo Relational_Click_Err
        'Create a new search
        xmlInput = txttempRelational.Value
        ' Example: "12;34" gives pos 2, D_ID "12" and secondnewD_ID "34". Without a semicolon both
        ' stay empty and the check below stops the method.
        Dim pos As Long = xmlInput.IndexOf(";")
        If pos > -1 Then
            D_ID = xmlInput.Substring(0, pos)
            secondnewD_ID = xmlInput.Substring(pos + 1)
        End If

        If D_ID = "" Or secondnewD_ID = "" Then
            SetErrorMessage("Unable to retrieve relational information from template.", True)
            Exit Sub
        End If

        oDBLvls = CType(Session("DB_Search_Level"), Collection)

        ' Item 1 is the top-level search, so at least two levels must exist for a relational level
        ' to be current.
        If oDBLvls.Count > 1 Then
            oCurLvl = CType(oDBLvls.Item(oDBLvls.Count), clsDBLevel)
            Top_D_ID = oCurLvl.Top_D_ID
            Parent_D_ID = oCurLvl.D_ID
        Else
            SetErrorMessage("Unable to retrieve current relational database information.", True)
            Exit Sub
        End If

        '  R_ID = 0    indicates a new record should be created

        R_ID = CInt(Session("SearchID"))
        ' R_ID is taken from Session("SearchID"), so an unset search gives CInt(Nothing) = 0,
        ' which requests a new record. The possibly new ID is written back to the session right
        ' after. The current level's own IDs are passed, not those of the level being added.
        iReturnCode = CreateSearch(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), oSearch, oRecordDB, oRecord, R_ID, oCurLvl.D_ID, oCurLvl.Top_D_ID, oCurLvl.Parent_D_ID, ErrMsg)

        If iReturnCode <> 0 Then
            SetErrorMessage(ErrMsg, True)
            Exit Sub
        End If

        Session("SearchID") = R_ID

        ' Saves the XML values held in txttempXMLData under search R_ID, with the language fixed
        ' to "English".
        iReturnCode = SaveSearchValues(CStr(Session("DSN")), _
                            CStr(Session("DBUserName")), _
                            CStr(Session("DBPassword")), _
                            CStr(Session("Site")), _
                            CStr(Session("UserName")), _
                            CStr(Session("Password")), _
                            "English", _
                            oRecordDB, _
                            oRecord, _
                            oSearch, _
                            txttempXMLData.Value.ToString(), _
                            R_ID, _
                            ErrMsg)

        If iReturnCode <> 0 Then
            SetErrorMessage(ErrMsg, True)
            Exit Sub
        End If
        'Create New Session Object with D_ID and push onto stack 
        newDBLvl = New clsDBLevel
        newDBLvl.D_ID = D_ID
        newDBLvl.Parent_D_ID = Parent_D_ID
        newDBLvl.Top_D_ID = Top_D_ID
        newDBLvl.R_ID = ""
        newDBLvl.Parent_R_ID = ""
        newDBLvl.Top_R_ID = ""
        If oDBLvls Is Nothing Then
            SetErrorMessage("Unable to retrieve top level database information.", True)
            Exit Sub
        End If
        ' Resume Next makes a missing key leave localnewDBLvl as Nothing instead of raising an
        ' error.
        On Error Resume Next
        localnewDBLvl = CType(oDBLvls.Item(D_ID), clsDBLevel)
        On Error GoTo Relational_Click_Err
        ' Adding only when absent avoids a duplicate-key error from Collection.Add when the same
        ' database is chosen again.
        If localnewDBLvl Is Nothing Then

            ' Keyed by D_ID so Page_Load can find it from the query string; appended last, so it
            ' becomes the current level.
            oDBLvls.Add(newDBLvl, (D_ID))
        End If

        Response.Redirect("DataFilterRelational.aspx?D_ID=" & Server.UrlEncode(D_ID), True)
        Return
Relational_Click_Err:
        ' Wraps any runtime error with the method name and VB error number.
        Throw New System.Exception("Error in Relational_Click:  " & CStr(Err.Number) & " " & Err.Description)
    End Sub

    'This function will bring up the top level database filter list
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim oDBLvl As New clsDBLevel
        Dim oDBLvls As New Collection
        If (Not Session("DB_Search_Level") Is Nothing) Then
            oDBLvls = CType(Session("DB_Search_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information for session.", True)
            frameForm.Visible = False
            Exit Sub
        End If
        ' Example: with levels [top, A, B], B is removed and the page reloads for A. With [top,
        ' A], A is removed and the user returns to DataFilter.aspx.
        If oDBLvls.Count > 1 Then
            'Throw away last level of filter, and go back up to the next highest level
            oDBLvls.Remove(oDBLvls.Count)
            If oDBLvls.Count > 1 Then
                oDBLvl = CType(oDBLvls.Item(oDBLvls.Count), clsDBLevel)

                'We are going up to an additional relational DB filter
                Response.Redirect("DataFilterRelational.aspx?D_ID=" + Server.UrlEncode(oDBLvl.D_ID), True)
            Else
                'We are going back to the top level database search
                Response.Redirect("DataFilter.aspx", True)
            End If
        Else
            ' One level or fewer means this page should not be open, so only a message is shown.
            SetErrorMessage("Database Search Level status incorrect.", True)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Saves the current level's search values, then pops that level exactly as Close does, so
    ''' results are collected from the parent page.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim ReturnCode As Integer
        Dim oDBLvl As New clsDBLevel
        Dim oDBLvls As New Collection
        If (Not Session("DB_Search_Level") Is Nothing) Then
            oDBLvls = CType(Session("DB_Search_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information for session.", True)
            frameForm.Visible = False
            Exit Sub
        End If

        ' The current relational level supplies the IDs for the save below.
        If oDBLvls.Count > 1 Then
            oDBLvl = CType(oDBLvls.Item(oDBLvls.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve relational database information.", True)
            Exit Sub
        End If

        ReturnCode = Search_DB(oDBLvl.D_ID, oDBLvl.Parent_D_ID, oDBLvl.Top_D_ID)

        'Code below is same as Back button: just redirect to previous page, no need to search from DataFilter page
        If ReturnCode <> 0 Then
            Exit Sub
        Else
            If oDBLvls.Count > 1 Then
                'Throw away last level of filter, and go back up to the next highest level
                oDBLvls.Remove(oDBLvls.Count)
                If oDBLvls.Count > 1 Then
                    oDBLvl = CType(oDBLvls.Item(oDBLvls.Count), clsDBLevel)
                    Response.Redirect("DataFilterRelational.aspx?D_ID=" + Server.UrlEncode(oDBLvl.D_ID), True)
                Else
                    Response.Redirect("DataFilter.aspx", True)
                End If
            Else
                SetErrorMessage("Unable to retrieve relational database information.", True)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates or reuses the search record from Session("SearchID") for the given level and saves
    ''' the XML field values into it. Returns 0 on success or 1 after showing a message. Runtime
    ''' errors are rethrown as an Exception.
    ''' </summary>
    Private Function Search_DB(ByVal D_ID As String, ByVal Parent_D_ID As String, ByVal Top_D_ID As String) As Integer

        '  R_ID = 0    indicates a new record should be created
        Dim profileSearchId As Integer
        Dim iReturnCode As Integer
        Dim oSearch As PMSearchDB.clsPMSearchDB
        Dim oRecordDB As PMRecordDB.clsPMRecordDB
        Dim oRecord As PMRecord.clsPMRecord
        Dim ErrMsg As String


        Const SearchDB_Err As Integer = 1
        On Error GoTo SearchDB_Err
        ' An unset session value converts to 0, which requests a new search record.
        profileSearchId = CInt(Session("SearchID"))
        iReturnCode = CreateSearch(CStr(Session("DSN")), CStr(Session("DBUserName")), CStr(Session("DBPassword")), CStr(Session("Site")), CStr(Session("SI_ID")), CStr(Session("UserName")), CStr(Session("Password")), oSearch, oRecordDB, oRecord, profileSearchId, D_ID, Top_D_ID, Parent_D_ID, ErrMsg)


        If iReturnCode <> 0 Then
            SetErrorMessage(ErrMsg, True)
            Search_DB = SearchDB_Err
            Exit Function
        Else
            'Return from CreateSearch with a profilerecordId
            Session("SearchID") = profileSearchId
        End If


        ' Uses the same hidden XML field as Relational_Click, with the language fixed to
        ' "English".
        iReturnCode = SaveSearchValues(CStr(Session("DSN")), _
                            CStr(Session("DBUserName")), _
                            CStr(Session("DBPassword")), _
                            CStr(Session("Site")), _
                            CStr(Session("UserName")), _
                            CStr(Session("Password")), _
                            "English", _
                            oRecordDB, _
                            oRecord, _
                            oSearch, _
                            txttempXMLData.Value.ToString(), _
                            profileSearchId, _
                            ErrMsg)
        If iReturnCode <> 0 Then
            SetErrorMessage(ErrMsg, True)
            Search_DB = SearchDB_Err
            Exit Function
        End If

        Search_DB = 0
        Exit Function

SearchDB_Err:
        Throw New System.Exception("Error creating search:  " & CStr(Err.Number) & " " & Err.Description)
    End Function

    ''' <summary>
    ''' Builds a new record and record database object for the given level from session settings and
    ''' calls Init. It then prepares each field of the record according to the field's type code.
    ''' Both objects are returned ByRef. The result is 0 on success, or 1 after showing Init's
    ''' error.
    ''' </summary>
    Private Function RefreshDataTypes(ByVal D_ID As String, ByVal Parent_D_ID As String, ByVal Top_D_ID As String, ByRef oRecord As PMRecord.clsPMRecord, ByRef oRecordDB As PMRecordDB.clsPMRecordDB) As Integer

        Dim ReturnCode As Integer
        Dim FieldLoop As Long
        Dim FieldTag As String
        Dim FieldType As String
        Dim cntField As Long
        Dim FieldDatabase As String


        Const DataTypes_Err As Integer = 1

        oRecord = New PMRecord.clsPMRecord()

        oRecord.Site = CStr(Session("Site"))
        oRecord.D_ID = D_ID
        oRecord.Top_D_ID = Top_D_ID

        oRecordDB = New PMRecordDB.clsPMRecordDB

        oRecordDB.DSN = CStr(Session("DSN"))
        oRecordDB.DBUserName = CStr(Session("DBUserName"))
        oRecordDB.DBPassword = CStr(Session("DBPassword"))
        oRecordDB.Site = CStr(Session("Site"))
        oRecordDB.SI_ID = CStr(Session("SI_ID"))
        oRecordDB.UserName = CStr(Session("UserName"))
        oRecordDB.Password = CStr(Session("Password"))
        oRecordDB.D_ID = D_ID
        oRecordDB.Parent_D_ID = Parent_D_ID
        oRecordDB.Top_D_ID = Top_D_ID

        ReturnCode = oRecordDB.Init
        If ReturnCode <> 0 Then
            SetErrorMessage(oRecordDB.LastError.ToString, True)
            RefreshDataTypes = DataTypes_Err   'Failure
            Exit Function
        End If

        cntField = oRecordDB.GetNumFields
        ' Field positions start at 1 and run up to GetNumFields inclusive.
        For FieldLoop = 1 To cntField

            FieldTag = oRecordDB.GetFieldTag(CInt(FieldLoop))
            oRecordDB.GetFieldTypeCode(FieldTag, FieldType)

            ' List fields are marked coded; dates and numbers get an empty range; text and yes/no
            ' fields get an empty value. Yes/no fields also get their type code copied onto the
            ' record.
            If FieldType = "SingleSelectList" Or FieldType = "MultiSelectList" Then
                oRecord.SetFieldCoded(FieldTag)
            ElseIf FieldType = "Date" Or FieldType = "DateTime" Or FieldType = "Numeric" Then
                oRecord.SetFieldRange(FieldTag, "", "")
            ElseIf FieldType = "Alphanumeric" Then
                oRecord.SetFieldVal(FieldTag, "")
            ElseIf FieldType = "YesNo" Then
                oRecord.SetFieldTypeCode(FieldTag, FieldType)
                oRecord.SetFieldVal(FieldTag, "")
            ElseIf FieldType = "RelationalList" Then
                'Get Database to filter on
                oRecordDB.GetFieldDatabase(FieldTag, FieldDatabase)
                ' A relational field is linked only when a database is configured for it; other
                ' type codes are left untouched.
                If FieldDatabase <> "" Then
                    oRecord.SetFieldDatabase(FieldTag, FieldDatabase)
                End If
            End If

        Next

        RefreshDataTypes = 0
    End Function

    ''' <summary>
    ''' Deletes the saved search values for the current level from search R_ID, then reloads this
    ''' page for that level so the form starts empty.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Dim ReturnCode As Integer
        Dim oDBLvl As New clsDBLevel
        Dim oDBLvls As New Collection
        Dim R_ID As Integer
        If (Not Session("DB_Search_Level") Is Nothing) Then
            oDBLvls = CType(Session("DB_Search_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information for session.", True)
            frameForm.Visible = False
            Exit Sub
        End If

        R_ID = CInt(Session("SearchID"))
        ' A search ID of 0 or less means nothing has been saved yet, so there is nothing to
        ' delete.
        If R_ID > 0 Then


            ' With only the top level present, oDBLvl stays the newly created clsDBLevel.
            If oDBLvls.Count > 1 Then
                oDBLvl = CType(oDBLvls.Item(oDBLvls.Count), clsDBLevel)
            End If
            Dim oSearchDB As PMSearchDB.clsPMSearchDB
            oSearchDB = New PMSearchDB.clsPMSearchDB
            oSearchDB.DSN = CStr(Session("DSN"))
            oSearchDB.DBUserName = CStr(Session("DBUserName"))
            oSearchDB.DBPassword = CStr(Session("DBPassword"))
            oSearchDB.Site = CStr(Session("Site"))
            oSearchDB.UserName = CStr(Session("UserName"))
            ReturnCode = oSearchDB.DeleteByD_ID(R_ID, oDBLvl.D_ID)

            ' On a delete failure the error is shown and the page is not reloaded.
            If ReturnCode <> 0 Then
                SetErrorMessage(oSearchDB.LastError.ToString, True)
                Exit Sub
            End If

        End If

        ' Reloads the same level and ends the response.
        Response.Redirect("DataFilterRelational.aspx?D_ID=" + Server.UrlEncode(oDBLvl.D_ID), True)

    End Sub

#End Region


End Class
