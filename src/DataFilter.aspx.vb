' Drives the search-criteria page, where a user picks a database, builds a search in an embedded
' frame and saves it as a data filter for the current session. Page_Load sizes the frame and calls
' Display, which lists the databases. Display then goes through FillSearchScreen and
' SetDefaultSearch, which create or reuse a server-side search whose ID is kept in
' Session("SearchID") and point the frame at TabbedForm.aspx for that database. Hidden fields
' carry the chosen D_ID, the posted XML criteria and relational links back on postback.
' Reset_Search deletes the stored search and runs before a new one is set up and when the user
' leaves the page. Save turns the posted XML into search values, builds a data filter from them
' and recalculates the session's combined results.
Imports VB = Microsoft.VisualBasic

Public Class DataFilter
    Inherits clsBasePage

    ''' <summary>
    ''' Set by Save on each failure path and shown by btnSave_Click; it lives only for the current
    ''' request.
    ''' </summary>
    Private m_LastError As String
    ''' <summary>
    ''' Per-request reference to the list held in session state; it is Nothing on every postback
    ''' until GetDBList runs.
    ''' </summary>
    Private m_DBList As clsDBList
    ''' <summary>
    ''' Per-request reference to the session object; it is Nothing until GetSessionState runs, so
    ''' any method that reads it must call the loader first.
    ''' </summary>
    Private m_Session As clsSession

    ''' <summary>
    ''' Creates and stores an empty clsSession on first use, then reads it back, so m_Session always
    ''' refers to the instance the session holds.
    ''' </summary>
    Private Sub GetSessionState()

        If Me.Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Me.Session("SessionState") = m_Session
        End If

        m_Session = CType(Me.Session("SessionState"), clsSession)

    End Sub

    ''' <summary>
    ''' Same pattern for the database list; SetDefaultSearch reads m_DBList.ItemByD_ID, so this must
    ''' run earlier in the same request.
    ''' </summary>
    Private Sub GetDBList()

        If Me.Session("DBList") Is Nothing Then
            m_DBList = New clsDBList
            Me.Session("DBList") = m_DBList
        End If

        m_DBList = CType(Me.Session("DBList"), clsDBList)

    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim MaxHeight As Integer
        Dim Height As Integer
        Dim Width As Integer
        Dim ScreenHeight As Integer
        Dim ScreenWidth As Integer

        'Put user code to initialize the page here

        On Error GoTo PageLoadError

        ' Sends requests that never set Session("Started") back to the start page.
        If Me.Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        ' Frame sizing and the first search setup run only on the initial request, not on
        ' postbacks.
        If Not Page.IsPostBack Then

            ' Falls back to 1024x768 when no screen size was recorded in the session.
            If Not Me.Session("ScreenHeight") Is Nothing Then
                ScreenHeight = CLng(Me.Session("ScreenHeight"))
            Else
                ScreenHeight = 768
            End If

            If Not Me.Session("ScreenWidth") Is Nothing Then
                ScreenWidth = CLng(Me.Session("ScreenWidth"))
            Else
                ScreenWidth = 1024
            End If

            ' Worked example: at the default 1024 wide, 1024*0.53 rounds to 543, which exceeds 400
            ' with a width over 800, so it is capped to 420 with height 560. At 800 wide the width
            ' test fails and 424 stays. Above 1100, e.g. 1280x1024, the frame becomes 589 wide and
            ' CInt(1024*0.98) = 1004 high.
            MaxHeight = CInt(ScreenWidth * 0.53)
            Height = 560

            If MaxHeight > 400 And ScreenWidth > 800 Then
                MaxHeight = 420
                Height = 560
            End If

            If ScreenWidth > 1100 Then
                MaxHeight = CInt(ScreenWidth * 0.46)
                Height = CInt(ScreenHeight * 0.98)
            End If

            ' MaxHeight sets the frame's Width attribute.
            frameForm.Attributes("Width") = CStr(MaxHeight)
            frameForm.Attributes("Height") = CStr(Height)

            Logo.Src = CStr(Me.Session("Logo"))
            ' A session value of "ON" greys out the close button.
            If Me.Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            'The enter key from anywhere in the form should act like a search.
            btnSave.Attributes.Add("onclick", "return RetrieveSearchData();") 'This is the only way to make these actions equal.

            ' Fills the database list and starts the default search for the initially selected
            ' database.
            Call Display()

        End If

        Exit Sub

PageLoadError:

        ' Any runtime error in the load is rethrown as a new exception that carries only the VB
        ' error number and description.
        Throw New Exception("DataFilter.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

    End Sub

    ''' <summary>
    ''' Deletes any pending search before the script closes the top-level window, so no search
    ''' record is left behind for this session.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Reset_Search()
        Response.Write("<script>window.top.close();</script>")

    End Sub

    ''' <summary>
    ''' Collection items are 1-based. The last entry whose D_ID matches Session("SearchD_ID")
    ''' becomes the initial database, with both sides passed through StripBrackets before comparing.
    ''' For example, with three databases where the second matches, InitialIndex is 2; with no match
    ''' it stays 1.
    ''' </summary>
    Private Sub Display()

        Dim n As Integer
        Dim tempDB As clsDB
        Dim InitialIndex As Integer

        Call GetDBList()

        InitialIndex = 1
        For n = 1 To m_DBList.Count
            tempDB = m_DBList.Item(n)
            If StripBrackets(tempDB.D_ID) = StripBrackets(Me.Session("SearchD_ID")) Then
                InitialIndex = n
            End If
            lstDatabases.Items.Add(New ListItem(tempDB.Description, tempDB.D_ID))
        Next n

        ' With an empty list no search is created and the frame gets no source.
        If m_DBList.Count > 0 Then
            tempDB = m_DBList.Item(InitialIndex)

            Call FillSearchScreen(tempDB.D_ID)

            Call ShowPrefilter()

        End If

    End Sub

    ''' <summary>
    ''' Restarts the navigation stack in Session("DB_Search_Level") as a collection holding only the
    ''' top-level entry keyed by D_ID, which Relational_Click later extends. The result of
    ''' SetDefaultSearch is ignored because that method reports its own errors.
    ''' </summary>
    Private Sub FillSearchScreen(ByRef D_ID As String)

        Dim tempDBLevel As New clsDBLevel
        Dim tempCol As VB.Collection
        Dim n As Integer

        tempDBLevel.D_ID = D_ID
        tempDBLevel.Parent_D_ID = ""
        tempDBLevel.Top_D_ID = D_ID
        tempDBLevel.R_ID = ""
        tempDBLevel.Parent_R_ID = ""
        tempDBLevel.Top_R_ID = ""

        tempCol = New VB.Collection
        tempCol.Add(tempDBLevel, D_ID)

        Me.Session("DB_Search_Level") = tempCol
        n = SetDefaultSearch(D_ID)

    End Sub

    ''' <summary>
    ''' The prefilter checkbox shows only when AreThereResults returns 0; Save applies the prefilter
    ''' only while the box is visible.
    ''' </summary>
    Private Sub ShowPrefilter()
        If AreThereResults() = 0 Then
            chbPrefilter.Visible = True
        Else
            chbPrefilter.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 when the Prefilter app setting is anything but "ON", or when any probe in the
    ''' session has a data filter with at least one result. It returns 0 otherwise, including when
    ''' the session has no probes.
    ''' </summary>
    Private Function AreThereResults() As Integer

        Dim n As Integer
        Dim nResults As Integer
        Dim tblProbes As clsProbeList
        Dim tblProbe As clsProbe
        Dim tblDataFilterList As clsDataFilterList
        Dim tblDataFilter As clsDataFilter
        Dim m_Prefilter As String

        nResults = 0
        GetSessionState()

        m_Prefilter = System.Configuration.ConfigurationManager.AppSettings("Prefilter")

        If m_Prefilter <> "ON" Then
            nResults = 1
        Else

            tblProbes = m_Session.Probes
            If tblProbes.Count > 0 Then
                For n = 1 To tblProbes.Count
                    tblProbe = tblProbes.Item(n)
                    tblDataFilterList = tblProbe.DataFilterList
                    If Not tblDataFilterList Is Nothing Then
                        If tblProbe.DataFilterList.Count > 0 Then
                            ' Walks each probe's filter list with GetFirst and GetNext until
                            ' Nothing comes back.
                            tblDataFilter = tblDataFilterList.GetFirst
                            Do While Not tblDataFilter Is Nothing
                                ' Exit For leaves both the Do loop and the probe loop at the first
                                ' non-empty result list, since no later check can change the
                                ' answer.
                                If tblDataFilter.ResultList.Count > 0 Then
                                    nResults = 1
                                    Exit For
                                End If
                                tblDataFilter = tblDataFilterList.GetNext
                            Loop
                        End If
                    End If
                Next n
            End If
        End If

        Return nResults

    End Function

    ''' <summary>
    ''' Both branches delete the server-side search first, while Session("SearchID") is still
    ''' readable, and then drop the search keys. With a logoff URL the whole session is abandoned
    ''' before redirecting there. Otherwise the session survives, including "Started", and the user
    ''' goes to Logon.aspx.
    ''' </summary>
    Protected Sub btnLogon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogon.Click

        Dim LogoffURL As String

        LogoffURL = Me.Session("LogoffURL")
        If Len(LogoffURL) > 0 Then
            Call Reset_Search()
            Me.Session.Remove("SearchDF_ID")
            Me.Session.Remove("SearchD_ID")
            Me.Session.Remove("SessionsSearchData")
            Me.Session.Remove("SessionState")
            Me.Session.Abandon()

            Response.Redirect(LogoffURL, True)
        Else
            Call Reset_Search()
            Me.Session.Remove("SearchDF_ID")
            Me.Session.Remove("SearchD_ID")
            Me.Session.Remove("SessionsSearchData")
            Me.Session.Remove("SessionState")
            Response.Redirect("Logon.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Clears the pending search and the selected database, so Display falls back to the first
    ''' database when this page is next loaded.
    ''' </summary>
    Protected Sub btnSession_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSession.Click

        Call Reset_Search()
        Me.Session.Remove("SearchDF_ID")
        Me.Session.Remove("SearchD_ID")
        Response.Redirect("Session.aspx", True)

    End Sub

    ''' <summary>
    ''' Returns Result_Failure unless a search is ready. A positive numeric Session("SearchID") is
    ''' reused as it stands; otherwise Create is called and the m_SearchID value it leaves is stored
    ''' in the session. A non-empty SearchDefaultProc for the database is then applied to that
    ''' search. Every path that returns sets the frame source to TabbedForm.aspx for this D_ID, so
    ''' the form still loads after an error shown through SetErrorMessage.
    ''' </summary>
    Private Function SetDefaultSearch(ByRef D_ID As String) As Integer

        On Error GoTo PageLoadError

        Dim rc As Integer
        Dim n As Integer
        Dim strErrMsg As String
        Dim m_DB As clsDB
        Dim m_PMSearchDB As PMSearchDB.clsPMSearchDB
        Dim strDefaultProc As String
        Dim m_SearchID As Integer

        SetDefaultSearch = Result_Failure

        ' The hidden field keeps the current D_ID across postbacks; btnReset_Click and Save read
        ' it back.
        txttempD_ID.Value = D_ID

        m_PMSearchDB = New PMSearchDB.clsPMSearchDB
        With m_PMSearchDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With

        If (Not Me.Session("SearchID") Is Nothing) AndAlso IsNumeric(Me.Session("SearchID")) Then
            m_SearchID = CInt(Me.Session("SearchID"))
            If m_SearchID > 0 Then
                frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
                Return Result_Success
            End If
        End If

        rc = m_PMSearchDB.Create(D_ID, m_SearchID)
        If rc <> 0 Then
            Call SetErrorMessage(m_PMSearchDB.LastError.ToString, True)
            frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
            Exit Function
        End If

        Me.Session("SearchID") = m_SearchID

        ' Relies on GetDBList having loaded m_DBList earlier in this request.
        m_DB = m_DBList.ItemByD_ID(D_ID)

        strDefaultProc = m_DB.SearchDefaultProc
        If Len(strDefaultProc) <= 0 Then
            SetDefaultSearch = Result_Success
            frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
            Exit Function
        End If

        rc = m_PMSearchDB.SetDefaultSearch(strDefaultProc, m_SearchID)

        frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)

        If rc <> 0 Then
            Call SetErrorMessage(m_PMSearchDB.LastError.ToString, True)
            Exit Function
        End If

        Return Result_Success

PageLoadError:

        Throw New Exception("Error setting default search:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' The hidden field txttempRelational holds "D_ID;value" and is split at the first semicolon.
    ''' For example, "12;abc" gives related D_ID "12" and value "abc". Text with no semicolon, or
    ''' with an empty side such as "12;", is rejected with an error.
    ''' </summary>
    Public Sub Relational_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        On Error GoTo PageLoadError

        Dim rc As Integer
        Dim m_SearchID As Integer
        Dim m_D_ID As String
        Dim relD_ID As String
        Dim tempCol As VB.Collection
        Dim m_DBLevel As clsDBLevel
        Dim m_SearchDB As PMSearchDB.clsPMSearchDB
        Dim m_SearchDBSearch As PMRecordDB.clsPMRecordDB
        Dim m_SearchRecord As PMRecord.clsPMRecord
        Dim strErrMsg As String
        Dim parsed As Integer
        Dim strRelational As String
        Dim relValue As String

        relD_ID = ""
        relValue = ""
        strRelational = txttempRelational.Value
        parsed = strRelational.IndexOf(";")
        If parsed > -1 Then
            relD_ID = strRelational.Substring(0, parsed)
            relValue = strRelational.Substring(parsed + 1)
        End If

        If relD_ID = "" Or relValue = "" Then
            Call SetErrorMessage("Unable to retrieve relational information from template.", True)
            Exit Sub
        End If

        ' The search here is keyed by Session("D_ID") rather than the hidden txttempD_ID used by
        ' Save, and that one ID fills all three database arguments of CreateSearch.
        m_SearchID = Me.Session("SearchID")
        m_D_ID = Me.Session("D_ID")
        rc = CreateSearch(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("SI_ID"), Me.Session("UserName"), Me.Session("Password"), m_SearchDB, m_SearchDBSearch, m_SearchRecord, m_SearchID, m_D_ID, m_D_ID, m_D_ID, strErrMsg)
        If rc <> 0 Then
            Call SetErrorMessage(strErrMsg, True)
            Exit Sub
        End If

        Me.Session("SearchID") = m_SearchID

        ' Passes Session("Language"), as Save does.
        rc = SaveSearchValues(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("UserName"), Me.Session("Password"), Me.Session("Language"), m_SearchDBSearch, m_SearchRecord, m_SearchDB, txttempXMLData.Value.ToString, m_SearchID, strErrMsg)
        If rc <> 0 Then
            Call SetErrorMessage(strErrMsg, True)
            Exit Sub
        End If

        tempCol = Me.Session("DB_Search_Level")

        ' The new level records the related database with the session's D_ID as both its parent
        ' and its top.
        m_DBLevel = New clsDBLevel
        m_DBLevel.D_ID = relD_ID
        m_DBLevel.Parent_D_ID = Me.Session("D_ID")
        m_DBLevel.Top_D_ID = Me.Session("D_ID")
        m_DBLevel.R_ID = ""
        m_DBLevel.Parent_R_ID = ""
        m_DBLevel.Top_R_ID = ""

        If tempCol Is Nothing Then
            Call SetErrorMessage("Unable to retrieve top level database information.", True)
            Exit Sub
        End If

        ' Collection.Item raises an error for a missing key. With errors ignored, the lookup
        ' leaves m_TempDBLevel as Nothing, so each related D_ID is added to the stack only once.
        On Error Resume Next

        Dim m_TempDBLevel As clsDBLevel

        m_TempDBLevel = tempCol.Item(relD_ID)

        On Error GoTo PageLoadError

        If m_TempDBLevel Is Nothing Then
            tempCol.Add(m_DBLevel, relD_ID)
        End If

        Response.Redirect("DataFilterRelational.aspx?D_ID=" & relD_ID, True)

        Exit Sub

PageLoadError:

        Throw New Exception("Error in Relational_Click:  " & Err.Number & " " & Err.Description)

    End Sub

    ''' <summary>
    ''' Deletes the server-side search named by a positive numeric Session("SearchID") and then
    ''' removes that key; with no such ID it simply returns Result_Success. If Delete fails, the ID
    ''' stays in the session, the error is shown and Result_Failure is returned.
    ''' </summary>
    Private Function Reset_Search() As Integer

        Dim rc As Integer
        Dim m_SearchID As Integer
        Dim m_PMSearchDB As PMSearchDB.clsPMSearchDB

        Reset_Search = Result_Failure

        On Error GoTo PageLoadError

        m_SearchID = 0
        If (Not Me.Session("SearchID") Is Nothing) AndAlso IsNumeric(Me.Session("SearchID")) Then
            m_SearchID = CInt(Me.Session("SearchID"))
            If m_SearchID > 0 Then
                m_SearchID = Me.Session("SearchID")
            End If
        End If

        If m_SearchID > 0 Then
            m_PMSearchDB = New PMSearchDB.clsPMSearchDB
            m_PMSearchDB.DSN = Me.Session("DSN")
            m_PMSearchDB.DBUserName = Me.Session("DBUserName")
            m_PMSearchDB.DBPassword = Me.Session("DBPassword")
            m_PMSearchDB.Site = Me.Session("Site")
            m_PMSearchDB.UserName = Me.Session("UserName")

            rc = m_PMSearchDB.Delete(m_SearchID)
            If rc <> Result_Success Then
                SetErrorMessage(m_PMSearchDB.LastError.ToString, True)
                Exit Function
            End If

            Me.Session.Remove("SearchID")
        End If

        Return Result_Success

PageLoadError:

        Throw New Exception("Error resetting search criteria:  " & Err.Number & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Storing SearchD_ID first lets Display preselect this database on a later load. The old
    ''' search is deleted so that SetDefaultSearch creates a new one instead of reusing the old ID.
    ''' </summary>
    Private Sub lstDatabases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDatabases.SelectedIndexChanged

        Dim n As Integer

        Dim D_ID As String

        D_ID = lstDatabases.SelectedValue
        Me.Session("SearchD_ID") = D_ID

        Call GetDBList()

        n = Reset_Search()

        n = SetDefaultSearch(D_ID)

    End Sub

    ''' <summary>
    ''' Rebuilds the search for the database held in the hidden field. Reset_Search must come first,
    ''' otherwise SetDefaultSearch would find the old SearchID and reuse it unchanged.
    ''' </summary>
    Protected Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click

        Dim rc As Integer
        Dim m_D_ID As String

        m_D_ID = txttempD_ID.Value

        GetDBList()

        rc = Reset_Search()
        rc = SetDefaultSearch(m_D_ID)

    End Sub

    ''' <summary>
    ''' GetSessionState must run before Save, which reads m_Session.SS_ID. On success the user is
    ''' sent to the session display for that SS_ID; otherwise m_LastError is shown.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim rc As Integer

        GetSessionState()

        rc = Save()

        If rc <> Result_Success Then
            SetErrorMessage(m_LastError, False)
        Else
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
        End If

    End Sub

    ''' <summary>
    ''' The steps run in a fixed order, and each one stops with m_LastError set on failure. Save
    ''' creates or reuses the search, saves the posted XML into it and replaces any earlier data
    ''' filter with one built from the search for this session. It then optionally prefilters, fills
    ''' linked results and recalculates combined results with Session("Threshold").
    ''' </summary>
    Private Function Save() As Integer

        Dim rc As Integer
        Dim strErrMsg As String
        Dim m_SearchDB As PMSearchDB.clsPMSearchDB
        Dim m_SearchDBSearch As PMRecordDB.clsPMRecordDB
        Dim m_SearchRecord As PMRecord.clsPMRecord
        Dim m_SearchDF_ID As String
        Dim m_SearchID As Integer
        Dim m_D_ID As String
        Dim m_PMFRDB As PMFRDB.clsPMFRDB
        Dim strDFLastError As String
        Dim m_Language As String
        Dim xmlString As String

        xmlString = txttempXMLData.Value.ToString

        Save = Result_Failure

        m_SearchID = 0
        If (Not Me.Session("SearchID") Is Nothing) AndAlso IsNumeric(Me.Session("SearchID")) Then
            m_SearchID = CInt(Me.Session("SearchID"))
        End If

        m_D_ID = txttempD_ID.Value
        rc = modSearch.CreateSearch(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("SI_ID"), Me.Session("UserName"), Me.Session("Password"), m_SearchDB, m_SearchDBSearch, m_SearchRecord, m_SearchID, m_D_ID, m_D_ID, m_D_ID, strErrMsg)
        If rc <> Result_Success Then
            m_LastError = strErrMsg
            Exit Function
        End If

        Me.Session("SearchID") = m_SearchID

        rc = modSearch.SaveSearchValues(Me.Session("DSN"), Me.Session("DBUserName"), Me.Session("DBPassword"), Me.Session("Site"), Me.Session("UserName"), Me.Session("Password"), Me.Session("Language"), m_SearchDBSearch, m_SearchRecord, m_SearchDB, xmlString.ToString, m_SearchID, strErrMsg)
        If rc <> Result_Success Then
            m_LastError = strErrMsg
            Exit Function
        End If

        ' Select a data filter for this search, create one if necessary
        m_PMFRDB = New PMFRDB.clsPMFRDB
        With m_PMFRDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With

        ' Make sure there is no data filter assigned to this search yet.
        If Len(Me.Session("SearchDF_ID")) > 0 Then
            rc = m_PMFRDB.DataFilterDelete(Me.Session("SearchDF_ID"))
            If rc <> Result_Success Then
                m_LastError = m_PMFRDB.LastError
                Exit Function
            End If
            Me.Session("SearchDF_ID") = ""
            Me.Session.Remove("SearchDF_ID")
            Me.Session.Remove("SearchD_ID")
        End If

        strDFLastError = ""
        ' An empty strDFLastError after this call is reported as no probes with search criteria.
        ' Otherwise that same string is handed to DataFilterPre and ResultLinkedFill.
        rc = m_PMFRDB.DataFilterAddBySearchId(m_Session.SS_ID, m_SearchID, strDFLastError)
        If rc <> Result_Success Then
            m_LastError = m_PMFRDB.LastError
            Exit Function
        End If

        If Len(strDFLastError) <= 0 Then
            m_LastError = "Please add a probes first and then enter some search criteria."
            Exit Function
        End If

        If chbPrefilter.Visible Then
            If chbPrefilter.Checked Then
                rc = m_PMFRDB.DataFilterPre(strDFLastError)
                If rc <> Result_Success Then
                    m_LastError = m_PMFRDB.LastError
                    Exit Function
                End If
            End If
        End If

        ' The search is deleted and SearchID cleared before results are filled, so the next visit
        ' creates a fresh search. Its result is ignored, so a failed delete does not stop the
        ' save.
        Call Reset_Search()
        rc = m_PMFRDB.ResultLinkedFill(strDFLastError)
        If rc <> Result_Success Then
            m_LastError = m_PMFRDB.LastError
            Exit Function
        End If

        ' Combines results across the whole session (SS_ID) using the threshold kept in session
        ' state.
        rc = m_PMFRDB.CombineResultsCalculate(m_Session.SS_ID, Me.Session("Threshold"))
        If rc <> Result_Success Then
            m_LastError = m_PMFRDB.LastError
            Exit Function
        End If

        Return 0

    End Function

End Class
