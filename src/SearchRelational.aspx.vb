' Runs one level of a nested relational search. It shows an iframe with a search form for a
' related database. It keeps a per-session Collection of clsDBLevel entries under
' "DB_Search_Level" as a stack, and the last entry is the level being edited. Page_Load picks the
' level named by the D_ID query value, sizes the iframe and shows the database description.
' Relational_Click saves the current criteria and pushes a deeper level; Find saves and pops,
' Close pops without saving, and Reset deletes the saved criteria for the current level, each then
' redirecting to this page or to Search.aspx. Saving goes through modSearch with the search id
' held in a clsSearchSession, which GetSearchSessionState must load before m_Session is used.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Imports PMSearchDB.clsPMSearchDB
Imports PMRecordDB.clsPMRecordDB
Imports PMRecord.clsPMRecord

Partial Class SearchRelational
    Inherits clsBasePage

    ''' <summary>
    ''' Holds the session's search state; it is Nothing until GetSearchSessionState runs, so each
    ''' handler that reads SearchId calls that method first.
    ''' </summary>
    Private m_Session As clsSearchSession

#Region "Session State"
    ''' <summary>
    ''' Creates the clsSearchSession on the first call in a session and stores it, then reads it
    ''' back from Session, so all requests share one object and changes to SearchId persist without
    ''' being stored again.
    ''' </summary>
    Private Sub GetSearchSessionState()
        If (Session("SearchSessionState") Is Nothing) Then
            m_Session = New clsSearchSession
            Session("SearchSessionState") = m_Session
        End If
        m_Session = CType(Session("SearchSessionState"), clsSearchSession)
    End Sub
#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' On first load only, sizes the iframe, resolves the current search level and fills the
    ''' description label; on postbacks it just clears the error label. Any unhandled error jumps to
    ''' PageLoadError, which shows the message and hides the frame.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim dblFrameHeight As Integer
        Dim intFrameWidth As Integer

        On Error GoTo PageLoadError

        'If we havent started yet, go back to starting page
        If (Session("Started") Is Nothing) Then
            ' Without the Started flag the session was never set up, so the user is sent to the
            ' start page and the response ends.
            Response.Redirect("FacialRecognition.aspx", True)
        Else
            Me.lblError.Text = ""
            Me.lblError.Visible = False
            If (Not Page.IsPostBack) Then
                'Use session variables to determine the screen height so we can shink window to fit
                Dim HSession As Integer
                Dim WSession As Integer
                Dim query As String
                Dim i As Integer

                ' Falls back to 1024 by 768 when the client screen size was never recorded in the
                ' session.
                If (Not (Me.Session("ScreenHeight") Is Nothing)) Then
                    HSession = CType(Me.Session("ScreenHeight"), Long)
                Else
                    HSession = 768
                End If

                If (Not (Me.Session("ScreenWidth") Is Nothing)) Then
                    WSession = CType(Me.Session("ScreenWidth"), Long)
                Else
                    WSession = 1024
                End If

                'Monitor size >= 13"
                intFrameWidth = CType(WSession * 0.53, Integer)
                dblFrameHeight = CType(HSession * 0.98, Integer)
                ' For 1024 by 768 the first pass gives 543 by 753 (0.53 and 0.98, rounded to
                ' Integer); since 543 exceeds 400 and 1024 exceeds 800, the frame is fixed at 420
                ' by 560. At exactly 800 wide the width is 424 and the height stays 98 percent of
                ' the screen.
                If intFrameWidth > 400 And WSession > 800 Then
                    intFrameWidth = 420
                    dblFrameHeight = 560
                End If

                'Monitor size >= 17"
                If WSession > 1100 Then
                    ' Wider screens override the fixed size: 1280 by 1024 gives 589 by 1004.
                    intFrameWidth = CType(WSession * 0.46, Integer)
                    dblFrameHeight = CType(HSession * 0.98, Integer)
                End If

                ' Sizes go out as HTML attributes on the server-side iframe.
                Me.frameForm.Attributes("Width") = CType(intFrameWidth, String)

                Me.frameForm.Attributes("Height") = CType(dblFrameHeight, String)

                Dim oDBLevel As New clsDBLevel
                Dim oDBLevels As New Collection

                'Set query string for iframe
                If Not Me.Session("DB_Search_Level") Is Nothing Then
                    ' The level stack is required; without it the page cannot tell which database
                    ' to show, so it reports an error and hides the frame.
                    oDBLevels = CType(Me.Session("DB_Search_Level"), Collection)
                Else
                    SetErrorMessage("Unable to retrieve database information for session.", True)
                    Me.frameForm.Visible = False
                    Exit Sub
                End If

                query = Request.QueryString("D_ID")
                On Error GoTo NoItem
                ' Looks the level up by its D_ID key; a missing or unknown key raises an error,
                ' which NoItem handles by using the last, most recent level instead.
                oDBLevel = CType(oDBLevels(query), clsDBLevel)
                GoTo ParseLevel
NoItem:
                oDBLevel = CType(oDBLevels(oDBLevels.Count), clsDBLevel)
                ' Resume rather than GoTo leaves error-handling mode, so later errors can be
                ' trapped again.
                Resume ParseLevel
ParseLevel:
                ' Restores the page-wide handler so later failures no longer fall into the NoItem
                ' fallback.
                On Error GoTo PageLoadError
                'Set attrib to pass to htmlgenericcontrol runat=server
                Me.frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=" & "UniversalRetrieve" & "&D_ID=" & HttpUtility.UrlEncode(CType(oDBLevel.D_ID, String)))

                'Attach javascript function here to make sure all required fields are filled in correctly
                Me.btnFind.Attributes.Add("onclick", "return RetrieveSearchData();")

                'Tag this with current database value so we can verify data goes with proper D_ID on postback
                Me.txttempD_ID.Value = oDBLevel.D_ID

                'Retrieve current database information
                i = Retrieve_DBInfo(oDBLevel.D_ID)
                ' Retrieve_DBInfo returns 1 after showing its own message, so a nonzero result
                ' just stops here; exceptions it throws are caught by PageLoadError.
                If i Then
                    'Problem retrieving database information
                    Exit Sub
                End If
            End If
        End If
        Exit Sub
PageLoadError:
        SetErrorMessage(Err.Description, True)
        Me.frameForm.Visible = False
    End Sub

#End Region

#Region "Page Control Methods"
    ''' <summary>
    ''' Loads the database record for D_ID and shows its Description value in lblDBDesc, hiding the
    ''' label when that value is empty. Returns 0 on success, and 1 after showing a message when the
    ''' lookup fails or finds zero or several records; runtime errors are rethrown as an Exception
    ''' carrying the error number and text.
    ''' </summary>
    Private Function Retrieve_DBInfo(ByVal D_ID As String) As Integer
        Dim fields() As String
        Dim vals() As String
        Dim descfield As Long

        Dim retval As Integer
        Dim numrecs As Long
        Dim index As Long
        Dim fld As String
        Const fail As Integer = 1

        On Error GoTo ErrorHandler

        'Get description field
        Dim oDB As New PMDatabasesDB.clsPMDatabasesDB
        With oDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        ' Fills the parallel fields and vals arrays and the record count; a nonzero result means
        ' the call failed.
        retval = oDB.Retrieve(D_ID, fields, vals, numrecs)

        If retval Then
            SetErrorMessage(oDB.LastError.ToString, True)
            'Problem retrieving database information
            Return fail
        End If

        ' Exactly one matching database is accepted.
        If numrecs < 1 Then
            SetErrorMessage("No database found for D_ID:  " & D_ID & ".", True)
            Return fail
        ElseIf numrecs > 1 Then
            SetErrorMessage("More than one database found for D_ID:  " & D_ID & ".", True)
            Return fail
        End If

        ' Finds the position of the Description column; if no field has that name, descfield keeps
        ' its default of 0 and the first value is shown.
        For index = 0 To UBound(fields)
            fld = fields(index)
            If fld = "Description" Then
                descfield = index
                Exit For
            End If
        Next index

        If vals(descfield) = "" Then
            Me.lblDBDesc.Visible = False
        Else
            Me.lblDBDesc.Text = vals(descfield)
        End If

        Return 0

ErrorHandler:
        Dim ex As New System.Exception("Error retrieving database information:  " & Err.Number & " " & Err.Description)
        Throw ex
    End Function

    ''' <summary>
    ''' Descends into a related database. It splits the template's relation value, saves the current
    ''' level's criteria as a search, pushes a level for the related database and reloads this page
    ''' for it.
    ''' </summary>
    Public Sub Relational_Click(ByVal sender As Object, ByVal e As EventArgs)
        On Error GoTo ErrorHandler

        GetSearchSessionState()
        Dim currSearchID As Integer
        Dim retval As Integer
        Dim CurrDB As clsDBLevel
        Dim DB_Search_Levels As Collection
        Dim CurrD_ID As String
        Dim ErrMsg As String
        Dim tpD_ID As String = ""
        Dim tpRelationship As String
        Dim tpRelation As String = ""
        Dim semicol As Long = 0
        Dim objRecord As PMRecord.clsPMRecord
        Dim objRecordDB As PMRecordDB.clsPMRecordDB
        Dim objSearchDB As PMSearchDB.clsPMSearchDB
        ' For example, "12;Owner" gives tpD_ID "12" and tpRelation "Owner"; only the first
        ' semicolon splits, and a value without one leaves both empty, so the handler stops with
        ' an error.
        tpRelationship = Me.txttempRelational.Value()  'These two psuedo values are delimited by a semi-colon
        semicol = tpRelationship.IndexOf(";")
        If semicol > -1 Then
            tpD_ID = tpRelationship.Substring(0, semicol)
            tpRelation = tpRelationship.Substring(semicol + 1)
        End If
        If tpD_ID = "" Or tpRelation = "" Then
            SetErrorMessage("Unable to retrieve relational information from template.", True)
            Exit Sub
        End If

        DB_Search_Levels = CType(Me.Session("DB_Search_Level"), Collection)
        Dim top_D_ID As String
        ' Only a stack deeper than one entry has a current relational level; the last entry is the
        ' one being edited.
        If DB_Search_Levels.Count > 1 Then
            CurrDB = CType(DB_Search_Levels(DB_Search_Levels.Count), clsDBLevel)
            top_D_ID = CurrDB.Top_D_ID
            CurrD_ID = CurrDB.D_ID
        Else
            SetErrorMessage("Unable to retrieve current relational database information.", True)
            Exit Sub
        End If

        'Create a search record
        currSearchID = m_Session.SearchId

        ' CreateSearch receives the current search id and the three D_IDs of the current level;
        ' currSearchID is then written back to the session, so later saves use the value as it
        ' stands after the call.
        retval = modSearch.CreateSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("SI_ID"), _
                                    Session("UserName"), Session("Password"), _
                                    objSearchDB, objRecordDB, objRecord, currSearchID, CurrDB.D_ID, _
                                    CurrDB.Top_D_ID, CurrDB.Parent_D_ID, ErrMsg)
        If retval Then
            SetErrorMessage(ErrMsg, True)
            Exit Sub
        End If

        ' Stored before saving, so the search id survives even if the save below fails.
        m_Session.SearchId = currSearchID

        'Save the XML buffer into the DB
        retval = modSearch.SaveSearchValues(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Password"), Session("Language"), _
                                            objRecordDB, objRecord, objSearchDB, txttempXMLData.Value.ToString, currSearchID, ErrMsg)

        ' SaveSearchValues stores the XML form data posted in txttempXMLData under the current
        ' search id; on failure ErrMsg is shown and the level stack is left unchanged.
        If retval Then
            SetErrorMessage(ErrMsg, True)
            Exit Sub
        End If

        ' The new level takes the current D_ID as its parent and keeps the same top D_ID; its
        ' record ids start empty.
        CurrDB = New clsDBLevel
        CurrDB.D_ID = tpD_ID
        CurrDB.Parent_D_ID = CurrD_ID
        CurrDB.Top_D_ID = top_D_ID
        CurrDB.R_ID = ""
        CurrDB.Parent_R_ID = ""
        CurrDB.Top_R_ID = ""

        If DB_Search_Levels Is Nothing Then
            SetErrorMessage("Unable to retrieve top level database information.", True)
            Exit Sub
        Else
            Dim test As clsDBLevel
            ' Indexing a Collection by a missing key raises an error; Resume Next leaves test as
            ' Nothing instead. An existing level for tpD_ID is therefore reused rather than added
            ' again, which would fail because Collection keys must be unique.
            On Error Resume Next
            test = DB_Search_Levels(tpD_ID)
            On Error GoTo ErrorHandler
            If test Is Nothing Then
                DB_Search_Levels.Add(CurrDB, tpD_ID, Nothing, Nothing)
            End If
        End If

        ' Redirect with True ends the response, so the new level is loaded by Page_Load with its
        ' D_ID.
        Response.Redirect("SearchRelational.aspx?D_ID=" & HttpUtility.UrlEncode(tpD_ID), True)
        Exit Sub

ErrorHandler:
        Dim ex As New System.Exception("Error in Relational_Click:  " & Err.Number & " " & Err.Description)
        Throw ex
    End Sub

    ''' <summary>
    ''' Abandons the current level without saving. It pops the last entry, then shows the new last
    ''' level, or Search.aspx when only the first entry remains. A stack with one entry has nothing
    ''' to close, so the handler only reports an error.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click

        'Get rid of the search level that we bailed out on
        'and head back to the last one
        Dim CurrDB As New clsDBLevel
        Dim DB_Search_Levels As New Collection

        If Not Me.Session("DB_Search_Level") Is Nothing Then
            DB_Search_Levels = CType(Me.Session("DB_Search_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information for session.", True)
            Me.frameForm.Visible = False
            Exit Sub
        End If

        'Remove last database information and redirect to now last db
        If DB_Search_Levels.Count > 1 Then
            ' With 3 entries this leaves 2 and reopens level 2; with 2 it leaves 1 and returns to
            ' Search.aspx.
            DB_Search_Levels.Remove(DB_Search_Levels.Count)
            If DB_Search_Levels.Count > 1 Then
                CurrDB = CType(DB_Search_Levels(DB_Search_Levels.Count), clsDBLevel)
                Response.Redirect("SearchRelational.aspx?D_ID=" & HttpUtility.UrlEncode(CurrDB.D_ID), True)
            Else
                Response.Redirect("Search.aspx", True)
            End If
        Else
            SetErrorMessage("Database Search Level status incorrect.", True)
        End If
    End Sub

    ''' <summary>
    ''' Saves the current level's criteria, then pops that level the same way Close does, returning
    ''' the user to the parent level or to Search.aspx.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFind.Click

        Dim i As Integer
        Dim CurrDB As New clsDBLevel
        Dim DB_Search_Levels As New Collection

        'Set defined fields as search criterea
        GetSearchSessionState()

        If Not (Session("DB_Search_Level") Is Nothing) Then
            DB_Search_Levels = CType(Session("DB_Search_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information for session.", True)
            Me.frameForm.Visible = False
            Exit Sub
        End If

        If DB_Search_Levels.Count > 1 Then
            CurrDB = CType(DB_Search_Levels(DB_Search_Levels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve relational database information.", True)
            Exit Sub
        End If

        ' Search_DB shows its own message on failure; the level is then kept, so the user can
        ' correct the form and retry.
        i = Search_DB(CurrDB.D_ID, CurrDB.Parent_D_ID, CurrDB.Top_D_ID)

        If i Then
            Exit Sub
        End If

        If DB_Search_Levels.Count > 1 Then
            DB_Search_Levels.Remove(DB_Search_Levels.Count)
            If DB_Search_Levels.Count > 1 Then
                CurrDB = CType(DB_Search_Levels(DB_Search_Levels.Count), clsDBLevel)
                Response.Redirect("SearchRelational.aspx?D_ID=" & HttpUtility.UrlEncode(CurrDB.D_ID), True)
            Else
                Response.Redirect("Search.aspx", True)
            End If
        Else
            SetErrorMessage("Unable to retrieve relational database information.", True)
        End If

    End Sub

    ''' <summary>
    ''' Creates the search record for this level through modSearch and saves the posted XML criteria
    ''' into it, relying on the caller having loaded m_Session. Returns 0 on success and 1 after
    ''' showing a message, and rethrows runtime errors as an Exception.
    ''' </summary>
    Private Function Search_DB(ByVal D_ID As String, ByVal Parent_D_ID As String, ByVal Top_D_ID As String) As Integer
        Dim objRecord As PMRecord.clsPMRecord
        Dim objRecordDB As PMRecordDB.clsPMRecordDB
        Dim objSearchDB As PMSearchDB.clsPMSearchDB
        Dim retval As Integer
        Dim ErrMsg As String
        Dim currSearchID As Integer
        Const fail As Integer = 1

        On Error GoTo ErrorHandler

        'Create a search record
        currSearchID = m_Session.SearchId

        retval = modSearch.CreateSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("SI_ID"), _
                                        Session("UserName"), Session("Password"), _
                                        objSearchDB, objRecordDB, objRecord, currSearchID, D_ID, _
                                        Top_D_ID, Parent_D_ID, ErrMsg)
        If retval Then
            SetErrorMessage(ErrMsg, True)
            Return fail
        End If

        ' Kept in session state, so later levels and Reset work with the same id.
        m_Session.SearchId = currSearchID

        'Save the XML buffer into the DB
        retval = modSearch.SaveSearchValues(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("UserName"), Session("Password"), Session("Language"), _
                                            objRecordDB, objRecord, objSearchDB, txttempXMLData.Value.ToString, currSearchID, ErrMsg)

        If retval Then
            SetErrorMessage(ErrMsg, True)
            Return fail
        End If
        Return 0

ErrorHandler:
        Dim ex As New System.Exception("Error creating search:  " & CType(Err.Number, String) & " " & Err.Description)
        Throw ex
    End Function

    ''' <summary>
    ''' Builds a new record and an initialised record database object for the given level and
    ''' returns both through the ByRef parameters. Each field is prepared by its type code: select
    ''' lists are marked coded, Date, DateTime and Numeric get empty ranges, Alphanumeric and YesNo
    ''' get empty values, and RelationalList fields get their target database when one is defined.
    ''' Other types are left as they are.
    ''' </summary>
    Private Function RefreshDataTypes(ByVal D_ID As String, ByVal Parent_D_ID As String, ByVal Top_D_ID As String, ByRef oRecord As PMRecord.clsPMRecord, ByRef oRecordDB As PMRecordDB.clsPMRecordDB) As Integer
        Dim retval As Integer
        Dim numfields As Long
        Dim index As Long
        Dim fieldtag As String
        Dim fieldtypecode As String
        Dim strdatabase As String
        Const fail As Integer = 1
        Const success As Integer = 0

        ' Defaults to failure, so the early exit after a failed Init returns 1.
        RefreshDataTypes = fail

        oRecord = New PMRecord.clsPMRecord

        oRecord.Site = Session("Site")
        oRecord.D_ID = D_ID
        oRecord.Top_D_ID = Top_D_ID

        'Get a DB object
        oRecordDB = New PMRecordDB.clsPMRecordDB

        With oRecordDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .SI_ID = Session("SI_ID")
            .UserName = Session("UserName")
            .Password = Session("Password")
            .D_ID = D_ID
            .Parent_D_ID = Parent_D_ID
            .Top_D_ID = Top_D_ID
        End With

        retval = oRecordDB.Init()
        If retval Then
            SetErrorMessage(oRecordDB.LastError.ToString, True)
            Exit Function
        End If

        numfields = oRecordDB.GetNumFields
        ' Field positions run from 1 up to the count reported by GetNumFields.
        For index = 1 To numfields
            fieldtag = oRecordDB.GetFieldTag(index)
            'Get the field's Type
            oRecordDB.GetFieldTypeCode(fieldtag, fieldtypecode)
            If fieldtypecode = "SingleSelectList" Or _
                fieldtypecode = "MultiSelectList" Then

                'Coded Field
                oRecord.SetFieldCoded(fieldtag)

            ElseIf fieldtypecode = "Date" Or _
                        fieldtypecode = "DateTime" Or _
                        fieldtypecode = "Numeric" Then

                'Range Field
                oRecord.SetFieldRange(fieldtag, "", "")

            ElseIf fieldtypecode = "Alphanumeric" Then

                'Combo field
                oRecord.SetFieldVal(fieldtag, "")

            ElseIf fieldtypecode = "YesNo" Then

                ' YesNo fields also carry their type code on the record, unlike the other types.
                oRecord.SetFieldTypeCode(fieldtag, fieldtypecode)
                oRecord.SetFieldVal(fieldtag, "")

            ElseIf fieldtypecode = "RelationalList" Then

                'Set Database
                oRecordDB.GetFieldDatabase(fieldtag, strdatabase)
                If strdatabase <> "" Then
                    oRecord.SetFieldDatabase(fieldtag, strdatabase)
                End If
            End If
        Next index

        RefreshDataTypes = success

    End Function

    ''' <summary>
    ''' Clears the saved criteria. When a search id exists, it deletes the search data for the
    ''' current level's D_ID, then reloads this page for that level so the form starts fresh.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        Dim retval As Integer
        Dim CurrDB As New clsDBLevel()
        Dim DB_Search_Levels As New Collection
        Dim currSearchID As Integer
        Dim searchdb As PMSearchDB.clsPMSearchDB

        GetSearchSessionState()

        If Not Me.Session("DB_Search_Level") Is Nothing Then
            DB_Search_Levels = CType(Me.Session("DB_Search_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information for session.", True)
            Me.frameForm.Visible = False
            Exit Sub
        End If

        currSearchID = m_Session.SearchId

        'Delete the record for the current search ID
        If currSearchID > 0 Then
            ' Only a stack deeper than one entry has a relational level; otherwise CurrDB stays
            ' the new, empty level built above.
            If DB_Search_Levels.Count > 1 Then
                CurrDB = CType(DB_Search_Levels(DB_Search_Levels.Count), clsDBLevel)
            End If
            searchdb = New PMSearchDB.clsPMSearchDB()
            searchdb.DSN = Session("DSN")
            searchdb.DBUserName = Session("DBUserName")
            searchdb.DBPassword = Session("DBPassword")
            searchdb.Site = Session("Site")
            searchdb.UserName = Session("UserName")

            ' Deletion is scoped by both the search id and this level's D_ID.
            retval = searchdb.DeleteByD_ID(currSearchID, CurrDB.D_ID)

            If retval Then
                SetErrorMessage(searchdb.LastError.ToString, True)
                Exit Sub
            End If
        End If

        ' Runs even when no search id exists yet, so Reset always reloads the page.
        Response.Redirect("SearchRelational.aspx?D_ID=" & HttpUtility.UrlEncode(CurrDB.D_ID), True)

    End Sub

#End Region

End Class
