' Shows one page of images linked to a chosen object, with per-image action links, and lets the
' user page through them with first, previous, next and last buttons. The list of linked objects
' is kept in session, one entry per O_ID, so paging on postback reuses it. The list is refilled
' from the database whenever it is flagged for requery. Query-string values are copied into hidden
' inputs on the first request so the paging handlers can read them after a postback. Each redraw
' first blanks and sizes all fifteen slots with DisplayBlank, then fills the visible ones in
' DisplayCurrent.
Imports System.Web.Services
Imports System.Web.UI.WebControls
Imports System.IO
Imports PhotoManager
Imports PhotoManagerCommon

''' <summary>
''' Page code-behind whose state between requests lives in Session and in the hidden inputs declared
''' below, not in its member fields, which are rebuilt on every request.
''' </summary>
Public Class LinkedImages
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Per-session collection of linked-image entries keyed by O_ID, loaded from
    ''' Session("LinkedImagesList") by GetLinkedImagesList on each request.
    ''' </summary>
    Private m_LinkedImagesList As clsLinkedImagesList
    ''' <summary>
    ''' Entry of m_LinkedImagesList for the current O_ID, set by GetResultList.
    ''' </summary>
    Private m_LinkedImages As clsLinkedImages
    ''' <summary>
    ''' Result list of the current entry; it holds the results, the 1-based DisplayPosition of the
    ''' first slot and the ReQueryNeeded flag. It is Nothing until GetResultList has run, so every
    ''' handler calls that first.
    ''' </summary>
    Private m_ResultList As clsResultList
    ''' <summary>
    ''' Image URL put into every slot that has no result to show, so empty slots render as a blank
    ''' tile instead of a broken image.
    ''' </summary>
    Private Const m_BlackImage As String = "graphics/black_blank.jpg"
    ''' <summary>
    ''' Text of the last failure from GetCompleteResults or a data object, shown HTML-encoded in the
    ''' status cell.
    ''' </summary>
    Dim m_LastError As String
    ''' <summary>
    ''' Number of slot controls declared on the page (Image1 to Image15 and their cells); loops stop
    ''' here so an index never goes past the last declared slot.
    ''' </summary>
    Dim m_MaxNumImages As Integer = 15

    ''' <summary>
    ''' Ensures the session holds a list, creating an empty one on the first request of the session,
    ''' then points m_LinkedImagesList at the object stored in Session.
    ''' </summary>
    Private Sub GetLinkedImagesList()
        If (Session("LinkedImagesList") Is Nothing) Then
            m_LinkedImagesList = New clsLinkedImagesList
            Session("LinkedImagesList") = m_LinkedImagesList
        End If
        ' Read back from Session on both paths so later changes are made to the object the session
        ' keeps.
        m_LinkedImagesList = Session("LinkedImagesList")
    End Sub

    ''' <summary>
    ''' Finds or creates the session entry for O_ID and exposes its result list through
    ''' m_ResultList.
    ''' </summary>
    Private Sub GetResultList(ByVal O_ID As String, ByVal R_ID As String, ByVal D_ID As String, ByVal Score As String)
        GetLinkedImagesList()
        ' Lookup is by O_ID alone, so the R_ID, D_ID and Score arguments only take effect when the
        ' entry is first created; a later visit with the same O_ID keeps the earlier values.
        m_LinkedImages = m_LinkedImagesList.ItemByO_ID(O_ID)
        ' New entry: record the identifiers it was built from and add it to the session list so
        ' postbacks find it again.
        If (m_LinkedImages Is Nothing) Then
            m_LinkedImages = New clsLinkedImages
            m_LinkedImages.O_ID = O_ID
            m_LinkedImages.R_ID = R_ID
            m_LinkedImages.D_ID = D_ID
            m_LinkedImages.Score = Score
            m_LinkedImagesList.Add(m_LinkedImages)
            m_ResultList = m_LinkedImages.ResultList
        Else
            ' Existing entry: reuse its result list, including its DisplayPosition, so the user
            ' returns to the page they were on.
            m_ResultList = m_LinkedImages.ResultList()
        End If
    End Sub

    ''' <summary>
    ''' Server controls bound from the page markup; names ending 1 to 15 form the fifteen image
    ''' columns that DisplayCurrent and DisplayBlank address by index.
    ''' </summary>
    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents frmLinkedImages As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblResult As System.Web.UI.WebControls.Table
    Protected WithEvents rowDescription As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellDescription As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellReturn As System.Web.UI.WebControls.TableCell
    Protected WithEvents rowImages As System.Web.UI.WebControls.TableRow
    ''' <summary>
    ''' Each numbered column pairs an image with a cell in the compare, chart, data-image, mark,
    ''' add-probe and lineup rows below it; all seven share the same number.
    ''' </summary>
    Protected WithEvents cellImage1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image2 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image3 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image4 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image5 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image6 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image7 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image8 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image9 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image10 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image11 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image12 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image13 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image14 As System.Web.UI.WebControls.Image
    Protected WithEvents cellImage15 As System.Web.UI.WebControls.TableCell
    Protected WithEvents Image15 As System.Web.UI.WebControls.Image
    Protected WithEvents rowCompare As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellCompare1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellCompare15 As System.Web.UI.WebControls.TableCell
    Protected WithEvents rowChart As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellChart1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellChart15 As System.Web.UI.WebControls.TableCell
    Protected WithEvents rowDataImage As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellDataImage1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellDataImage15 As System.Web.UI.WebControls.TableCell
    Protected WithEvents rowMark As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellMark1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellMark15 As System.Web.UI.WebControls.TableCell
    Protected WithEvents rowAddProbe As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellAddProbe1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellAddProbe15 As System.Web.UI.WebControls.TableCell
    Protected WithEvents rowLineup As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellLineup1 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup2 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup3 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup4 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup5 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup6 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup7 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup8 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup9 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup10 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup11 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup12 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup13 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup14 As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellLineup15 As System.Web.UI.WebControls.TableCell
    ''' <summary>
    ''' Status row: the position text sits between the first/previous and next/last paging buttons.
    ''' </summary>
    Protected WithEvents rowStatus As System.Web.UI.WebControls.TableRow
    Protected WithEvents cellPrev As System.Web.UI.WebControls.TableCell
    Protected WithEvents btnFirst As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnPrev As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cellStatus As System.Web.UI.WebControls.TableCell
    Protected WithEvents cellNext As System.Web.UI.WebControls.TableCell
    Protected WithEvents btnLast As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnNext As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Hidden inputs hold the query-string values from the first request, because postbacks from
    ''' the paging buttons carry no query string.
    ''' </summary>
    Protected WithEvents txtSS_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtFP_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDF_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtResultType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtD_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtR_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtO_ID As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Type selects the return link target and the per-row limits in GetNumImages; Score is carried
    ''' through to the mark and add-probe links.
    ''' </summary>
    Protected WithEvents txtType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtScore As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' The first request reads the query string, stores it, records the linked view and draws the
    ''' page; postbacks do nothing here and leave drawing to the paging button handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SS_ID As String
        Dim FP_ID As String
        Dim DF_ID As String
        Dim ResultType As String
        Dim R_ID As String
        Dim D_ID As String
        Dim O_ID As String
        Dim Type As String
        Dim Score As String

        ' Each query-string value is kept both in a local and in its hidden input; later code
        ' reads only the hidden inputs.
        If (Not Page.IsPostBack) Then
            SS_ID = Request.QueryString("SS_ID")
            txtSS_ID.Value = SS_ID
            FP_ID = Request.QueryString("FP_ID")
            txtFP_ID.Value = FP_ID
            DF_ID = Request.QueryString("DF_ID")
            txtDF_ID.Value = DF_ID
            ResultType = Request.QueryString("ResultType")
            txtResultType.Value = ResultType
            R_ID = Request.QueryString("R_ID")
            txtR_ID.Value = R_ID
            D_ID = Request.QueryString("D_ID")
            txtD_ID.Value = D_ID
            O_ID = Request.QueryString("O_ID")
            txtO_ID.Value = O_ID
            Type = Request.QueryString("Type")
            txtType.Value = Type
            Score = Request.QueryString("Score")
            txtScore.Value = Score

            'If we don't remember the list, then this just runs down
            'the path and nothing really happens, but if we do, then
            'we will store the linked list in the data filter and that
            'value will be used by the linked list can be returned to
            'the user when they come back to this screen.
            RememberLinkedList()

            ' Draws starting from whatever DisplayPosition the session result list already has for
            ' this O_ID.
            DisplayCurrent()
        End If
    End Sub

    ''' <summary>
    ''' Redraws the page from m_ResultList: blanks all slots, loads the list, requeries it if
    ''' flagged, builds the return link, clamps the position and fills each visible slot with the
    ''' image and the links allowed by session settings.
    ''' </summary>
    Private Sub DisplayCurrent()
        Dim i As Integer
        Dim NumImages As Integer
        Dim ReturnCode As Integer
        Dim CompareCellImages As System.Web.UI.WebControls.TableCell
        Dim ChartCellImages As System.Web.UI.WebControls.TableCell
        Dim DataImageCellImages As System.Web.UI.WebControls.TableCell
        Dim MarkCellImages As System.Web.UI.WebControls.TableCell
        Dim AddProbeCellImages As System.Web.UI.WebControls.TableCell
        Dim LineupCellImages As System.Web.UI.WebControls.TableCell
        Dim CurrentImage As System.Web.UI.WebControls.Image
        Dim ImageDisplay As clsImageDisplay
        Dim txtPosition As String
        Dim CurrentResult As clsResult
        Dim HasLineup As String

        ' Blanking first resets all fifteen slots and hides those past GetNumImages, so slots the
        ' loop below skips never keep stale links.
        DisplayBlank()
        ' The session list must be loaded before any of its members are read below.
        GetResultList(txtO_ID.Value, txtR_ID.Value, txtD_ID.Value, txtScore.Value)

        ' ReturnCode stays 0 when no requery is needed, so the error check below passes.
        If (m_ResultList.ReQueryNeeded) Then
            ReturnCode = GetCompleteResults()
        End If

        ' The return link is built before the error check so the user can still leave the page
        ' when loading fails.
        If (txtType.Value = "Results") Then
            cellReturn.Text = "<a target=""_self"" href=""Results.aspx?SS_ID=" & Server.UrlEncode(txtSS_ID.Value) &
                              "&FP_ID=" & Server.UrlEncode(txtFP_ID.Value) &
                              "&DF_ID=" & Server.UrlEncode(txtDF_ID.Value) &
                              "&ResultType=" & Server.UrlEncode(txtResultType.Value) &
                              """>Return</a>"
        ElseIf (txtType.Value = "CombinedResults") Then
            ' The combined view's return link carries only SS_ID; the results view also needs
            ' FP_ID, DF_ID and ResultType.
            cellReturn.Text = "<a target=""_self"" href=""CombinedResults.aspx?SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & """>Return</a>"
        Else
            ' Any other Type, including the empty value from a missing query parameter, gives no
            ' return link.
            cellReturn.Text = ""
        End If

        ' On failure the slots stay blank from DisplayBlank and only the encoded error text is
        ' shown.
        If (ReturnCode <> 0) Then
            cellStatus.Text = Server.HtmlEncode(m_LastError)
            Exit Sub
        End If

        ' An empty list shows blank slots with an empty status line.
        If (m_ResultList.Count = 0) Then
            DisplayBlank()
            Exit Sub
        End If

        ' Clamps the 1-based position into 1..Count, for example after the list shrank on requery:
        ' a position of 19 with 14 results becomes 14.
        If (m_ResultList.DisplayPosition <= 0) Then
            m_ResultList.DisplayPosition = 1
        ElseIf (m_ResultList.DisplayPosition > m_ResultList.Count) Then
            m_ResultList.DisplayPosition = m_ResultList.Count
        End If

        If (m_ResultList.Count > 0) Then
            cellStatus.Text = m_ResultList.DisplayPosition & " of " & m_ResultList.Count
        Else
            cellStatus.Text = ""
        End If

        ' Data access settings come from session values; the display object is built once and
        ' reused for every slot.
        ImageDisplay = New clsImageDisplay
        With ImageDisplay
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        ' Always passed as "0" to ImageSource for every slot.
        txtPosition = "0"

        ' Slot count for the current screen width and view type, the same value DisplayBlank used
        ' to decide which slots stay visible.
        NumImages = GetNumImages()

        ' The extra check against m_MaxNumImages keeps i within the fifteen declared slots even if
        ' GetNumImages returned more.
        For i = 0 To NumImages - 1
            If i >= m_MaxNumImages Then
                Exit For
            End If
            ' Maps the zero-based slot index to that column's image and six link cells; the If
            ' chain stands in for indexing the numbered controls.
            If (i = 0) Then
                CurrentImage = Image1
                CompareCellImages = cellCompare1
                ChartCellImages = cellChart1
                DataImageCellImages = cellDataImage1
                MarkCellImages = cellMark1
                AddProbeCellImages = cellAddProbe1
                LineupCellImages = cellLineup1
            ElseIf (i = 1) Then
                CurrentImage = Image2
                CompareCellImages = cellCompare2
                ChartCellImages = cellChart2
                DataImageCellImages = cellDataImage2
                MarkCellImages = cellMark2
                AddProbeCellImages = cellAddProbe2
                LineupCellImages = cellLineup2
            ElseIf (i = 2) Then
                CurrentImage = Image3
                CompareCellImages = cellCompare3
                ChartCellImages = cellChart3
                DataImageCellImages = cellDataImage3
                MarkCellImages = cellMark3
                AddProbeCellImages = cellAddProbe3
                LineupCellImages = cellLineup3
            ElseIf (i = 3) Then
                CurrentImage = Image4
                CompareCellImages = cellCompare4
                ChartCellImages = cellChart4
                DataImageCellImages = cellDataImage4
                MarkCellImages = cellMark4
                AddProbeCellImages = cellAddProbe4
                LineupCellImages = cellLineup4
            ElseIf (i = 4) Then
                CurrentImage = Image5
                CompareCellImages = cellCompare5
                ChartCellImages = cellChart5
                DataImageCellImages = cellDataImage5
                MarkCellImages = cellMark5
                AddProbeCellImages = cellAddProbe5
                LineupCellImages = cellLineup5
            ElseIf (i = 5) Then
                CurrentImage = Image6
                CompareCellImages = cellCompare6
                ChartCellImages = cellChart6
                DataImageCellImages = cellDataImage6
                MarkCellImages = cellMark6
                AddProbeCellImages = cellAddProbe6
                LineupCellImages = cellLineup6
            ElseIf (i = 6) Then
                CurrentImage = Image7
                CompareCellImages = cellCompare7
                ChartCellImages = cellChart7
                DataImageCellImages = cellDataImage7
                MarkCellImages = cellMark7
                AddProbeCellImages = cellAddProbe7
                LineupCellImages = cellLineup7
            ElseIf (i = 7) Then
                CurrentImage = Image8
                CompareCellImages = cellCompare8
                ChartCellImages = cellChart8
                DataImageCellImages = cellDataImage8
                MarkCellImages = cellMark8
                AddProbeCellImages = cellAddProbe8
                LineupCellImages = cellLineup8
            ElseIf (i = 8) Then
                CurrentImage = Image9
                CompareCellImages = cellCompare9
                ChartCellImages = cellChart9
                DataImageCellImages = cellDataImage9
                MarkCellImages = cellMark9
                AddProbeCellImages = cellAddProbe9
                LineupCellImages = cellLineup9
            ElseIf (i = 9) Then
                CurrentImage = Image10
                CompareCellImages = cellCompare10
                ChartCellImages = cellChart10
                DataImageCellImages = cellDataImage10
                MarkCellImages = cellMark10
                AddProbeCellImages = cellAddProbe10
                LineupCellImages = cellLineup10
            ElseIf (i = 10) Then
                CurrentImage = Image11
                CompareCellImages = cellCompare11
                ChartCellImages = cellChart11
                DataImageCellImages = cellDataImage11
                MarkCellImages = cellMark11
                AddProbeCellImages = cellAddProbe11
                LineupCellImages = cellLineup11
            ElseIf (i = 11) Then
                CurrentImage = Image12
                CompareCellImages = cellCompare12
                ChartCellImages = cellChart12
                DataImageCellImages = cellDataImage12
                MarkCellImages = cellMark12
                AddProbeCellImages = cellAddProbe12
                LineupCellImages = cellLineup12
            ElseIf (i = 12) Then
                CurrentImage = Image13
                CompareCellImages = cellCompare13
                ChartCellImages = cellChart13
                DataImageCellImages = cellDataImage13
                MarkCellImages = cellMark13
                AddProbeCellImages = cellAddProbe13
                LineupCellImages = cellLineup13
            ElseIf (i = 13) Then
                CurrentImage = Image14
                CompareCellImages = cellCompare14
                ChartCellImages = cellChart14
                DataImageCellImages = cellDataImage14
                MarkCellImages = cellMark14
                AddProbeCellImages = cellAddProbe14
                LineupCellImages = cellLineup14
            ElseIf (i = 14) Then
                CurrentImage = Image15
                CompareCellImages = cellCompare15
                ChartCellImages = cellChart15
                DataImageCellImages = cellDataImage15
                MarkCellImages = cellMark15
                AddProbeCellImages = cellAddProbe15
                LineupCellImages = cellLineup15
            End If

            ' Slot i shows result DisplayPosition + i. With DisplayPosition 7, six slots and 10
            ' results, slots 0 to 3 show results 7 to 10 and slots 4 and 5 go to the blank branch.
            If ((m_ResultList.DisplayPosition + i) <= m_ResultList.Count) Then
                CurrentResult = m_ResultList.Item(m_ResultList.DisplayPosition + i)
                ' The image source is built from the result's O_ID; the remaining arguments are
                ' fixed.
                CurrentImage.ImageUrl = ImageDisplay.ImageSource(CurrentResult.O_ID, txtPosition, "0", "0", "0", "0", "0", "0", "0", "0")

                ' Compare link mode comes from Session("Compare"): "OFF" gives no link,
                ' "NOACTIVEX" links to SideBySideOne.aspx, and any other value, including an unset
                ' one, links to Compare.aspx.
                If (Session("Compare") = "OFF") Then
                    CompareCellImages.Text = ""
                ElseIf (Session("Compare") = "NOACTIVEX") Then
                    CompareCellImages.Text = "<a target=""_top"" href=""SideBySideOne.aspx?SS_ID=" & Server.UrlEncode(txtSS_ID.Value) &
                      "&FP_ID=" & Server.UrlEncode(txtFP_ID.Value) &
                      "&DF_ID=" & Server.UrlEncode(txtDF_ID.Value) &
                      "&O_ID=" & modGUID.StripBrackets(CurrentResult.O_ID) &
                      """>Compare</a>"
                Else
                    ' O_ID goes into the link with its braces stripped but not URL-encoded, while
                    ' the values from the hidden inputs are encoded.
                    CompareCellImages.Text = "<a target=""_top"" href=""Compare.aspx?SS_ID=" & Server.UrlEncode(txtSS_ID.Value) &
                      "&FP_ID=" & Server.UrlEncode(txtFP_ID.Value) &
                      "&DF_ID=" & Server.UrlEncode(txtDF_ID.Value) &
                      "&O_ID=" & modGUID.StripBrackets(CurrentResult.O_ID) &
                      """>Compare</a>"
                End If

                ' The chart link is suppressed either by the ChartCompare setting or by a
                ' read-only session.
                If (Session("ChartCompare") = "OFF") Then
                    ChartCellImages.Text = ""
                ElseIf (Session("ReadOnly") = True) Then
                    ChartCellImages.Text = ""
                Else
                    ChartCellImages.Text = "<a target=""_top"" href=""Chart.aspx?SS_ID=" & Server.UrlEncode(txtSS_ID.Value) &
                            "&FP_ID=" & Server.UrlEncode(txtFP_ID.Value) &
                            "&DF_ID=" & Server.UrlEncode(txtDF_ID.Value) &
                            "&O_ID=" & modGUID.StripBrackets(CurrentResult.O_ID) &
                            """>Chart Compare</a>"
                End If

                ' The data, mark, probe and lineup links need both R_ID and D_ID on the result;
                ' results without them get empty cells in the Else branch below.
                If ((Len(CurrentResult.R_ID) > 0) And (Len(CurrentResult.D_ID) > 0)) Then
                    DataImageCellImages.Text = "<a target=""_top"" href=""DataImage.aspx?R_ID=" &
                                    modGUID.StripBrackets(CurrentResult.R_ID) &
                                    "&D_ID=" & modGUID.StripBrackets(CurrentResult.D_ID) &
                                    """>Data and Images</a>"

                    ' Read-only sessions get no mark link.
                    If (Session("ReadOnly") = True) Then
                        MarkCellImages.Text = ""
                    Else
                        ' Type=Mark and the current Score are passed so Mark.aspx knows where the
                        ' request came from and what score to keep.
                        MarkCellImages.Text = "<a target=""_top"" href=""Mark.aspx?R_ID=" &
                                        modGUID.StripBrackets(CurrentResult.R_ID) &
                                        "&D_ID=" & modGUID.StripBrackets(CurrentResult.D_ID) &
                                        "&O_ID=" & modGUID.StripBrackets(CurrentResult.O_ID) &
                                        "&SS_ID=" & Server.UrlEncode(txtSS_ID.Value) &
                                        "&DF_ID=" & Server.UrlEncode(txtDF_ID.Value) &
                                        "&Type=Mark&Score=" & Server.UrlEncode(txtScore.Value) &
                                        """>Mark for Review</a>"
                    End If

                    ' The add-probe link appears only when the session setting is exactly "ON", so
                    ' an unset value hides it.
                    If (Session("AddProbeFromResults") = "ON") Then
                        AddProbeCellImages.Text = "<a target=""_top"" href=""ProbeAdd.aspx?R_ID=" &
                                            modGUID.StripBrackets(CurrentResult.R_ID) &
                                            "&D_ID=" & modGUID.StripBrackets(CurrentResult.D_ID) &
                                            "&O_ID=" & modGUID.StripBrackets(CurrentResult.O_ID) &
                                            "&SS_ID=" & Server.UrlEncode(txtSS_ID.Value) &
                                            "&DF_ID=" & Server.UrlEncode(txtDF_ID.Value) &
                                            "&Score=" & Server.UrlEncode(txtScore.Value) &
                                            """>Add To Probes</a>"
                    Else
                        AddProbeCellImages.Text = ""
                    End If

                    ' IsLineup is given the result's D_ID without braces.
                    HasLineup = modGUID.StripBrackets(CurrentResult.D_ID)

                    ' The lineup link needs both a D_ID that IsLineup accepts and a session that
                    ' is not read-only; with And, IsLineup is called even in read-only sessions.
                    If (modLineupFunctions.IsLineup(HasLineup) And Session("ReadOnly") = False) Then
                        LineupCellImages.Text = "<a target=""_top"" href=""LineupDisplay.aspx?R_ID=" &
                                    modGUID.StripBrackets(CurrentResult.R_ID) &
                                    "&D_ID=" & modGUID.StripBrackets(CurrentResult.D_ID) &
                                    "&O_ID=" & modGUID.StripBrackets(CurrentResult.O_ID) &
                                    """>Create Lineup</a>"
                    Else
                        LineupCellImages.Text = ""
                    End If

                Else
                    ' Clears the four cells that depend on R_ID and D_ID; the compare and chart
                    ' cells set above keep their links.
                    DataImageCellImages.Text = ""
                    MarkCellImages.Text = ""
                    AddProbeCellImages.Text = ""
                    LineupCellImages.Text = ""
                End If
            Else
                ' No result for this slot (past the end of the list): the slot shows the blank
                ' image and every link cell is cleared.
                CurrentImage.ImageUrl = m_BlackImage
                CompareCellImages.Text = ""
                ChartCellImages.Text = ""
                DataImageCellImages.Text = ""
                MarkCellImages.Text = ""
                AddProbeCellImages.Text = ""
                LineupCellImages.Text = ""
            End If
        Next
    End Sub

#Region " Get Num Images Per Row "
    ''' <summary>
    ''' Returns how many image slots a row shows, from a session per-row setting picked by screen
    ''' width and view type, capped so the page layout fits.
    ''' </summary>
    Private Function GetNumImages() As Integer
        Dim NumImages As Integer
        ' The combined view allows more slots per width band than the other views: 15/13/10/8
        ' against 13/10/8/6.
        If txtType.Value = "CombinedResults" Then
            ' Width bands: above 1890, above 1500, above 1100, otherwise the smallest. For example
            ' a ScreenWidth of 1600 in a non-combined view gives Min(10, NumImagesPerRow1024).
            If (Session("ScreenWidth") > 1890) Then
                NumImages = Math.Min(15, Session("CombinedNumImagesPerRow1080"))
            ElseIf (Session("ScreenWidth") > 1500) Then
                NumImages = Math.Min(13, Session("CombinedNumImagesPerRow1024"))
            ElseIf (Session("ScreenWidth") > 1100) Then
                NumImages = Math.Min(10, Session("CombinedNumImagesPerRow900"))
            Else
                NumImages = Math.Min(8, Session("CombinedNumImagesPerRow"))
            End If
        Else
            ' Every cap in both branches is at most 15, the number of declared slots.
            If (Session("ScreenWidth") > 1890) Then
                NumImages = Math.Min(13, Session("NumImagesPerRow1080"))
            ElseIf (Session("ScreenWidth") > 1500) Then
                NumImages = Math.Min(10, Session("NumImagesPerRow1024"))
            ElseIf (Session("ScreenWidth") > 1100) Then
                NumImages = Math.Min(8, Session("NumImagesPerRow900"))
            Else
                NumImages = Math.Min(6, Session("NumImagesPerRow"))
            End If
        End If
        ' The result comes from session values and is not checked against a lower bound.
        Return NumImages
    End Function
#End Region

#Region " Display Blank "
    ''' <summary>
    ''' Resets all fifteen slots to the blank image with empty link cells and hides the slots past
    ''' GetNumImages. It also sizes the description and status cells to the visible column count.
    ''' </summary>
    Private Sub DisplayBlank()
        Dim CurrentImage As System.Web.UI.WebControls.Image
        Dim i As Integer
        Dim NumImages As Integer
        Dim CompareCellImages As System.Web.UI.WebControls.TableCell
        Dim ChartCellImages As System.Web.UI.WebControls.TableCell
        Dim DataImageCellImages As System.Web.UI.WebControls.TableCell
        Dim MarkCellImages As System.Web.UI.WebControls.TableCell
        Dim AddProbeCellImages As System.Web.UI.WebControls.TableCell
        Dim LineupCellImages As System.Web.UI.WebControls.TableCell

        cellStatus.Text = "" 'When a person deletes, if they move back into cache then they get the old stuff.

        ' The same slot count as DisplayCurrent, so the visible columns and the filled columns
        ' match.
        NumImages = GetNumImages()
        ' With six slots the description cell spans 3 columns and the status cell spans 4.
        cellDescription.ColumnSpan = NumImages - 3
        cellStatus.ColumnSpan = NumImages - 2

        ' Loops over all fifteen slots, not only the visible ones, so none keeps links from an
        ' earlier render.
        For i = 0 To m_MaxNumImages - 1
            If (i = 0) Then
                CurrentImage = Image1
                CompareCellImages = cellCompare1
                ChartCellImages = cellChart1
                DataImageCellImages = cellDataImage1
                MarkCellImages = cellMark1
                AddProbeCellImages = cellAddProbe1
                LineupCellImages = cellLineup1
            ElseIf (i = 1) Then
                CurrentImage = Image2
                CompareCellImages = cellCompare2
                ChartCellImages = cellChart2
                DataImageCellImages = cellDataImage2
                MarkCellImages = cellMark2
                AddProbeCellImages = cellAddProbe2
                LineupCellImages = cellLineup2
            ElseIf (i = 2) Then
                CurrentImage = Image3
                CompareCellImages = cellCompare3
                ChartCellImages = cellChart3
                DataImageCellImages = cellDataImage3
                MarkCellImages = cellMark3
                AddProbeCellImages = cellAddProbe3
                LineupCellImages = cellLineup3
            ElseIf (i = 3) Then
                CurrentImage = Image4
                CompareCellImages = cellCompare4
                ChartCellImages = cellChart4
                DataImageCellImages = cellDataImage4
                MarkCellImages = cellMark4
                AddProbeCellImages = cellAddProbe4
                LineupCellImages = cellLineup4
            ElseIf (i = 4) Then
                CurrentImage = Image5
                CompareCellImages = cellCompare5
                ChartCellImages = cellChart5
                DataImageCellImages = cellDataImage5
                MarkCellImages = cellMark5
                AddProbeCellImages = cellAddProbe5
                LineupCellImages = cellLineup5
            ElseIf (i = 5) Then
                CurrentImage = Image6
                CompareCellImages = cellCompare6
                ChartCellImages = cellChart6
                DataImageCellImages = cellDataImage6
                MarkCellImages = cellMark6
                AddProbeCellImages = cellAddProbe6
                LineupCellImages = cellLineup6
            ElseIf (i = 6) Then
                CurrentImage = Image7
                CompareCellImages = cellCompare7
                ChartCellImages = cellChart7
                DataImageCellImages = cellDataImage7
                MarkCellImages = cellMark7
                AddProbeCellImages = cellAddProbe7
                LineupCellImages = cellLineup7
            ElseIf (i = 7) Then
                CurrentImage = Image8
                CompareCellImages = cellCompare8
                ChartCellImages = cellChart8
                DataImageCellImages = cellDataImage8
                MarkCellImages = cellMark8
                AddProbeCellImages = cellAddProbe8
                LineupCellImages = cellLineup8
            ElseIf (i = 8) Then
                CurrentImage = Image9
                CompareCellImages = cellCompare9
                ChartCellImages = cellChart9
                DataImageCellImages = cellDataImage9
                MarkCellImages = cellMark9
                AddProbeCellImages = cellAddProbe9
                LineupCellImages = cellLineup9
            ElseIf (i = 9) Then
                CurrentImage = Image10
                CompareCellImages = cellCompare10
                ChartCellImages = cellChart10
                DataImageCellImages = cellDataImage10
                MarkCellImages = cellMark10
                AddProbeCellImages = cellAddProbe10
                LineupCellImages = cellLineup10
            ElseIf (i = 10) Then
                CurrentImage = Image11
                CompareCellImages = cellCompare11
                ChartCellImages = cellChart11
                DataImageCellImages = cellDataImage11
                MarkCellImages = cellMark11
                AddProbeCellImages = cellAddProbe11
                LineupCellImages = cellLineup11
            ElseIf (i = 11) Then
                CurrentImage = Image12
                CompareCellImages = cellCompare12
                ChartCellImages = cellChart12
                DataImageCellImages = cellDataImage12
                MarkCellImages = cellMark12
                AddProbeCellImages = cellAddProbe12
                LineupCellImages = cellLineup12
            ElseIf (i = 12) Then
                CurrentImage = Image13
                CompareCellImages = cellCompare13
                ChartCellImages = cellChart13
                DataImageCellImages = cellDataImage13
                MarkCellImages = cellMark13
                AddProbeCellImages = cellAddProbe13
                LineupCellImages = cellLineup13
            ElseIf (i = 13) Then
                CurrentImage = Image14
                CompareCellImages = cellCompare14
                ChartCellImages = cellChart14
                DataImageCellImages = cellDataImage14
                MarkCellImages = cellMark14
                AddProbeCellImages = cellAddProbe14
                LineupCellImages = cellLineup14
            ElseIf (i = 14) Then
                CurrentImage = Image15
                CompareCellImages = cellCompare15
                ChartCellImages = cellChart15
                DataImageCellImages = cellDataImage15
                MarkCellImages = cellMark15
                AddProbeCellImages = cellAddProbe15
                LineupCellImages = cellLineup15
            End If

            ' Blank image and empty links are set before the visibility check, so hidden slots are
            ' cleared as well.
            CurrentImage.ImageUrl = m_BlackImage
            CompareCellImages.Text = ""
            ChartCellImages.Text = ""
            DataImageCellImages.Text = ""
            MarkCellImages.Text = ""
            AddProbeCellImages.Text = ""
            LineupCellImages.Text = ""

            ' Only hides slots; nothing here sets Visible back to True for slots below NumImages.
            If (i >= NumImages) Then
                CurrentImage.Visible = False
                CompareCellImages.Visible = False
                ChartCellImages.Visible = False
                DataImageCellImages.Visible = False
                MarkCellImages.Visible = False
                AddProbeCellImages.Visible = False
                LineupCellImages.Visible = False
            End If

        Next
    End Sub
#End Region

    ''' <summary>
    ''' Advances one full page when a further page exists, requerying the list first if it is
    ''' flagged.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
        Dim ReturnCode As Integer
        Dim NumImages As Integer

        ' Reloads the session entry from the hidden-input values, since member fields do not
        ' survive the postback.
        GetResultList(txtO_ID.Value, txtR_ID.Value, txtD_ID.Value, txtScore.Value)

        NumImages = GetNumImages()

        ' Fewer results than slots means everything already fits on one page: with six slots, a
        ' list of 5 exits here. This test uses the count from before any requery.
        If (m_ResultList.Count <= NumImages - 1) Then
            Exit Sub
        End If

        ' A requery can change Count; if the next page would then start past the new end, the
        ' current page is redrawn with the fresh data instead of moving.
        If (m_ResultList.ReQueryNeeded) Then
            ReturnCode = GetCompleteResults()
            If (ReturnCode <> 0) Then
                DisplayBlank()
                cellStatus.Text = Server.HtmlEncode(m_LastError)
                Exit Sub
            End If
            ' For example with DisplayPosition 7, six slots and 12 results after requery, 7+6
            ' exceeds 12, so the page redraws at 7.
            If (m_ResultList.DisplayPosition + NumImages > m_ResultList.Count) Then
                DisplayCurrent()
                Exit Sub
            End If
        End If

        ' Moves only when the next page start is within the list. With six slots and 14 results,
        ' the pages start at 1, 7 and 13; from 13, 13+6=19 exceeds 14 and nothing changes.
        If (m_ResultList.DisplayPosition + NumImages <= m_ResultList.Count) Then
            m_ResultList.DisplayPosition += NumImages
            DisplayCurrent()
        End If

    End Sub

#Region " Get Complete Results "
    ''' <summary>
    ''' Rebuilds m_ResultList from the database and returns 0 on success or 1 on failure with
    ''' m_LastError set. It finds the category whose Code is "FaceFront", fetches the objects linked
    ''' to the page's D_ID and R_ID in that category, and then gets R_ID and D_ID for each object.
    ''' </summary>
    Private Function GetCompleteResults() As Integer
        ' Any runtime error jumps to ErrorHandler, which reports Err.Description and returns 1, so
        ' callers see a failure code rather than an exception.
        On Error GoTo ErrorHandler

        ' Data-object calls return 0 on success and a nonzero value on failure, which is why their
        ' results are tested directly with If.
        Dim ReturnCode As Integer = 1
        Dim C_ID As String
        Dim FindCode As String
        Dim ColumnCount As Integer
        Dim SearchColumn As Integer
        Dim ResultColumn As Integer
        Dim i As Integer
        Dim index As Integer
        Dim CurrentResult As clsResult
        Dim ObjectCtgy As PMObjectCtgyDB.clsPMObjectCtgyDB
        Dim PropertyNames() As String
        Dim PropertyValues() As String
        Dim UpperBound As Integer
        Dim Count As Integer
        Dim LinkDB As PMLinkDB.clsPMLinkDB
        Dim ObjectDB As PMObjectDB.clsPMObjectDB

        ObjectCtgy = New PMObjectCtgyDB.clsPMObjectCtgyDB
        With ObjectCtgy
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
        End With
        ' PropertyNames gets the column names and PropertyValues gets all rows as one flat array;
        ' Count is the number of rows.
        ReturnCode = ObjectCtgy.RetrieveAll(Session("Site"), PropertyNames, PropertyValues, Count)
        ' Each early return leaves ReQueryNeeded set, so the next display or paging call tries the
        ' query again.
        If ReturnCode Then
            m_LastError = ObjectCtgy.LastError
            Return (1)
        End If

        ' -1 marks a column that was not found among PropertyNames.
        SearchColumn = -1
        ResultColumn = -1
        ' The upper bound of PropertyNames, which also sets the per-row step through
        ' PropertyValues in both scan loops below.
        UpperBound = UBound(PropertyNames)

        For i = 0 To UpperBound
            If (PropertyNames(i) = "C_ID") Then
                SearchColumn = i
            ElseIf (PropertyNames(i) = "Code") Then
                ResultColumn = i
            End If
        Next i

        If (SearchColumn = -1) Then
            m_LastError = "Unable to find Column C_ID in result set"
            Return (1)
        End If

        If (ResultColumn = -1) Then
            m_LastError = "Unable to find Column Code in result set"
            Return (1)
        End If

        ' Starting empty makes the loop below run until a match is found or the rows run out, and
        ' lets the check after it detect "not found".
        FindCode = ""
        C_ID = ""
        'Loops through the result set to find the Face Front Category 
        'and copies its ID into the FindCode variable which is passed
        'into the linkDB function to find the Selected object by category
        i = 0
        ' index is the offset of the current row's first value in the flat PropertyValues array.
        index = 0
        ' Stops at the first row whose Code is "FaceFront"; later matches are ignored.
        Do While (i < Count) And (Len(FindCode) <= 0)
            ' The local named C_ID holds the row's Code value here; the category's C_ID value is
            ' what goes into FindCode.
            C_ID = PropertyValues(index + ResultColumn)
            If (C_ID = "FaceFront") Then
                FindCode = PropertyValues(index + SearchColumn)
            End If
            index = index + UpperBound
            i = i + 1
        Loop

        ' Without the FaceFront category there is nothing to look up, so this is reported as a
        ' failure rather than as an empty list.
        If (Len(FindCode) <= 0) Then
            m_LastError = "Unable to find face front C_ID"
            Return (1)
        End If

        ' Data access settings come from the same session values as the category lookup.
        LinkDB = New PMLinkDB.clsPMLinkDB
        With LinkDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
        End With


        ' Arguments are the page's D_ID, then R_ID, then the category ID; the result reuses the
        ' arrays and Count from the category query.
        ReturnCode = LinkDB.RetrieveObjectByCat(txtD_ID.Value, txtR_ID.Value, FindCode, PropertyNames, PropertyValues, Count)
        If ReturnCode Then
            m_LastError = LinkDB.LastError
            Return (1)
        End If

        ' The column position is searched again because this result set has its own column layout.
        SearchColumn = -1
        UpperBound = UBound(PropertyNames)

        For i = 0 To UpperBound
            If (PropertyNames(i) = "O_ID") Then
                SearchColumn = i
            End If
        Next i

        If (SearchColumn = -1) Then
            m_LastError = "Unable to find Column O_ID in result set"
            Return (1)
        End If

        ' The old results are dropped only after both queries succeeded. A failure in the loop
        ' after the next one leaves the list partly filled but still flagged for requery.
        m_ResultList.Clear()

        i = 0
        index = 0
        ' One result per returned row, holding only the O_ID read from that row's O_ID column; Add
        ' keeps the row order, which is the display order.
        Do While i < Count
            CurrentResult = New clsResult
            With CurrentResult
                .O_ID = PropertyValues(index + SearchColumn)
            End With
            m_ResultList.Add(CurrentResult)
            i = i + 1
            index = index + UpperBound
        Loop

        ' Site and UserName are also set on this data object, unlike on the two query objects
        ' above.
        ObjectDB = New PMObjectDB.clsPMObjectDB
        With ObjectDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        ' The result list is indexed from 1, matching DisplayPosition.
        For i = 1 To m_ResultList.Count
            CurrentResult = m_ResultList.Item(i)
            ' Each result's R_ID and D_ID properties are passed to the call along with its O_ID;
            ' DisplayCurrent uses R_ID and D_ID to decide which links a slot gets.
            ReturnCode = ObjectDB.RetrieveR_ID_D_ID(CurrentResult.O_ID, CurrentResult.R_ID, CurrentResult.D_ID)
            If (ReturnCode) Then
                m_LastError = ObjectDB.LastError
                Return (1)
            End If
        Next i

        ' The flag is cleared only after every step succeeded, so a partial load is requeried next
        ' time.
        m_ResultList.ReQueryNeeded = False

        Return (0)
' Reached only through On Error; the normal path has already returned 0.
ErrorHandler:
        m_LastError = "GetCompleteResults failed. " & Err.Description
        Return (1)
    End Function
#End Region

    ''' <summary>
    ''' Moves back one full page when that stays at or after position 1; otherwise it does nothing.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrev.Click
        Dim NumImages As Integer

        GetResultList(txtO_ID.Value, txtR_ID.Value, txtD_ID.Value, txtScore.Value)

        NumImages = GetNumImages()

        ' An empty list has no pages to move between.
        If (m_ResultList.Count <= 0) Then
            Exit Sub
        End If

        ' With six slots, position 7 goes back to 1, but position 3 stays put because 3-6 is below
        ' 1. No requery is done here; DisplayCurrent performs it if the list is flagged.
        If (m_ResultList.DisplayPosition - NumImages >= 1) Then
            m_ResultList.DisplayPosition -= NumImages
            DisplayCurrent()
        End If

    End Sub

#Region "Remember Linked List"
    ''' <summary>
    ''' Records the current linked view (R_ID, D_ID, O_ID, Score and a LinkedDisplay flag) on the
    ''' session state for the combined view, or on the matching data filter for the other views, so
    ''' the linked list can be returned to.
    ''' </summary>
    Private Sub RememberLinkedList()
        Dim FP_ID As String
        Dim WorkDF_ID As String
        Dim SessionState As clsSession
        Dim Probes As clsProbeList
        Dim CurrentProbe As clsProbe
        Dim DataFilterList As clsDataFilterList
        Dim CurrentDataFilter As clsDataFilter
        Dim SS_ID As String

        ' Without session state there is nowhere to record the linked view, so the page works
        ' without remembering it.
        If (Session("SessionState") Is Nothing) Then
            Exit Sub
        End If

        SessionState = Session("SessionState")

        ' Combined view: the view is recorded on the session state itself, but only when the
        ' page's SS_ID matches the session's SS_ID without braces.
        If txtType.Value = "CombinedResults" Then
            SS_ID = SessionState.SS_ID
            SS_ID = modGUID.StripBrackets(SS_ID)

            ' The hidden input holds SS_ID without braces, so the session value is stripped before
            ' comparing.
            If txtSS_ID.Value = SS_ID Then
                SessionState.LinkedDisplay = True
                SessionState.LinkedR_ID = txtR_ID.Value
                SessionState.LinkedD_ID = txtD_ID.Value
                SessionState.LinkedO_ID = txtO_ID.Value
                SessionState.LinkedScore = txtScore.Value
            End If
            ' The combined view never reaches the probe and data-filter path below.
            Exit Sub
        End If

        ' Other views: the probe is looked up by FP_ID with braces added, since the hidden input
        ' holds it without them.
        Probes = SessionState.Probes
        ' Braces are added even when FP_ID is empty.
        FP_ID = "{" & txtFP_ID.Value & "}"
        CurrentProbe = Probes.ItemByFP_ID(FP_ID)
        If (CurrentProbe Is Nothing) Then
            Exit Sub
        End If

        DataFilterList = CurrentProbe.DataFilterList
        ' DF_ID gets braces only when present; an empty DF_ID is passed to the lookup as it is,
        ' together with ResultType.
        WorkDF_ID = txtDF_ID.Value
        If (Len(WorkDF_ID) > 0) Then
            WorkDF_ID = "{" & WorkDF_ID & "}"
        End If

        ' The data filter is chosen by both DF_ID and ResultType; no match means nothing is
        ' recorded.
        CurrentDataFilter = DataFilterList.ItemByDF_ID(WorkDF_ID, txtResultType.Value)
        If (CurrentDataFilter Is Nothing) Then
            Exit Sub
        End If

        ' These fields record which linked list was open, so it can be shown again when the user
        ' comes back.
        CurrentDataFilter.LinkedDisplay = True
        CurrentDataFilter.LinkedR_ID = txtR_ID.Value
        CurrentDataFilter.LinkedD_ID = txtD_ID.Value
        CurrentDataFilter.LinkedO_ID = txtO_ID.Value
        CurrentDataFilter.LinkedScore = txtScore.Value
    End Sub
#End Region

    ''' <summary>
    ''' Jumps to position 1 and redraws, unless the list is empty or already at position 1.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFirst.Click
        GetResultList(txtO_ID.Value, txtR_ID.Value, txtD_ID.Value, txtScore.Value)

        ' An empty list has no first page to show.
        If (m_ResultList.Count <= 0) Then
            Exit Sub
        End If

        ' The redraw is skipped when already on the first page, so no extra database requery is
        ' triggered.
        If (m_ResultList.DisplayPosition > 1) Then
            m_ResultList.DisplayPosition = 1
            DisplayCurrent()
        End If
    End Sub

    ''' <summary>
    ''' Jumps to the start of the last full-page boundary and redraws, using the same guards and
    ''' requery handling as btnNext_Click.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click
        Dim NumImages As Integer
        Dim ReturnCode As Integer

        GetResultList(txtO_ID.Value, txtR_ID.Value, txtD_ID.Value, txtScore.Value)

        NumImages = GetNumImages()

        ' As in btnNext_Click, a list shorter than the slot count fits on one page and there is
        ' nowhere to go.
        If (m_ResultList.Count <= NumImages - 1) Then
            Exit Sub
        End If

        ' After a successful requery, if no later page exists the current page is redrawn with the
        ' fresh data.
        If (m_ResultList.ReQueryNeeded) Then
            ReturnCode = GetCompleteResults()
            If (ReturnCode <> 0) Then
                DisplayBlank()
                cellStatus.Text = Server.HtmlEncode(m_LastError)
                Exit Sub
            End If
            ' This is the same test as below; it only decides whether to redraw in place after the
            ' requery.
            If (m_ResultList.DisplayPosition + NumImages > m_ResultList.Count) Then
                DisplayCurrent()
                Exit Sub
            End If

        End If

        ' Jumps only when a page exists after the current one; from the last page nothing changes.
        If (m_ResultList.DisplayPosition + NumImages <= m_ResultList.Count) Then
            ' Aligns the last page to the page boundaries 1, 1+N, 1+2N. For example, 14 results
            ' with six slots gives 14 - (13 Mod 6) = 13, and 12 results gives 12 - (11 Mod 6) = 7.
            m_ResultList.DisplayPosition = m_ResultList.Count - ((m_ResultList.Count - 1) Mod NumImages)
            DisplayCurrent()
        End If

    End Sub

End Class
