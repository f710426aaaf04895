' Code-behind for a page that shows combined results for one search set as a single row of up to
' twenty image slots. Each slot carries a score and action links, and the row is paged with First,
' Prev, Next and Last buttons and filtered by a result-type list. Every handler takes the same
' path: GetResultList loads the shared clsSession and that type's clsResultList,
' GetCompleteResults refills the list from the database when ReQueryNeeded is set, and
' DisplayCurrent fills the slots from DisplayPosition onward. GetNumImages sets how many slots are
' live from the session's screen width, and DisplayBlank resets every slot and hides the unused
' ones. The search-set ID is carried between postbacks in the hidden field txtSS_ID.
Imports System.Web.UI.WebControls
Imports PMFRDB.modGUID
Imports FaceFind
Imports FacialRecognition.modLineupFunctions

Public Class CombinedResults
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared per-user state held under the "SessionState" key. It is set by GetSessionState, so
    ''' every method that reads it must run after GetResultList or GetSessionState.
    ''' </summary>
    Private m_Session As clsSession
    ''' <summary>
    ''' Result list for the selected type. Its DisplayPosition is 1-based and is the paging cursor
    ''' that every navigation handler moves.
    ''' </summary>
    Private m_ResultList As clsResultList
    ''' <summary>
    ''' Placeholder image for slots that have no result.
    ''' </summary>
    Private Const m_BlackImage As String = "graphics/black_blank.jpg"
    ''' <summary>
    ''' Receives the database layer's error text when a retrieve in GetCompleteResults returns a
    ''' nonzero code.
    ''' </summary>
    Private m_LastError As String
    ''' <summary>
    ''' Number of slot controls wired in the markup (Image1..Image20 and their cells). The If chains
    ''' in DisplayCurrent and DisplayBlank cover indexes 0 to 19 only, so this must not exceed 20
    ''' unless those chains and controls grow with it.
    ''' </summary>
    Private m_MaxNumImages As Integer = 20

    ''' <summary>
    ''' Creates and stores a clsSession on the first visit, then reads it back from session state.
    ''' This page and any other page that reads the same key share that one object. LinkedDisplay is
    ''' cleared on every call, whether the object is new or reused.
    ''' </summary>
    Private Sub GetSessionState()
        If Me.Session("SessionState") Is Nothing Then
            'Initialize the Session.
            m_Session = New clsSession
            Me.Session("SessionState") = m_Session
        End If
        m_Session = CType(Me.Session("SessionState"), clsSession)

        m_Session.LinkedDisplay = False
    End Sub

    ''' <summary>
    ''' Picks the result list to show. It returns the session's cached list for Type only when the
    ''' requested SS_ID matches the session's search set, comparing with brackets stripped on both
    ''' sides so "{x}" and "x" count as equal. On a match it also records Type as the current
    ''' combined type, which FillTypes reads to restore the list selection.
    ''' </summary>
    Private Sub GetResultList(ByVal SS_ID As String, ByVal Type As Integer)
        Dim strSS_ID As String

        Call GetSessionState()

        strSS_ID = StripBrackets(m_Session.SS_ID)

        ' A different search set gets a fresh empty list, so results belonging to the session's
        ' own set are never shown under this page's SS_ID.
        If strSS_ID <> StripBrackets(SS_ID) Then
            m_ResultList = New clsResultList
        Else
            m_Session.CombinedCurrentType = Type

            m_ResultList = m_Session.GetCombinedResults(Type)
            ' No list has been cached for this type yet, so an empty one is used and callers never
            ' have to check for Nothing.
            If (m_ResultList Is Nothing) Then
                m_ResultList = New clsResultList
            End If

        End If
    End Sub


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim SearchSet As String

        ' Setup runs only on the first request. On postbacks the button and list handlers redraw,
        ' and controls keep their state through view state.
        If Not Page.IsPostBack Then

            ' The hidden field keeps the search-set ID for later postbacks, because the query
            ' string is only read here.
            SearchSet = Request.QueryString("SS_ID")
            txtSS_ID.Value = SearchSet
            ' FillTypes must run before DisplayCurrent, because DisplayCurrent reads
            ' lstTypes.SelectedValue to pick the type.
            Call FillTypes()
            Call DisplayCurrent()
        End If

    End Sub
    ''' <summary>
    ''' List values 1 to 5 are the CombinedType codes passed to GetResultList and
    ''' GetCompleteResults. Value 5 switches the database call to MarkedRetrieve and the mark link
    ''' to "Remove from Review".
    ''' </summary>
    Private Sub FillTypes()
        lstTypes.Items.Add(New System.Web.UI.WebControls.ListItem("Above Minimum Threshold", 1))
        lstTypes.Items.Add(New System.Web.UI.WebControls.ListItem("In All Results", 2))
        lstTypes.Items.Add(New System.Web.UI.WebControls.ListItem("In All But One", 3))
        lstTypes.Items.Add(New System.Web.UI.WebControls.ListItem("In All But Two", 4))
        lstTypes.Items.Add(New System.Web.UI.WebControls.ListItem("Marked For Review", 5))

        Call GetSessionState()
        ' Restores the previously chosen type. The index is the value minus one, so type 3 selects
        ' "In All But One" at index 2.
        lstTypes.SelectedIndex = m_Session.CombinedCurrentType - 1
    End Sub

    ''' <summary>
    ''' Redraws the whole row. It first blanks all slots and sets visibility, then loads and
    ''' refreshes the list, clamps the cursor, and fills live slot i with item DisplayPosition + i.
    ''' For example, with 12 results, 8 slots and DisplayPosition 9, slots 0 to 3 show items 9 to 12
    ''' and slots 4 to 7 show the black image.
    ''' </summary>
    Private Sub DisplayCurrent()
        Dim Type As Integer
        Dim CurrentIndexX As Integer
        Dim Result As clsResult
        Dim NumPerRow As Integer
        Dim R_ID, D_ID As String
        Dim Type_Renamed As String
        Dim DataClass As clsDB
        Dim CompareCell As TableCell
        Dim ChartCell As TableCell
        Dim DataImageCell As TableCell
        Dim LinkedImagesCell As TableCell
        Dim MarkCell As TableCell
        Dim LineupCell As TableCell
        Dim rowImage As clsImageDisplay
        Dim ImageCell As Image
        Dim LinkedDBList As clsDBList
        Dim Score As String
        Dim ScoreCell As TableCell

        Type = 1

        ' Blanking first clears any slot content left from the previous page and sets column spans
        ' and hidden slots for the current width.
        Call DisplayBlank()

        Type = lstTypes.SelectedValue
        Call GetResultList(txtSS_ID.Value, Type)

        ' The list is rebuilt from the database only when flagged. Otherwise the session's cached
        ' copy is shown as is.
        If m_ResultList.ReQueryNeeded Then
            Call GetCompleteResults(Type)
        End If

        If m_ResultList.Count() = 0 Then
            'Leave everything blank
            Call DisplayBlank()
        Else
            ' Clamps the cursor into 1..Count so a stale position left after a requery that shrank
            ' the list still points at a real item. A position of 30 with 12 results becomes 12.
            If m_ResultList.DisplayPosition <= 0 Then
                m_ResultList.DisplayPosition = 1
            ElseIf m_ResultList.DisplayPosition > m_ResultList.Count() Then
                m_ResultList.DisplayPosition = m_ResultList.Count()
            End If


            If m_ResultList.Count() <= 0 Then
                cellStatus.Text = ""
            Else
                cellStatus.Text = m_ResultList.DisplayPosition & " of " & m_ResultList.Count()
            End If

            ' Image URLs are built with the connection and user details stored in session.
            rowImage = New clsImageDisplay
            With rowImage
                .DSN = CType(Me.Session("DSN"), String)
                .DBUserName = CType(Me.Session("DBUserName"), String)
                .DBPassword = CType(Me.Session("DBPassword"), String)
                .Site = CType(Me.Session("Site"), String)
                .UserName = CType(Me.Session("UserName"), String)
            End With

            ' D_IDs found in this session list get no "Linked Images" link. A missing list is
            ' replaced by an empty one, so every result then gets the link.
            LinkedDBList = CType(Me.Session("NoLinkedDBList"), clsDBList)
            If LinkedDBList Is Nothing Then
                LinkedDBList = New clsDBList
            End If
            ' Text argument passed to ImageSource along with the fixed zero arguments below.
            Type_Renamed = "0"

            NumPerRow = Me.GetNumImages()

            CurrentIndexX = 0
            ' Fills only the live slots: the smaller of the width-based count and 20. Slots beyond
            ' that were already hidden by DisplayBlank.
            Do While CurrentIndexX < NumPerRow And CurrentIndexX < m_MaxNumImages
                ' Maps the zero-based slot index to its named controls (index 0 uses Image1,
                ' cellCompare1 and so on), since the slots are separate declared controls rather
                ' than a collection.
                If CurrentIndexX = 0 Then
                    ImageCell = Me.Image1
                    CompareCell = Me.cellCompare1
                    ChartCell = Me.cellChart1
                    DataImageCell = cellDataImage1
                    LinkedImagesCell = cellLinkedImages1
                    MarkCell = cellMark1
                    LineupCell = cellLineup1
                    ScoreCell = cellScore1
                ElseIf CurrentIndexX = 1 Then
                    ImageCell = Me.Image2
                    CompareCell = Me.cellCompare2
                    ChartCell = Me.cellChart2
                    DataImageCell = cellDataImage2
                    LinkedImagesCell = cellLinkedImages2
                    MarkCell = cellMark2
                    LineupCell = cellLineup2
                    ScoreCell = cellScore2
                ElseIf CurrentIndexX = 2 Then
                    ImageCell = Me.Image3
                    CompareCell = Me.cellCompare3
                    ChartCell = Me.cellChart3
                    DataImageCell = cellDataImage3
                    LinkedImagesCell = cellLinkedImages3
                    MarkCell = cellMark3
                    LineupCell = cellLineup3
                    ScoreCell = cellScore3
                ElseIf CurrentIndexX = 3 Then
                    ImageCell = Me.Image4
                    CompareCell = Me.cellCompare4
                    ChartCell = Me.cellChart4
                    DataImageCell = cellDataImage4
                    LinkedImagesCell = cellLinkedImages4
                    MarkCell = cellMark4
                    LineupCell = cellLineup4
                    ScoreCell = cellScore4
                ElseIf CurrentIndexX = 4 Then
                    ImageCell = Me.Image5
                    CompareCell = Me.cellCompare5
                    ChartCell = Me.cellChart5
                    DataImageCell = cellDataImage5
                    LinkedImagesCell = cellLinkedImages5
                    MarkCell = cellMark5
                    LineupCell = cellLineup5
                    ScoreCell = cellScore5
                ElseIf CurrentIndexX = 5 Then
                    ImageCell = Me.Image6
                    CompareCell = Me.cellCompare6
                    ChartCell = Me.cellChart6
                    DataImageCell = cellDataImage6
                    LinkedImagesCell = cellLinkedImages6
                    MarkCell = cellMark6
                    LineupCell = cellLineup6
                    ScoreCell = cellScore6
                ElseIf CurrentIndexX = 6 Then
                    ImageCell = Me.Image7
                    CompareCell = Me.cellCompare7
                    ChartCell = Me.cellChart7
                    DataImageCell = cellDataImage7
                    LinkedImagesCell = cellLinkedImages7
                    MarkCell = cellMark7
                    LineupCell = cellLineup7
                    ScoreCell = cellScore7
                ElseIf CurrentIndexX = 7 Then
                    ImageCell = Me.Image8
                    CompareCell = Me.cellCompare8
                    ChartCell = Me.cellChart8
                    DataImageCell = cellDataImage8
                    LinkedImagesCell = cellLinkedImages8
                    MarkCell = cellMark8
                    LineupCell = cellLineup8
                    ScoreCell = cellScore8
                ElseIf CurrentIndexX = 8 Then
                    ImageCell = Me.Image9
                    CompareCell = Me.cellCompare9
                    ChartCell = Me.cellChart9
                    DataImageCell = cellDataImage9
                    LinkedImagesCell = cellLinkedImages9
                    MarkCell = cellMark9
                    LineupCell = cellLineup9
                    ScoreCell = cellScore9
                ElseIf CurrentIndexX = 9 Then
                    ImageCell = Me.Image10
                    CompareCell = Me.cellCompare10
                    ChartCell = Me.cellChart10
                    DataImageCell = cellDataImage10
                    LinkedImagesCell = cellLinkedImages10
                    MarkCell = cellMark10
                    LineupCell = cellLineup10
                    ScoreCell = cellScore10
                ElseIf CurrentIndexX = 10 Then
                    ImageCell = Me.Image11
                    CompareCell = Me.cellCompare11
                    ChartCell = Me.cellChart11
                    DataImageCell = cellDataImage11
                    LinkedImagesCell = cellLinkedImages11
                    MarkCell = cellMark11
                    LineupCell = cellLineup11
                    ScoreCell = cellScore11
                ElseIf CurrentIndexX = 11 Then
                    ImageCell = Me.Image12
                    CompareCell = Me.cellCompare12
                    ChartCell = Me.cellChart12
                    DataImageCell = cellDataImage12
                    LinkedImagesCell = cellLinkedImages12
                    MarkCell = cellMark12
                    LineupCell = cellLineup12
                    ScoreCell = cellScore12
                ElseIf CurrentIndexX = 12 Then
                    ImageCell = Me.Image13
                    CompareCell = Me.cellCompare13
                    ChartCell = Me.cellChart13
                    DataImageCell = cellDataImage13
                    LinkedImagesCell = cellLinkedImages13
                    MarkCell = cellMark13
                    LineupCell = cellLineup13
                    ScoreCell = cellScore13
                ElseIf CurrentIndexX = 13 Then
                    ImageCell = Me.Image14
                    CompareCell = Me.cellCompare14
                    ChartCell = Me.cellChart14
                    DataImageCell = cellDataImage14
                    LinkedImagesCell = cellLinkedImages14
                    MarkCell = cellMark14
                    LineupCell = cellLineup14
                    ScoreCell = cellScore14
                ElseIf CurrentIndexX = 14 Then
                    ImageCell = Me.Image15
                    CompareCell = Me.cellCompare15
                    ChartCell = Me.cellChart15
                    DataImageCell = cellDataImage15
                    LinkedImagesCell = cellLinkedImages15
                    MarkCell = cellMark15
                    LineupCell = cellLineup15
                    ScoreCell = cellScore15
                ElseIf CurrentIndexX = 15 Then
                    ImageCell = Me.Image16
                    CompareCell = Me.cellCompare16
                    ChartCell = Me.cellChart16
                    DataImageCell = cellDataImage16
                    LinkedImagesCell = cellLinkedImages16
                    MarkCell = cellMark16
                    LineupCell = cellLineup16
                    ScoreCell = cellScore16
                ElseIf CurrentIndexX = 16 Then
                    ImageCell = Me.Image17
                    CompareCell = Me.cellCompare17
                    ChartCell = Me.cellChart17
                    DataImageCell = cellDataImage17
                    LinkedImagesCell = cellLinkedImages17
                    MarkCell = cellMark17
                    LineupCell = cellLineup17
                    ScoreCell = cellScore17
                ElseIf CurrentIndexX = 17 Then
                    ImageCell = Me.Image18
                    CompareCell = Me.cellCompare18
                    ChartCell = Me.cellChart18
                    DataImageCell = cellDataImage18
                    LinkedImagesCell = cellLinkedImages18
                    MarkCell = cellMark18
                    LineupCell = cellLineup18
                    ScoreCell = cellScore18
                ElseIf CurrentIndexX = 18 Then
                    ImageCell = Me.Image19
                    CompareCell = Me.cellCompare19
                    ChartCell = Me.cellChart19
                    DataImageCell = cellDataImage19
                    LinkedImagesCell = cellLinkedImages19
                    MarkCell = cellMark19
                    LineupCell = cellLineup19
                    ScoreCell = cellScore19
                ElseIf CurrentIndexX = 19 Then
                    ImageCell = Me.Image20
                    CompareCell = Me.cellCompare20
                    ChartCell = Me.cellChart20
                    DataImageCell = cellDataImage20
                    LinkedImagesCell = cellLinkedImages20
                    MarkCell = cellMark20
                    LineupCell = cellLineup20
                    ScoreCell = cellScore20
                End If

                ' Items are 1-based, so slot 0 shows the item at DisplayPosition itself. Slots
                ' past the last item fall to the Else branch and show the black image.
                If (m_ResultList.DisplayPosition + CurrentIndexX) <= m_ResultList.Count() Then
                    Result = m_ResultList.Item(m_ResultList.DisplayPosition + CurrentIndexX)
                    ImageCell.ImageUrl = rowImage.ImageSource(Result.O_ID, Type_Renamed, "0", "0", "0", "0", "0", "0", "0", "0")
                    ' The Compare link target depends on the session's "Compare" mode: "OFF" shows
                    ' no link, "NOACTIVEX" links to SideBySideOne.aspx, and any other value links
                    ' to Compare.aspx. CombinedType is passed along with the result.
                    If Me.Session("Compare") = "OFF" Then
                        CompareCell.Text = ""
                    ElseIf Me.Session("Compare") = "NOACTIVEX" Then
                        CompareCell.Text = "<a target=""_top"" href=""SideBySideOne.aspx?" & "SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&O_ID=" & StripBrackets(Result.O_ID) & "&CombinedType=" & Type & """>Compare</a>"
                    Else
                        CompareCell.Text = "<a target=""_top"" href=""Compare.aspx?" & "SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&O_ID=" & StripBrackets(Result.O_ID) & "&CombinedType=" & Type & """>Compare</a>"
                    End If
                    ' Chart Compare is hidden when the feature is off or the session is read-only.
                    If Me.Session("ChartCompare") = "OFF" Then
                        ChartCell.Text = ""
                    ElseIf Me.Session("ReadOnly") = True Then
                        ChartCell.Text = ""
                    Else
                        ChartCell.Text = "<a target=""_top"" href=""Chart.aspx?" & "SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&O_ID=" & StripBrackets(Result.O_ID) & """>Chart Compare</a>"
                    End If
                    ' The data, linked-image, mark and lineup links all need both R_ID and D_ID.
                    ' When either is empty, all four cells are cleared together.
                    If Len(Result.R_ID) > 0 And Len(Result.D_ID) > 0 Then
                        DataImageCell.Text = "<a target=""_top"" href=""DataImage.aspx?" & "R_ID=" & StripBrackets(Result.R_ID) & "&D_ID=" & StripBrackets(Result.D_ID) & """>Data and Images</a>"
                        DataClass = Nothing
                        ' Resets to Nothing first so a lookup miss is read as "not in the list"
                        ' rather than as the previous slot's match.
                        DataClass = LinkedDBList.ItemByD_ID(Result.D_ID)
                        If DataClass Is Nothing Then
                            ' The link opens in the same frame and passes Type=CombinedResults,
                            ' SS_ID and Score so LinkedImages.aspx gets this page's context.
                            LinkedImagesCell.Text = "<a target=""_self"" href=""LinkedImages.aspx?" & "R_ID=" & StripBrackets(Result.R_ID) & "&D_ID=" & StripBrackets(Result.D_ID) & "&O_ID=" & StripBrackets(Result.O_ID) & "&Type=CombinedResults&SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&Score=" & Result.Score & """>Linked Images</a>"
                        Else
                            LinkedImagesCell.Text = ""
                        End If
                        If Me.Session("ReadOnly") = True Then
                            MarkCell.Text = ""
                        ElseIf Type = 5 Then
                            Dim UnMarkLink As String
                            UnMarkLink = "<a target=""_top"" " & "href=""Mark.aspx?" & "R_ID=" & StripBrackets(Result.R_ID) & "&D_ID=" & StripBrackets(Result.D_ID) & "&O_ID=" & StripBrackets(Result.O_ID) & "&SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&Type=UnMark&Score=" & Result.Score & """>Remove from Review</a>"
                            MarkCell.Text = UnMarkLink
                        Else
                            Dim MarkLink As String
                            MarkLink = "<a target=""_top"" " & "href=""Mark.aspx?" & "R_ID=" & StripBrackets(Result.R_ID) & "&D_ID=" & StripBrackets(Result.D_ID) & "&O_ID=" & StripBrackets(Result.O_ID) & "&SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&Type=Mark&Score=" & Result.Score & """>Mark for Review</a>"
                            MarkCell.Text = MarkLink
                        End If
                        ' Score here holds the stripped D_ID, not a score. IsLineup decides from
                        ' it whether a lineup can be built for this record.
                        Score = StripBrackets(Result.D_ID)
                        If IsLineup(Score) And Me.Session("ReadOnly") = False Then
                            LineupCell.Text = "<a target=""_top"" href=""LineupDisplay.aspx?" & "R_ID=" & StripBrackets(Result.R_ID) & "&D_ID=" & StripBrackets(Result.D_ID) & "&O_ID=" & StripBrackets(Result.O_ID) & """>Create Lineup</a>"
                        Else
                            LineupCell.Text = ""
                        End If
                    Else
                        DataImageCell.Text = ""
                        LinkedImagesCell.Text = ""
                        MarkCell.Text = ""
                        LineupCell.Text = ""
                    End If
                    ' Scores are shown unless the session setting "DoNotDisplayScores" is exactly
                    ' "ON".
                    If Me.Session("DoNotDisplayScores") = "ON" Then
                        ScoreCell.Text = ""
                    Else
                        ScoreCell.Text = Result.Score
                    End If
                Else
                    ImageCell.ImageUrl = m_BlackImage
                    CompareCell.Text = ""
                    ChartCell.Text = ""
                    DataImageCell.Text = ""
                    ScoreCell.Text = ""
                    LinkedImagesCell.Text = ""
                    MarkCell.Text = ""
                    LineupCell.Text = ""
                End If
                CurrentIndexX = CurrentIndexX + 1
            Loop
        End If


    End Sub

    ''' <summary>
    ''' Sets how many slots are live from the session's ScreenWidth. Each width band caps the band's
    ''' own session setting: above 1890 at 16, above 1500 at 13, above 1100 at 10, otherwise at 8.
    ''' For example, width 1600 with CombinedNumImagesPerRow1024 set to 15 gives 13, and width 1000
    ''' with CombinedNumImagesPerRow set to 5 gives 5.
    ''' </summary>
    Private Function GetNumImages() As Integer
        Dim NumPerRow As Integer

        If Me.Session("ScreenWidth") > 1890 Then
            NumPerRow = System.Math.Min(16, Me.Session("CombinedNumImagesPerRow1080"))
        ElseIf Me.Session("ScreenWidth") > 1500 Then
            NumPerRow = System.Math.Min(13, Me.Session("CombinedNumImagesPerRow1024"))
        ElseIf Me.Session("ScreenWidth") > 1100 Then
            NumPerRow = System.Math.Min(10, Me.Session("CombinedNumImagesPerRow900"))
        Else
            NumPerRow = System.Math.Min(8, Me.Session("CombinedNumImagesPerRow"))
        End If

        Return NumPerRow
    End Function

    ''' <summary>
    ''' Empties all twenty slots and clears the status text, sizes the header cells to the live slot
    ''' count, and hides slots at index NumPerRow or above. Slots below NumPerRow are not made
    ''' visible here; they keep the visibility they already have.
    ''' </summary>
    Private Sub DisplayBlank()
        Dim CurrentIndexX As Integer
        Dim NumPerRow As Integer
        Dim CompareCell As TableCell
        Dim ChartCell As TableCell
        Dim DataImageCell As TableCell
        Dim LinkedImagesCell As TableCell
        Dim MarkCell As TableCell
        Dim LineupCell As TableCell
        Dim ScoreCell As TableCell
        Dim ImageCell As Image

        cellStatus.Text = ""

        NumPerRow = GetNumImages()
        ' The type header spans all live slots, and the status cell spans two fewer.
        cellType.ColumnSpan = NumPerRow
        cellStatus.ColumnSpan = NumPerRow - 2

        ' Loops over all twenty slots, not just the live ones, so slots left over from a wider
        ' layout are also cleared and hidden.
        For CurrentIndexX = 0 To m_MaxNumImages - 1
            If CurrentIndexX = 0 Then
                ImageCell = Me.Image1
                CompareCell = Me.cellCompare1
                ChartCell = Me.cellChart1
                DataImageCell = cellDataImage1
                ScoreCell = cellScore1
                LinkedImagesCell = cellLinkedImages1
                MarkCell = cellMark1
                LineupCell = cellLineup1
            ElseIf CurrentIndexX = 1 Then
                ImageCell = Me.Image2
                CompareCell = Me.cellCompare2
                ChartCell = Me.cellChart2
                DataImageCell = cellDataImage2
                ScoreCell = cellScore2
                LinkedImagesCell = cellLinkedImages2
                MarkCell = cellMark2
                LineupCell = cellLineup2
            ElseIf CurrentIndexX = 2 Then
                ImageCell = Me.Image3
                CompareCell = Me.cellCompare3
                ChartCell = Me.cellChart3
                DataImageCell = cellDataImage3
                ScoreCell = cellScore3
                LinkedImagesCell = cellLinkedImages3
                MarkCell = cellMark3
                LineupCell = cellLineup3
            ElseIf CurrentIndexX = 3 Then
                ImageCell = Me.Image4
                CompareCell = Me.cellCompare4
                ChartCell = Me.cellChart4
                DataImageCell = cellDataImage4
                ScoreCell = cellScore4
                LinkedImagesCell = cellLinkedImages4
                MarkCell = cellMark4
                LineupCell = cellLineup4
            ElseIf CurrentIndexX = 4 Then
                ImageCell = Me.Image5
                CompareCell = Me.cellCompare5
                ChartCell = Me.cellChart5
                DataImageCell = cellDataImage5
                ScoreCell = cellScore5
                LinkedImagesCell = cellLinkedImages5
                MarkCell = cellMark5
                LineupCell = cellLineup5
            ElseIf CurrentIndexX = 5 Then
                ImageCell = Me.Image6
                CompareCell = Me.cellCompare6
                ChartCell = Me.cellChart6
                DataImageCell = cellDataImage6
                ScoreCell = cellScore6
                LinkedImagesCell = cellLinkedImages6
                MarkCell = cellMark6
                LineupCell = cellLineup6
            ElseIf CurrentIndexX = 6 Then
                ImageCell = Me.Image7
                CompareCell = Me.cellCompare7
                ChartCell = Me.cellChart7
                DataImageCell = cellDataImage7
                ScoreCell = cellScore7
                LinkedImagesCell = cellLinkedImages7
                MarkCell = cellMark7
                LineupCell = cellLineup7
            ElseIf CurrentIndexX = 7 Then
                ImageCell = Me.Image8
                CompareCell = Me.cellCompare8
                ChartCell = Me.cellChart8
                DataImageCell = cellDataImage8
                ScoreCell = cellScore8
                LinkedImagesCell = cellLinkedImages8
                MarkCell = cellMark8
                LineupCell = cellLineup8
            ElseIf CurrentIndexX = 8 Then
                ImageCell = Me.Image9
                CompareCell = Me.cellCompare9
                ChartCell = Me.cellChart9
                DataImageCell = cellDataImage9
                ScoreCell = cellScore9
                LinkedImagesCell = cellLinkedImages9
                MarkCell = cellMark9
                LineupCell = cellLineup9
            ElseIf CurrentIndexX = 9 Then
                ImageCell = Me.Image10
                CompareCell = Me.cellCompare10
                ChartCell = Me.cellChart10
                DataImageCell = cellDataImage10
                ScoreCell = cellScore10
                LinkedImagesCell = cellLinkedImages10
                MarkCell = cellMark10
                LineupCell = cellLineup10
            ElseIf CurrentIndexX = 10 Then
                ImageCell = Me.Image11
                CompareCell = Me.cellCompare11
                ChartCell = Me.cellChart11
                DataImageCell = cellDataImage11
                ScoreCell = cellScore11
                LinkedImagesCell = cellLinkedImages11
                MarkCell = cellMark11
                LineupCell = cellLineup11
            ElseIf CurrentIndexX = 11 Then
                ImageCell = Me.Image12
                CompareCell = Me.cellCompare12
                ChartCell = Me.cellChart12
                DataImageCell = cellDataImage12
                ScoreCell = cellScore12
                LinkedImagesCell = cellLinkedImages12
                MarkCell = cellMark12
                LineupCell = cellLineup12
            ElseIf CurrentIndexX = 12 Then
                ImageCell = Me.Image13
                CompareCell = Me.cellCompare13
                ChartCell = Me.cellChart13
                DataImageCell = cellDataImage13
                ScoreCell = cellScore13
                LinkedImagesCell = cellLinkedImages13
                MarkCell = cellMark13
                LineupCell = cellLineup13
            ElseIf CurrentIndexX = 13 Then
                ImageCell = Me.Image14
                CompareCell = Me.cellCompare14
                ChartCell = Me.cellChart14
                DataImageCell = cellDataImage14
                ScoreCell = cellScore14
                LinkedImagesCell = cellLinkedImages14
                MarkCell = cellMark14
                LineupCell = cellLineup14
            ElseIf CurrentIndexX = 14 Then
                ImageCell = Me.Image15
                CompareCell = Me.cellCompare15
                ChartCell = Me.cellChart15
                DataImageCell = cellDataImage15
                ScoreCell = cellScore15
                LinkedImagesCell = cellLinkedImages15
                MarkCell = cellMark15
                LineupCell = cellLineup15
            ElseIf CurrentIndexX = 15 Then
                ImageCell = Me.Image16
                CompareCell = Me.cellCompare16
                ChartCell = Me.cellChart16
                DataImageCell = cellDataImage16
                ScoreCell = cellScore16
                LinkedImagesCell = cellLinkedImages16
                MarkCell = cellMark16
                LineupCell = cellLineup16
            ElseIf CurrentIndexX = 16 Then
                ImageCell = Me.Image17
                CompareCell = Me.cellCompare17
                ChartCell = Me.cellChart17
                DataImageCell = cellDataImage17
                ScoreCell = cellScore17
                LinkedImagesCell = cellLinkedImages17
                MarkCell = cellMark17
                LineupCell = cellLineup17
            ElseIf CurrentIndexX = 17 Then
                ImageCell = Me.Image18
                CompareCell = Me.cellCompare18
                ChartCell = Me.cellChart18
                DataImageCell = cellDataImage18
                ScoreCell = cellScore18
                LinkedImagesCell = cellLinkedImages18
                MarkCell = cellMark18
                LineupCell = cellLineup18
            ElseIf CurrentIndexX = 18 Then
                ImageCell = Me.Image19
                CompareCell = Me.cellCompare19
                ChartCell = Me.cellChart19
                DataImageCell = cellDataImage19
                ScoreCell = cellScore19
                LinkedImagesCell = cellLinkedImages19
                MarkCell = cellMark19
                LineupCell = cellLineup19
            ElseIf CurrentIndexX = 19 Then
                ImageCell = Me.Image20
                CompareCell = Me.cellCompare20
                ChartCell = Me.cellChart20
                DataImageCell = cellDataImage20
                ScoreCell = cellScore20
                LinkedImagesCell = cellLinkedImages20
                MarkCell = cellMark20
                LineupCell = cellLineup20
            End If

            ImageCell.ImageUrl = m_BlackImage

            CompareCell.Text = ""
            ChartCell.Text = ""
            DataImageCell.Text = ""
            ScoreCell.Text = ""
            LinkedImagesCell.Text = ""
            MarkCell.Text = ""
            LineupCell.Text = ""

            ' With NumPerRow 8, slots 8 to 19 (Image9 to Image20) are hidden along with all their
            ' cells.
            If CurrentIndexX >= NumPerRow Then
                ImageCell.Visible = False
                CompareCell.Visible = False
                ChartCell.Visible = False
                DataImageCell.Visible = False
                LinkedImagesCell.Visible = False
                MarkCell.Visible = False
                LineupCell.Visible = False
                ScoreCell.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Advances one page only when the item after the current page exists. With 8 slots at position
    ''' 1: 8 results leave the page unchanged and skip the redraw, while 9 results move the cursor
    ''' to 9. The list is requeried first so Count is current before the check.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
        Dim Type As Integer
        Dim NumPerRow As Integer

        Type = 1

        Type = lstTypes.SelectedValue
        Call GetResultList(txtSS_ID.Value, Type)

        NumPerRow = GetNumImages()
        If m_ResultList.ReQueryNeeded Then
            Call GetCompleteResults(Type)
        End If
        If m_ResultList.DisplayPosition + NumPerRow <= m_ResultList.Count() Then
            m_ResultList.DisplayPosition += NumPerRow
            Call DisplayCurrent()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds m_ResultList from the database for the given combined type and returns 0 on success
    ''' or 1 on failure. It uses m_Session.SS_ID, so GetResultList must have loaded m_Session first.
    ''' The database returns field names plus a flat data array with lCount rows, and each row's
    ''' values are read by looking up that field's position.
    ''' </summary>
    Private Function GetCompleteResults(ByVal CombinedType As Integer) As Integer
        Dim RetVal As Integer = 1
        Dim lCount As Integer
        Dim lRetCode As Integer
        Dim fieldnames() As String
        Dim data() As String
        Dim Type_Renamed As Integer = 1
        Dim lD_IDPos As Integer
        Dim lR_IDPos As Integer
        Dim lO_IDPos As Integer
        Dim lPosPos As Integer
        Dim lScorePos As Integer
        Dim lLastField As Integer
        Dim iFieldOffset As Integer
        Dim Result As clsResult
        Dim iCount As Integer
        Dim bSkip As Boolean

        Dim FRDB As New PMFRDB.clsPMFRDB
        With FRDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With

        ' Type 5 reads the marked-for-review set, and every other type reads the combined results
        ' for that type code.
        If CombinedType = 5 Then
            lRetCode = FRDB.MarkedRetrieve(m_Session.SS_ID, fieldnames, data, lCount)
        Else
            lRetCode = FRDB.CombineResultsRetrieve(m_Session.SS_ID, CombinedType, fieldnames, data, lCount)
        End If
        ' On failure the list is left untouched and ReQueryNeeded stays set, so the next display
        ' tries again.
        If lRetCode <> 0 Then
            m_LastError = FRDB.LastError
        Else
            lLastField = UBound(fieldnames)
            iFieldOffset = 0

            ' Records the column index of each expected field name. Other names are ignored, and a
            ' name that is absent leaves its position at 0.
            Do While iFieldOffset <= lLastField
                If fieldnames(iFieldOffset) = "O_ID" Then
                    lO_IDPos = iFieldOffset
                ElseIf fieldnames(iFieldOffset) = "Pos" Then
                    lPosPos = iFieldOffset
                ElseIf fieldnames(iFieldOffset) = "Score" Then
                    lScorePos = iFieldOffset
                ElseIf fieldnames(iFieldOffset) = "R_ID" Then
                    lR_IDPos = iFieldOffset
                ElseIf fieldnames(iFieldOffset) = "D_ID" Then
                    lD_IDPos = iFieldOffset
                End If
                iFieldOffset = iFieldOffset + 1
            Loop

            bSkip = False
            ' Cleared before filling so a requery replaces the list instead of appending
            ' duplicates.
            m_ResultList.Clear()
            iFieldOffset = 0
            iCount = 0
            ' iFieldOffset counts rows up to lCount, while iCount is the base offset of the
            ' current row in data, and each field's position is added to it.
            Do While iFieldOffset < lCount
                bSkip = False
                ' The session's D_ID filter narrows every type except the marked list. When the
                ' filter is set, rows whose D_ID differs (brackets stripped on both sides) are
                ' dropped. An empty filter keeps all rows.
                If CombinedType <> 5 Then
                    If Len(m_Session.Filter_D_ID) > 0 Then
                        If StripBrackets(data(iCount + lD_IDPos)) <> StripBrackets(m_Session.Filter_D_ID) Then
                            bSkip = True
                        End If
                    End If
                End If

                If Not bSkip Then
                    Result = New clsResult
                    With Result
                        .D_ID = data(iCount + lD_IDPos)
                        .O_ID = data(iCount + lO_IDPos)
                        .R_ID = data(iCount + lR_IDPos)
                        .Score = data(iCount + lScorePos)
                    End With
                    m_ResultList.Add(Result)
                End If
                iFieldOffset = iFieldOffset + 1
                iCount = iCount + lLastField
            Loop
            ' Cleared only after a successful load, so later navigation reuses this list without
            ' querying the database.
            m_ResultList.ReQueryNeeded = False
            RetVal = 0
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Moves back one page only when a full page fits before the cursor. With 8 slots, position 9
    ''' goes to 1, but position 5 stays put because 5 - 8 is below 1. No requery happens here, so
    ''' the cached list is used.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrev.Click
        Dim Type As Integer
        Dim NumPerRow As Integer

        Type = 1

        Type = lstTypes.SelectedValue
        Call GetResultList(txtSS_ID.Value, Type)

        If m_ResultList.Count() <= 0 Then
            'Leave the same
        Else
            NumPerRow = GetNumImages()
            If m_ResultList.DisplayPosition - NumPerRow >= 1 Then
                m_ResultList.DisplayPosition -= NumPerRow
                Call DisplayCurrent()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Switching type redraws from scratch. GetResultList then loads the list cached for the new
    ''' type and stores that type as the current one.
    ''' </summary>
    Private Sub lstTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTypes.SelectedIndexChanged
        Call DisplayCurrent()
    End Sub

    ''' <summary>
    ''' Jumps to item 1 and redraws only if the cursor is not already there. It uses the cached list
    ''' without a requery.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFirst.Click
        Dim Type As Integer

        Type = 1

        Type = lstTypes.SelectedValue
        Call GetResultList(txtSS_ID.Value, Type)

        If m_ResultList.Count() <= 0 Then
            'Leave the same
        Else
            If m_ResultList.DisplayPosition > 1 Then
                m_ResultList.DisplayPosition = 1
                Call DisplayCurrent()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Jumps to the start of the last page, aligned to page boundaries from item 1, but only when
    ''' more than the current page remains.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click
        Dim Type As Integer
        Dim NumPerRow As Integer

        Type = 1

        Type = lstTypes.SelectedValue
        Call GetResultList(txtSS_ID.Value, Type)

        NumPerRow = GetNumImages()
        If m_ResultList.ReQueryNeeded Then
            Call GetCompleteResults(Type)
        End If
        If m_ResultList.DisplayPosition + NumPerRow <= m_ResultList.Count() Then
            ' Start of the last page is Count - ((Count - 1) Mod NumPerRow). With 20 results and 8
            ' slots, 19 Mod 8 is 3, so the position becomes 17 and items 17 to 20 are shown.
            m_ResultList.DisplayPosition = m_ResultList.Count() - (m_ResultList.Count() - 1) Mod NumPerRow
            Call DisplayCurrent()
        End If
    End Sub

End Class
