' Shows a probe image next to one match from a combined result list, and lets the user page
' through the matches, switch list type, mark or unmark a match for review, print the pair, or
' leave. Per-user state lives in a clsSession kept under the "SessionState" key. Each handler
' first calls GetResultList to pick up the cached list for the selected type, reloads it through
' GetCompleteResults when its ReQueryNeeded flag is set, moves DisplayPosition, and then calls
' DisplayCurrent to redraw. The query-string values are copied into hidden fields on the first
' load so that postbacks can reuse them.
Option Strict Off
Option Explicit On

Imports System.Web.UI.WebControls

Public Class SideBySide
    Inherits clsBasePage

    ''' <summary>
    ''' Rebound from the ASP.NET session on each request by GetSessionState, so changes made to it
    ''' persist between postbacks.
    ''' </summary>
    Private m_Session As clsSession
    ''' <summary>
    ''' The list for the current type, taken from m_Session.GetCombinedResults, or an empty new list
    ''' when the session does not match or has no list for that type.
    ''' </summary>
    Private m_ResultList As clsResultList
    ''' <summary>
    ''' Shown in place of the probe or result image when there is nothing to display.
    ''' </summary>
    Private Const m_BlackImage As String = "graphics/black_blank.jpg"
    Private m_LastError As String

    ''' <summary>
    ''' Creates and stores a clsSession on first use, so later code can read m_Session without
    ''' checking for Nothing.
    ''' </summary>
    Private Sub GetSessionState()

        If Me.Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Me.Session("SessionState") = m_Session
        End If

        m_Session = CType(Me.Session("SessionState"), clsSession)

    End Sub

    ''' <summary>
    ''' Brackets are stripped from both IDs before they are compared, so "{abc}" matches "abc". On a
    ''' mismatch the list is empty and CombinedCurrentType is left unchanged.
    ''' </summary>
    Private Sub GetResultList(ByVal SS_ID As String, ByVal Type As Integer)
        GetSessionState()

        If modGUID.StripBrackets(m_Session.SS_ID) <> modGUID.StripBrackets(SS_ID) Then
            m_ResultList = New clsResultList
            Exit Sub
        End If

        m_Session.CombinedCurrentType = Type
        m_ResultList = m_Session.GetCombinedResults(Type)

        If m_ResultList Is Nothing Then
            m_ResultList = New clsResultList
        End If

    End Sub

    ''' <summary>
    ''' Runs once per request. All runtime errors go to ErrHandler, which rethrows them as a plain
    ''' exception carrying the error number and description.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrHandler

        ' Visitors who have not passed through the start page are sent there first.
        If Me.Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        ' The query string is read only on the first load. Postbacks use the hidden fields
        ' txtSS_ID, txtFP_ID and txtType instead.
        If Not Page.IsPostBack Then
            Logo.Src = CType(Me.Session("Logo"), String)
            If Me.Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            Dim SS_ID As String
            '*****************************************************************************
            SS_ID = Request.QueryString("SS_ID")
            txtSS_ID.Value = SS_ID
            '*****************************************************************************
            Dim FP_ID As String
            '*****************************************************************************
            FP_ID = Request.QueryString("FP_ID")
            txtFP_ID.Value = FP_ID
            '*****************************************************************************
            Dim Type As String
            '*****************************************************************************
            Type = Request.QueryString("Type")
            '*****************************************************************************
            If Me.Session("ReadOnly") = True Then
                btnMark.Enabled = False
            End If
            txtType.Value = Type
            ' FillTypes must run first: it sets m_Session, which DisplayProbe reads, and it
            ' selects the lstTypes entry whose value DisplayCurrent uses.
            FillTypes(SS_ID, txtType.Value)
            DisplayProbe()
            DisplayCurrent()
        End If
        Exit Sub

ErrHandler:
        Dim errnum As String
        Dim errdesc As String

        errnum = Err.Number
        errdesc = Err.Description
        Err.Clear()
        Throw New System.Exception("SideBySide.aspx Page_Load error:  " & errnum & " : " & errdesc)
    End Sub

    ''' <summary>
    ''' List values run from 1 to 5, so the session's CombinedCurrentType maps to index value minus
    ''' one. For example, type 3 selects index 2, "In All But One". The Type argument is converted
    ''' to an Integer on the call.
    ''' </summary>
    Private Sub FillTypes(ByVal SS_ID As String, ByVal Type As Integer)

        lstTypes.Items.Add(New ListItem("Above Minimum Threshold", 1))
        lstTypes.Items.Add(New ListItem("In All Results", 2))
        lstTypes.Items.Add(New ListItem("In All But One", 3))
        lstTypes.Items.Add(New ListItem("In All But Two", 4))
        lstTypes.Items.Add(New ListItem("Marked For Review", 5))

        GetSessionState()
        GetResultList(SS_ID, Type)

        lstTypes.SelectedIndex = m_Session.CombinedCurrentType - 1

    End Sub

    ''' <summary>
    ''' Reloads the list if it is stale, keeps DisplayPosition within 1..Count, and sets the status
    ''' text, the mark button and the result image.
    ''' </summary>
    Private Sub DisplayCurrent()
        Dim CombinedType As Integer
        Dim intReturn As Integer

        CombinedType = 1
        CombinedType = lstTypes.SelectedValue

        GetResultList(txtSS_ID.Value, CombinedType)

        ' ReQueryNeeded marks a cached list as out of date, for example after btnMark_Click
        ' changes the marked set.
        If m_ResultList.ReQueryNeeded Then
            intReturn = GetCompleteResults(CombinedType)
        End If

        '*******  main screen *****
        If m_ResultList.Count = 0 Then
            cellStatus.Text = ""
            btnMark.Visible = False
            btnMark.Text = ""
            ResultImage.ImageUrl = m_BlackImage
            Exit Sub
        End If

        ' Clamps the position. With Count 4, a position of 0 becomes 1 and a position of 7 becomes
        ' 4.
        If Not m_ResultList.DisplayPosition > 0 Then
            m_ResultList.DisplayPosition = 1
        ElseIf m_ResultList.DisplayPosition > m_ResultList.Count Then
            m_ResultList.DisplayPosition = m_ResultList.Count
        End If

        If m_ResultList.Count <= 0 Then
            cellStatus.Text = ""
        Else
            cellStatus.Text = CStr(m_ResultList.DisplayPosition) & " of " & CStr(m_ResultList.Count)
        End If

        btnMark.Visible = True
        ' Type 5 is the marked list, so the same button removes a mark there and adds one in every
        ' other list.
        If CombinedType = 5 Then
            btnMark.Text = "Remove from Review"
        Else
            btnMark.Text = "Mark for Review"
        End If

        Dim clsImage As New clsImageDisplay
        Dim Result As clsResult
        Dim strImage_ID As String

        With clsImage
            .DSN = CType(Me.Session("DSN"), String)
            .DBUserName = CType(Me.Session("DBUserName"), String)
            .DBPassword = CType(Me.Session("DBPassword"), String)
            .Site = CType(Me.Session("Site"), String)
            .UserName = CType(Me.Session("UserName"), String)
        End With
        strImage_ID = "0"

        ' The second argument passed to ImageSource is the string "0" held in strImage_ID.
        If m_ResultList.DisplayPosition <= m_ResultList.Count And m_ResultList.Count > 0 Then
            Result = m_ResultList.Item(m_ResultList.DisplayPosition)
            ResultImage.ImageUrl = clsImage.ImageSource(Result.O_ID, strImage_ID)
        Else
            ResultImage.ImageUrl = m_BlackImage
        End If
    End Sub

    ''' <summary>
    ''' Finds the probe by FP_ID, wrapping the hidden-field value in braces to match the session's
    ''' key form, and shows its image.
    ''' </summary>
    Private Sub DisplayProbe()
        Dim Probe As clsProbe
        Dim Current As String
        Dim clsImage As clsImageDisplay
        Dim ProbeList As clsProbeList

        ProbeList = m_Session.Probes

        If ProbeList.Count <= 0 Then
            ProbeImage.ImageUrl = m_BlackImage
            Exit Sub
        End If

        Probe = ProbeList.ItemByFP_ID("{" & txtFP_ID.Value & "}")

        Dim ID As String
        Dim strImage_ID As String
        ID = Probe.O_ID

        clsImage = New clsImageDisplay

        With clsImage
            .DSN = CType(Me.Session("DSN"), String)
            .DBUserName = CType(Me.Session("DBUserName"), String)
            .DBPassword = CType(Me.Session("DBPassword"), String)
            .Site = CType(Me.Session("Site"), String)
            .UserName = CType(Me.Session("UserName"), String)
        End With
        strImage_ID = "0"

        Current = clsImage.ImageSource(ID, strImage_ID)
        ProbeImage.ImageUrl = Current
    End Sub

    ''' <summary>
    ''' Fills m_ResultList from the database for the given type. Type 5 reads the marked set and the
    ''' other types read combined results. Returns 0 on success. On failure it returns 1, shows the
    ''' error, and leaves the list and its ReQueryNeeded flag unchanged, so the next call tries
    ''' again.
    ''' </summary>
    Private Function GetCompleteResults(ByVal CombinedType As Integer) As Integer
        Dim Columns() As String
        Dim RowCount As Integer
        Dim ColCount As Integer
        Dim Buffer() As String
        Dim Cnt As Integer
        Dim O_IDPos As Integer
        Dim DPos, RPos, PosPos, ScorePos As Integer
        Dim RowIndex As Integer
        Dim Result As clsResult
        Dim ColIndex As Integer
        Dim FRDB As New PMFRDB.clsPMFRDB
        Dim intReturn As Integer
        Dim intResult As Integer

        intReturn = 1

        With FRDB
            .DSN = CType(Me.Session("DSN"), String)
            .DBUserName = CType(Me.Session("DBUserName"), String)
            .DBPassword = CType(Me.Session("DBPassword"), String)
            .Site = CType(Me.Session("Site"), String)
            .UserName = CType(Me.Session("UserName"), String)
        End With

        If CombinedType = 5 Then
            intResult = FRDB.MarkedRetrieve(m_Session.SS_ID, Columns, Buffer, RowCount)
        Else
            intResult = FRDB.CombineResultsRetrieve(m_Session.SS_ID, CombinedType, Columns, Buffer, RowCount)
        End If
        If intResult <> 0 Then
            m_LastError = FRDB.LastError
            lblError.Text = m_LastError
            lblError.Visible = True
            Return intReturn
        End If

        ' UBound gives the highest index, so a result with five columns gives ColCount 4.
        ColCount = UBound(Columns)

        ' Finds each field's offset by column name, so the query's column order does not matter.
        For Cnt = 0 To ColCount
            If Columns(Cnt) = "O_ID" Then
                O_IDPos = Cnt
            ElseIf Columns(Cnt) = "Pos" Then
                PosPos = Cnt
            ElseIf Columns(Cnt) = "Score" Then
                ScorePos = Cnt
            ElseIf Columns(Cnt) = "R_ID" Then
                RPos = Cnt
            ElseIf Columns(Cnt) = "D_ID" Then
                DPos = Cnt
            End If
        Next Cnt

        ' The list object is the one cached in the session, so clearing and refilling it updates
        ' the session's copy.
        m_ResultList.Clear()

        ' Buffer is one flat array. Each row's fields are read at ColIndex plus the column offset,
        ' and ColIndex is advanced by ColCount after each row.
        For RowIndex = 0 To RowCount - 1
            Result = New clsResult
            With Result
                .D_ID = Buffer((ColIndex + DPos))
                .O_ID = Buffer((ColIndex + O_IDPos))
                .R_ID = Buffer((ColIndex + RPos))
                .Score = Buffer((ColIndex + ScorePos))
            End With

            m_ResultList.Add(Result)
            ColIndex = ColIndex + ColCount
        Next RowIndex

        m_ResultList.ReQueryNeeded = False
        Return 0

    End Function


    ''' <summary>
    ''' Moves back one place only when the position is above 1. The list is not reloaded here.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrev.Click

        Dim CombinedType As Integer

        CombinedType = 1

        CombinedType = lstTypes.SelectedValue
        GetResultList(txtSS_ID.Value, CombinedType)

        If m_ResultList.Count <= 0 Then
            Exit Sub
        End If

        If m_ResultList.DisplayPosition - 1 >= 1 Then
            m_ResultList.DisplayPosition = m_ResultList.DisplayPosition - 1
            DisplayCurrent()
        End If
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click

        Dim CombinedType As Integer
        Dim intReturn As Integer

        CombinedType = 1

        CombinedType = lstTypes.SelectedValue
        GetResultList(txtSS_ID.Value, CombinedType)

        ' A stale list is reloaded before the bounds check, so Count is current when the position
        ' moves forward.
        If m_ResultList.ReQueryNeeded Then
            intReturn = GetCompleteResults(CombinedType)
        End If
        If m_ResultList.DisplayPosition + 1 <= m_ResultList.Count Then
            m_ResultList.DisplayPosition = m_ResultList.DisplayPosition + 1
            DisplayCurrent()
        End If
    End Sub

    ''' <summary>
    ''' DisplayCurrent reads the new selection, loads that type's list, and keeps that list's own
    ''' stored position.
    ''' </summary>
    Private Sub lstTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTypes.SelectedIndexChanged
        DisplayCurrent()
    End Sub

    Private Sub btnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReturn.Click
        GetSessionState()

        ' Without a session ID there is no session view to return to, so the user goes back to the
        ' start page.
        If Len(m_Session.SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        '*** return to SessionDisplay.aspx with same record displayed
        Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
    End Sub

    ''' <summary>
    ''' The script is written into the response and closes the top-level browser window.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</" & "script>")
    End Sub

    ''' <summary>
    ''' Adds or removes a review mark for the result being shown, based on the selected type.
    ''' </summary>
    Private Sub btnMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMark.Click
        Dim Result As clsResult
        Dim clsDB As New PMFRDB.clsPMFRDB
        Dim CombinedType As Integer
        Dim intReturn As Integer
        Dim ReqID As String

        CombinedType = 1

        CombinedType = lstTypes.SelectedValue
        GetResultList(txtSS_ID.Value, CombinedType)

        If m_ResultList.ReQueryNeeded Then
            intReturn = GetCompleteResults(CombinedType)
        End If
        ' An empty list has nothing to mark, so the display is just refreshed.
        If Me.m_ResultList.Count <= 0 Then
            DisplayCurrent()
            Exit Sub
        End If

        With clsDB
            .DSN = CType(Me.Session("DSN"), String)
            .DBUserName = CType(Me.Session("DBUserName"), String)
            .DBPassword = CType(Me.Session("DBPassword"), String)
            .Site = CType(Me.Session("Site"), String)
            .UserName = CType(Me.Session("UserName"), String)
        End With

        Result = m_ResultList.Item(m_ResultList.DisplayPosition)
        ' Marking inserts the result's score, R_ID and D_ID along with its O_ID. Unmarking needs
        ' only the session ID and O_ID.
        If Not Result Is Nothing Then
            If CombinedType = 5 Then
                intReturn = clsDB.MarkedDelete(m_Session.SS_ID, Result.O_ID)
            Else
                intReturn = clsDB.MarkedInsert(m_Session.SS_ID, Result.O_ID, _
                             Result.Score, Result.R_ID, Result.D_ID, ReqID)

            End If
            If intReturn <> 0 Then
                lblError.Text = clsDB.LastError
                lblError.Visible = True
                Exit Sub
            End If
        End If

        ' The marked list (type 5) is flagged so that it is reloaded the next time it is read. The
        ' other lists are unchanged.
        Dim Results As clsResultList
        Results = m_Session.GetCombinedResults(5)
        Results.ReQueryNeeded = True

        ' Only the marked view changes after a mark or unmark, so only that view is redrawn.
        If CombinedType = 5 Then
            DisplayCurrent()
        End If

    End Sub

    ''' <summary>
    ''' Sends the probe and current result O_IDs to the print page, along with the return page,
    ''' session, probe and txtType values, so the print page can come back here.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim CombinedType As Integer = 1

        CombinedType = lstTypes.SelectedValue
        GetResultList(txtSS_ID.Value, CombinedType)

        If m_ResultList.Count <= 0 Then
            Exit Sub
        End If

        Dim Result As clsResult
        Dim ProbeImages As clsProbeList
        Dim Probe As clsProbe

        Result = m_ResultList.Item(m_ResultList.DisplayPosition)

        ProbeImages = m_Session.Probes

        If ProbeImages.Count <= 0 Then
            Exit Sub
        End If

        Probe = ProbeImages.ItemByFP_ID("{" & txtFP_ID.Value & "}")

        Dim ID As String

        ID = Probe.O_ID

        'Do not change the name of 'Print.aspx?PrintReturnPage=SideBySide&PrintType=ComparisonPrint&O_ID1=" & ID & "&O_ID2=" & Result.O_ID & "&SS_ID="
        Response.Redirect("Print.aspx?PrintReturnPage=SideBySide&PrintType=ComparisonPrint&O_ID1=" & _
                          Probe.O_ID & "&O_ID2=" & Result.O_ID & "&SS_ID=" & txtSS_ID.Value & _
                          "&FP_ID=" & txtFP_ID.Value & "&CombinedType=" & txtType.Value, True)

    End Sub

    ''' <summary>
    ''' Jumps to position 1 and redraws only if not already there. The list is not reloaded.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFirst.Click
        Dim CombinedType As Integer

        CombinedType = 1

        CombinedType = lstTypes.SelectedValue
        GetResultList(txtSS_ID.Value, CombinedType)
        If m_ResultList.Count <= 0 Then
            Exit Sub
        End If

        If m_ResultList.DisplayPosition > 1 Then
            m_ResultList.DisplayPosition = 1
            DisplayCurrent()
        End If
    End Sub

    ''' <summary>
    ''' The empty check runs on the cached list before any reload. The reload then fixes Count
    ''' before the move to the last position.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click

        Dim CombinedType As Integer
        Dim intReturn As Integer

        CombinedType = 1

        CombinedType = lstTypes.SelectedValue
        GetResultList(txtSS_ID.Value, CombinedType)
        If m_ResultList.Count <= 0 Then
            Exit Sub
        End If

        If m_ResultList.ReQueryNeeded Then
            intReturn = GetCompleteResults(CombinedType)
        End If
        If m_ResultList.DisplayPosition < m_ResultList.Count Then
            m_ResultList.DisplayPosition = m_ResultList.Count
            DisplayCurrent()
        End If
    End Sub

End Class
