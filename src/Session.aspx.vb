Imports FacialRecognition.modGUID
Imports System.Configuration

Imports PMFace
Imports System.Web.UI.WebControls
Imports FacialRecognition.clsImageDisplay

Partial Public Class Session
    Inherits clsBasePage
    Dim m_LastError As String
    Private m_Session As clsSession
    Private m_DBList As clsDBList

    ''' <summary>
    ''' A missing entry is replaced by a new, empty clsSession. Changes made through m_Session stay
    ''' in session state for later requests, and the SS_ID checks then see the fresh object.
    ''' </summary>
    Private Sub GetSessionState()
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If
        m_Session = CType(Session("SessionState"), clsSession)
    End Sub


    ''' <summary>
    ''' Same pattern as GetSessionState: one clsDBList per user session, created on first use.
    ''' </summary>
    Private Sub GetDBList()

        If Session("DBList") Is Nothing Then
            m_DBList = New clsDBList
            Session("DBList") = m_DBList
        End If

        m_DBList = CType(Session("DBList"), clsDBList)

    End Sub

    ''' <summary>
    ''' Page_Load handles only the first request in detail. It checks the Started key, resets the
    ''' error label, sets captions and row visibility from the configured labels, then draws the
    ''' session once. On Error sends any runtime error in the body to one handler, which raises a
    ''' single exception with the VB error number and description.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrorHandler
        ' The Started key is the entry check for this page. Without it, nothing else on the page
        ' is built and the user is sent to FacialRecognition.aspx.
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If


        ' The error label is reset on every request, postbacks included, so a message appears only
        ' on the request that set it.
        lblError.Text = ""
        lblError.Visible = False

        ' Labels and visibility are set only on the first request. The result tables are dynamic
        ' rows, so on a postback they are rebuilt only by handlers that call Display or
        ' DisplayCurrentSession.
        If Not Page.IsPostBack Then


            ' The logo path comes from session state and is assigned only on the first request.
            Dim theImage As System.Web.UI.HtmlControls.HtmlImage
            theImage = Me.Logo
            theImage.Src = CType(Session("Logo"), String)

            ' Any value other than "ON", including a missing key, leaves the close button as the
            ' markup defines it.
            If Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
                btnClose.Visible = False
            End If

            ' Nothing on this page hides the lineup button again. It is only made visible here,
            ' when the Lineup setting is "ON".
            If Session("Lineup") = "ON" Then
                btnLineup.Visible = True
            End If

            ' The delete postback goes ahead only if the client script returns true.
            btnDelete.Attributes.Add("onclick", "return fnConfirm();")

            ' Len of a missing session value is 0, so an unset caption leaves the label's markup
            ' text in place.
            If Len(Session("SessionDescription")) > 0 Then
                lblDesc.Text = Session("SessionDescription") & ":"
            End If

            ' The button text changes only when at least one descriptive label is configured.
            ' Otherwise the markup's text stays.
            If Len(Session("SessionDescription")) > 0 Or Len(Session("SessionSecondaryDescription")) > 0 Or Len(Session("SessionInvestigativeLeadReport")) > 0 Or Len(Session("SessionRequestAgency")) > 0 Or Len(Session("SessionRequester")) > 0 Then
                btnSave.Text = "Save"
            End If

            ' The secondary row holds the secondary description, agency and requester, so it shows
            ' when any of them is configured.
            If Len(Session("SessionSecondaryDescription")) > 0 Or Len(Session("SessionRequestAgency")) > 0 Or Len(Session("SessionRequester")) > 0 Then
                trSecondaryDesc.Visible = True
            Else
                trSecondaryDesc.Visible = False
            End If

            ' The secondary value is edited either in a text box or in a list, not both.
            ' DisplayCurrentSession, SaveSession, btnAdd_Click and SaveInvestigativeLead all
            ' choose the control with the same SessionSecondaryList test, so a change to that rule
            ' must be made in all of them.
            If Len(Session("SessionSecondaryDescription")) > 0 Then
                lblSecondaryDesc.Text = Session("SessionSecondaryDescription") & ":"
                lblSecondaryDesc.Visible = True

                If Session("SessionSecondaryList") = "ON" Then
                    txtSecondaryDesc.Visible = False
                    lstSecondaryDesc.Visible = True
                Else
                    txtSecondaryDesc.Visible = True
                    lstSecondaryDesc.Visible = False
                End If
            Else
                lblSecondaryDesc.Visible = False
                txtSecondaryDesc.Visible = False
                lstSecondaryDesc.Visible = False
            End If

            ' The checkbox caption is the configured report label itself.
            ' chbInvestigativeLead_CheckedChanged reuses the same session value for its "was
            ' saved" message.
            If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
                chbInvestigativeLead.Text = Session("SessionInvestigativeLeadReport")
                chbInvestigativeLead.Visible = True
                trInvestigativeLead.Visible = True
            Else
                chbInvestigativeLead.Visible = False
                trInvestigativeLead.Visible = False
            End If

            If Len(Session("SessionRequestAgency")) > 0 Then
                ' Label text is written as markup, so the entities indent the caption.
                lblRequestAgency.Text = "&nbsp;&nbsp;&nbsp;" & Session("SessionRequestAgency") & ":"
                lblRequestAgency.Visible = True
                txtRequestAgency.Visible = True
            Else
                lblRequestAgency.Visible = False
                txtRequestAgency.Visible = False
            End If

            ' The requester caption follows the agency pattern, with the same three-space indent
            ' written as markup entities.
            If Len(Session("SessionRequester")) > 0 Then
                lblRequester.Text = "&nbsp;&nbsp;&nbsp;" & Session("SessionRequester") & ":"
                lblRequester.Visible = True
                txtRequester.Visible = True
            Else
                lblRequester.Visible = False
                txtRequester.Visible = False
            End If

            ' Display loads m_Session from session state before drawing, which
            ' DisplayCurrentSession needs, since it reads m_Session without fetching it.
            Display()
        End If

        Exit Sub
ErrorHandler:
        ' The new exception's message is the page name, then the VB error number, a colon and the
        ' error description from the failure that jumped here.
        Throw New Exception("Session.aspx Page_Load error:  " & CStr(Err.Number) & " : " & Err.Description)
    End Sub

    ''' <summary>
    ''' Display pairs the fetch with the redraw. Handlers that have already called GetSessionState
    ''' call DisplayCurrentSession directly instead.
    ''' </summary>
    Private Sub Display()
        GetSessionState()
        DisplayCurrentSession()
    End Sub

    ''' <summary>
    ''' FillResultTypes builds the result-type list from the first probe's filters and selects the
    ''' entry that matches m_Session.DisplayResultType. The list and its label start hidden and stay
    ''' hidden unless a qualifying filter turns up. With no probes, no filters on the first probe,
    ''' or only filters that have a DF_ID or no description, the user sees no type choice.
    ''' </summary>
    Private Sub FillResultTypes()

        Dim j As Integer
        Dim myProbeList As clsProbeList
        Dim myProbe As clsProbe
        Dim myFilter As clsDataFilter
        Dim CountResult As Integer

        lstResultTypes.Visible = False

        lblResultTypes.Visible = False

        ' The list is emptied before any early exit, so a redraw with no qualifying filters leaves
        ' no old types behind.
        lstResultTypes.Items.Clear()

        Dim bTypeEnabled As Boolean = False

        ' Result types are taken from the first probe's filters only.
        myProbeList = m_Session.Probes()
        If myProbeList.Count <= 0 Then
            Exit Sub
        End If

        myProbe = myProbeList.Item(1)
        If myProbe.DataFilterList.Count <= 0 Then
            Exit Sub
        End If

        j = 1
        Dim currentCount As Integer = 0
        CountResult = 0

        ' The filter list is indexed from 1, like the probe list.
        Do While j <= myProbe.DataFilterList.Count
            myFilter = myProbe.DataFilterList.Item(j)
            ' Only filters with a description and no DF_ID count as result types.
            If Len(myFilter.Description) > 0 And Len(myFilter.DF_ID) <= 0 Then
                If Not bTypeEnabled Then
                    ' "<ALL>" carries -1. When it is picked, DisplayResultType becomes -1, and
                    ' every "> 0" test in DisplayCurrentSession then treats it as no type
                    ' restriction.
                    lstResultTypes.Items.Add(New ListItem("<ALL>", -1))
                    lstResultTypes.Visible = True
                    lblResultTypes.Visible = True
                    bTypeEnabled = True
                    CountResult = 0
                End If
                ' Each item's value is the filter's ResultType.
                ' lstResultTypes_SelectedIndexChanged reads it back with CInt, so the value must
                ' convert to an integer.
                lstResultTypes.Items.Add(New ListItem(myFilter.Description, myFilter.ResultType))
                CountResult = CountResult + 1
                ' If two added filters share the current type, currentCount ends at the later
                ' one's index, and that entry is selected.
                If myFilter.ResultType = m_Session.DisplayResultType Then
                    currentCount = CountResult
                End If
            End If
            j = j + 1
        Loop
        If bTypeEnabled Then
            ' Index 0 holds "<ALL>", and CountResult numbers the added types from 1, so a type's
            ' count is also its index. If the filters' types are 3, 5 and 7 and DisplayResultType
            ' is 5, currentCount is 2 and index 2 shows type 5. If no type matches, currentCount
            ' stays 0 and "<ALL>" is selected.
            lstResultTypes.SelectedIndex = currentCount
        End If

    End Sub

    ''' <summary>
    ''' DisplayCurrentSession redraws the whole session view. It fills the form fields and option
    ''' checkboxes from m_Session, sets DisplayOnlyFilters, and rebuilds the result-type and
    ''' database lists. It then appends one header row, the rows for each probe, and one
    ''' combined-results row. Rows are only appended, never cleared, so it relies on the tables
    ''' starting empty on each request and should run once per request. Callers must load m_Session
    ''' first.
    ''' </summary>
    Private Sub DisplayCurrentSession()

        Dim FilterEnable As Boolean

        Dim j As Integer
        Dim myProbeList As clsProbeList
        Dim myProbe As clsProbe
        Dim myFilter As clsDataFilter
        Dim myImageDisplay As clsImageDisplay
        Dim DSN As String

        Dim oTd As TableCell
        Dim oTh As TableHeaderCell
        Dim i As Integer

        Dim oTr As TableRow

        Dim tblWidth1, tblWidth2 As String
        Dim imgWidth As String
        Dim imgStyle As String
        Dim myURL As String
        Dim myImageSrc As String
        Dim myO_Id As String

        Dim strQuery As String = ""

        Dim FilterName As String

        Dim k As Integer

        ' The redraw clears lblMessage. A handler that wants to show a success message must
        ' therefore set it after calling this, as the save, IPS and lead handlers do.
        lblMessage.Text = ""

        ' Only these buttons are disabled in read-only mode. The others stay enabled.
        If Session("ReadOnly") = True Then
            btnSave.Enabled = False
            btnAdd.Enabled = False
            btnDataFilter.Enabled = False
            btnDelete.Enabled = False
            btnSearch.Enabled = False
            btnSearchAll.Enabled = False
            btnUnRemove.Enabled = False
            btnUnRemoveOne.Enabled = False
            btnSessionShare.Enabled = False
        End If

        ' The IPS checkbox needs both the application setting and the per-user session flag.
        If ConfigurationManager.AppSettings("IPSTurnOffAndOn") = "ON" And Session("CheckAllowIPSSTurnOn") = True Then
            chbIPS.Visible = True
            If m_Session.IPS Then
                chbIPS.Checked = True
            Else
                chbIPS.Checked = False
            End If
        Else
            chbIPS.Visible = False

        End If

        ' Without an SS_ID nothing more is drawn: no header row, no result-type or database lists.
        If Len(m_Session.SS_ID) <= 0 Then
            ' This is the only call on this page that passes True to SetErrorMessage. Every
            ' handler passes False.
            SetErrorMessage("Session is not defined.", True)
            Exit Sub
        End If

        ' This is the value the save, search and IPS handlers compare against session state on
        ' postback.
        txtSS_ID.Value = m_Session.SS_ID
        ' These fields are refilled from m_Session on every redraw. After a failed save, they
        ' therefore show whatever SaveSession copied into m_Session before it stopped.
        txtId.Text = m_Session.ID
        txtDescription.Text = m_Session.Description

        If Len(Session("SessionSecondaryDescription")) > 0 Then
            If Session("SessionSecondaryList") = "ON" Then
                lstSecondaryDesc.Text = m_Session.SecondaryDesc
            Else
                txtSecondaryDesc.Text = m_Session.SecondaryDesc
            End If
        End If

        ' The lead flag is read only when its caption is configured. Otherwise the hidden checkbox
        ' keeps its old state.
        If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
            ' Only the value 1 checks the box. Any other value leaves it unchecked.
            If m_Session.InvestigativeLead = 1 Then
                chbInvestigativeLead.Checked = True
            Else
                chbInvestigativeLead.Checked = False
            End If
        End If

        If Len(Session("SessionRequestAgency")) > 0 Then
            txtRequestAgency.Text = m_Session.RequestAgency
        End If

        If Len(Session("SessionRequester")) > 0 Then
            txtRequester.Text = m_Session.Requester
        End If

        ' The checkbox mirrors the session flag. That flag also drives the rowspan test and
        ' decides whether later result rows repeat the probe cell.
        If Session("DisplayProbeByEachResult") = False Then
            chbProbesBesidesAllRows.Checked = False
        Else
            chbProbesBesidesAllRows.Checked = True
        End If

        ' This must run before the probe loop. It copies the session flag into
        ' m_Session.DisplayOnlyFilters as 0/1, which the rowspan counts and the filter iteration
        ' both depend on. With no filters, the flag is forced off in both places.
        If m_Session.Probes.DoFiltersExist Then
            chbOnlyDataFilterRows.Enabled = True
            chbOnlyDataFilterRows.Visible = True
            If Session("DisplayOnlyFilters") = False Then
                chbOnlyDataFilterRows.Checked = False
                m_Session.DisplayOnlyFilters = 0
            Else
                chbOnlyDataFilterRows.Checked = True
                m_Session.DisplayOnlyFilters = 1
            End If
        Else
            Session("DisplayOnlyFilters") = False
            chbOnlyDataFilterRows.Checked = False
            chbOnlyDataFilterRows.Enabled = False
            chbOnlyDataFilterRows.Visible = False
            m_Session.DisplayOnlyFilters = 0
        End If

        ' Both lists are rebuilt after DisplayOnlyFilters has been set, so their selections
        ' reflect the current m_Session values on every redraw.
        FillResultTypes()
        FillDatabaseFilters()

        myProbeList = m_Session.Probes

        ' The header row is added before the probe count is checked, so a session with no probes
        ' still shows the "Probe(s)" heading and nothing under it.
        oTr = New TableRow

        oTh = New TableHeaderCell
        oTh.HorizontalAlign = HorizontalAlign.Left

        oTh.Text = "Probe(s)"

        oTr.Cells.Add(oTh)

        tblState.Rows.Add(oTr)

        ' With no probes, the method also returns before the combined-results row, so
        ' tblCombinedResults stays empty.
        If myProbeList.Count <= 0 Then
            Exit Sub
        End If


        ' One image-display object, given the user's connection values from session state, serves
        ' every probe image drawn in this call.
        myImageDisplay = New clsImageDisplay

        With myImageDisplay
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        ' tblWidth1 sets the width of each probe's result frames, and tblWidth2 the wider
        ' combined-results frame at the end.
        tblWidth1 = "850pt"
        tblWidth2 = "1200pt"

        ' Width tiers by screen width: above 1890, above 1500, above 1100, else the smallest. For
        ' example, 1600 gives 1240pt and 1510pt, and exactly 1890 falls into the 1500 tier.
        If Session("ScreenWidth") > 1890 Then
            tblWidth1 = "1490pt"
            tblWidth2 = "1820pt"
        Else
            If Session("ScreenWidth") > 1500 Then
                tblWidth1 = "1240pt"
                tblWidth2 = "1510pt"
            Else
                If Session("ScreenWidth") > 1100 Then
                    tblWidth1 = "980pt"
                    tblWidth2 = "1200pt"
                Else
                    tblWidth1 = "750pt"
                    tblWidth2 = "960pt"
                End If
            End If
        End If

        ' The same second argument and the fixed "0" arguments go to ImageSource for every probe,
        ' so only the probe's O_ID changes the image source.
        myURL = "0" 'default portrait

        ' Only a probe whose Selected flag is set gets this bordered style on its image, in both
        ' the first row and any repeated rows.
        imgStyle = "style=""border-style: solid; border-color: #33ccff;"""

        ' Probes are drawn in list order from 1 to Count. The probe at index 1 is drawn at the
        ' top, and it is the only one without a Move To Top link.
        For j = 1 To myProbeList.Count

            myProbe = myProbeList.Item(j)

            ' A hidden probe shows only an expand link, with no image and no result rows.
            If myProbe.Hide Then

                oTr = New TableRow
                oTr.VerticalAlign = VerticalAlign.Top

                oTd = New TableCell
                oTd.HorizontalAlign = HorizontalAlign.Left
                oTd.VerticalAlign = VerticalAlign.Top
                oTd.Width = 320
                oTd.Text = "<div class=""divImage"">"

                ' A hidden probe's row has one cell and no result frames, so it needs no rowspan.
                ' Every ID placed in a link by this method goes through StripBrackets first.
                oTd.Text = oTd.Text & "<a class=""rowShowHide"" alt=""expand""  title=""expand"" href=""ProbeHide.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>+</a>"

                oTd.Text = oTd.Text & "</div>"

                oTr.Cells.Add(oTd)

                tblState.Rows.Add(oTr)


            Else

                oTr = New TableRow
                oTr.VerticalAlign = VerticalAlign.Top
                oTd = New TableCell
                oTd.HorizontalAlign = HorizontalAlign.Left
                oTd.VerticalAlign = VerticalAlign.Top
                oTd.Width = 320
                ' A rowspan is set only when later result rows leave out the probe cell and the
                ' probe has more than one filter in total. For example, with DisplayResultType at
                ' -1 for "<ALL>" and the only-filters flag off, the span is the full
                ' DataFilterList.Count.
                If Session("DisplayProbeByEachResult") = False AndAlso myProbe.DataFilterList.Count > 1 Then
                    If Session("DisplayOnlyFilters") = False Then
                        If m_Session.DisplayResultType > 0 Then
                            ' The probe cell spans one row per filter that the loop below renders.
                            ' The count chosen here must match the GetFirst/GetNext selection at
                            ' 926 and 1056, or the table loses alignment. This reads
                            ' Session("DisplayOnlyFilters") while the loop reads
                            ' m_Session.DisplayOnlyFilters, so the two must agree.
                            oTd.RowSpan = myProbe.DataFilterList.CountByType(m_Session.DisplayResultType)
                        Else
                            oTd.RowSpan = myProbe.DataFilterList.Count
                        End If
                    Else
                        If m_Session.DisplayResultType > 0 Then
                            oTd.RowSpan = myProbe.DataFilterList.CountByFilterAndType(m_Session.DisplayResultType)
                        Else
                            oTd.RowSpan = myProbe.DataFilterList.CountByFilter
                        End If
                    End If
                End If

                myO_Id = myProbe.O_ID
                ' The image source is computed once here and again for each repeated row when
                ' probes are shown beside every result.
                myImageSrc = myImageDisplay.ImageSource(myO_Id, myURL, "0", "0", "0", "0", "0", "0", "0", "0")

                ' Each part is appended to oTd.Text in turn: the collapse link, the image, then
                ' the links, comment and message. The order of these blocks is therefore the order
                ' on screen.
                oTd.Text = "<a class=""rowShowHide"" alt=""collapse"" title=""collapse"" href=""ProbeHide.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>-</a>"
                If myProbe.Selected Then
                    oTd.Text = oTd.Text & "<img " + imgStyle + " src=""" + myImageSrc & """ height=""300pt"">"
                Else
                    oTd.Text = oTd.Text & "<img src=""" + myImageSrc & """ height=""300pt"">"
                End If

                ' Read-only users get only the Select Probe link plus any comment and message. The
                ' edit, delete, watch-list, pose, move and comment links are left out for them.
                If Session("ReadOnly") = True Then
                    oTd.Text = oTd.Text & "<br><a href=""ProbeSelect.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Select Probe</a>"

                    If Len(myProbe.Comment) > 0 Then
                        ' The cell text is raw markup, so the user's comment is HTML-encoded
                        ' before it is added.
                        oTd.Text = oTd.Text & "<br>" & Server.HtmlEncode(myProbe.Comment)
                    End If

                    If Len(myProbe.Message) > 0 Then
                        oTd.Text = oTd.Text & "<br>" & myProbe.Message
                    End If


                Else

                    ' The two edit links open the same page for the same probe and differ only in
                    ' the Mode value, ADD or REPLACE.
                    oTd.Text = oTd.Text & "<br><a href=""ProbeEdit.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Mode=ADD"">Edit and Add</a>" & _
                            "&nbsp;&nbsp;&nbsp;<a href=""ProbeEdit.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Mode=REPLACE"">Edit and Replace</a>"

                    ' With KeepOneProbe on, the last remaining probe gets no delete link.
                    If ConfigurationManager.AppSettings("KeepOneProbe") = "ON" And myProbeList.Count = 1 Then
                        oTd.Text = oTd.Text & ""
                    Else
                        oTd.Text = oTd.Text & "&nbsp;&nbsp;&nbsp;<a href=""ProbeDelete.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Delete Probe</a>"
                    End If

                    oTd.Text = oTd.Text & "<br><a href=""ProbeSelect.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Select Probe</a>"

                    If Session("WatchListEnable") = "ON" Then
                        oTd.Text = oTd.Text & "<br><a href=""WatchList.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Add to WatchList</a>"
                    End If

                    ' The three pose links differ only in their Angle value, L45, F or R45, and in
                    ' the icon shown.
                    If Session("AutoPoseCorrectionEnable") = "ON" Then
                        oTd.Text = oTd.Text & "<br>Auto Pose Correction and Add " & _
                                "<br>&nbsp;&nbsp;&nbsp;<a href=""AutoPose.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Angle=L45""><img alt=""LeftSide"" src=""graphics/dirGuide2_featureMap.png"" height=""40pt"" /></a>" & _
                                "<a href=""AutoPose.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Angle=F""><img alt=""Front"" src=""graphics/dirGuide5_featureMap.png"" height=""40pt"" /></a>" & _
                                "<a href=""AutoPose.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Angle=R45""><img alt=""RightSide"" src=""graphics/dirGuide8_featureMap.png"" height=""40pt"" /></a>"
                    End If

                    ' Only probes after the first can be moved to the top.
                    If m_Session.Probes.Count > 1 And j > 1 Then
                        oTd.Text = oTd.Text & "<br><a href=""MoveToTop.aspx?FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Move To Top</a>"
                    End If

                    ' The comment link, like Move To Top, carries only the probe's FP_ID and no
                    ' SS_ID.
                    oTd.Text = oTd.Text & "<br><a href=""Comment.aspx?FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Add/Edit Comment</a>"

                    If Len(myProbe.Comment) > 0 Then
                        oTd.Text = oTd.Text & "<br>" & Server.HtmlEncode(myProbe.Comment)
                    End If

                    If Len(myProbe.Message) > 0 Then
                        oTd.Text = oTd.Text & "<br>" & myProbe.Message
                    End If


                End If

                ' The probe cell is now in the row. The row itself joins the table in only one of
                ' three places: just below when there are no filters, after the first selection
                ' when nothing matches, or together with the first result frame.
                oTr.Cells.Add(oTd)

                ' With no filters, the loop below never runs, so the probe row has to be added
                ' here.
                If myProbe.DataFilterList.Count <= 0 Then
                    tblState.Rows.Add(oTr)
                End If

                ' This picks the first filter by result type and/or filter flag. The GetNext calls
                ' at 1056 must use the same selection, or a probe's rows would mix different sets.
                If m_Session.DisplayResultType > 0 Then
                    If m_Session.DisplayOnlyFilters = 1 Then
                        myFilter = myProbe.DataFilterList.GetFirstByTypeAndFilter(m_Session.DisplayResultType)
                    Else
                        myFilter = myProbe.DataFilterList.GetFirstByType(m_Session.DisplayResultType)
                    End If
                Else
                    If m_Session.DisplayOnlyFilters = 1 Then
                        myFilter = myProbe.DataFilterList.GetFirstByFilter
                    Else
                        myFilter = myProbe.DataFilterList.GetFirst
                    End If
                End If
                ' Filters exist but none pass the current type or filter choice. The probe row is
                ' still shown, without result frames.
                If myProbe.DataFilterList.Count > 0 And myFilter Is Nothing Then
                    tblState.Rows.Add(oTr)
                End If
                k = 1 'probe count
                ' Each pass ends with the GetNext variant that matches the GetFirst call above.
                ' The loop stops when that variant returns Nothing.
                Do While Not myFilter Is Nothing
                    ' FilterEnable is set True on every pass, so every filter returned by the
                    ' selection is rendered.
                    FilterEnable = True

                    If FilterEnable Then

                        ' The first rendered filter adds its frame to the probe's own row, which
                        ' is the row the rowspan starts from. Later filters get a new row. After
                        ' this k stays at 2.
                        If k = 1 Then


                            oTd = New TableCell
                            oTd.HorizontalAlign = HorizontalAlign.Left
                            oTd.VerticalAlign = VerticalAlign.Top
                            ' With LinkedDisplay set, the frame loads LinkedImages.aspx and also
                            ' passes the filter's linked R_ID, D_ID, O_ID and score. Otherwise it
                            ' loads Results.aspx with only the session, probe, filter and result
                            ' type.
                            If myFilter.LinkedDisplay Then
                                oTd.Text = "<iframe style=""PADDING-RIGHT: 0px; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; MARGIN: 0px; BORDER-TOP-STYLE: none; PADDING-TOP: 0px; " &
                                        "BORDER-RIGHT-STYLE: none; BORDER-LEFT-STYLE: none; BORDER-BOTTOM-STYLE: none"" src=""LinkedImages.aspx?R_ID=" & StripBrackets(myFilter.LinkedR_ID) & "&D_ID=" & StripBrackets(myFilter.LinkedD_ID) & "&O_ID=" & StripBrackets(myFilter.LinkedO_ID) & "&Score=" & StripBrackets(myFilter.LinkedScore) & "&Type=Results&SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&DF_ID=" & StripBrackets(myFilter.DF_ID) & "&ResultType=" & myFilter.ResultType & """frameborder=""0"" width=""" & tblWidth1 & """ height=""410pt"" scrolling=""auto""></iframe>"
                            Else
                                oTd.Text = "<iframe style=""PADDING-RIGHT: 0px; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; MARGIN: 0px; BORDER-TOP-STYLE: none; PADDING-TOP: 0px; " &
                                        "BORDER-RIGHT-STYLE: none; BORDER-LEFT-STYLE: none; BORDER-BOTTOM-STYLE: none"" src=""Results.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&DF_ID=" & StripBrackets(myFilter.DF_ID) & "&ResultType=" & myFilter.ResultType & """frameborder=""0"" width=""" & tblWidth1 & """ height=""410pt"" scrolling=""auto""></iframe>"
                            End If
                            oTr.Cells.Add(oTd)

                            tblState.Rows.Add(oTr)

                            k = k + 1
                        Else
                            'add a probe row for each
                            oTr = New TableRow
                            ' Each later filter starts its own row. In the default mode, the probe
                            ' cell from the first row spans down beside it.
                            oTr.VerticalAlign = VerticalAlign.Top
                            ' The probe image is repeated only in this mode. Otherwise the
                            ' spanning cell from the first row covers the later rows.
                            If Session("DisplayProbeByEachResult") = True Then

                                oTd = New TableCell
                                oTd.HorizontalAlign = HorizontalAlign.Left
                                oTd.VerticalAlign = VerticalAlign.Top
                                oTd.Width = 320
                                myO_Id = myProbe.O_ID
                                myImageSrc = myImageDisplay.ImageSource(myO_Id, myURL, "0", "0", "0", "0", "0", "0", "0", "0")
                                If myProbe.Selected Then
                                    oTd.Text = "<img " + imgStyle + " src=""" + myImageSrc & """ height=""300pt"">"
                                Else
                                    oTd.Text = "<img src=""" + myImageSrc & """ height=""300pt"">"
                                End If

                                ' This block repeats the probe cell built at 861-918. A change to
                                ' one copy must be made in the other.
                                If Session("ReadOnly") = True Then
                                    oTd.Text = oTd.Text & "<br><a href=""ProbeSelect.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Select Probe</a>"

                                    If Len(myProbe.Comment) > 0 Then
                                        oTd.Text = oTd.Text & "<br>" & Server.HtmlEncode(myProbe.Comment)
                                    End If

                                    If Len(myProbe.Message) > 0 Then
                                        oTd.Text = oTd.Text & "<br>" & myProbe.Message
                                    End If

                                Else

                                    oTd.Text = oTd.Text & "<br><a href=""ProbeEdit.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Mode=ADD"">Edit and Add</a>" & _
                                            "&nbsp;&nbsp;&nbsp;<a href=""ProbeEdit.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Mode=REPLACE"">Edit and Replace</a>"
                                    If ConfigurationManager.AppSettings("KeepOneProbe") = "ON" And myProbeList.Count = 1 Then
                                        oTd.Text = oTd.Text & ""
                                    Else
                                        oTd.Text = oTd.Text & "&nbsp;&nbsp;&nbsp;<a href=""ProbeDelete.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Delete Probe</a>"
                                    End If

                                    oTd.Text = oTd.Text & "<br><a href=""ProbeSelect.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Select Probe</a>"

                                    If Session("WatchListEnable") = "ON" Then
                                        oTd.Text = oTd.Text & "<br><a href=""WatchList.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Add to WatchList</a>"
                                    End If

                                    If Session("AutoPoseCorrectionEnable") = "ON" Then
                                        oTd.Text = oTd.Text & "<br>Auto Pose Correction and Add " & _
                                               "<br>&nbsp;&nbsp;&nbsp;<a href=""AutoPose.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Angle=L45""><img alt=""LeftSide"" src=""graphics/dirGuide2_featureMap.png"" height=""40pt"" /></a>" & _
                                               "<a href=""AutoPose.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Angle=F""><img alt=""Front"" src=""graphics/dirGuide5_featureMap.png"" height=""40pt"" /></a>" & _
                                               "<a href=""AutoPose.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Angle=R45""><img alt=""RightSide"" src=""graphics/dirGuide8_featureMap.png"" height=""40pt"" /></a>"
                                    End If


                                    If m_Session.Probes.Count > 1 And j > 1 Then
                                        oTd.Text = oTd.Text & "<br><a href=""MoveToTop.aspx?FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Move To Top</a>"
                                    End If

                                    oTd.Text = oTd.Text & "<br><a href=""Comment.aspx?FP_ID=" & StripBrackets(myProbe.FP_ID) & """>Add/Edit Comment</a>"

                                    If Len(myProbe.Comment) > 0 Then
                                        oTd.Text = oTd.Text & "<br>" & Server.HtmlEncode(myProbe.Comment)
                                    End If

                                    If Len(myProbe.Message) > 0 Then
                                        oTd.Text = oTd.Text & "<br>" & myProbe.Message
                                    End If

                                End If
                                oTr.Cells.Add(oTd)

                            End If

                            ' The later rows use the same frame markup as the first filter's
                            ' frame. Only the filter whose IDs are passed differs.
                            oTd = New TableCell
                            oTd.HorizontalAlign = HorizontalAlign.Left
                            oTd.VerticalAlign = VerticalAlign.Top
                            If myFilter.LinkedDisplay Then
                                oTd.Text = "<iframe style=""PADDING-RIGHT: 0px; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; MARGIN: 0px; BORDER-TOP-STYLE: none; PADDING-TOP: 0px; " &
                                            "BORDER-RIGHT-STYLE: none; BORDER-LEFT-STYLE: none; BORDER-BOTTOM-STYLE: none"" src=""LinkedImages.aspx?R_ID=" & StripBrackets(myFilter.LinkedR_ID) & "&D_ID=" & StripBrackets(myFilter.LinkedD_ID) & "&O_ID=" & StripBrackets(myFilter.LinkedO_ID) & "&Score=" & StripBrackets(myFilter.LinkedScore) & "&Type=Results&SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&DF_ID=" & StripBrackets(myFilter.DF_ID) & "&ResultType=" & myFilter.ResultType & """frameborder=""0"" width=""" & tblWidth1 & """ height=""410pt"" scrolling=""auto""></iframe>"
                            Else
                                oTd.Text = "<iframe style=""PADDING-RIGHT: 0px; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; MARGIN: 0px; BORDER-TOP-STYLE: none; PADDING-TOP: 0px; " &
                                            "BORDER-RIGHT-STYLE: none; BORDER-LEFT-STYLE: none; BORDER-BOTTOM-STYLE: none"" src=""Results.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&DF_ID=" & StripBrackets(myFilter.DF_ID) & "&ResultType=" & myFilter.ResultType & """frameborder=""0""  width=""" & tblWidth1 & """ height=""410pt"" scrolling=""auto""></iframe>"
                            End If
                            oTr.Cells.Add(oTd)

                            tblState.Rows.Add(oTr)

                        End If

                    End If

                    ' This mirrors the GetFirst selection at 926. Keep the two blocks in step.
                    If m_Session.DisplayResultType > 0 Then
                        If m_Session.DisplayOnlyFilters = 1 Then
                            myFilter = myProbe.DataFilterList.GetNextByTypeAndFilter(m_Session.DisplayResultType)
                        Else
                            myFilter = myProbe.DataFilterList.GetNextByType(m_Session.DisplayResultType)
                        End If
                    Else
                        If m_Session.DisplayOnlyFilters = 1 Then
                            myFilter = myProbe.DataFilterList.GetNextByFilter
                        Else
                            myFilter = myProbe.DataFilterList.GetNext
                        End If
                    End If

                Loop

            End If

        Next j

        'combined portion of table
        oTr = New TableRow
        ' The combined-results row goes into its own table, not tblState. It is drawn whenever the
        ' session has at least one probe.
        oTr.VerticalAlign = VerticalAlign.Top
        oTd = New TableCell
        oTd.HorizontalAlign = HorizontalAlign.Left

        oTd.HorizontalAlign = HorizontalAlign.Left
        oTd.VerticalAlign = VerticalAlign.Top


        ' CombinedHide turns the combined frame into a single expand link.
        If Not m_Session.CombinedHide Then
            oTd.Text = "<a class=""rowShowHide"" alt=""collapse"" title=""collapse""  href=""CombinedHide.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & """ >-</a>"
            ' As with a filter frame, the session's LinkedDisplay switches the frame to
            ' LinkedImages.aspx, here with Type=CombinedResults and no probe or filter IDs.
            If m_Session.LinkedDisplay Then
                oTd.Text = oTd.Text & "<iframe style=""PADDING-RIGHT: 0px; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; MARGIN: 0px; BORDER-TOP-STYLE: none; PADDING-TOP: 0px; " &
                            "BORDER-RIGHT-STYLE: none; BORDER-LEFT-STYLE: none; BORDER-BOTTOM-STYLE: none"" src=""LinkedImages.aspx?R_ID=" & StripBrackets(m_Session.LinkedR_ID) & _
                           "&D_ID=" & StripBrackets(m_Session.LinkedD_ID) & "&O_ID=" & StripBrackets(m_Session.LinkedO_ID) & "&Score=" & StripBrackets(m_Session.LinkedScore) & _
                           "&Type=CombinedResults&SS_ID=" & StripBrackets(m_Session.SS_ID) & """" + "frameborder=""0""  width=""" & tblWidth2 & """ height=""340pt"" scrolling=""auto""></iframe>"
            Else
                oTd.Text = oTd.Text & "<iframe style=""PADDING-RIGHT: 0px; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; MARGIN: 0px; BORDER-TOP-STYLE: none; PADDING-TOP: 0px; " &
                            "BORDER-RIGHT-STYLE: none; BORDER-LEFT-STYLE: none; BORDER-BOTTOM-STYLE: none"" src=""CombinedResults.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & """" + "frameborder=""0""  width=""" & tblWidth2 & """ height=""340pt"" scrolling=""auto""></iframe>"
            End If

        Else
            oTd.Text = "<a class=""rowShowHide"" alt=""expand"" title=""expand"" href=""CombinedHide.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & """ >+</a>"
        End If

        oTr.Cells.Add(oTd)
        tblCombinedResults.Rows.Add(oTr)

    End Sub

    ''' <summary>
    ''' The button leaves for the session list without saving, so unsaved edits in the form are not
    ''' written.
    ''' </summary>
    Protected Sub btnSessions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSessions.Click
        Response.Redirect("Sessions.aspx", True)
    End Sub

    ''' <summary>
    ''' Abandon clears every session value, including the Started key that Page_Load checks. Coming
    ''' back to this page then sends the user to FacialRecognition.aspx. The script asks the browser
    ''' to close its top-level window.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Session.Abandon()
        Response.Write("<script>window.top.close();</script>")
    End Sub

    ''' <summary>
    ''' The success text is set after Display because the redraw clears lblMessage. The error path
    ''' sets its message before redrawing, through SetErrorMessage rather than lblMessage.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim myError As Integer

        lblMessage.Text = ""

        myError = SaveSession()

        ' Both paths redraw, because the postback does not rebuild the tables on its own.
        If myError <> 0 Then
            SetErrorMessage(m_LastError, False)
            Display()
            Exit Sub
        Else
            Display()
            lblMessage.Text = "Session was saved."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' SaveSession validates the form, then writes each configured field through clsPMFRDB in a
    ''' fixed order: description, secondary description, lead flag, agency, requester. After each
    ''' successful write, the value is copied into m_Session so that the in-memory session matches
    ''' what was stored. For example, if the secondary caption is configured and its control is
    ''' blank, the function returns 1 with "Please fill in " plus that caption before any database
    ''' call.
    ''' </summary>
    Private Function SaveSession() As Integer

        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB

        ' The function returns 1 from every early exit, with m_LastError set. Only the final line
        ' returns 0.
        SaveSession = 1

        GetSessionState()

        If Len(m_Session.SS_ID) <= 0 Then
            m_LastError = "Please relogon. The session has timed out."
            Exit Function
        End If

        ' Session state is shared by every page of the user's browser session, but txtSS_ID comes
        ' from this form. A mismatch means the form was rendered for a different session than the
        ' one now held, so nothing is written.
        If txtSS_ID.Value <> m_Session.SS_ID Then
            m_LastError = "Please refresh this page."
            Exit Function
        End If

        ' Form values are copied into m_Session before validation. A rejected save still leaves
        ' these in-memory values changed.
        m_Session.Description = txtDescription.Text

        If Len(Session("SessionSecondaryDescription")) > 0 Then
            If Session("SessionSecondaryList") = "ON" Then
                m_Session.SecondaryDesc = lstSecondaryDesc.Text
            Else
                m_Session.SecondaryDesc = txtSecondaryDesc.Text
            End If
        End If

        ' The checkbox is stored as 1 or 0. This matches the "= 1" test DisplayCurrentSession uses
        ' to tick it again.
        If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
            Dim myInvestigativeLead As Integer
            myInvestigativeLead = 0
            If chbInvestigativeLead.Checked = True Then
                myInvestigativeLead = 1
            End If
            m_Session.InvestigativeLead = myInvestigativeLead
        End If

        If Len(Session("SessionRequestAgency")) > 0 Then
            m_Session.RequestAgency = txtRequestAgency.Text
        End If

        If Len(Session("SessionRequester")) > 0 Then
            m_Session.Requester = txtRequester.Text
        End If

        ' Trim rejects text that is only spaces. The untrimmed text is what gets stored.
        If Len(Trim(txtDescription.Text)) <= 0 Then
            If Len(Session("SessionDescription")) > 0 Then
                m_LastError = "Please fill in " & Session("SessionDescription")
            Else
                m_LastError = "Please fill in Description"
            End If
            Exit Function
        End If

        ' The secondary value is required only when its caption is configured. It is checked in
        ' whichever control is in use, after trimming.
        If Len(Session("SessionSecondaryDescription")) > 0 Then
            If Session("SessionSecondaryList") = "ON" Then
                If Len(Trim(lstSecondaryDesc.Text)) <= 0 Then
                    m_LastError = "Please fill in " & Session("SessionSecondaryDescription")
                    Exit Function
                End If
            Else
                If Len(Trim(txtSecondaryDesc.Text)) <= 0 Then
                    m_LastError = "Please fill in " & Session("SessionSecondaryDescription")
                    Exit Function
                End If
            End If
        End If

        ' Each database action builds a new clsPMFRDB and copies the same five connection values
        ' from session state. This setup recurs in every handler here that reads or writes the
        ' database.
        myPMFR = New PMFRDB.clsPMFRDB
        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        ' The database calls run one after another. A failure in a later call returns 1 but leaves
        ' the earlier writes in place.
        myError = myPMFR.SessionUpdate(m_Session.SS_ID, txtDescription.Text)

        If myError <> 0 Then
            m_LastError = myPMFR.LastError
            Exit Function
        End If
        ' This assignment repeats the earlier copy, leaving m_Session.Description equal to the
        ' text just written.
        m_Session.Description = txtDescription.Text
        If Len(Session("SessionSecondaryDescription")) > 0 Then
            If Session("SessionSecondaryList") = "ON" Then
                myError = myPMFR.SetSecondaryDesc(m_Session.SS_ID, lstSecondaryDesc.Text)
            Else
                myError = myPMFR.SetSecondaryDesc(m_Session.SS_ID, txtSecondaryDesc.Text)
            End If
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            If Session("SessionSecondaryList") = "ON" Then
                m_Session.SecondaryDesc = lstSecondaryDesc.Text
            Else
                m_Session.SecondaryDesc = txtSecondaryDesc.Text
            End If
        End If

        If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
            Dim myInvestigativeLead As Integer
            myInvestigativeLead = 0
            If chbInvestigativeLead.Checked = True Then
                myInvestigativeLead = 1
            End If
            myError = myPMFR.SetInvestigativeLead(m_Session.SS_ID, myInvestigativeLead)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            m_Session.InvestigativeLead = myInvestigativeLead
        End If

        If Len(Session("SessionRequestAgency")) > 0 Then
            myError = myPMFR.SetRequestAgency(m_Session.SS_ID, txtRequestAgency.Text)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            m_Session.RequestAgency = txtRequestAgency.Text
        End If
        If Len(Session("SessionRequester")) > 0 Then
            myError = myPMFR.SetRequester(m_Session.SS_ID, txtRequester.Text)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            m_Session.Requester = txtRequester.Text
        End If

        SaveSession = 0

    End Function

    ''' <summary>
    ''' btnAdd_Click decides whether the user may go on to Probe.aspx to add a probe. Each failed
    ''' check sets m_LastError, shows it and redraws this page instead of redirecting, because the
    ''' postback does not rebuild the tables by itself.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB
        Dim myDescription As String

        GetSessionState()

        ' Adding a probe is gated only when SessionDescriptionRequired is "ON". With a secondary
        ' description configured, the saved secondary description is checked in the database.
        ' Without one, the in-memory Description is checked. Otherwise the user goes straight to
        ' Probe.aspx.
        If Session("SessionDescriptionRequired") = "ON" And Len(Session("SessionSecondaryDescription")) > 0 Then
            If Len(m_Session.SS_ID) <= 0 Then
                m_LastError = "Please relogon. The session has timed out."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            If txtSS_ID.Value <> m_Session.SS_ID Then
                m_LastError = "Please refresh this page."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            ' These copies update m_Session only. The database check at 1363 is what proves the
            ' session was saved.
            m_Session.Description = txtDescription.Text

            If Len(Session("SessionSecondaryDescription")) > 0 Then
                If Session("SessionSecondaryList") = "ON" Then
                    m_Session.SecondaryDesc = lstSecondaryDesc.Text
                Else
                    m_Session.SecondaryDesc = txtSecondaryDesc.Text
                End If
            End If

            If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
                Dim myInvestigativeLead As Integer
                myInvestigativeLead = 0
                If chbInvestigativeLead.Checked = True Then
                    myInvestigativeLead = 1
                End If
                m_Session.InvestigativeLead = myInvestigativeLead
            End If

            If Len(Session("SessionRequestAgency")) > 0 Then
                m_Session.RequestAgency = txtRequestAgency.Text
            End If

            If Len(Session("SessionRequester")) > 0 Then
                m_Session.Requester = txtRequester.Text
            End If
            If Len(Trim(txtDescription.Text)) <= 0 Then
                If Len(Session("SessionDescription")) > 0 Then
                    m_LastError = "Please fill in " & Session("SessionDescription")
                Else
                    m_LastError = "Please fill in Description"
                End If
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            If Len(Session("SessionSecondaryDescription")) > 0 Then
                If Session("SessionSecondaryList") = "ON" Then
                    If Len(Trim(lstSecondaryDesc.Text)) <= 0 Then
                        m_LastError = "Please fill in " & Session("SessionSecondaryDescription")
                        SetErrorMessage(m_LastError, False)
                        Display()
                        Exit Sub
                    End If
                Else
                    If Len(Trim(txtSecondaryDesc.Text)) <= 0 Then
                        m_LastError = "Please fill in " & Session("SessionSecondaryDescription")
                        SetErrorMessage(m_LastError, False)
                        Display()
                        Exit Sub
                    End If
                End If
            End If

            If Len(m_Session.SS_ID) <= 0 Then
                m_LastError = "Please relogon. The session has timed out."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            myPMFR = New PMFRDB.clsPMFRDB
            With myPMFR
                .DSN = CType(Session("DSN"), String)
                .DBUserName = CType(Session("DBUserName"), String)
                .DBPassword = CType(Session("DBPassword"), String)
                .Site = CType(Session("Site"), String)
                .UserName = CType(Session("UserName"), String)
            End With
            ' myDescription is set only by this call. A successful call that brings back an empty
            ' value is taken to mean the session was never saved with a secondary description.
            myError = myPMFR.GetSecondaryDesc(m_Session.SS_ID, myDescription)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            If Len(myDescription) <= 0 Then
                m_LastError = "Please save the session before adding probes."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If
        ElseIf Session("SessionDescriptionRequired") = "ON" And Len(Session("SessionSecondaryDescription")) <= 0 Then
            If Len(m_Session.SS_ID) <= 0 Then
                m_LastError = "Please relogon. The session has timed out."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            If txtSS_ID.Value <> m_Session.SS_ID Then
                m_LastError = "Please refresh this page."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            If Len(Trim(txtDescription.Text)) <= 0 Then
                If Len(Session("SessionDescription")) > 0 Then
                    m_LastError = "Please fill in " & Session("SessionDescription")
                Else
                    m_LastError = "Please fill in Description"
                End If
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If

            If Len(m_Session.SS_ID) <= 0 Then
                m_LastError = "Please relogon. The session has timed out."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If
            ' This branch does not copy the form into m_Session. Description therefore reflects
            ' the last load or successful save, not unsaved text in the box.
            If Len(m_Session.Description) <= 0 Then
                m_LastError = "Please save the session before adding probes."
                SetErrorMessage(m_LastError, False)
                Display()
                Exit Sub
            End If
        End If


        ' Control reaches this line when SessionDescriptionRequired is not "ON", or when every
        ' check in the matching branch has passed.
        Response.Redirect("Probe.aspx", True)
    End Sub

    Protected Sub btnDataFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataFilter.Click
        Response.Redirect("DataFilter.aspx", True)
    End Sub

    ''' <summary>
    ''' btnSearch_Click records a search for the session's probes, then hands off to Searching.aspx.
    ''' A failure redraws this page with the message instead.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim myError As Integer

        lblMessage.Text = ""

        myError = SearchSession()

        If myError <> 0 Then
            SetErrorMessage(m_LastError, False)
            Display()
            Exit Sub
        End If

        ' These search keys are written only after the trigger has been stored successfully.
        Session("WaitCount") = 1
        Session("Searching") = "YES"

        ' This is the one-argument Redirect, which also ends the response, so nothing after it
        ' runs.
        Response.Redirect("Searching.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID))

    End Sub

    ''' <summary>
    ''' SearchSession runs the same timeout and form checks as SaveSession, also requires at least
    ''' one probe, then records the search request through SearchTriggerAdd. It returns 1 with
    ''' m_LastError set on any failure, and 0 only once the trigger call succeeds.
    ''' </summary>
    Private Function SearchSession() As Integer

        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB

        SearchSession = 1

        GetSessionState()

        If Len(m_Session.SS_ID) <= 0 Then
            m_LastError = "Please relogon. The session has timed out."
            Exit Function
        End If

        If txtSS_ID.Value <> m_Session.SS_ID Then
            m_LastError = "Please refresh this page."
            Exit Function
        End If

        If m_Session.Probes.Count <= 0 Then
            m_LastError = "Please add a probe."
            Exit Function
        End If


        myPMFR = New PMFRDB.clsPMFRDB
        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        myError = myPMFR.SearchTriggerAdd(m_Session.SS_ID)

        If myError <> 0 Then
            m_LastError = myPMFR.LastError
            Exit Function
        End If

        SearchSession = 0

    End Function

    ''' <summary>
    ''' btnSearchAll_Click follows the same flow as btnSearch_Click, including the same session keys
    ''' and redirect, but uses SearchSessionAll.
    ''' </summary>
    Private Sub btnSearchAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchAll.Click
        Dim myError As Integer

        lblMessage.Text = ""

        myError = SearchSessionAll()

        If myError <> 0 Then
            SetErrorMessage(m_LastError, False)
            Display()
            Exit Sub
        End If

        Session("WaitCount") = 1
        Session("Searching") = "YES"

        Response.Redirect("Searching.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID))

    End Sub

    ''' <summary>
    ''' SearchSessionAll matches SearchSession step for step, except that the request goes through
    ''' SearchTriggerAll.
    ''' </summary>
    Private Function SearchSessionAll() As Integer

        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB

        SearchSessionAll = 1

        GetSessionState()

        If Len(m_Session.SS_ID) <= 0 Then
            m_LastError = "Please relogon. The session has timed out."
            Exit Function
        End If

        If txtSS_ID.Value <> m_Session.SS_ID Then
            m_LastError = "Please refresh this page."
            Exit Function
        End If

        If m_Session.Probes.Count <= 0 Then
            m_LastError = "Please add a probe."
            Exit Function
        End If


        myPMFR = New PMFRDB.clsPMFRDB
        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        myError = myPMFR.SearchTriggerAll(m_Session.SS_ID)

        If myError <> 0 Then
            m_LastError = myPMFR.LastError
            Exit Function
        End If

        SearchSessionAll = 0

    End Function

    ''' <summary>
    ''' GoSideBySide checks the session, then needs combined results of the current combined type
    ''' before sending the user to the side-by-side page for the probe from ItemBySelected. A
    ''' Nothing result and an empty list each get their own message, and both return 1.
    ''' </summary>
    Private Function GoSideBySide() As Integer

        Dim myResults As clsResultList
        Dim myProbe As clsProbe

        GoSideBySide = 1

        GetSessionState()

        If Len(m_Session.SS_ID) <= 0 Then
            m_LastError = "Please relogon. The session has timed out."
            Exit Function
        End If

        If txtSS_ID.Value <> m_Session.SS_ID Then
            m_LastError = "Please refresh this page."
            Exit Function
        End If

        If m_Session.Probes.Count <= 0 Then
            m_LastError = "Please add a probe."
            Exit Function
        End If

        myResults = m_Session.GetCombinedResults(m_Session.CombinedCurrentType)

        If myResults Is Nothing Then
            m_LastError = "No combined results found."
            Exit Function
        End If

        If myResults.Count <= 0 Then
            m_LastError = "No combined results found for the specified type."
            Exit Function
        End If

        myProbe = m_Session.Probes.ItemBySelected

        ' With its default arguments, Redirect ends the response, so on success control does not
        ' come back to lbSideBySide_Click.
        Response.Redirect("SidebySide.aspx?SS_ID=" & StripBrackets(m_Session.SS_ID) & "&FP_ID=" & StripBrackets(myProbe.FP_ID) & "&Type=" & m_Session.CombinedCurrentType)

        GoSideBySide = 0

    End Function

    Protected Sub lbSideBySide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSideBySide.Click

        Dim myError As Integer
        Dim myMessage As String

        lblMessage.Text = ""

        myError = GoSideBySide()

        If myError <> 0 Then
            myMessage = m_LastError

            ' The error is set after the redraw, which itself clears lblMessage and may call
            ' SetErrorMessage.
            DisplayCurrentSession()
            SetErrorMessage(myMessage, False)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' DisplayCurrentSession reads the session flag for both the checkbox and the rowspan, so the
    ''' flag is stored before the redraw.
    ''' </summary>
    Private Sub chbProbesBesidesAllRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbProbesBesidesAllRows.CheckedChanged

        ' The flag is stored before the redraw, because DisplayCurrentSession reads it rather than
        ' the checkbox.
        If chbProbesBesidesAllRows.Checked = False Then
            Session("DisplayProbeByEachResult") = False
        Else
            Session("DisplayProbeByEachResult") = True
        End If

        GetSessionState()
        DisplayCurrentSession()
    End Sub

    Private Sub lstResultTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResultTypes.SelectedIndexChanged

        GetSessionState()

        ' CInt of "<ALL>" gives -1, which the "> 0" tests read as all types. Any other value must
        ' be a positive ResultType for the type-based counts and lookups to apply.
        m_Session.DisplayResultType = CInt(lstResultTypes.SelectedValue)

        DisplayCurrentSession()

    End Sub

    ''' <summary>
    ''' The print request names this page and the FRSession print type. It passes m_Session.SS_ID as
    ''' it stands, without StripBrackets.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click

        GetSessionState()

        Response.Redirect("Print.aspx?PrintReturnPage=Session&PrintType=FRSession&SS_ID=" & m_Session.SS_ID, True)

    End Sub

    ''' <summary>
    ''' btnNewSession_Click creates a new session record through SessionCreate and opens it through
    ''' SessionDisplay.aspx. m_Session is not read or changed here. On failure only the error is set
    ''' and no Display call is made.
    ''' </summary>
    Private Sub btnNewSession_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewSession.Click
        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB
        Dim mySS_ID As String, myId As Integer

        myPMFR = New PMFRDB.clsPMFRDB

        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        ' The redirect below uses mySS_ID, so it must be filled by SessionCreate.
        myError = myPMFR.SessionCreate(myId, mySS_ID)

        If myError <> 0 Then
            SetErrorMessage(myPMFR.LastError, False)
            Exit Sub
        End If

        ' When the IPS toggle is enabled, a new session starts with IPS off.
        If ConfigurationManager.AppSettings("IPSTurnOffAndOn") = "ON" Then
            ' The IPS flag for the new session is written as 0 right after creation, and only when
            ' the toggle setting is "ON".
            myError = myPMFR.SetIPS(mySS_ID, 0)

            If myError <> 0 Then
                SetErrorMessage(myPMFR.LastError, False)
                Exit Sub
            End If
        End If

        Response.Redirect("SessionDisplay.aspx?SS_ID=" & mySS_ID, True)

    End Sub
    ''' <summary>
    ''' btnDelete_Click runs only after fnConfirm returned true in the browser. The delete itself is
    ''' carried out by SessionDelete.aspx.
    ''' </summary>
    Protected Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        GetSessionState()
        Response.Redirect("SessionDelete.aspx?SS_ID=" & m_Session.SS_ID, True)
    End Sub

    ''' <summary>
    ''' btnRefreshSession_Click reloads the session through SessionDisplay.aspx instead of redrawing
    ''' here. It adds Action=Hide when the HideSessions setting is "ON".
    ''' </summary>
    Protected Sub btnRefreshSession_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshSession.Click
        GetSessionState()
        If ConfigurationManager.AppSettings("HideSessions") = "ON" Then
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID & "&Action=Hide", True)
        Else
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
        End If

    End Sub

    ''' <summary>
    ''' btnUnRemove_Click restores all removed images of the session through UnRemoveImageAll, then
    ''' reloads through SessionDisplay.aspx. On failure only the error is set, with no redraw.
    ''' </summary>
    Protected Sub btnUnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnRemove.Click
        GetSessionState()
        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB

        myPMFR = New PMFRDB.clsPMFRDB

        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With
        myError = myPMFR.UnRemoveImageAll(m_Session.SS_ID)
        If myError <> 0 Then
            SetErrorMessage(myPMFR.LastError, False)
            Exit Sub
        End If

        Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)

    End Sub
    ''' <summary>
    ''' btnUnRemoveOne_Click restores only the image recorded in LastRemovedO_ID and then reloads
    ''' the session. With nothing recorded, the page is only redrawn.
    ''' </summary>
    Protected Sub btnUnRemoveOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnRemoveOne.Click
        GetSessionState()
        ' With nothing recorded as removed, the page is only redrawn.
        If Len(m_Session.LastRemovedO_ID) <= 0 Then
            DisplayCurrentSession()
        Else

            Dim myError As Integer
            Dim myPMFR As PMFRDB.clsPMFRDB

            myPMFR = New PMFRDB.clsPMFRDB

            With myPMFR
                .DSN = CType(Session("DSN"), String)
                .DBUserName = CType(Session("DBUserName"), String)
                .DBPassword = CType(Session("DBPassword"), String)
                .Site = CType(Session("Site"), String)
                .UserName = CType(Session("UserName"), String)
            End With
            myError = myPMFR.UnRemoveImage(m_Session.SS_ID, m_Session.LastRemovedO_ID)
            If myError <> 0 Then
                SetErrorMessage(myPMFR.LastError, False)
                Exit Sub
            End If
            ' This is cleared before the redirect, so a second click finds nothing to restore.
            ' Only the most recently removed image is tracked.
            m_Session.LastRemovedO_ID = ""

            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern: the flag is stored first, then DisplayCurrentSession copies it into m_Session
    ''' and redraws.
    ''' </summary>
    Private Sub chbOnlyDataFilterRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbOnlyDataFilterRows.CheckedChanged

        ' The flag is stored in session state first, because DisplayCurrentSession copies it into
        ' m_Session.DisplayOnlyFilters as 0 or 1.
        If chbOnlyDataFilterRows.Checked = False Then
            Session("DisplayOnlyFilters") = False
        Else
            Session("DisplayOnlyFilters") = True
        End If

        GetSessionState()
        DisplayCurrentSession()
    End Sub
    ''' <summary>
    ''' btnSessionShare_Click opens the sharing page for the current session, passing
    ''' m_Session.SS_ID as it stands.
    ''' </summary>
    Protected Sub btnSessionShare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSessionShare.Click

        GetSessionState()

        Response.Redirect("SharedSessions.aspx?SS_ID=" & m_Session.SS_ID, True)

    End Sub

    ''' <summary>
    ''' btnLineup_Click goes straight to the lineup list. The button is shown only when Lineup is
    ''' "ON".
    ''' </summary>
    Private Sub btnLineup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLineup.Click

        Response.Redirect("LineupList.aspx", True)

    End Sub

    ''' <summary>
    ''' chbIPS_CheckedChanged writes the new state first and redraws on both paths. The redraw sets
    ''' chbIPS from m_Session.IPS, so after a failed write the box shows the stored state again.
    ''' After a successful one, chbIPS.Checked below equals the new value.
    ''' </summary>
    Private Sub chbIPS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbIPS.CheckedChanged

        Dim myError As Integer
        Dim myProbeList As clsProbeList

        lblMessage.Text = ""

        myError = SaveIPS(chbIPS.Checked)


        If myError <> 0 Then
            SetErrorMessage(m_LastError, False)
            Display()
            Exit Sub
        End If


        Display()

        ' The hint appears only when the first probe already has filter results.
        If chbIPS.Checked = True Then

            myProbeList = m_Session.Probes
            If myProbeList.Count > 0 Then
                Dim myProbe As clsProbe
                myProbe = myProbeList.Item(1)
                If myProbe.DataFilterList.Count > 0 Then
                    lblMessage.Text = "Hit Search All button to add FBI results."
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' On Error sends any runtime failure to the handler, which returns 1 with the error text in
    ''' m_LastError.
    ''' </summary>
    Private Function SaveIPS(ByVal IPS As Boolean) As Integer

        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB
        Dim myIPS As Integer


        SaveIPS = 1

        On Error GoTo ErrorHandler

        GetSessionState()

        If Len(m_Session.SS_ID) <= 0 Then
            m_LastError = "Please relogon. The session has timed out."
            Exit Function
        End If

        If txtSS_ID.Value <> m_Session.SS_ID Then
            m_LastError = "Please refresh this page."
            Exit Function
        End If

        myPMFR = New PMFRDB.clsPMFRDB
        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        ' The Boolean is stored as 1 or 0, the same form btnNewSession_Click uses when it writes
        ' 0.
        If IPS = True Then
            myIPS = 1
        Else
            myIPS = 0
        End If

        myError = myPMFR.SetIPS(m_Session.SS_ID, myIPS)

        If myError <> 0 Then
            m_LastError = myPMFR.LastError
            Exit Function
        End If
        ' m_Session.IPS changes only after the database write succeeds, so the checkbox redraw
        ' matches the stored value.
        m_Session.IPS = IPS

        SaveIPS = 0
        Exit Function
ErrorHandler:
        m_LastError = "SaveIPS failed. " & Err.Description

    End Function
    ''' <summary>
    ''' FillDatabaseFilters builds the database list from the user's clsDBList and selects the entry
    ''' equal to m_Session.Filter_D_ID. The list and its label are shown only when the list has
    ''' entries, DatabaseFilter is "ON" and the session has at least one probe. Otherwise both stay
    ''' hidden.
    ''' </summary>
    Private Sub FillDatabaseFilters()
        Dim myProbeList As clsProbeList
        Dim myError As Integer
        Dim myRS As clsDB
        Dim i, j As Integer

        j = 0

        lblDatabases.Visible = False
        lstDatabases.Visible = False

        GetDBList()

        ' These early exits happen before Items.Clear, so the list keeps any earlier items but
        ' stays hidden.
        If m_DBList.Count <= 0 Then
            Exit Sub
        End If

        If Session("DatabaseFilter") <> "ON" Then
            Exit Sub
        End If

        lstDatabases.Items.Clear()

        myProbeList = m_Session.Probes

        If myProbeList.Count <= 0 Then
            Exit Sub 'not by a probe search
        End If

        ' "<NONE>" carries an empty value. Choosing it stores an empty Filter_D_ID.
        lstDatabases.Items.Add(New ListItem("<NONE>", ""))

        ' For example, with three databases where the second matches the session filter, the items
        ' are "<NONE>", first, second and third, and j ends at 2.
        For i = 1 To m_DBList.Count
            myRS = m_DBList.Item(i)
            ' Both IDs go through StripBrackets, so stored and listed forms compare alike.
            If StripBrackets(myRS.D_ID) = StripBrackets(m_Session.Filter_D_ID) Then
                j = i
            End If
            lstDatabases.Items.Add(New ListItem(myRS.Description, myRS.D_ID))
        Next i

        ' Index 0 is "<NONE>", and database i sits at index i. If no D_ID matches, j stays 0 and
        ' "<NONE>" is selected. If several match, the last one wins.
        lstDatabases.SelectedIndex = j

        lblDatabases.Visible = True
        lstDatabases.Visible = True

    End Sub

    ''' <summary>
    ''' lstDatabases_SelectedIndexChanged stores the chosen database, with StripBrackets applied,
    ''' together with the current SS_ID in session state. It then reloads the session page instead
    ''' of redrawing here.
    ''' </summary>
    Private Sub lstDatabases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDatabases.SelectedIndexChanged
        Dim myD_ID As String

        GetSessionState()

        myD_ID = StripBrackets(lstDatabases.SelectedValue)

        ' These keys are written to session state before the redirect. This page itself reads the
        ' current filter from m_Session.Filter_D_ID, not from these keys.
        Session("Filter_D_ID") = myD_ID
        Session("Session_Filter_SS_ID") = m_Session.SS_ID

        ' With HideSessions on, the redisplay also carries Action=Hide.
        If ConfigurationManager.AppSettings("HideSessions") = "ON" Then
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID & "&Action=Hide", True)
        Else
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
        End If

    End Sub
    ''' <summary>
    ''' chbInvestigativeLead_CheckedChanged saves as soon as the box is ticked or cleared, with no
    ''' need for the Save button. It then redraws, and on success confirms using the configured
    ''' label, set after the redraw clears lblMessage.
    ''' </summary>
    Private Sub chbInvestigativeLead_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbInvestigativeLead.CheckedChanged

        Dim myError As Integer

        lblMessage.Text = ""

        myError = SaveInvestigativeLead()


        If myError <> 0 Then
            SetErrorMessage(m_LastError, False)
            Display()
            Exit Sub
        End If


        Display()

        ' The confirmation uses the configured label text.
        lblMessage.Text = Session("SessionInvestigativeLeadReport") & " was saved."

    End Sub

    ''' <summary>
    ''' SaveInvestigativeLead runs the same session checks as SaveSession and writes the same fields
    ''' in the same order, but skips blank fields instead of rejecting them. For example, with an
    ''' empty description and a filled requester, the lead flag and the requester are written and
    ''' the description is not.
    ''' </summary>
    Private Function SaveInvestigativeLead() As Integer


        Dim myError As Integer
        Dim myPMFR As PMFRDB.clsPMFRDB

        SaveInvestigativeLead = 1

        GetSessionState()

        If Len(m_Session.SS_ID) <= 0 Then
            m_LastError = "Please relogon. The session has timed out."
            Exit Function
        End If

        If txtSS_ID.Value <> m_Session.SS_ID Then
            m_LastError = "Please refresh this page."
            Exit Function
        End If
        ' The form values go into m_Session before any write. A failed database call later on
        ' still leaves them changed in memory.
        m_Session.Description = txtDescription.Text
        If Len(Session("SessionSecondaryDescription")) > 0 Then
            If Session("SessionSecondaryList") = "ON" Then
                m_Session.SecondaryDesc = lstSecondaryDesc.Text
            Else
                m_Session.SecondaryDesc = txtSecondaryDesc.Text
            End If
        End If

        If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
            Dim myInvestigativeLead As Integer
            myInvestigativeLead = 0
            If chbInvestigativeLead.Checked = True Then
                myInvestigativeLead = 1
            End If
        End If


        If Len(Session("SessionRequestAgency")) > 0 Then
            m_Session.RequestAgency = txtRequestAgency.Text
        End If

        If Len(Session("SessionRequester")) > 0 Then
            m_Session.Requester = txtRequester.Text
        End If
        myPMFR = New PMFRDB.clsPMFRDB
        With myPMFR
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        ' Unlike SaveSession, this function does not require a description. Description, secondary
        ' description, agency and requester are written only when non-empty, while the lead flag
        ' is always written when configured.
        If Len(Trim(txtDescription.Text)) > 0 Then
            myError = myPMFR.SessionUpdate(m_Session.SS_ID, txtDescription.Text)

            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
        End If
        ' m_Session.Description takes the form text even when it was empty and not written.
        m_Session.Description = txtDescription.Text

        Dim myTempLen As Integer
        If Len(Session("SessionSecondaryDescription")) > 0 Then
            myTempLen = 0
            If Session("SessionSecondaryList") = "ON" Then
                myTempLen = Len(Trim(lstSecondaryDesc.Text))
            Else
                myTempLen = Len(Trim(txtSecondaryDesc.Text))
            End If

            ' myTempLen holds the trimmed length from whichever control is in use, so one test
            ' covers both the list and the text box.
            If myTempLen > 0 Then

                If Session("SessionSecondaryList") = "ON" Then
                    myError = myPMFR.SetSecondaryDesc(m_Session.SS_ID, lstSecondaryDesc.Text)
                Else
                    myError = myPMFR.SetSecondaryDesc(m_Session.SS_ID, txtSecondaryDesc.Text)
                End If

                If myError <> 0 Then
                    m_LastError = myPMFR.LastError
                    Exit Function
                End If

                If Session("SessionSecondaryList") = "ON" Then
                    m_Session.SecondaryDesc = lstSecondaryDesc.Text
                Else
                    m_Session.SecondaryDesc = txtSecondaryDesc.Text
                End If
            End If
        End If
        If Len(Session("SessionInvestigativeLeadReport")) > 0 Then
            Dim myInvestigativeLead As Integer
            myInvestigativeLead = 0
            If chbInvestigativeLead.Checked = True Then
                myInvestigativeLead = 1
            End If
            myError = myPMFR.SetInvestigativeLead(m_Session.SS_ID, myInvestigativeLead)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            m_Session.InvestigativeLead = (myInvestigativeLead)
        End If

        ' And evaluates both sides. The write needs a configured caption and text that is not
        ' blank after Trim.
        If Len(Session("SessionRequestAgency")) > 0 And Len(Trim(txtRequestAgency.Text)) > 0 Then
            myError = myPMFR.SetRequestAgency(m_Session.SS_ID, txtRequestAgency.Text)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            m_Session.RequestAgency = txtRequestAgency.Text
        End If
        If Len(Session("SessionRequester")) > 0 And Len(Trim(txtRequester.Text)) > 0 Then
            myError = myPMFR.SetRequester(m_Session.SS_ID, txtRequester.Text)
            If myError <> 0 Then
                m_LastError = myPMFR.LastError
                Exit Function
            End If
            m_Session.Requester = txtRequester.Text

        End If

        ' The function reaches this line only when every attempted write succeeded. Fields skipped
        ' for being blank do not count as failures.
        SaveInvestigativeLead = 0

    End Function

End Class
