Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports PMXML
Imports PMSearchDB
Imports PMRecordDB
Imports PMRecord
Imports PMFieldSecurity
Imports PMISGroup
Imports PMObjectDB

Partial Public Class Search
    Inherits clsBasePage


    Dim m_LastError As String
    Dim m_DBList As clsDBList
    Dim m_SearchSession As clsSearchSession
    Dim m_Session As clsSession


    ''' <summary>
    ''' Makes m_Session point at the clsSession stored under "SessionState", creating and storing
    ''' one first if the key is empty, so every later request in the same session gets that same
    ''' object back.
    ''' </summary>
    Private Sub GetSessionState()

        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If

        m_Session = Session("SessionState")

    End Sub


    ''' <summary>
    ''' Loads m_SearchSession from Session in the same create-if-missing way. Reset_Search,
    ''' SetDefaultSearch, DisplayImages, GetNextSet and Save all read m_SearchSession without
    ''' loading it themselves, so each handler calls this before them.
    ''' </summary>
    Private Sub GetSearchSessionState()

        If Session("SearchSessionState") Is Nothing Then
            m_SearchSession = New clsSearchSession
            Session("SearchSessionState") = m_SearchSession
        End If

        m_SearchSession = Session("SearchSessionState")

    End Sub


    ''' <summary>
    ''' Loads m_DBList, the databases offered in the drop-down, from Session in the same
    ''' create-if-missing way. Display iterates it from index 1.
    ''' </summary>
    Private Sub GetDBList()
        If Session("DBList") Is Nothing Then
            m_DBList = New clsDBList
            Session("DBList") = m_DBList
        End If

        m_DBList = Session("DBList")
    End Sub


    ''' <summary>
    ''' On first load, sizes the search frame from the screen size stored in the session and builds
    ''' the screen through Display. Postbacks skip all of this, so each button handler does its own
    ''' rendering.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim iFormHeight, iFormWidth As Integer

        ' Any runtime error in this method is rethrown as an Exception carrying the VB error
        ' number and description.
        On Error GoTo PageLoadError

        ' Requests without the "Started" session marker are sent to FacialRecognition.aspx. With
        ' endResponse set to True, the rest of the page does not run.
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        ' Clears the error label on every request, so a message from an earlier postback does not
        ' stay on screen.
        lblError.Text = ""
        lblError.Visible = False

        If Not Page.IsPostBack Then

            Dim scrHeight As Integer
            Dim scrWidth As Integer

            ' When the screen size was never stored, the code assumes 1024 by 768.
            If Session("ScreenHeight") IsNot Nothing Then
                scrHeight = CLng(Session("ScreenHeight"))
            Else
                scrHeight = 768
            End If

            If Session("ScreenWidth") IsNot Nothing Then
                scrWidth = CLng(Session("ScreenWidth"))
            Else
                scrWidth = 1024
            End If

            ' With Option Strict Off, the product is rounded when stored in the Integer. At the
            ' default width of 1024, 1024 * 0.53 = 542.72 gives 543; because 543 > 400 and 1024 >
            ' 800, the size becomes 420 by 560. At a width of 800 the frame stays 424 by 560,
            ' since the second condition fails.
            iFormWidth = scrWidth * 0.53
            iFormHeight = 560
            If iFormWidth > 400 And scrWidth > 800 Then
                iFormWidth = 420
                iFormHeight = 560
            End If

            ' QA 8401 increase width & height of 1024 screen
            If scrWidth > 1100 Then
                ' Wide screens override the earlier size. For 1280 by 1024, the width is 1280 *
                ' 0.46 = 588.8, giving 589, and the height is 1024 * 0.89 = 911.36, giving 911.
                iFormWidth = scrWidth * 0.46
                iFormHeight = scrHeight * 0.89
            End If

            frameForm.Attributes("Width") = iFormWidth
            frameForm.Attributes("Height") = iFormHeight

            ' "CloseDisable" set to "ON" leaves the Close button visible but disabled.
            Logo.Src = Session("Logo")
            If Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            ' The client function runs before the postback, and a false return cancels the
            ' server-side btnSearch_Click.
            btnSearch.Attributes.Add("onclick", "return RetrieveSearchData();")

            Display()
        End If

        Exit Sub

PageLoadError:

        Dim errMsg As String = "Search.aspx Page_Load error:  " & Err.Number & " : " & Err.Description
        Throw New Exception(errMsg)

    End Sub

    ''' <summary>
    ''' Deletes the server-side search through Reset_Search, which needs m_SearchSession loaded
    ''' first, then writes script that closes the top browser window.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        'Close
        GetSearchSessionState()
        Reset_Search()
        Response.Write("<script>window.top.close();</script>")
    End Sub

    ''' <summary>
    ''' Fills the database drop-down and opens the search form for one database. That database is
    ''' the one whose D_ID matches Session("SearchD_ID") once brackets are stripped; if none matches
    ''' it is the first entry. For example, with three databases and a match at the second, iDBIdx
    ''' becomes 2. If several entries match, the last one wins.
    ''' </summary>
    Private Sub Display()
        Dim i As Integer
        Dim iDBIdx As Integer = 1
        Dim oDB As clsDB

        GetSearchSessionState()
        GetDBList()

        ' check to see if user's previously selected database is available in drop down list.
        ' if it is, make that database the default
        For i = 1 To m_DBList.Count()
            oDB = m_DBList.Item(i)
            If modGUID.StripBrackets(oDB.D_ID) = modGUID.StripBrackets(Session("SearchD_ID")) Then
                iDBIdx = i
            End If
            lstDatabases.Items.Add(New ListItem(oDB.Description, oDB.D_ID))
        Next

        ' With an empty database list, neither the search form nor the result images are set up.
        If m_DBList.Count() > 0 Then
            oDB = m_DBList.Item(iDBIdx)
            FillSearchScreen(oDB.D_ID)
            DisplayImages()
        End If

    End Sub

    ''' <summary>
    ''' Starts a fresh relational-level chain holding one top-level clsDBLevel for D_ID, then
    ''' prepares the search for that database. The result of SetDefaultSearch is ignored here
    ''' because SetDefaultSearch reports its own errors through SetErrorMessage.
    ''' </summary>
    Private Sub FillSearchScreen(ByRef D_ID As String)
        Dim iReturn As Integer
        Dim oDBLevel As clsDBLevel
        Dim FirstLevel As Collection

        oDBLevel = New clsDBLevel
        oDBLevel.D_ID = D_ID
        oDBLevel.Parent_D_ID = ""
        oDBLevel.Top_D_ID = D_ID
        oDBLevel.R_ID = ""
        oDBLevel.Parent_R_ID = ""
        oDBLevel.Top_R_ID = ""

        FirstLevel = New Collection
        ' The entry is keyed by D_ID. Relational_Click later looks up and adds target databases by
        ' key in this same collection.
        FirstLevel.Add(oDBLevel, D_ID)
        Session("DB_Search_Level") = FirstLevel

        iReturn = SetDefaultSearch(D_ID)

    End Sub


    ''' <summary>
    ''' Returns 0 on success and 1 on failure, and on every return path it points the frame at
    ''' TabbedForm.aspx for D_ID. An existing search id is reused as is. Otherwise a new search is
    ''' created, its id is stored in both m_SearchSession and Session("SearchID"), and the session's
    ''' default procedure, if one is set, is applied to it.
    ''' </summary>
    Private Function SetDefaultSearch(ByRef D_ID As String) As Integer
        Dim iReturn As Integer
        Dim DefaultProc As String
        Dim cSrchDBO As clsPMSearchDB
        Dim SearchID As Integer

        On Error GoTo SetDefaultSearchError

        ' temporarily store D_ID in hidden text field in page for modular li Relational section
        txttempD_ID.Value = D_ID

        ' Database connection settings and the user name come from the session, as they do for
        ' every clsPMSearchDB built on this page.
        cSrchDBO = New clsPMSearchDB
        With cSrchDBO
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        'If we already have a search open...
        If m_SearchSession.SearchId > 0 Then
            ' Session("SearchID") is kept equal to m_SearchSession.SearchId after every change on
            ' this page.
            Session("SearchID") = m_SearchSession.SearchId
            ' this displays the search form
            frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
            SetDefaultSearch = 0
            Exit Function
        End If

        ' SearchID is passed into Create and read back afterwards as the new search's id. On
        ' failure the frame is still pointed at the form before returning 1.
        iReturn = cSrchDBO.Create(D_ID, SearchID)
        If iReturn <> 0 Then
            SetErrorMessage(cSrchDBO.LastError.ToString, True)
            frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
            SetDefaultSearch = 1
            Exit Function
        End If

        m_SearchSession.SearchId = SearchID
        Session("SearchID") = m_SearchSession.SearchId

        DefaultProc = Session("SearchDefaultProc")

        ' Len treats a missing session value as length 0, so a missing or empty
        ' "SearchDefaultProc" means no default is applied.
        If Len(DefaultProc) <= 0 Then

            SetDefaultSearch = 0
            ' this displays the search form
            frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
            Exit Function
        End If

        ' The frame source is set before the result is checked, so the form loads whether or not
        ' applying the default succeeded.
        iReturn = cSrchDBO.SetDefaultSearch(DefaultProc, SearchID)
        ' this displays the search form
        frameForm.Attributes.Add("src", "./TabbedForm.aspx?Type=UniversalRetrieve&D_ID=" & D_ID)
        If iReturn <> 0 Then
            SetErrorMessage(cSrchDBO.LastError.ToString, True)
            SetDefaultSearch = 1
            Exit Function
        End If
        SetDefaultSearch = 0
        Exit Function

SetDefaultSearchError:

        Dim errMsg As String = "Error setting default search:  " & Err.Number & Space(1) & Err.Description
        Throw New Exception(errMsg)

    End Function

    ''' <summary>
    ''' Expects the hidden field to hold "targetD_ID;targetR_ID", split at the first semicolon. For
    ''' "ABC;XYZ" the target database is "ABC"; for "ABC;" or a value with no semicolon, one part is
    ''' empty and the user sees an error. Before leaving, the current form's values are saved into
    ''' the current search, and the target database is added to the level chain. The user is then
    ''' sent to SearchRelational.aspx.
    ''' </summary>
    Public Sub Relational_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Return_Value As Integer
        Dim ToD_ID As String
        Dim TemplateString As String
        Dim ToR_ID As String
        Dim CurrentSearchId As Integer
        Dim FirstLevel As Collection
        Dim CurrentD_ID As String
        Dim LastError As String
        Dim CurrentLevel As clsDBLevel
        Dim NewLevel As clsDBLevel
        Dim cSrchDBO As clsPMSearchDB
        Dim cRecDBO As clsPMRecordDB
        Dim cRecord As clsPMRecord

        On Error GoTo RelationalError

        GetSearchSessionState()

        ToR_ID = ""
        ToD_ID = ""
        TemplateString = txttempRelational.Value  ' new modular template li code
        Return_Value = TemplateString.IndexOf(";")
        If Return_Value > -1 Then
            ToD_ID = TemplateString.Substring(0, Return_Value)
            ToR_ID = TemplateString.Substring(Return_Value + 1)
        End If

        If ToD_ID = "" Or ToR_ID = "" Then
            SetErrorMessage("Unable to retrieve relational information from template.", True)
            Exit Sub
        End If

        'Save Search Data for current form

        CurrentSearchId = m_SearchSession.SearchId
        ' Session("SearchID") is synchronised before CreateSearch runs.
        Session("SearchID") = m_SearchSession.SearchId

        'Use ParentD_ID from Hidden text field stored when the form was loaded
        CurrentD_ID = txttempD_ID.Value

        'Create Parent Search first...
        Return_Value = CreateSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), _
            Session("SI_ID"), Session("UserName"), Session("Password"), cSrchDBO, cRecDBO, cRecord, CurrentSearchId, _
            CurrentD_ID, CurrentD_ID, CurrentD_ID, LastError)

        ' Whatever id CreateSearch leaves in CurrentSearchId becomes the session's search id once
        ' the call succeeds.
        If Return_Value <> 0 Then
            SetErrorMessage(LastError, True)
            Exit Sub
        End If

        m_SearchSession.SearchId = CurrentSearchId
        Session("SearchID") = m_SearchSession.SearchId

        ' need to save template data here
        Return_Value = SaveSearchValues(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), _
           Session("UserName"), Session("Password"), "English", cRecDBO, cRecord, cSrchDBO, txttempXMLData.Value.ToString, CurrentSearchId, LastError)

        ' The values are saved with the fixed language "English", unlike Save, which uses
        ' Session("Language").
        If Return_Value <> 0 Then
            SetErrorMessage(LastError, True)
            Exit Sub
        End If

        ' The level chain is the collection FillSearchScreen created. The new level records the
        ' current form's database as both its parent and its top.
        FirstLevel = Session("DB_Search_Level")

        NewLevel = New clsDBLevel
        NewLevel.D_ID = ToD_ID
        NewLevel.Parent_D_ID = txttempD_ID.Value
        NewLevel.Top_D_ID = txttempD_ID.Value
        NewLevel.R_ID = ""
        NewLevel.Parent_R_ID = ""
        NewLevel.Top_R_ID = ""

        If FirstLevel Is Nothing Then
            SetErrorMessage("Unable to retrieve top level database information.", True)
            Exit Sub
        End If

        ' Collection.Item raises an error for an unknown key. Resume Next suppresses that error
        ' and leaves CurrentLevel as Nothing. The target is therefore added only once; adding the
        ' same key twice would raise an error.
        On Error Resume Next
        CurrentLevel = FirstLevel.Item(ToD_ID)
        On Error GoTo RelationalError

        'If Top level of relational search is not set, set it up.
        If CurrentLevel Is Nothing Then
            FirstLevel.Add(NewLevel, ToD_ID)
        End If

        ' endResponse set to True stops the rest of this request once the redirect is issued.
        Response.Redirect("SearchRelational.aspx?D_ID=" & ToD_ID, True)
        Exit Sub

RelationalError:

        Dim errMsg As String = "Error in Relational_Click:  " & Err.Number & Space(1) & Err.Description
        Throw New Exception(errMsg)

    End Sub

    ''' <summary>
    ''' Deletes the current server-side search when its id is positive and clears the id, returning
    ''' 0 on success and 1 when the delete fails. With no search open, nothing is deleted and the
    ''' result is 0.
    ''' </summary>
    Private Function Reset_Search() As Integer
        Dim iReturn As Integer
        Dim cSrchDBO As clsPMSearchDB
        Dim SearchID As Integer

        On Error GoTo SearchError

        'Free the Search...
        SearchID = m_SearchSession.SearchId
        If SearchID > 0 Then

            cSrchDBO = New clsPMSearchDB
            cSrchDBO.DSN = Session("DSN")
            cSrchDBO.DBUserName = Session("DBUserName")
            cSrchDBO.DBPassword = Session("DBPassword")
            cSrchDBO.Site = Session("Site")
            cSrchDBO.UserName = Session("UserName")

            iReturn = cSrchDBO.Delete(SearchID)
            ' The id is cleared even when the delete fails. A following SetDefaultSearch then
            ' creates a new search instead of reusing this id.
            If iReturn <> 0 Then
                m_SearchSession.SearchId = 0
                Session.Remove("SearchID")
                SetErrorMessage(cSrchDBO.LastError.ToString, True)
                Reset_Search = 1
                Exit Function
            End If

            m_SearchSession.SearchId = 0
            Session.Remove("SearchID")
        End If

        Reset_Search = 0
        Exit Function

SearchError:

        Dim errMsg As String = "Error resetting search criteria:  " & Err.Number & Space(1) & Err.Description
        Throw New Exception(errMsg)

    End Function


    ''' <summary>
    ''' Saves the form into the search and goes to SearchSearching.aspx. On failure the user stays
    ''' here and sees the error that Save stored in m_LastError.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        Dim iReturn As Integer

        GetSearchSessionState()

        iReturn = Save()
        If iReturn <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If

        Response.Redirect("SearchSearching.aspx", True)
    End Sub

    ''' <summary>
    ''' Creates or updates the search for the database in the hidden field, saves the template XML
    ''' values into it, and logs it when "SearchLog" is "ON". Only when all of these succeed does it
    ''' return 0. Any failing step leaves its message in m_LastError.
    ''' </summary>
    Private Function Save() As Integer
        Dim iReturn As Integer
        Dim LastError As String
        Dim cRecord As clsPMRecord
        Dim cRecDBO As clsPMRecordDB
        Dim cSrchDBO As clsPMSearchDB
        Dim SearchID As Integer
        Dim CurrentD_ID As String
        Dim TemplateString As String   ' new azure template li code

        ' Preset to 1, so each early Exit Function reports failure.
        Save = 1

        TemplateString = txttempXMLData.Value.ToString
        SearchID = 0
        SearchID = m_SearchSession.SearchId
        Session("SearchID") = m_SearchSession.SearchId

        ' For users who have limited db access, D_ID is needed on seach
        CurrentD_ID = txttempD_ID.Value ' new azure template li code
        ' Remembered so that Display selects this database again the next time the page is built.
        Session("SearchD_ID") = CurrentD_ID

        iReturn = CreateSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), _
            Session("SI_ID"), Session("UserName"), Session("Password"), cSrchDBO, cRecDBO, cRecord, SearchID, _
            CurrentD_ID, CurrentD_ID, CurrentD_ID, LastError)

        If iReturn <> 0 Then
            m_LastError = LastError
            Exit Function
        End If

        ' CreateSearch may hand back a different id through SearchID, and that id is stored before
        ' the values are saved against it.
        m_SearchSession.SearchId = SearchID
        Session("SearchID") = m_SearchSession.SearchId

        ' save data from template fields
        iReturn = SaveSearchValues(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), _
           Session("UserName"), Session("Password"), Session("Language"), cRecDBO, cRecord, cSrchDBO, TemplateString, SearchID, LastError)

        If iReturn <> 0 Then
            m_LastError = LastError
            Exit Function
        End If

        ' Log the search, if necessary 
        If Session("SearchLog") = "ON" Then
            iReturn = LogSearch(Session("DSN"), Session("DBUserName"), Session("DBPassword"), Session("Site"), Session("SI_ID"), _
                Session("UserName"), Session("Password"), cSrchDBO, SearchID, LastError)
            If iReturn <> 0 Then
                m_LastError = LastError
                Exit Function
            End If
        End If

        Save = 0

    End Function

    ''' <summary>
    ''' Remembers the selected database, deletes the current search and sets up a fresh default
    ''' search for that database, then goes to SearchSearching.aspx. Both return codes are ignored,
    ''' because failures are shown through SetErrorMessage inside the calls.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click

        Dim iReturn As Integer
        Dim CurrentD_ID As String

        ' For screens where database is selected on search form, also capture the database that the 
        ' user selected so that it will still be the default in the list box after the screen is reset
        CurrentD_ID = txttempD_ID.Value
        Session("SearchD_ID") = CurrentD_ID
        GetSearchSessionState()

        iReturn = Reset_Search()

        ' Try to set default search again...
        iReturn = SetDefaultSearch(CurrentD_ID)
        Response.Redirect("SearchSearching.aspx", True)
    End Sub

    ''' <summary>
    ''' Draws the result grid for the current search. m_SearchSession must already be loaded. An
    ''' empty header row is always added. Nothing more is drawn when there are no matches. On the
    ''' first display of a search the best match is fetched and stored. GetNextSet then tops up the
    ''' results for the current page, and at most eight results, two rows of four, are drawn
    ''' starting at DisplayPosition.
    ''' </summary>
    Private Sub DisplayImages()

        lblMessage.Text = ""
        If m_SearchSession.SearchId <= 0 Then
            SetErrorMessage("Search is not defined.", True)
            Exit Sub
        End If

        Dim iReturn, i, j, OuterIndex, NumColumns As Integer
        Dim O_ID As String = ""
        Dim PageSetWidth As Integer = 2
        Dim PageSetHeight As Integer = 4

        Dim ImageRow As New TableRow()
        Dim UpperLeft As New TableHeaderCell
        Dim FieldVal As clsFieldVal
        Dim cDisplay As clsImageDisplay
        Dim cGroup As clsPMISGroup
        Dim SResult As clsSResult
        Dim CandNum As String
        Dim sImagetype As String
        Dim ImageUrl As String
        Dim Cell1 As TableCell
        Dim BackgroundString As String

        UpperLeft.HorizontalAlign = HorizontalAlign.Left
        ImageRow.Cells.Add(UpperLeft)

        tblImages.Rows.Add(ImageRow)

        If m_SearchSession.Matches <= 0 Then Exit Sub

        ' m_Session is needed only for the SS_ID in the "Add To Probes" links.
        GetSessionState()

        cGroup = m_SearchSession.SearchObject

        ' The Started flag makes the Last call happen once per search. Later results come from the
        ' Prev calls in GetNextSet. An empty O_ID here means there are no results, so the search
        ' is also marked Finished.
        If Not m_SearchSession.Started Then
            'load the results with the best match
            iReturn = cGroup.Last(O_ID, CandNum)
            If iReturn <> 0 Then
                SetErrorMessage(cGroup.LastError, False)
                Exit Sub
            End If

            If O_ID <> "" Then
                SResult = New clsSResult
                SResult.O_ID = O_ID

                iReturn = FillData(SResult)
                If iReturn <> 0 Then
                    SetErrorMessage(m_LastError, False)
                    Exit Sub
                End If

                m_SearchSession.Results.Add(SResult)
                m_SearchSession.Started = True
            Else
                m_SearchSession.Started = True
                m_SearchSession.Finished = True
                Exit Sub
            End If
        End If

        'see if we have enough already...
        iReturn = GetNextSet(m_SearchSession.Results.DisplayPosition)
        If iReturn <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If

        cDisplay = New clsImageDisplay
        With cDisplay
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        'Show the next button?
        If m_SearchSession.Matches > PageSetWidth * PageSetHeight Then

            ImageRow = New TableRow
            ImageRow.VerticalAlign = VerticalAlign.Top

            Cell1 = New TableCell
            Cell1.HorizontalAlign = HorizontalAlign.Left
            Cell1.VerticalAlign = VerticalAlign.Top
            Cell1.Text = "<input name=""btnPrev"" id=""btnPrev"" class=""imgBUTTON"" src=""graphics/btnLeftArrow.gif"" alt=""Previous"" style=""height:20pt;"" align=""left"" type=""image"" onclick=""return HandlePrevClick();"" />"

            ImageRow.Cells.Add(Cell1)

            Cell1 = New TableCell
            Cell1.HorizontalAlign = HorizontalAlign.Left
            Cell1.VerticalAlign = VerticalAlign.Top
            Cell1.ColumnSpan = 2
            Cell1.Text = "&nbsp;"
            ImageRow.Cells.Add(Cell1)

            Cell1 = New TableCell
            Cell1.HorizontalAlign = HorizontalAlign.Right
            Cell1.VerticalAlign = VerticalAlign.Top
            Cell1.Text = "<input name=""btnNext"" id=""btnNext"" class=""imgBUTTON"" src=""graphics/btnRightArrow.gif"" alt=""Next"" style=""height:20pt;"" align=""right"" type=""image"" onclick=""return HandleNextClick();"" />"

            ImageRow.Cells.Add(Cell1)

            tblImages.Rows.Add(ImageRow)
        End If

        sImagetype = "0"  'show the mug shot

        'Display the images
        BackgroundString = "style=""border-style: solid; border-color: #33ccff;"""
        ' i walks the result list from DisplayPosition, one cell at a time. For example, with
        ' DisplayPosition 9 and 12 results, the first row shows results 9 to 12; i is then 13, so
        ' the outer check exits before a second row is created.
        i = m_SearchSession.Results.DisplayPosition
        For OuterIndex = 1 To PageSetWidth
            If i > m_SearchSession.Results.Count Or OuterIndex > PageSetWidth Then
                Exit For
            End If
            ImageRow = New TableRow
            ImageRow.VerticalAlign = VerticalAlign.Top
            'get the next row
            For j = 1 To PageSetHeight
                If i > m_SearchSession.Results.Count Then
                    Exit For
                End If

                SResult = m_SearchSession.Results.Item(i)
                Cell1 = New TableCell
                Cell1.HorizontalAlign = HorizontalAlign.Left
                Cell1.VerticalAlign = VerticalAlign.Top
                Cell1.Width = 220

                'Display a mugshot...
                ImageUrl = cDisplay.ImageSource(SResult.O_ID, sImagetype, "0", "0", "0", "0", "0", "0", "0", "0")
                Cell1.Text = "<img alt=""image"" src=""" & ImageUrl & """ height=""200pt"" />"

                For NumColumns = 1 To SResult.FieldVals.Count

                    FieldVal = SResult.FieldVals.Item(NumColumns)
                    ' The prompt and value are HTML-encoded before being placed in the cell. Trim
                    ' drops the joining space when one of the two is empty.
                    Cell1.Text = Cell1.Text + "<br/><span class=""spanWhite"">" + Server.HtmlEncode(Trim(FieldVal.Prompt + " " + FieldVal.FieldVal)) + "</span>"
                Next

                'add links for viewing searched info
                Cell1.Text = Cell1.Text & "<br/><a target=""_top"" href=""DataImage.aspx?R_ID=" & modGUID.StripBrackets(SResult.R_ID) & "&D_ID=" & _
                    modGUID.StripBrackets(SResult.D_ID) & "&ReturnPage=Search.aspx"">Data and Images</a>"
                'add link to add selected record to probe display list
                Cell1.Text = Cell1.Text & "<br/><a target=""_top"" href=""ProbeAdd.aspx?R_ID=" & modGUID.StripBrackets(SResult.R_ID) & "&D_ID=" & _
                    modGUID.StripBrackets(SResult.D_ID) & "&O_ID=" & modGUID.StripBrackets(SResult.O_ID) & "&SS_ID=" & modGUID.StripBrackets(m_Session.SS_ID()) & _
                    """>Add To Probes</a>"
                ImageRow.Cells.Add(Cell1)
                i = i + 1
            Next
            tblImages.Rows.Add(ImageRow)
        Next OuterIndex

    End Sub

    ''' <summary>
    ''' Pulls results through Prev and adds them to the session list until the list reaches
    ''' DisplayPosition + 7 entries or the search is Finished. For example, with DisplayPosition 9
    ''' and 8 loaded results, it needs 16, so it fetches up to 8 more. An empty O_ID marks the
    ''' search Finished, which ends the loop. It returns 1 on failure, with m_LastError set by
    ''' SearchGroup or by FillData.
    ''' </summary>
    Private Function GetNextSet(ByVal DisplayPosition As Integer) As Integer
        Dim iReturn As Integer
        Dim O_ID, R_ID As String
        Dim PageSetHeight As Integer = 4
        Dim PageSetWidth As Integer = 2
        Dim SearchGroup As clsPMISGroup

        ' Retrieve search results values if they have not previously been fetched
        Dim SResult As clsSResult

        GetNextSet = 1

        SearchGroup = m_SearchSession.SearchObject
        While Not m_SearchSession.Finished And ((DisplayPosition + (PageSetWidth * PageSetHeight - 1)) > m_SearchSession.Results.Count)

            'We need to get the next O_ID
            iReturn = SearchGroup.Prev(O_ID, R_ID)
            If iReturn <> 0 Then
                m_LastError = SearchGroup.LastError
                Exit Function
            End If

            If O_ID <> "" Then
                SResult = New clsSResult
                SResult.O_ID = O_ID

                iReturn = FillData(SResult)

                If iReturn <> 0 Then
                    Exit Function
                End If

                m_SearchSession.Results.Add(SResult)
            Else
                m_SearchSession.Finished = True
            End If
        End While

        GetNextSet = 0
    End Function

    ''' <summary>
    ''' Completes a result whose only known value is O_ID. It looks up the result's R_ID and D_ID
    ''' and, when "DataProc" is set, adds the non-empty values from the first row that procedure
    ''' returns as prompt/value pairs. DataValuesNeeded is then cleared, so each result is looked up
    ''' once. It returns 1, with m_LastError set, on any failure or runtime error.
    ''' </summary>
    Private Function FillData(ByRef oResult As clsSResult) As Integer
        Dim RecDBO As clsPMObjectDB
        Dim rc As Integer
        Dim ColCount, i As Integer
        Dim Columns(), Data() As String
        Dim FieldVal As clsFieldVal

        FillData = 1
        On Error GoTo DataError
        ' If we already have the data needed to complete the image record, exit
        If oResult.DataValuesNeeded = False Then
            FillData = 0
            Exit Function
        End If

        RecDBO = New clsPMObjectDB

        With RecDBO
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        rc = RecDBO.RetrieveR_ID_D_ID(oResult.O_ID, oResult.R_ID, oResult.D_ID)
        If rc <> 0 Then
            m_LastError = RecDBO.LastError
            Exit Function
        End If

        'if the data proc has been filled in, we hit the db....
        If Len(Session("DataProc")) > 0 Then
            ' GetData returns its row count through the last argument, so ColCount here counts
            ' rows, and the block below runs only when at least one row came back.
            rc = GetData(Session("DataProc"), oResult.O_ID, oResult.R_ID, oResult.D_ID, Columns, Data, ColCount)
            If rc <> 0 Then
                Exit Function
            End If

            'see if there are any data
            If ColCount > 0 Then

                'Now we tack on any columns in the data name property, but first, make sure they are not empty
                For i = 0 To UBound(Columns) - 1
                    If Len(Data(i)) > 0 Then
                        FieldVal = New clsFieldVal
                        'Put the column's prompt in...
                        FieldVal.Prompt = Columns(i)
                        'And now put all the data in...
                        FieldVal.FieldVal = Data(i)
                        'Add the FieldVal to our helper...
                        oResult.FieldVals.Add(FieldVal)
                    End If
                Next i
            End If
            oResult.DataValuesNeeded = False
        Else
            oResult.DataValuesNeeded = False
        End If

        FillData = 0
        Exit Function
DataError:
        m_LastError = "FillData failed. " & Err.Description
    End Function

    ''' <summary>
    ''' Runs the named procedure with O_ID, R_ID and D_ID as its three parameters. It returns the
    ''' column names in Columns and every row in Data, flattened row by row. With 2 columns, row 1
    ''' column 0 sits at Data(2). Every failure after a successful connect disconnects before
    ''' returning 1, with m_LastError set from the database object.
    ''' </summary>
    Private Function GetData(ByRef DataProc As String, ByRef O_ID As String, ByRef R_ID As String, ByRef D_ID As String, _
                        ByRef Columns() As String, ByRef Data() As String, ByRef NumRows As Integer) As Integer

        Dim oDB As DB.DB, rc As Integer
        Dim i As Long, ColCount As Long
        Dim eof As Boolean
        Dim DSN, DBUser, DBPass As String

        GetData = 1
        oDB = New DB.DB

        'Make connection to database
        DSN = Session("DSN")
        DBUser = Session("DBUserName")
        DBPass = Session("DBPassword")

        rc = oDB.Connect(DSN, DBUser, DBPass)
        If rc <> 0 Then
            m_LastError = oDB.LastError
            Exit Function
        End If

        ' This is the ODBC call escape, with one placeholder per parameter. Parameters are
        ' numbered from 0 in SetParameterByNumber.
        rc = oDB.OpenQuery("{call " & DataProc & "(?, ?, ?)}")
        If rc <> 0 Then
            m_LastError = oDB.LastError
            oDB.Disconnect()
            Exit Function
        End If

        oDB.SetParameterByNumber(0, O_ID, 128, "")
        oDB.SetParameterByNumber(1, R_ID, 128, "")
        oDB.SetParameterByNumber(2, D_ID, 128, "")

        rc = oDB.RetrieveQuery
        If rc <> 0 Then
            m_LastError = oDB.LastError
            oDB.Disconnect()
            Exit Function
        End If

        ColCount = oDB.ColumnCount

        'dimension the columns array and load it up...
        ReDim Columns(ColCount)
        For i = 0 To ColCount - 1
            Columns(i) = oDB.GetColumnName(i)
        Next i

        NumRows = 0
        rc = oDB.GetNext(eof)
        If rc <> 0 Then
            m_LastError = oDB.LastError
            oDB.Disconnect()
            Exit Function
        End If

        ' When the query returns no rows, Data is never sized and NumRows stays 0.
        While Not eof

            'Add another row to our data array...
            ReDim Preserve Data((NumRows + 1) * ColCount)
            For i = 0 To ColCount - 1
                Data(NumRows * ColCount + i) = oDB.GetColumnByNumber(i)
            Next i
            NumRows = NumRows + 1

            rc = oDB.GetNext(eof)
            If rc <> 0 Then
                m_LastError = oDB.LastError
                oDB.Disconnect()
                Exit Function
            End If
        End While
        oDB.Disconnect()

        GetData = 0

    End Function

    ''' <summary>
    ''' Moves back one page of eight results, stopping at 1, then redraws. From position 17 it goes
    ''' to 9; from 5 it goes to 1, because 5 - 8 is below 1.
    ''' </summary>
    Public Sub DisplayPrev()

        GetSearchSessionState()
        ' If no results, display no results.
        If m_SearchSession.Results.Count <= 0 Then
            DisplayImages()
            Exit Sub
        End If

        If m_SearchSession.Results.DisplayPosition > 1 Then
            ' set page back 2 rows except if at beginning of list
            If m_SearchSession.Results.DisplayPosition - 8 >= 1 Then
                m_SearchSession.Results.DisplayPosition = m_SearchSession.Results.DisplayPosition - 8
            Else    'otherwise go to beginning of list
                m_SearchSession.Results.DisplayPosition = 1
            End If
        End If

        DisplayImages()

    End Sub

    ''' <summary>
    ''' Moves forward one page of eight when that page is already loaded, or when fetching more
    ''' results makes it available. Otherwise it redraws the current page. For example, at position
    ''' 1 with 8 results and the search not finished, it fetches until at least 9 results exist or
    ''' the search ends. Only when a 9th result arrives does the position move to 9.
    ''' </summary>
    Private Sub DisplayNext()
        Dim iReturn As Integer

        GetSearchSessionState()
        ' If no results, display no results.
        If m_SearchSession.Results.Count <= 0 Then
            DisplayImages()
            Exit Sub
        End If

        ' If at end of list, display to end of list
        If m_SearchSession.Finished AndAlso (m_SearchSession.Results.DisplayPosition + 8 > m_SearchSession.Results.Count) Then
            DisplayImages()
            Exit Sub
        End If

        If (m_SearchSession.Results.DisplayPosition + 8 <= m_SearchSession.Results.Count) Then
            m_SearchSession.Results.DisplayPosition = m_SearchSession.Results.DisplayPosition + 8
            DisplayImages()
            Exit Sub
        End If

        'OK, we need to get the next set...
        If Not m_SearchSession.Finished Then
            ' GetNextSet stops at DisplayPosition + 15 loaded results here, which is enough for
            ' the whole of the next page.
            iReturn = GetNextSet(m_SearchSession.Results.DisplayPosition + 8)
            If iReturn <> 0 Then
                SetErrorMessage(m_LastError, False)
                DisplayImages()

                Exit Sub
            End If
        End If

        If (m_SearchSession.Results.DisplayPosition + 8 <= m_SearchSession.Results.Count) Then
            m_SearchSession.Results.DisplayPosition = m_SearchSession.Results.DisplayPosition + 8
            DisplayImages()
            Exit Sub
        Else
            DisplayImages()
            Exit Sub
        End If

    End Sub

    Public Sub NextImage_Click(ByVal sender As Object, ByVal e As EventArgs)
        DisplayNext()
    End Sub

    Public Sub PrevImage_Click(ByVal sender As Object, ByVal e As EventArgs)
        DisplayPrev()
    End Sub

    ''' <summary>
    ''' Deletes the current search before returning to Session.aspx.
    ''' </summary>
    Private Sub btnSession_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSession.Click
        ' Reset search values before returning to session page
        GetSearchSessionState()

        Reset_Search()

        Response.Redirect("Session.aspx", True)
    End Sub

    ''' <summary>
    ''' Makes the database chosen in the drop-down the remembered default, and writes it to the
    ''' hidden field that Save and Relational_Click read. The old search is then deleted, and a
    ''' default search is set up for the new database, which also repoints the form frame.
    ''' </summary>
    Private Sub lstDatabases_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstDatabases.SelectedIndexChanged
        Dim iReturn As Integer
        ' user selected a database in the datbase drop down list.
        ' reset search values and reload chosen database's search form as default

        Dim CurrentD_ID As String = lstDatabases.SelectedValue
        Session("SearchD_ID") = CurrentD_ID

        GetSearchSessionState()
        ' For screens where database is selected on search form,  capture the database that the 
        ' user selected so that it will still be the default in the list box after the screen is reset
        ' In addition, set it to the text field which stores the default D_ID for the modular line item 
        ' template check boxes to be saved again on return from a search results screen, to the selected database's defaults are retrieved

        txttempD_ID.Value = CurrentD_ID
        GetDBList()
        iReturn = Reset_Search()
        iReturn = SetDefaultSearch(CurrentD_ID)
    End Sub
End Class
