Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports PMImageDisplay.modImageDisplay
Imports PMGlobals.modGlobals
Imports PMFaceCollDB

''' <summary>
''' Code-behind for a paged results view: a fixed set of fifteen image columns shows a sliding
''' window of the current data filter's results. Each column has its own image and link cells, and
''' the First, Prev, Next and Last buttons move the window's start position.
''' </summary>
Public Class Results
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loaded from Session("SessionState") by GetSessionState. Probes, data filters and their
    ''' result lists are reached through it, so their state carries over from one request to the
    ''' next.
    ''' </summary>
    Dim m_Session As clsSession
    Dim m_Probe As clsProbe ' the current probe
    Dim m_DataFilter As clsDataFilter ' the current data filter
    ''' <summary>
    ''' Set by GetResultList at the start of every request. The navigation handlers read and change
    ''' DisplayPosition here. Paging across postbacks depends on this being the list held by the
    ''' session's data filter, since the page itself keeps only the IDs in hidden fields.
    ''' </summary>
    Dim m_ResultList As clsResultList ' the list of results in the current data filter

    ''' <summary>
    ''' Image URL placed in any slot that has no result to show. It is used both by DisplayBlank and
    ''' by the fill loop for positions past the end of the list.
    ''' </summary>
    Const m_BlackImage As String = "graphics/black_blank.jpg"

    ''' <summary>
    ''' Written only when FR.ResultsRetrieveEx returns a nonzero code in GetCompleteResults.
    ''' </summary>
    Dim m_LastError As String

    ''' <summary>
    ''' Upper bound on the number of slots walked. The If/ElseIf chains in DisplayCurrent and
    ''' DisplayBlank map only indexes 0 to 14 to controls, so this value and the page's control sets
    ''' numbered 1 to 15 must agree.
    ''' </summary>
    Dim m_MaxNumImages As Integer = 15

    ''' <summary>
    ''' Creates and stores a new clsSession when none exists yet. It then always reads the object
    ''' back from session state, so m_Session and the stored entry are the same object on both
    ''' paths.
    ''' </summary>
    Private Sub GetSessionState()
        ' get the session from the session state object
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If
        m_Session = Session("SessionState")
    End Sub

    ''' <summary>
    ''' Resolves the probe by FP_ID and the data filter by DF_ID and ResultType, then sets m_Probe,
    ''' m_DataFilter and m_ResultList. Every exit path leaves all three non-Nothing, either found or
    ''' newly created and empty. Callers can therefore read Count, Description or DisplayPosition
    ''' without null checks.
    ''' </summary>
    Private Sub GetResultList(ByVal SS_ID As String, ByVal FP_ID As String, ByVal DF_ID As String, _
        ByVal ResultType As String)
        ' gets the result list from the appropriate session, probe, and data filter

        GetSessionState()

        ' Both IDs go through StripBrackets before comparing, so the query-string ID and the
        ' stored one are compared in the same form. A mismatch, for example when GetSessionState
        ' had to create a fresh clsSession, yields empty defaults instead of another session's
        ' data.
        If StripBrackets(m_Session.SS_ID) <> StripBrackets(SS_ID) Then
            ' there was a problem getting the session state
            ' just set the probe, resultlist and data filter to the default
            ' The results.htm page will put up a message box
            m_Probe = New clsProbe
            m_ResultList = New clsResultList
            m_DataFilter = New clsDataFilter
            Exit Sub
        End If

        ' The IDs arrive without braces in the query string and hidden fields, but probes are
        ' looked up with braces added, so the braces are put on here.
        m_Probe = m_Session.Probes.ItemByFP_ID("{" & FP_ID & "}")
        If m_Probe Is Nothing Then
            ' Probably the user deleted the probe
            ' The results.htm page will put up a message box
            m_Probe = New clsProbe
            m_ResultList = New clsResultList
            m_DataFilter = New clsDataFilter
            Exit Sub
        End If

        ' get the current data filter
        If Len(DF_ID) > 0 Then
            ' the Data_Filter has the DF_ID
            m_DataFilter = m_Probe.DataFilterList.ItemByDF_ID("{" & DF_ID & "}", ResultType)
        Else
            ' the Data_Filter does not have the DF_ID
            m_DataFilter = m_Probe.DataFilterList.ItemByDF_ID("", ResultType)
        End If
        ' When no data filter matches, the probe found above is kept, while the filter and list
        ' fall back to new empty objects, and DisplayCurrent then shows the blank page.
        If m_DataFilter Is Nothing Then
            m_ResultList = New clsResultList
            m_DataFilter = New clsDataFilter
            Exit Sub
        Else
            m_ResultList = m_DataFilter.ResultList
            ' A list flagged as holding hidden entries is rebuilt from the database. On success
            ' GetCompleteResults clears both ContainsHidden and ReQueryNeeded. On an error code it
            ' returns before clearing, so the list and its flags stay as they were; the code is
            ' not checked here.
            If m_ResultList.ContainsHidden Then
                Dim lngErr As Integer
                ' we want to reset the resultlist
                lngErr = GetCompleteResults()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the first GET does any work here. It copies the four query-string values into hidden
    ''' fields, clears the filter's linked-display flag and draws the current page. Later postbacks
    ''' from the navigation buttons read the IDs back from those hidden fields.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' IMPORTANT NOTE:  
        '   The page is called with the Facial_Recog RefreshResults Javascript function
        '   This method is used, rather than just a page refresh, so that the viewstate
        '   and form data is not passed along with the get with the page.
        '   This is important because of the large image data in the response,
        '   which can be a problem in IIS6 (Windows 2003) and some other servers

        ' [ RefreshResults calls the Page's Facial_Recog Javascript function
        '   which does a GET on the page, with the query string
        '   but excludes all other data
        '   This is different from the usual method of putting the QueryString
        '   in the Action section of the Form, which would also bring all
        '   the other data on the Page. ]

        ' (see above Note) This method bypasses the viewstate and form data 

        Dim SS_ID As String
        Dim FP_ID As String
        Dim DF_ID As String
        Dim ResultType As String

        ' On postbacks nothing is redrawn here. A button handler calls DisplayCurrent only when it
        ' changes the position; otherwise the controls keep what the previous rendering gave them.
        If Not Page.IsPostBack Then
            SS_ID = Request.QueryString("SS_ID")
            ' Each hidden field carries its ID to later postbacks, where GetResultList and
            ' UnRememberLinkedList read it in place of the query string.
            txtSS_ID.Value = SS_ID
            FP_ID = Request.QueryString("FP_ID")
            txtFP_ID.Value = FP_ID
            DF_ID = Request.QueryString("DF_ID")
            txtDF_ID.Value = DF_ID
            ResultType = Request.QueryString("ResultType")
            txtResultType.Value = ResultType
            ' Runs before DisplayCurrent so the filter's LinkedDisplay flag is already reset by
            ' the time the page is drawn for a fresh load.
            UnRememberLinkedList()
            DisplayCurrent()
        End If
    End Sub ' Page_Load

    ''' <summary>
    ''' Draws the page for the list's current DisplayPosition, which is 1-based. It blanks every
    ''' slot, resolves the list, builds the header links, re-queries if needed, clamps the position,
    ''' then fills slot i with result DisplayPosition + i. For example, with position 7 and six
    ''' slots, results 7 to 12 are shown; with Count 10, the slots for 11 and 12 get the black
    ''' image.
    ''' </summary>
    Private Sub DisplayCurrent()
        ' DisplayBlank runs first, before the list is resolved, so every slot starts black and
        ' empty and slots beyond the current width are hidden. The fill loop below then only needs
        ' to overwrite the visible slots.
        Dim lngErr As Integer
        ' this displays the current set of results

        DisplayBlank() ' lets the user know something is happening

        ' get the result list
        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        ' query string values for the links
        Dim strSS_ID As String = Server.UrlEncode(txtSS_ID.Value)
        ' These are URL-encoded once and reused in every link built below, both in the header and
        ' in each result slot.
        Dim strFP_ID As String = Server.UrlEncode(txtFP_ID.Value)
        Dim strDF_ID As String = Server.UrlEncode(txtDF_ID.Value)
        Dim strResultType As String = Server.UrlEncode(txtResultType.Value)

        ' set description link
        If Len(m_DataFilter.Description) <= 0 Then
            ' Len returns 0 for Nothing as well as for an empty string, so a filter without a
            ' description also gets this label.
            cellDescription.Text = "Empty Data Filter"
        Else
            cellDescription.Text = m_DataFilter.Description
        End If

        ' set delete and edit filter links
        If Session("ReadOnly") = True Then
            ' Read-only sessions get neither link, whatever the filter. Otherwise the Delete link
            ' needs a DF_ID, and the Edit link also needs Prefilter to be 0.
            cellDeleteFilter.Text = ""
            cellEditFilter.Text = ""
        ElseIf Len(txtDF_ID.Value) > 0 Then
            cellDeleteFilter.Text = "<a target=""_top"" href=""DataFilterDelete.aspx?SS_ID=" & strSS_ID & "&DF_ID=" & strDF_ID & """>Delete Filter</a>"
            If m_DataFilter.Prefilter = 0 Then
                cellEditFilter.Text = "<a target=""_top"" href=""DataFilterEdit.aspx?SS_ID=" & strSS_ID & "&DF_ID=" & strDF_ID & """>Edit Filter</a>"
            End If
        Else
            cellDeleteFilter.Text = ""
            cellEditFilter.Text = ""
        End If

        ' set side by side link
        If m_ResultList.Count > 0 Then
            ' Decided on the Count before any re-query below, so it reflects the list as it stood
            ' when GetResultList returned.
            cellSideBySide.Text = "<a target=""_top"" href=""SideBySideRow.aspx?SS_ID=" & strSS_ID & "&DF_ID=" & strDF_ID & "&FP_ID=" & strFP_ID & "&ResultType=" & strResultType & """>Side By Side Comparison</a>"
        Else
            cellSideBySide.Text = ""
        End If

        ' This re-query runs only when the session also has a Filter_D_ID, in which case
        ' GetCompleteResults keeps only rows from that database. Otherwise a pending re-query is
        ' left to the slot loop, which triggers it from the sixth slot on.
        If m_ResultList.ReQueryNeeded And (Len(m_Session.Filter_D_ID) > 0) Then
            lngErr = GetCompleteResults()
        End If

        ' With nothing to show, the page is blanked again and the slot loop is skipped. The header
        ' links set above stay in place.
        If m_ResultList.Count = 0 Then
            DisplayBlank()

            Exit Sub
        End If

        ' make sure they aren't out of range
        If m_ResultList.DisplayPosition <= 0 Then
            ' Clamps the 1-based start position into 1..Count. For example, with Count 8 and a
            ' stored position of 12, the position becomes 8, so the first slot shows result 8 and
            ' the rest turn black.
            m_ResultList.DisplayPosition = 1
        ElseIf m_ResultList.DisplayPosition > m_ResultList.Count Then
            m_ResultList.DisplayPosition = m_ResultList.Count
        End If

        ' Declare variables for displaying the image for the result
        Dim imagedisp As clsImageDisplay
        ' The image display object takes its database connection settings from session state.
        ' ImageSource then builds the image URL for each result's O_ID.
        imagedisp = New clsImageDisplay
        imagedisp.DSN = Session("DSN")
        imagedisp.DBUserName = Session("DBUserName")
        imagedisp.DBPassword = Session("DBPassword")
        imagedisp.Site = Session("Site")
        imagedisp.UserName = Session("UserName")
        Dim strImageType As String
        Dim i As Integer
        Dim NumDisplayed As Integer
        Dim imgImage As System.Web.UI.WebControls.Image
        Dim cellCompare As TableCell
        Dim cellChart As TableCell
        Dim cellRemove As TableCell
        Dim cellDataImage As TableCell
        Dim cellLinkedImages As TableCell
        Dim cellMark As TableCell
        Dim cellAddProbe As TableCell
        Dim cellLineup As TableCell
        Dim cellScore As TableCell
        Dim objNoLinkedObjects As clsDBList

        ' Session list of databases whose results get no Linked Images link. When it is missing,
        ' an empty list is used, so every complete result gets the link.
        objNoLinkedObjects = Session("NoLinkedDBList")
        If objNoLinkedObjects Is Nothing Then
            objNoLinkedObjects = New clsDBList
        End If

        ' The same image type is passed to ImageSource for every result on the page.
        strImageType = "0" ' note - this is not smart enough to handle cluster databases

        ' The slot count comes from the screen width tier and is at most 13. Slots 14 and 15 are
        ' therefore never filled here and stay hidden as DisplayBlank left them.
        NumDisplayed = GetNumImages()

        ' Put in the result images
        i = 0
        ' Both bounds apply, so a session setting larger than the control count still stops at
        ' fifteen slots.
        Do While i < NumDisplayed And i < m_MaxNumImages
            ' Picks the image and nine cells of column i+1 from the page's fixed control sets, so
            ' the code below can fill any column the same way.
            If i = 0 Then
                imgImage = Image1
                cellCompare = cellCompare1
                cellChart = cellChart1
                cellRemove = cellRemove1
                cellDataImage = cellDataImage1
                cellLinkedImages = cellLinkedImages1
                cellMark = cellMark1
                cellAddProbe = cellAddProbe1
                cellLineup = cellLineup1
                cellScore = cellScore1
            ElseIf i = 1 Then
                imgImage = Image2
                cellCompare = cellCompare2
                cellChart = cellChart2
                cellRemove = cellRemove2
                cellDataImage = cellDataImage2
                cellLinkedImages = cellLinkedImages2
                cellMark = cellMark2
                cellAddProbe = cellAddProbe2
                cellLineup = cellLineup2
                cellScore = cellScore2
            ElseIf i = 2 Then
                imgImage = Image3
                cellCompare = cellCompare3
                cellChart = cellChart3
                cellRemove = cellRemove3
                cellDataImage = cellDataImage3
                cellLinkedImages = cellLinkedImages3
                cellMark = cellMark3
                cellAddProbe = cellAddProbe3
                cellLineup = cellLineup3
                cellScore = cellScore3
            ElseIf i = 3 Then
                imgImage = Image4
                cellCompare = cellCompare4
                cellChart = cellChart4
                cellRemove = cellRemove4
                cellDataImage = cellDataImage4
                cellLinkedImages = cellLinkedImages4
                cellMark = cellMark4
                cellAddProbe = cellAddProbe4
                cellLineup = cellLineup4
                cellScore = cellScore4
            ElseIf i = 4 Then
                imgImage = Image5
                cellCompare = cellCompare5
                cellChart = cellChart5
                cellRemove = cellRemove5
                cellDataImage = cellDataImage5
                cellLinkedImages = cellLinkedImages5
                cellMark = cellMark5
                cellAddProbe = cellAddProbe5
                cellLineup = cellLineup5
                cellScore = cellScore5
            ElseIf i = 5 Then
                imgImage = Image6
                cellCompare = cellCompare6
                cellChart = cellChart6
                cellRemove = cellRemove6
                cellDataImage = cellDataImage6
                cellLinkedImages = cellLinkedImages6
                cellMark = cellMark6
                cellAddProbe = cellAddProbe6
                cellLineup = cellLineup6
                cellScore = cellScore6
            ElseIf i = 6 Then
                imgImage = Image7
                cellCompare = cellCompare7
                cellChart = cellChart7
                cellRemove = cellRemove7
                cellDataImage = cellDataImage7
                cellLinkedImages = cellLinkedImages7
                cellMark = cellMark7
                cellAddProbe = cellAddProbe7
                cellLineup = cellLineup7
                cellScore = cellScore7
            ElseIf i = 7 Then
                imgImage = Image8
                cellCompare = cellCompare8
                cellChart = cellChart8
                cellRemove = cellRemove8
                cellDataImage = cellDataImage8
                cellLinkedImages = cellLinkedImages8
                cellMark = cellMark8
                cellAddProbe = cellAddProbe8
                cellLineup = cellLineup8
                cellScore = cellScore8
            ElseIf i = 8 Then
                imgImage = Image9
                cellCompare = cellCompare9
                cellChart = cellChart9
                cellRemove = cellRemove9
                cellDataImage = cellDataImage9
                cellLinkedImages = cellLinkedImages9
                cellMark = cellMark9
                cellAddProbe = cellAddProbe9
                cellLineup = cellLineup9
                cellScore = cellScore9
            ElseIf i = 9 Then
                imgImage = Image10
                cellCompare = cellCompare10
                cellChart = cellChart10
                cellRemove = cellRemove10
                cellDataImage = cellDataImage10
                cellLinkedImages = cellLinkedImages10
                cellMark = cellMark10
                cellAddProbe = cellAddProbe10
                cellLineup = cellLineup10
                cellScore = cellScore10
            ElseIf i = 10 Then
                imgImage = Image11
                cellCompare = cellCompare11
                cellChart = cellChart11
                cellRemove = cellRemove11
                cellDataImage = cellDataImage11
                cellLinkedImages = cellLinkedImages11
                cellMark = cellMark11
                cellAddProbe = cellAddProbe11
                cellLineup = cellLineup11
                cellScore = cellScore11
            ElseIf i = 11 Then
                imgImage = Image12
                cellCompare = cellCompare12
                cellChart = cellChart12
                cellRemove = cellRemove12
                cellDataImage = cellDataImage12
                cellLinkedImages = cellLinkedImages12
                cellMark = cellMark12
                cellAddProbe = cellAddProbe12
                cellLineup = cellLineup12
                cellScore = cellScore12
            ElseIf i = 12 Then
                imgImage = Image13
                cellCompare = cellCompare13
                cellChart = cellChart13
                cellRemove = cellRemove13
                cellDataImage = cellDataImage13
                cellLinkedImages = cellLinkedImages13
                cellMark = cellMark13
                cellAddProbe = cellAddProbe13
                cellLineup = cellLineup13
                cellScore = cellScore13
            ElseIf i = 13 Then
                imgImage = Image14
                cellCompare = cellCompare14
                cellChart = cellChart14
                cellRemove = cellRemove14
                cellDataImage = cellDataImage14
                cellLinkedImages = cellLinkedImages14
                cellMark = cellMark14
                cellAddProbe = cellAddProbe14
                cellLineup = cellLineup14
                cellScore = cellScore14
            ElseIf i = 14 Then
                imgImage = Image15
                cellCompare = cellCompare15
                cellChart = cellChart15
                cellRemove = cellRemove15
                cellDataImage = cellDataImage15
                cellLinkedImages = cellLinkedImages15
                cellMark = cellMark15
                cellAddProbe = cellAddProbe15
                cellLineup = cellLineup15
                cellScore = cellScore15
            End If

            ' The first five slots are filled from whatever the list already holds. From the sixth
            ' slot on, a flagged list is fully re-queried, which clears and refills m_ResultList
            ' mid-loop. Because success clears ReQueryNeeded, this runs at most once per
            ' rendering.
            If i >= 5 Then ' make sure we have all of the senior probes
                If m_ResultList.ReQueryNeeded Then
                    lngErr = GetCompleteResults()
                End If
            End If

            ' Positions past Count fall to the Else branch and get the black image. The check is
            ' made per slot, because the re-query above can change Count partway through the loop.
            If (m_ResultList.DisplayPosition + i) <= m_ResultList.Count Then
                Dim result As clsResult
                ' Item is addressed with the same 1-based position used for DisplayPosition.
                result = m_ResultList.Item(m_ResultList.DisplayPosition + i)

                ' Set the image for the result
                imgImage.ImageUrl = imagedisp.ImageSource(result.O_ID, strImageType, "0", "0", "0", "0", "0", "0", "0", "0")

                ' Set the compare link
                If Session("Compare") = "OFF" Then
                    ' Session("Compare") picks the target. "OFF" shows no link, "NOACTIVEX" links
                    ' to SideBySideOne.aspx, and any other value links to Compare.aspx.
                    cellCompare.Text = ""
                ElseIf Session("Compare") = "NOACTIVEX" Then
                    cellCompare.Text = "<a target=""_top"" href=""SideBySideOne.aspx?SS_ID=" & strSS_ID & "&FP_ID=" & strFP_ID & "&DF_ID=" & strDF_ID & "&O_ID=" & StripBrackets(result.O_ID) & "&ResultType=" & strResultType & """>Compare</a>"
                Else
                    cellCompare.Text = "<a target=""_top"" href=""Compare.aspx?SS_ID=" & strSS_ID & "&FP_ID=" & strFP_ID & "&DF_ID=" & strDF_ID & "&O_ID=" & StripBrackets(result.O_ID) & "&ResultType=" & strResultType & """>Compare</a>"
                End If

                ' Set the chart link
                If Session("ChartCompare") = "OFF" Then
                    ' The chart link is hidden when chart comparison is turned off or the session
                    ' is read-only.
                    cellChart.Text = ""
                ElseIf Session("ReadOnly") = True Then
                    cellChart.Text = ""
                Else
                    cellChart.Text = "<a target=""_top"" href=""Chart.aspx?SS_ID=" & strSS_ID & "&FP_ID=" & strFP_ID & "&DF_ID=" & strDF_ID & "&O_ID=" & StripBrackets(result.O_ID) & """>Chart Compare</a>"
                End If

                ' Set the remove link
                If Session("ReadOnly") = True Then
                    ' Read-only sessions cannot remove results from the list.
                    cellRemove.Text = ""
                Else
                    cellRemove.Text = "<a target=""_top"" href=""Remove.aspx?SS_ID=" & strSS_ID & "&FP_ID=" & strFP_ID & "&DF_ID=" & strDF_ID & "&O_ID=" & StripBrackets(result.O_ID) & """>Remove</a>"
                End If

                ' The per-record links need both R_ID and D_ID. If either is empty, all five of
                ' those cells are cleared in the Else branch, while Compare, Chart, Remove and the
                ' score still show.
                If Len(result.R_ID) > 0 And Len(result.D_ID) > 0 Then
                    ' Set the data and images link
                    cellDataImage.Text = "<a target=""_top"" href=""DataImage.aspx?R_ID=" & StripBrackets(result.R_ID) & "&D_ID=" & StripBrackets(result.D_ID) & """>Data and Images</a>"

                    'Set the linked images/no object link
                    Dim objNoLinkedObject As clsDB
                    ' The Linked Images link targets _self, unlike the other links which use _top,
                    ' so it loads in the current frame. It carries the score and all the IDs
                    ' needed to come back to this view.
                    objNoLinkedObject = Nothing
                    objNoLinkedObject = objNoLinkedObjects.ItemByD_ID(result.D_ID)
                    If objNoLinkedObject Is Nothing Then
                        cellLinkedImages.Text = "<a target=""_self"" href=""LinkedImages.aspx?R_ID=" & StripBrackets(result.R_ID) & "&D_ID=" & StripBrackets(result.D_ID) & "&O_ID=" & StripBrackets(result.O_ID) & "&Type=Results&SS_ID=" & strSS_ID & "&FP_ID=" & strFP_ID & "&DF_ID=" & strDF_ID & "&ResultType=" & strResultType & "&Score=" & result.Score & """>Linked Images</a>"
                    Else
                        cellLinkedImages.Text = ""
                    End If

                    ' Set the mark link
                    If Session("ReadOnly") = True Then
                        cellMark.Text = ""
                    Else
                        cellMark.Text = "<a target=""_top"" href=""Mark.aspx?R_ID=" & StripBrackets(result.R_ID) & "&D_ID=" & StripBrackets(result.D_ID) & "&O_ID=" & StripBrackets(result.O_ID) & "&SS_ID=" & strSS_ID & "&DF_ID=" & strDF_ID & "&Type=Mark&Score=" & result.Score & """>Mark for Review</a>"
                    End If

                    ' Set the add probe link (if configured to show)
                    If (Session("AddProbeFromResults") = "ON") And (Session("ReadOnly") = False) Then
                        ' Shown only when AddProbeFromResults is "ON" and the session is not
                        ' read-only.
                        cellAddProbe.Text = "<a target=""_top"" href=""ProbeAdd.aspx?R_ID=" & StripBrackets(result.R_ID) & "&D_ID=" & StripBrackets(result.D_ID) & "&O_ID=" & StripBrackets(result.O_ID) & "&SS_ID=" & strSS_ID & "&DF_ID=" & strDF_ID & "&Score=" & result.Score & """>Add To Probes</a>"
                    Else
                        cellAddProbe.Text = ""
                    End If

                    ' Set the lineup link (if configured to show)
                    If IsLineup(StripBrackets(result.D_ID)) And (Session("ReadOnly") = False) Then
                        ' The lineup link depends on IsLineup for the result's database and also
                        ' needs a writable session.
                        cellLineup.Text = "<a target=""_top"" href=""LineupDisplay.aspx?R_ID=" & StripBrackets(result.R_ID) & "&D_ID=" & StripBrackets(result.D_ID) & "&O_ID=" & StripBrackets(result.O_ID) & """>Create Lineup</a>"
                    Else
                        cellLineup.Text = ""
                    End If
                Else ' user did not return enough data
                    ' Clears only the links that depend on R_ID and D_ID; the Compare, Chart and
                    ' Remove cells set above keep their values.
                    cellDataImage.Text = ""
                    cellLinkedImages.Text = ""
                    cellMark.Text = ""
                    cellAddProbe.Text = ""
                    cellLineup.Text = ""
                End If

                ' Set the score cell
                If Session("DoNotDisplayScores") = "ON" Then
                    ' When DoNotDisplayScores is "ON" the score cell is left empty; otherwise the
                    ' raw Score value is shown.
                    cellScore.Text = ""
                Else
                    cellScore.Text = result.Score
                End If
            Else
                ' Slots past the end of the list are reset to the blank state. Their visibility is
                ' not touched here, because DisplayBlank has already set it from the slot count.
                imgImage.ImageUrl = m_BlackImage
                cellCompare.Text = ""
                cellChart.Text = ""
                cellDataImage.Text = ""
                cellScore.Text = ""
                cellLinkedImages.Text = ""
                cellMark.Text = ""
                cellRemove.Text = ""
                cellAddProbe.Text = ""
                cellLineup.Text = ""
            End If
            i += 1
        Loop

        ' Lists of up to four results always show an exact count. Larger lists show "?" while a
        ' re-query is still pending, since Count may not be final. For example, position 1 with 20
        ' results and a pending re-query shows "1 of ?".
        If m_ResultList.Count <= 0 Then
            cellStatus.Text = ""
        ElseIf m_ResultList.Count <= 4 Then
            ' Set the result status
            cellStatus.Text = CType(m_ResultList.DisplayPosition, String) & " of " & CType(m_ResultList.Count, String)
        ElseIf m_ResultList.ReQueryNeeded Then
            cellStatus.Text = CType(m_ResultList.DisplayPosition, String) & " of ?"
        Else
            cellStatus.Text = CType(m_ResultList.DisplayPosition, String) & " of " & CType(m_ResultList.Count, String)
        End If
    End Sub
    Private Function GetNumImages() As Integer
        ' Chooses a width tier from the session's screen width and caps that tier's configured
        ' per-row count. For example, a width of 1600 uses Min(10, NumImagesPerRow1024), so a
        ' setting of 12 yields 10. The comparisons are late-bound on session values, so these
        ' entries must hold numbers.
        If Session("ScreenWidth") > 1890 Then
            GetNumImages = Math.Min(13, Session("NumImagesPerRow1080"))
        ElseIf Session("ScreenWidth") > 1500 Then
            GetNumImages = Math.Min(10, Session("NumImagesPerRow1024"))
        ElseIf Session("ScreenWidth") > 1100 Then
            GetNumImages = Math.Min(8, Session("NumImagesPerRow900"))
        Else
            GetNumImages = Math.Min(6, Session("NumImagesPerRow"))
        End If
    End Function

    ''' <summary>
    ''' Resets all fifteen slots to the black image with empty cells and hides every slot from index
    ''' NumDisplayed upward. It also sizes the description and status header cells to the current
    ''' slot count.
    ''' </summary>
    Private Sub DisplayBlank()
        ' this displays the images as the black blank
        Dim intLoop As Integer
        Dim cellCompare As TableCell
        Dim cellChart As TableCell
        Dim cellRemove As TableCell
        Dim cellDataImage As TableCell
        Dim cellLinkedImages As TableCell
        Dim cellMark As TableCell
        Dim cellAddProbe As TableCell
        Dim cellLineup As TableCell
        Dim cellScore As TableCell
        Dim imgImage As System.Web.UI.WebControls.Image

        ' Put in the black blank image
        cellStatus.Text = ""

        Dim NumDisplayed As Integer
        NumDisplayed = GetNumImages()
        ' The header cells span fewer columns than the slot count so the other header cells fit in
        ' the same row. For example, six slots give spans of 3 and 4.
        cellDescription.ColumnSpan = NumDisplayed - 3
        cellStatus.ColumnSpan = NumDisplayed - 2

        ' Walks all fifteen slots, not just the visible ones, so a slot from an earlier, wider
        ' rendering is also cleared and hidden.
        For intLoop = 0 To (m_MaxNumImages - 1)
            If intLoop = 0 Then
                imgImage = Image1
                cellCompare = cellCompare1
                cellChart = cellChart1
                cellRemove = cellRemove1
                cellDataImage = cellDataImage1
                cellLinkedImages = cellLinkedImages1
                cellMark = cellMark1
                cellAddProbe = cellAddProbe1
                cellLineup = cellLineup1
                cellScore = cellScore1
            ElseIf intLoop = 1 Then
                imgImage = Image2
                cellCompare = cellCompare2
                cellChart = cellChart2
                cellRemove = cellRemove2
                cellDataImage = cellDataImage2
                cellLinkedImages = cellLinkedImages2
                cellMark = cellMark2
                cellAddProbe = cellAddProbe2
                cellLineup = cellLineup2
                cellScore = cellScore2
            ElseIf intLoop = 2 Then
                imgImage = Image3
                cellCompare = cellCompare3
                cellChart = cellChart3
                cellRemove = cellRemove3
                cellDataImage = cellDataImage3
                cellLinkedImages = cellLinkedImages3
                cellMark = cellMark3
                cellAddProbe = cellAddProbe3
                cellLineup = cellLineup3
                cellScore = cellScore3
            ElseIf intLoop = 3 Then
                imgImage = Image4
                cellCompare = cellCompare4
                cellChart = cellChart4
                cellRemove = cellRemove4
                cellDataImage = cellDataImage4
                cellLinkedImages = cellLinkedImages4
                cellMark = cellMark4
                cellAddProbe = cellAddProbe4
                cellLineup = cellLineup4
                cellScore = cellScore4
            ElseIf intLoop = 4 Then
                imgImage = Image5
                cellCompare = cellCompare5
                cellChart = cellChart5
                cellRemove = cellRemove5
                cellDataImage = cellDataImage5
                cellLinkedImages = cellLinkedImages5
                cellMark = cellMark5
                cellAddProbe = cellAddProbe5
                cellLineup = cellLineup5
                cellScore = cellScore5
            ElseIf intLoop = 5 Then
                imgImage = Image6
                cellCompare = cellCompare6
                cellChart = cellChart6
                cellRemove = cellRemove6
                cellDataImage = cellDataImage6
                cellLinkedImages = cellLinkedImages6
                cellMark = cellMark6
                cellAddProbe = cellAddProbe6
                cellLineup = cellLineup6
                cellScore = cellScore6
            ElseIf intLoop = 6 Then
                imgImage = Image7
                cellCompare = cellCompare7
                cellChart = cellChart7
                cellRemove = cellRemove7
                cellDataImage = cellDataImage7
                cellLinkedImages = cellLinkedImages7
                cellMark = cellMark7
                cellAddProbe = cellAddProbe7
                cellLineup = cellLineup7
                cellScore = cellScore7
            ElseIf intLoop = 7 Then
                imgImage = Image8
                cellCompare = cellCompare8
                cellChart = cellChart8
                cellRemove = cellRemove8
                cellDataImage = cellDataImage8
                cellLinkedImages = cellLinkedImages8
                cellMark = cellMark8
                cellAddProbe = cellAddProbe8
                cellLineup = cellLineup8
                cellScore = cellScore8
            ElseIf intLoop = 8 Then
                imgImage = Image9
                cellCompare = cellCompare9
                cellChart = cellChart9
                cellRemove = cellRemove9
                cellDataImage = cellDataImage9
                cellLinkedImages = cellLinkedImages9
                cellMark = cellMark9
                cellAddProbe = cellAddProbe9
                cellLineup = cellLineup9
                cellScore = cellScore9
            ElseIf intLoop = 9 Then
                imgImage = Image10
                cellCompare = cellCompare10
                cellChart = cellChart10
                cellRemove = cellRemove10
                cellDataImage = cellDataImage10
                cellLinkedImages = cellLinkedImages10
                cellMark = cellMark10
                cellAddProbe = cellAddProbe10
                cellLineup = cellLineup10
                cellScore = cellScore10
            ElseIf intLoop = 10 Then
                imgImage = Image11
                cellCompare = cellCompare11
                cellChart = cellChart11
                cellRemove = cellRemove11
                cellDataImage = cellDataImage11
                cellLinkedImages = cellLinkedImages11
                cellMark = cellMark11
                cellAddProbe = cellAddProbe11
                cellLineup = cellLineup11
                cellScore = cellScore11
            ElseIf intLoop = 11 Then
                imgImage = Image12
                cellCompare = cellCompare12
                cellChart = cellChart12
                cellRemove = cellRemove12
                cellDataImage = cellDataImage12
                cellLinkedImages = cellLinkedImages12
                cellMark = cellMark12
                cellAddProbe = cellAddProbe12
                cellLineup = cellLineup12
                cellScore = cellScore12
            ElseIf intLoop = 12 Then
                imgImage = Image13
                cellCompare = cellCompare13
                cellChart = cellChart13
                cellRemove = cellRemove13
                cellDataImage = cellDataImage13
                cellLinkedImages = cellLinkedImages13
                cellMark = cellMark13
                cellAddProbe = cellAddProbe13
                cellLineup = cellLineup13
                cellScore = cellScore13
            ElseIf intLoop = 13 Then
                imgImage = Image14
                cellCompare = cellCompare14
                cellChart = cellChart14
                cellRemove = cellRemove14
                cellDataImage = cellDataImage14
                cellLinkedImages = cellLinkedImages14
                cellMark = cellMark14
                cellAddProbe = cellAddProbe14
                cellLineup = cellLineup14
                cellScore = cellScore14
            ElseIf intLoop = 14 Then
                imgImage = Image15
                cellCompare = cellCompare15
                cellChart = cellChart15
                cellRemove = cellRemove15
                cellDataImage = cellDataImage15
                cellLinkedImages = cellLinkedImages15
                cellMark = cellMark15
                cellAddProbe = cellAddProbe15
                cellLineup = cellLineup15
                cellScore = cellScore15
            End If

            imgImage.ImageUrl = m_BlackImage
            cellCompare.Text = ""
            cellChart.Text = ""
            cellDataImage.Text = ""
            cellScore.Text = ""
            cellLinkedImages.Text = ""
            cellMark.Text = ""
            cellRemove.Text = ""
            cellAddProbe.Text = ""
            cellLineup.Text = ""

            ' Only hiding is done here. Slots below NumDisplayed keep whatever visibility they
            ' already had.
            If intLoop >= NumDisplayed Then
                imgImage.Visible = False
                cellCompare.Visible = False
                cellChart.Visible = False
                cellRemove.Visible = False
                cellDataImage.Visible = False
                cellLinkedImages.Visible = False
                cellMark.Visible = False
                cellAddProbe.Visible = False
                cellLineup.Visible = False
                cellScore.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves forward by one page. With six slots and Count 20, position 1 becomes 7 and 13 becomes
    ''' 19, while 19 stays put because 25 is past 20.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnNext.Click
        Dim lngErr As Integer
        ' This function gets the next set of images

        ' get the result list
        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        ' Can't go forward on what you don't have
        Dim NumDisplayed As Integer
        NumDisplayed = GetNumImages()
        ' Exits when all results fit on one page. For example, Count 5 with six slots gives 5 <=
        ' 5, so the handler does nothing.
        If m_ResultList.Count <= (NumDisplayed - 1) Then Exit Sub

        ' If we are in the middle of getting secondary info (thumbnails)
        ' don't allow them to go forward until it is done
        If m_ResultList.ReQueryNeeded Then
            ' Completes the list before paging so that Count is final. If the refreshed list has
            ' no further page from the current position, the current page is redrawn with the new
            ' data and the position is not moved.
            lngErr = GetCompleteResults()
            If m_ResultList.DisplayPosition + NumDisplayed > m_ResultList.Count Then
                DisplayCurrent()
                Exit Sub
            End If
        End If

        ' Moves only when the next page's first position exists. When it does not, there is no
        ' redraw and the page keeps its previous rendering.
        If (m_ResultList.DisplayPosition + NumDisplayed) <= m_ResultList.Count Then
            m_ResultList.DisplayPosition += NumDisplayed ' go to the next images
            DisplayCurrent()
        End If
    End Sub
    ''' <summary>
    ''' Fetches the full result set for the current probe and filter and rebuilds m_ResultList in
    ''' place. strData holds column names and strD_ID holds the values row by row. On success it
    ''' clears ReQueryNeeded and ContainsHidden and returns 0; on a nonzero retrieval code it stores
    ''' LastError and returns that code, leaving the list and flags untouched.
    ''' </summary>
    Private Function GetCompleteResults() As Integer
        ' this function gets the primary and secondary information

        ' Create the FR object and ask it for the results
        Dim strData() As String
        Dim intR_ID As Integer
        Dim strD_ID() As String
        ' Starts nonzero but is overwritten by the retrieval call before it is read.
        Dim intErr As Integer = 1
        Dim lngUpB As Integer
        Dim lngLoop As Integer
        Dim lngNumResults As Integer
        Dim lngO_ID As Integer
        Dim strResult As clsResult
        Dim lngNumRets As Integer
        Dim lngPos As Integer
        Dim lngR_ID As Integer
        Dim blnSkip As Boolean
        Dim lngCurrD As Integer
        Dim lngScore As Integer
        Dim lngResultType As Integer
        Dim FR As PMFRDB.clsPMFRDB

        FR = New PMFRDB.clsPMFRDB
        With FR
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        lngResultType = 0
        ' A ResultType that is not numeric is sent as 0.
        If IsNumeric(m_DataFilter.ResultType) Then
            lngResultType = CInt(m_DataFilter.ResultType)
        End If

        intErr = FR.ResultsRetrieveEx(m_Probe.FP_ID, m_DataFilter.DF_ID, lngResultType, strData, strD_ID, lngNumResults)
        ' The early return comes before Clear, so a failed retrieval leaves the existing list
        ' intact.
        If intErr <> 0 Then
            ' Error
            m_LastError = FR.LastError
            GetCompleteResults = intErr
            Exit Function
        End If

        ' Finds each known column's index by its header name. A header that is not present leaves
        ' its index variable at 0.
        lngUpB = UBound(strData)
        ' get the information from the variant
        For lngLoop = 0 To lngUpB
            If strData(lngLoop) = "O_ID" Then
                lngO_ID = lngLoop
            ElseIf strData(lngLoop) = "Pos" Then
                lngPos = lngLoop
            ElseIf strData(lngLoop) = "Score" Then
                lngScore = lngLoop
            ElseIf strData(lngLoop) = "R_ID" Then
                lngR_ID = lngLoop
            ElseIf strData(lngLoop) = "D_ID" Then
                lngCurrD = lngLoop
            End If
        Next lngLoop

        ' End flag
        blnSkip = False

        ' create the result list
        m_ResultList.Clear()

        ' Add the database
        For lngLoop = 0 To (lngNumResults - 1)
            ' The skip flag is reset for each row, so only the current row's D_ID decides whether
            ' that row is kept.
            blnSkip = False
            ' When the session has a Filter_D_ID, only rows from that database are added. The
            ' comparison goes through StripBrackets on both sides, as elsewhere in this class.
            If Len(m_Session.Filter_D_ID) > 0 Then
                ' Each field is read at the row's starting offset plus the column index found from
                ' the headers.
                If StripBrackets(strD_ID(lngNumRets + lngCurrD)) <> StripBrackets(m_Session.Filter_D_ID) Then
                    blnSkip = True
                End If
            End If

            If blnSkip = False Then ' just skip to the next one
                strResult = New clsResult
                With strResult
                    .D_ID = strD_ID(lngNumRets + lngCurrD)
                    .O_ID = strD_ID(lngNumRets + lngO_ID)
                    .R_ID = strD_ID(lngNumRets + lngR_ID)
                    .Score = strD_ID(lngNumRets + lngScore)
                End With
                ' Results are added in retrieval order, and DisplayPosition counts through that
                ' order.
                m_ResultList.Add(strResult)
            End If
            lngNumRets = lngNumRets + lngUpB
        Next lngLoop

        ' Clearing these flags stops GetResultList, DisplayCurrent and the Next and Last handlers
        ' from re-querying again.
        m_ResultList.ReQueryNeeded = False
        m_ResultList.ContainsHidden = False
        GetCompleteResults = 0
    End Function

    ''' <summary>
    ''' Moves back by one full page, but only if that page starts at 1 or later. With six slots,
    ''' position 7 goes to 1, while position 4 does not move because 4 - 6 is below 1; only First
    ''' reaches position 1 from there.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnPrev.Click
        ' This function gets the previous set of images

        ' get the result list

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        Dim NumDisplayed As Integer
        NumDisplayed = GetNumImages()
        ' Can't go back on what you don't have
        If m_ResultList.Count <= 0 Then Exit Sub
        If (m_ResultList.DisplayPosition - NumDisplayed) >= 1 Then
            m_ResultList.DisplayPosition -= NumDisplayed ' go back the number of displayed
            DisplayCurrent()
        End If
    End Sub

    ''' <summary>
    ''' Finds the data filter named by the hidden fields in the stored session object and sets its
    ''' LinkedDisplay to False. It returns quietly when the session, the probe or the filter is
    ''' missing. It reads Session("SessionState") directly, so unlike GetSessionState it never
    ''' creates a session object.
    ''' </summary>
    Private Sub UnRememberLinkedList()
        If Session("SessionState") Is Nothing Then Exit Sub

        Dim objSession As clsSession
        Dim objProbeList As clsProbeList
        Dim objProbe As clsProbe
        Dim objDataFilterList As clsDataFilterList
        Dim objDataFilter As clsDataFilter
        Dim strDF_ID As String

        objSession = Session("SessionState")
        objProbeList = objSession.Probes
        objProbe = objProbeList.ItemByFP_ID("{" & txtFP_ID.Value & "}")
        If objProbe Is Nothing Then Exit Sub
        objDataFilterList = objProbe.DataFilterList
        strDF_ID = CType(txtDF_ID.Value, String)
        ' Braces are added only to a nonempty DF_ID, which matches the lookup done in
        ' GetResultList.
        If Len(strDF_ID) > 0 Then
            strDF_ID = "{" & strDF_ID & "}"
        End If

        objDataFilter = objDataFilterList.ItemByDF_ID(strDF_ID, txtResultType.Value)
        If objDataFilter Is Nothing Then
            ' error
            Exit Sub
        Else
            objDataFilter.LinkedDisplay = False
            ' we probably should write to the database in case we want to get back in
            ' However, that creates the problem with a filter which was linked
            ' and brought back to the Database Subject, then most results were removed
            ' and then searched without going through the Linked Filters again
        End If
    End Sub
    ''' <summary>
    ''' Jumps to the first page. The list is resolved first so the position change lands on the
    ''' session's list.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnFirst.Click
        ' This function gets the first set of images

        ' get the result list
        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        ' Can't go back on what you don't have
        If m_ResultList.Count <= 0 Then Exit Sub

        ' No redraw happens when the view already starts at position 1.
        If m_ResultList.DisplayPosition > 1 Then ' [we can move, someone back]
            m_ResultList.DisplayPosition = 1 ' go to the beginning
            DisplayCurrent()
        End If
    End Sub

    ''' <summary>
    ''' Jumps to the last page, after first completing a partial list so that Count is final.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnLast.Click
        Dim lngErr As Integer
        ' This function gets the last set of images

        ' get the result list
        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        ' Can't go forward on what you don't have
        Dim NumDisplayed As Integer
        NumDisplayed = GetNumImages()
        ' The same guard as Next: a list that fits on one page is never moved.
        If m_ResultList.Count <= (NumDisplayed - 1) Then Exit Sub

        ' If we are in the middle of getting secondary info (thumbnails)
        ' don't allow them to go forward until it is done
        If m_ResultList.ReQueryNeeded Then
            ' When the completed list leaves no page beyond the current one, the current page is
            ' redrawn and the handler stops.
            lngErr = GetCompleteResults()
            If m_ResultList.DisplayPosition + NumDisplayed > m_ResultList.Count Then
                DisplayCurrent()
                Exit Sub
            End If
        End If

        ' The start is aligned to the page boundaries 1, N+1, 2N+1 and so on. With Count 20 and
        ' six slots, (20 - 1) Mod 6 is 1, so the position becomes 19 and results 19 and 20 are
        ' shown. With Count 12 the position becomes 7. The guard means this runs only when a later
        ' page exists.
        If (m_ResultList.DisplayPosition + NumDisplayed) <= m_ResultList.Count Then
            ' would write over the last one in the list for example.
            ' we would have 20 results, displaying 1-6 and the next
            ' would be 6-12 but the list number is 18.  Instead we
            ' will display from 15-20.
            m_ResultList.DisplayPosition = m_ResultList.Count - ((m_ResultList.Count - 1) Mod NumDisplayed)
            DisplayCurrent()
        End If
    End Sub
End Class
