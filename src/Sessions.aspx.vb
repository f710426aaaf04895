' Lists a user's facial-recognition sessions as an HTML grid of tiles and lets them search, page
' through, open, delete or hide, create sessions, and log off. Search criteria and the last result
' set (column names, a flat data array, row count, 1-based Position and a Refresh flag) are kept
' in a clsSessionsSearchData object stored in Session state. Every handler fetches that object
' through GetSessionsSearchData before using it. Search and first load set Refresh so that
' FillSessions queries through RetrieveSessions. Paging only moves Position, and FillSessions then
' renders up to m_MaxRows tiles from the cached data.
Imports System.Configuration

Public Class Sessions
    Inherits clsBasePage


#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Holds the message from the last failed RetrieveSessions or FillSessions; callers copy it
    ''' into lblError when those return nonzero.
    ''' </summary>
    Private m_LastError As String
    ''' <summary>
    ''' Page-level reference to the search object kept under the "SessionsSearchData" session key;
    ''' it is valid only after GetSessionsSearchData or ResetSessionsSearchData has run in the
    ''' current request.
    ''' </summary>
    Private m_SessionsSearchData As clsSessionsSearchData
    ''' <summary>
    ''' Page size, both for rendering in FillSessions and for the Prev/Next steps; btnLast and
    ''' btnNext use the literal 99, one less than this, so the last page holds the final 100 rows.
    ''' </summary>
    Private Const m_MaxRows As Integer = 100

    ''' <summary>
    ''' Loads the search object from Session, creating and storing a fresh one first if none exists,
    ''' so m_SessionsSearchData is never Nothing afterwards.
    ''' </summary>
    Private Sub GetSessionsSearchData()
        If Me.Session("SessionsSearchData") Is Nothing Then
            ResetSessionsSearchData()
        End If
        m_SessionsSearchData = CType(Me.Session("SessionsSearchData"), clsSessionsSearchData)
    End Sub

#End Region

    ''' <summary>
    ''' On the first GET this shows the optional search rows from session settings, copies saved
    ''' criteria into the controls and forces a new query. On postbacks it only clears the error
    ''' label, because the click handlers do the rendering.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lErrorNumber As Integer

        Call DebugMark("Sessions: Page_Load()")

        ' Any runtime error jumps to ErrHandler, which rethrows it as a new Exception carrying the
        ' error number and description.
        On Error GoTo ErrHandler

        'Make sure we have not lost the session
        If Me.Session("Started") Is Nothing Then
            ' A missing "Started" key means the session expired or was never set up, so the user
            ' goes back to the start page.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        If Not Page.IsPostBack Then
            Logo.Src = CType(Session("Logo"), String)


            If Me.Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
                btnClose.Visible = False
            End If

            If ConfigurationManager.AppSettings("ChangePasswordDisable") = "ON" Then
                btnChangePassword.Enabled = False
                btnChangePassword.Visible = False
            End If

            ' The hidden-sessions checkbox appears only when hiding is turned on in config and the
            ' user may view everyone's sessions; FillSearchData applies the same rule again.
            If (ConfigurationManager.AppSettings("HideSessions") = "ON") And Me.Session("CheckViewAll") = True Then
                chbShowHidden.Visible = True
            Else
                chbShowHidden.Visible = False
            End If

            If Len(Me.Session("SessionDescription")) > 0 Then
                lblDesc.Text = "&nbsp;&nbsp;&nbsp;" & Me.Session("SessionDescription") & ":"
            End If

            'show the correct rows
            Dim lRowSpan As Integer
            ' The face cell spans the fixed rows plus one for each optional search field that has
            ' a configured label. With all four set the span is 6 + 4 = 10.
            lRowSpan = 6 'minimum number of rows
            If Len(Me.Session("SessionSecondaryDescription")) > 0 Then
                lRowSpan += 1
            End If
            If Len(Me.Session("SessionInvestigativeLeadReport")) > 0 Then
                lRowSpan += 1
            End If
            If Len(Me.Session("SessionRequestAgency")) > 0 Then
                lRowSpan += 1
            End If
            If Len(Me.Session("SessionRequester")) > 0 Then
                lRowSpan += 1
            End If
            tdFace.RowSpan = lRowSpan

            'show the correct rows
            If Len(Me.Session("SessionSecondaryDescription")) > 0 Then
                lblSecondaryDesc.Text = "&nbsp;&nbsp;&nbsp;" & Me.Session("SessionSecondaryDescription") & ":"
                lblSecondaryDesc.Visible = True
                trSecondaryDesc.Visible = True
                ' "SessionSecondaryList" = "ON" picks the dropdown over the free-text box;
                ' RetrieveSessions, FillSearchData and SaveSearchData use the same switch to
                ' choose which control to read or fill.
                If Me.Session("SessionSecondaryList") = "ON" Then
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
                trSecondaryDesc.Visible = False
            End If
            If Len(Me.Session("SessionInvestigativeLeadReport")) > 0 Then
                lblInvestigativeLead.Text = "&nbsp;&nbsp;&nbsp;" & Me.Session("SessionInvestigativeLeadReport") & ":"
                lblInvestigativeLead.Visible = True
                lstInvestigativeLead.Visible = True
                trInvestigativeLead.Visible = True
            Else
                lblInvestigativeLead.Visible = False
                lstInvestigativeLead.Visible = False
                trInvestigativeLead.Visible = False
            End If
            If Len(Me.Session("SessionRequestAgency")) > 0 Then
                lblRequestAgency.Text = "&nbsp;&nbsp;&nbsp;" & Me.Session("SessionRequestAgency") & ":"
                lblRequestAgency.Visible = True
                txtRequestAgency.Visible = True
                trRequestAgency.Visible = True
            Else
                lblRequestAgency.Visible = False
                txtRequestAgency.Visible = False
                trRequestAgency.Visible = False
            End If
            If Len(Me.Session("SessionRequester")) > 0 Then
                lblRequester.Text = "&nbsp;&nbsp;&nbsp;" & Me.Session("SessionRequester") & ":"
                lblRequester.Visible = True
                txtRequester.Visible = True
                trRequester.Visible = True
            Else
                lblRequester.Visible = False
                txtRequester.Visible = False
                trRequester.Visible = False
            End If

            Call GetSessionsSearchData()

            ' Setting Refresh before FillSessions makes every fresh visit to the page run a new
            ' query with the saved criteria, not reuse cached rows.
            m_SessionsSearchData.Refresh = True
            Call FillSearchData()

            lErrorNumber = FillSessions()

            If lErrorNumber <> 0 Then
                lblError.Text = m_LastError
                lblError.Visible = True
            End If
        End If

        Exit Sub

ErrHandler:
        Throw New Exception("Sessions.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)
    End Sub

    ''' <summary>
    ''' Session.Abandon drops the stored search data and login values, and the written script closes
    ''' the top-level browser window.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'Clean-up
        Session.Abandon()
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Private Sub btnLogon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogon.Click
        Dim sLogoffURL As String

        ' The logoff URL is read into a local before Abandon, so the redirect target comes from
        ' this session even though the session is ended.
        Me.Session.Remove("SessionState")

        Call ResetSessionsSearchData()

        sLogoffURL = CType(Me.Session("LogoffURL"), String)

        Me.Session.Abandon()

        If Len(sLogoffURL) > 0 Then
            Response.Redirect(sLogoffURL, True)
        Else
            Response.Redirect("FacialRecognition.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Builds the tile HTML for the current page into divState and updates lblStatus. It returns 0
    ''' on success or when nothing is found. It returns 1 when RetrieveSessions fails or a runtime
    ''' error occurs, and in both cases the message is left in m_LastError.
    ''' </summary>
    Private Function FillSessions() As Integer
        Dim bDisplayOnly As Boolean
        Dim bPrivileged As Boolean
        Dim lRowCount As Integer
        Dim lColumn As Integer
        Dim lColumnCount As Integer
        Dim lRowIndex As Integer
        Dim sTemp As String
        Dim lImageIndex As Integer
        Dim lIDIndex As Integer
        Dim lFRIIDIndex As Integer
        Dim lDescriptionIndex As Integer
        Dim lDTCreatedIndex As Integer
        Dim lUserNameIndex As Integer
        Dim clsImageDisp As New clsImageDisplay
        Dim lHTMLRowIndex As Integer
        Dim lHTMLPosition As Integer
        Dim lDataIndex As Integer
        Dim sImage As String
        Dim sSessionID As String
        Dim V As String
        Dim lReadOnlyIndex As Integer
        Dim bSecurityOn As Boolean

        ' Returned on every failure path, both the early return after a failed retrieve and
        ' ErrHandler.
        Dim lReturn As Integer = 1


        ' The version argument passed to ImageSource for every tile image.
        V = "0"

        Call DebugMark("Sessions: FillSessions()")

        On Error GoTo ErrHandler

        Call GetSessionsSearchData()

        clsImageDisp.DSN = CType(Session("DSN"), String)
        clsImageDisp.DBUserName = CType(Session("DBUserName"), String)
        clsImageDisp.DBPassword = CType(Session("DBPassword"), String)
        clsImageDisp.Site = CType(Session("Site"), String)
        clsImageDisp.UserName = CType(Session("UserName"), String)

        divState.InnerHtml = ""
        lblStatus.Text = "Sessions"

        Dim sHTML As String = ""

        ' A query runs only when Refresh is set (first load or Find); RetrieveSessions clears
        ' Refresh on success, so paging clicks render from the cached arrays. The value it returns
        ' is an error code, not a row count.
        If m_SessionsSearchData.Refresh = True Then

            lRowCount = RetrieveSessions()
            If lRowCount <> 0 Then
                Return lReturn
            End If
        End If

        'If we get to here we have either
        '1 - Done a new search and found some Sessions or
        '2 - Already have done a seach and are redisplaying the Sessions
        If m_SessionsSearchData.NumRows <= 0 Then
            lblStatus.Text = "Sessions: None Found"
            Return 0
        End If

        ' Session("ReadOnly") records whether the result set has a ReadOnly column, and the row
        ' loop below reads it for each tile.
        Me.Session("ReadOnly") = False
        lReadOnlyIndex = FindIndex(m_SessionsSearchData.Columns, "ReadOnly")
        ' A positive FindIndex result marks the column as present, and one is subtracted before
        ' the value is used as an offset into a row's data.
        If lReadOnlyIndex > 0 Then
            Me.Session("ReadOnly") = True
            lReadOnlyIndex = lReadOnlyIndex - 1
        Else
            Me.Session("ReadOnly") = False
        End If

        bDisplayOnly = False
        bPrivileged = False
        ' The UserName line is added to each tile for users who may view all sessions, or whenever
        ' an identifier was typed into txtId.
        If Me.Session("CheckViewAll") = True Then
            bPrivileged = True
        End If
        If Len(Trim(txtId.Text)) > 0 Then
            bPrivileged = True
        End If

        ' The column count is also the stride of the flat Data array: row r, column c is at r *
        ' lColumnCount + c.
        lColumnCount = UBound(m_SessionsSearchData.Columns)

        lColumn = 0
        ' Each index starts at -1. Only lIDIndex is checked before use; the others are used
        ' directly as offsets.
        lFRIIDIndex = -1
        lIDIndex = -1
        lImageIndex = -1
        lDTCreatedIndex = -1
        lDescriptionIndex = -1
        lUserNameIndex = -1

        While lColumn < lColumnCount
            If m_SessionsSearchData.Columns(lColumn) = "SS_ID" Then
                lFRIIDIndex = lColumn
            ElseIf m_SessionsSearchData.Columns(lColumn) = "ProbeO_ID" Then
                lIDIndex = lColumn
            ElseIf m_SessionsSearchData.Columns(lColumn) = "Id" Then
                lImageIndex = lColumn
            ElseIf m_SessionsSearchData.Columns(lColumn) = "Description" Then
                lDescriptionIndex = lColumn
            ElseIf m_SessionsSearchData.Columns(lColumn) = "DateTimeCreated" Then
                lDTCreatedIndex = lColumn
            ElseIf m_SessionsSearchData.Columns(lColumn) = "UserName" Then
                lUserNameIndex = lColumn
            End If
            lColumn = lColumn + 1
        End While


        If m_SessionsSearchData.NumRows <= 0 Then
            lColumn = 0
            lblStatus.Text = "Sessions: None Found"
        End If

        ' Position is 1-based and lRowIndex 0-based. For example, Position 101 with 8 columns
        ' starts at row 100, data index 800.
        lRowIndex = m_SessionsSearchData.Position - 1
        lDataIndex = lRowIndex * lColumnCount

        lHTMLRowIndex = 0
        ' Stops at the end of the data or after m_MaxRows tiles. With 250 rows and Position 151,
        ' rows 151 to 250 are drawn.
        While lRowIndex < m_SessionsSearchData.NumRows And lHTMLRowIndex < m_MaxRows

            bDisplayOnly = False
            If Me.Session("ReadOnly") = True Then
                ' A ReadOnly value of "1" limits the tile to a Show link, with no Edit or Delete.
                If m_SessionsSearchData.Data(lDataIndex + lReadOnlyIndex) = "1" Then
                    bDisplayOnly = True
                Else
                    bDisplayOnly = False
                End If
            End If


            sHTML = sHTML & "<div class=""divImage"">"
            ' The SS_ID value, with brackets stripped by StripBrackets, becomes both the tile's
            ' div id and the query-string key for the links below.
            sSessionID = StripBrackets(m_SessionsSearchData.Data(lDataIndex + lFRIIDIndex))
            If lIDIndex >= 0 Then
                sTemp = m_SessionsSearchData.Data(lDataIndex + lIDIndex)
                ' ImageSource is given the ProbeO_ID value and fixed "0" arguments; the resulting
                ' URL is HTML-encoded into the img src.
                sImage = clsImageDisp.ImageSource(sTemp, V, "0", "0", "0", "0", "0", "0", "0", "0")

                sHTML = sHTML & "<img src=""" & Server.HtmlEncode(sImage) & """ class=""imgSessions"" />"
            End If
            sHTML = sHTML & "<br/><span class=""spanWhite"">" & Server.HtmlEncode(m_SessionsSearchData.Data(lDataIndex + lImageIndex)) & "</span>"
            sHTML = sHTML & "<br/><div id=""" & Server.HtmlEncode(sSessionID) & """ class=""divSessionData"" >"
            sHTML = sHTML & "<span class=""spanWhite"">" & "Description:" & "</span>"
            ' Descriptions longer than 27 characters after trimming are cut to their first 27
            ' characters, with "..." added. A 40-character description shows 27 characters and the
            ' ellipsis, and a blank one shows only the indent.
            If Len(Trim(m_SessionsSearchData.Data(lDataIndex + lDescriptionIndex))) > 27 Then
                sHTML = sHTML & "<br/><span class=""spanWhite"">" & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(Mid(m_SessionsSearchData.Data(lDataIndex + lDescriptionIndex), 1, 27)) & "..." & "</span>"
            ElseIf Len(Trim(m_SessionsSearchData.Data(lDataIndex + lDescriptionIndex))) <= 0 Then
                sHTML = sHTML & "<br/><span class=""spanWhite"">" & "&nbsp;&nbsp;&nbsp;" & "</span>"
            Else
                sHTML = sHTML & "<br/><span class=""spanWhite"">" & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(m_SessionsSearchData.Data(lDataIndex + lDescriptionIndex)) & "</span>"
            End If
            ' CDate fails on a value that is not a date; the error goes to ErrHandler, so the
            ' whole page of tiles is dropped and 1 is returned.
            sHTML = sHTML & "<br/><span class=""spanWhite"">" & "Date:" & "&nbsp;&nbsp;" & Format(CDate(m_SessionsSearchData.Data(lDataIndex + lDTCreatedIndex)), "yyyy-MM-dd") & "</span>"
            If bPrivileged Then
                sHTML = sHTML & "<br/><span class=""spanWhite"">" & "UserName::" & "&nbsp;&nbsp;" & Server.HtmlEncode(m_SessionsSearchData.Data(lDataIndex + lUserNameIndex)) & "</span>"
            End If
            bSecurityOn = True

            ' Prints every column not already shown above as a label/value pair. lDataIndex
            ' advances once per column, so after the loop it sits on the start of the next row's
            ' data.
            lColumn = 0
            While lColumn < lColumnCount

                If m_SessionsSearchData.Columns(lColumn) = "SS_ID" Then
                    'Do nothing
                ElseIf m_SessionsSearchData.Columns(lColumn) = "ProbeO_ID" Then
                    'Do nothing
                ElseIf m_SessionsSearchData.Columns(lColumn) = "ReadOnly" Then
                    'Do nothing
                ElseIf m_SessionsSearchData.Columns(lColumn) = "Id" Then
                    'Do nothing
                ElseIf m_SessionsSearchData.Columns(lColumn) = "Description" Then
                    'Do nothing
                ElseIf m_SessionsSearchData.Columns(lColumn) = "DateTimeCreated" Then
                    'Do nothing
                ElseIf m_SessionsSearchData.Columns(lColumn) = "UserName" Then
                    'Do nothing
                Else

                    'Display the data
                    sHTML = sHTML & "<br/><span class=""spanWhite"">" & Server.HtmlEncode(m_SessionsSearchData.Columns(lColumn)) & ":" & "</span>"
                    sHTML = sHTML & "<br/><span class=""spanWhite"">" & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(m_SessionsSearchData.Data(lDataIndex)) & "</span>"

                End If
                lColumn = lColumn + 1
                lDataIndex = lDataIndex + 1
            End While
            ' The ID is URL-encoded for the query string and then HTML-encoded because it sits
            ' inside an href attribute.
            Dim sSessionIDQuery As String = Server.HtmlEncode(Server.UrlEncode(sSessionID))
            If bDisplayOnly Then
                sHTML = sHTML & "<br/><a href=""SessionDisplay.aspx?SS_ID=" & sSessionIDQuery & """>" & "Show" & "</a>"
            Else
                sHTML = sHTML & "<br/><a href=""SessionDisplay.aspx?SS_ID=" & sSessionIDQuery & """>" & "Edit" & "</a>"
                ' Checked show-hidden gives an UnHide action link, HideSessions "ON" gives a Hide
                ' action, and otherwise the link carries no action parameter; fnConfirm must
                ' return true for the browser to follow any of them.
                If chbShowHidden.Checked Then
                    sHTML = sHTML & "<br/><a onclick=""return fnConfirm();"" href=""SessionDelete.aspx?SS_ID=" & sSessionIDQuery & "&Action=UnHide" & """>" & "UnDelete" & "</a>"

                ElseIf ConfigurationManager.AppSettings("HideSessions") = "ON" Then
                    sHTML = sHTML & "<br/><a onclick=""return fnConfirm();"" href=""SessionDelete.aspx?SS_ID=" & sSessionIDQuery & "&Action=Hide" & """>" & "Delete" & "</a>"

                Else
                    sHTML = sHTML & "<br/><a onclick=""return fnConfirm();"" href=""SessionDelete.aspx?SS_ID=" & sSessionIDQuery & """>" & "Delete" & "</a>"
                End If
            End If

            sHTML = sHTML & "</div></div>"
            lRowIndex = lRowIndex + 1
            lHTMLRowIndex = lHTMLRowIndex + 1
        End While

        divState.InnerHtml = sHTML

        If m_SessionsSearchData.NumRows > 0 Then
            ' Position here is the 1-based first row on screen, e.g. "Sessions (101 of 250)".
            lblStatus.Text = "Sessions (" & m_SessionsSearchData.Position & " of " & m_SessionsSearchData.NumRows & ")"
        Else
            lblStatus.Text = "Sessions: None Found"
        End If

        Return 0

' Whatever HTML was built before the error is not written, because divState was cleared at the
' start and is set only after the loop.
ErrHandler:
        m_LastError = "FillSessions failed. " & Err.Description
        Return lReturn
    End Function

    ''' <summary>
    ''' Validates the search inputs, then calls one of four PMFRDB retrieval methods. Its results
    ''' are read afterwards from the Columns, Data and NumRows members of the search object. It
    ''' returns 0 on success, or 1 with m_LastError set.
    ''' </summary>
    Private Function RetrieveSessions() As Integer
        Dim lSearchError As Integer
        Dim lRowCount As Integer
        Dim sLastCreated As String
        Dim sTemp As String
        Dim sIdentity As String
        Dim sDescription As String
        Dim sInvestigativeLead As String
        Dim sDTCreated As String
        Dim sSecondaryDesc As String
        Dim sRequestAgency As String
        Dim sRequester As String

        Dim clsSessions As PMFRDB.clsPMFRDB

        RetrieveSessions = 1
        Call DebugMark("Sessions: RetrieveSessions()")
        On Error GoTo ErrHandler

        ' Initialize error string
        m_LastError = ""

        'Get the Sessions data
        clsSessions = New PMFRDB.clsPMFRDB
        With clsSessions
            .DSN = CType(Session("DSN"), String)
            .DBUserName = CType(Session("DBUserName"), String)
            .DBPassword = CType(Session("DBPassword"), String)
            .Site = CType(Session("Site"), String)
            .UserName = CType(Session("UserName"), String)
        End With

        'Check to see if ID is numeric
        If Len(Trim(txtId.Text)) > 0 Then
            ' Identifier, start date and end date are checked only when not blank; the first bad
            ' field stops the search with a message and no query is made.
            If IsNumeric(txtId.Text) = False Then
                m_LastError = "Please fill in a number for the identifier."
                Return 1
            End If
        End If

        'Check to see if start date is valid
        If Len(Trim(txtDTStart.Text)) > 0 Then
            If IsDate(txtDTStart.Text) = False Then
                m_LastError = "Please fill in a valid date."
                Return 1
            End If
        End If

        'Check to see if end date is valid
        If Len(Trim(txtDTEnd.Text)) > 0 Then
            If IsDate(txtDTEnd.Text) = False Then
                m_LastError = "Please fill in a valid date."
                Return 1
            End If
        End If

        ' sIdentity carries the start date text, and sLastCreated is the end bound produced by
        ' SetDTValue2.
        sIdentity = txtDTStart.Text
        sLastCreated = SetDTValue2(txtDTStart.Text, txtDTEnd.Text)
        sDescription = ""
        sInvestigativeLead = ""
        sDTCreated = ""
        sSecondaryDesc = ""
        sRequestAgency = ""
        sRequester = ""

        ' The longer argument lists are used only when at least one optional field has a
        ' configured label. Fields whose label is not configured are passed as empty strings.
        If Len(Me.Session("SessionSecondaryDescription")) > 0 Or _
           Len(Me.Session("SessionInvestigativeLeadReport")) > 0 Or _
           Len(Me.Session("SessionRequestAgency")) > 0 Or _
           Len(Me.Session("SessionRequester")) > 0 Then

            If Len(Me.Session("SessionSecondaryDescription")) > 0 Then
                If Me.Session("SessionSecondaryList") = "ON" Then
                    sDescription = lstSecondaryDesc.Text
                Else
                    sDescription = txtSecondaryDesc.Text
                End If
            End If
            If Len(Me.Session("SessionInvestigativeLeadReport")) > 0 Then
                sInvestigativeLead = lstInvestigativeLead.SelectedValue
            End If
            If Len(Me.Session("SessionRequestAgency")) > 0 Then
                ' The agency and requester text boxes go into sDTCreated and sSecondaryDesc, the
                ' two positions after the investigative lead in the call below.
                sDTCreated = txtRequestAgency.Text
            End If
            If Len(Me.Session("SessionRequester")) > 0 Then
                sSecondaryDesc = txtRequester.Text
            End If


            ' With show-hidden checked, the D-suffixed method is called instead of the plain one,
            ' in both the extended and the basic branch.
            If chbShowHidden.Checked Then
                lSearchError = clsSessions.SessionRetrieveAdvExExExExD _
                ( _
                    txtUserName.Text, _
                    txtId.Text, _
                    txtDescription.Text, _
                    sIdentity, _
                    sLastCreated, _
                    1, _
                    sDescription, _
                    sInvestigativeLead, _
                    sDTCreated, _
                    sSecondaryDesc, _
                    m_SessionsSearchData.Columns, _
                    m_SessionsSearchData.Data, _
                    m_SessionsSearchData.NumRows _
                )
            Else
                lSearchError = clsSessions.SessionRetrieveAdvExExExEx _
                ( _
                    txtUserName.Text, _
                    txtId.Text, _
                    txtDescription.Text, _
                    sIdentity, _
                    sLastCreated, _
                    1, _
                    sDescription, _
                    sInvestigativeLead, _
                    sDTCreated, _
                    sSecondaryDesc, _
                    m_SessionsSearchData.Columns, _
                    m_SessionsSearchData.Data, _
                    m_SessionsSearchData.NumRows _
                )

            End If

        ElseIf chbShowHidden.Checked Then
            lSearchError = clsSessions.SessionRetrieveAdvExExD _
            ( _
                txtUserName.Text, _
                txtId.Text, _
                txtDescription.Text, _
                sIdentity, _
                sLastCreated, _
                1, _
                m_SessionsSearchData.Columns, _
                m_SessionsSearchData.Data, _
                m_SessionsSearchData.NumRows _
            )
        Else
            lSearchError = clsSessions.SessionRetrieveAdvExEx _
            ( _
                txtUserName.Text, _
                txtId.Text, _
                txtDescription.Text, _
                sIdentity, _
                sLastCreated, _
                1, _
                m_SessionsSearchData.Columns, _
                m_SessionsSearchData.Data, _
                m_SessionsSearchData.NumRows _
            )

        End If

        ' A failed query leaves Position and Refresh unchanged and takes its message from
        ' clsSessions.LastError.
        If lSearchError <> 0 Then
            m_LastError = clsSessions.LastError
            Return 1
        End If

        ' Success resets paging to the first row and clears Refresh, so later paging clicks reuse
        ' this result set until Find or a fresh page load.
        m_SessionsSearchData.Position = 1
        m_SessionsSearchData.Refresh = False

        'Everything was ok
        Return 0

ErrHandler:
        m_LastError = "RetrieveSessions failed. " & Err.Description
        Return 1
    End Function


    ''' <summary>
    ''' Saves the on-screen criteria, which sets Refresh, before FillSessions, so Find always runs a
    ''' new query.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim lErrorNumber As Integer

        Call SaveSearchData()

        lblError.Text = ""
        lblError.Visible = False

        lErrorNumber = FillSessions()

        If lErrorNumber <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Gets the text after "=" that follows the first case-insensitive match of sTag in sSource, up
    ''' to the next ";" or the end of the string. In "A=1;B=2", tag "B" is found at 5 and "=" at 6;
    ''' no ";" follows, so the result is "2". Tag "A" gives "1". sValue is "" when the tag or "=" is
    ''' missing.
    ''' </summary>
    Private Sub GetValue(ByRef sSource As String, ByRef sTag As String, ByRef sValue As String)
        Dim lStart As Integer
        Dim lEnd As Integer

        sValue = ""

        ' Find the beginning of the field
        lStart = InStr(sSource, sTag, CompareMethod.Text)
        If lStart <= 0 Then Exit Sub

        ' Find the beginning of the value
        lStart = InStr(lStart, sSource, "=", CompareMethod.Binary)
        If lStart <= 0 Then Exit Sub

        ' Find the end of the value
        lEnd = InStr(lStart + 1, sSource, ";", CompareMethod.Binary)
        If lEnd <= 0 Then
            ' This might be the last field in the string
            sValue = Mid(sSource, lStart + 1)
        Else
            sValue = Mid(sSource, lStart + 1, (lEnd - (lStart + 1)))
        End If
    End Sub

    ''' <summary>
    ''' Copies the stored criteria into the search controls; user name is editable only for users
    ''' who may view all sessions.
    ''' </summary>
    Private Sub FillSearchData()
        Dim clsSearchData As clsSessionsSearchData

        Call GetSessionsSearchData()
        clsSearchData = m_SessionsSearchData
        With clsSearchData
            txtId.Text = .Id
            txtDescription.Text = .Description
            txtDTEnd.Text = .DTEnd
            txtDTStart.Text = .DTStart
            txtUserName.Text = .UserName

            If Me.Session("CheckViewAll") = True Then
                txtUserName.ReadOnly = False
            Else
                txtUserName.ReadOnly = True
            End If

            If (ConfigurationManager.AppSettings("HideSessions") = "ON") And Me.Session("CheckViewAll") = True Then
                chbShowHidden.Visible = True
            Else
                chbShowHidden.Visible = False
            End If

            If .ShowHidden Then
                chbShowHidden.Checked = True
            Else
                chbShowHidden.Checked = False
            End If
            If Len(Me.Session("SessionSecondaryDescription")) > 0 Then
                If Me.Session("SessionSecondaryList") = "ON" Then
                    ' The secondary field goes into the dropdown or the text box by the same
                    ' "SessionSecondaryList" switch that decides which one is visible.
                    lstSecondaryDesc.Text = .SecondaryDesc
                Else
                    txtSecondaryDesc.Text = .SecondaryDesc
                End If
            End If
            If Len(Me.Session("SessionInvestigativeLeadReport")) > 0 Then
                lstInvestigativeLead.SelectedValue = .InvestigativeLead
            End If
        End With

        clsSearchData = Nothing
    End Sub

    ''' <summary>
    ''' The reverse of FillSearchData: copies the controls into the session-stored object and sets
    ''' Refresh so the next FillSessions queries again.
    ''' </summary>
    Private Sub SaveSearchData()
        Dim clsSearchData As clsSessionsSearchData

        Call GetSessionsSearchData()
        clsSearchData = m_SessionsSearchData
        With clsSearchData
            .Id = txtId.Text
            .Description = txtDescription.Text
            .DTEnd = txtDTEnd.Text
            .DTStart = txtDTStart.Text
            .UserName = txtUserName.Text
            .Refresh = True
            If chbShowHidden.Checked Then
                .ShowHidden = True
            Else
                .ShowHidden = False
            End If
            ' The secondary value is taken from whichever control the list switch selects, even
            ' when no secondary label is configured.
            If Me.Session("SessionSecondaryList") = "ON" Then
                .SecondaryDesc = lstSecondaryDesc.Text
            Else
                .SecondaryDesc = txtSecondaryDesc.Text
            End If
            .InvestigativeLead = lstInvestigativeLead.SelectedValue
        End With

        clsSearchData = Nothing
    End Sub

    ''' <summary>
    ''' Clears the criteria and shows the empty form. NumRows 0 with Refresh off makes FillSessions
    ''' show "Sessions: None Found" without querying.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Dim lErrorNumber As Integer

        Call GetSessionsSearchData()


        'Reset the data
        Call ResetSessionsSearchData()

        'Display the search data
        Call FillSearchData()

        m_SessionsSearchData.NumRows = 0
        m_SessionsSearchData.Refresh = False

        lErrorNumber = FillSessions()

        If lErrorNumber <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the search object with a new one whose UserName is the logged-in user, and stores
    ''' it under the session key that GetSessionsSearchData reads.
    ''' </summary>
    Private Sub ResetSessionsSearchData()
        m_SessionsSearchData = New clsSessionsSearchData
        m_SessionsSearchData.UserName = CType(Me.Session("UserName"), String)
        Me.Session("SessionsSearchData") = m_SessionsSearchData
    End Sub

    ''' <summary>
    ''' Creates a new session record through PMFRDB and opens it in SessionDisplay.aspx. A failure
    ''' in the create or the optional SetIPS call is reported through SetErrorMessage and stops
    ''' before the redirect.
    ''' </summary>
    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        Dim lReturn As Integer
        Dim clsSessions As New PMFRDB.clsPMFRDB
        Dim lSS_ID As Integer
        Dim sSessionID As String

        With clsSessions
            .DSN = CType(Me.Session("DSN"), String)
            .DBUserName = CType(Me.Session("DBUserName"), String)
            .DBPassword = CType(Me.Session("DBPassword"), String)
            .Site = CType(Me.Session("Site"), String)
            .UserName = CType(Me.Session("UserName"), String)
        End With

        lReturn = clsSessions.SessionCreate(lSS_ID, sSessionID)
        If lReturn <> 0 Then
            SetErrorMessage(clsSessions.LastError, False)
            Exit Sub
        End If

        ' SetIPS is called with the new session's ID and 0 only when "IPSTurnOffAndOn" is "ON" in
        ' config.
        If System.Configuration.ConfigurationManager.AppSettings("IPSTurnOffAndOn") = "ON" Then
            lReturn = clsSessions.SetIPS(sSessionID, 0)
            If lReturn <> 0 Then
                SetErrorMessage(clsSessions.LastError, False)
                Exit Sub
            End If
        End If

        Response.Redirect("SessionDisplay.aspx?SS_ID=" & sSessionID, True)
    End Sub

    Protected Sub btnChangePassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnChangePassword.Click
        Response.Redirect("PasswordChange.aspx", True)
    End Sub

    ''' <summary>
    ''' Returns the end bound of the date search. An empty end with a valid start gives the start's
    ''' short-date form with " 23:59", so the whole start day is covered. When both are valid dates
    ''' with no time part, the result is the end's short date with " 23:59". In every other case
    ''' Value2 is returned unchanged.
    ''' </summary>
    Public Function SetDTValue2(ByVal Value1 As String, ByVal Value2 As String) As String
        Dim date1 As Date
        Dim date2 As Date
        SetDTValue2 = Value2
        ' if value 1 is not empty and a valid date and value 2 is empty
        If (Len(Trim(Value1)) > 0) And (IsDate(Value1) = True) And (Len(Trim(Value2)) = 0) Then
            SetDTValue2 = Format(Value1, "Short Date") & " " & "23:59"
        ElseIf (IsDate(Value1) = True) And (IsDate(Value2) = True) Then
            date1 = CDate(Value1)
            date2 = CDate(Value2)
            ' only add 23:59 if both dates don't have a time value
            If DatePart(DateInterval.Hour, date1) = 0 And DatePart(DateInterval.Minute, date1) = 0 And _
            DatePart(DateInterval.Second, date1) = 0 And DatePart(DateInterval.Hour, date2) = 0 And _
            DatePart(DateInterval.Minute, date2) = 0 And DatePart(DateInterval.Second, date2) = 0 Then
                ' A time entered on either date leaves the end value as typed.
                SetDTValue2 = Format(Value2, "Short Date") & " " & "23:59"
            End If
        End If
    End Function

    Private Sub btnFirst_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFirst.Click
        Dim lReturnValue As Integer

        Call GetSessionsSearchData()
        m_SessionsSearchData.Position = 1


        lblError.Text = ""
        lblError.Visible = False

        lReturnValue = FillSessions()

        If lReturnValue <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Moves to the final page. With 250 rows the Position is 250 - 99 = 151, and with 60 rows it
    ''' is clamped to 1.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click
        Dim lPosition As Integer
        Dim lReturnValue As Integer

        Call GetSessionsSearchData()
        If m_SessionsSearchData.NumRows > 0 Then
            lPosition = m_SessionsSearchData.NumRows - 99
            If lPosition < 1 Then
                lPosition = 1
            End If
            m_SessionsSearchData.Position = lPosition
        End If

        lblError.Text = ""
        lblError.Visible = False

        lReturnValue = FillSessions()

        If lReturnValue <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Advances one page without going past the last page's start. With 250 rows, Position 1 goes
    ''' to 101, and 101 goes to 201, which is clamped to 151.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
        Dim lPosition As Integer
        Dim lLastPosition As Integer
        Dim lReturnValue As Integer

        Call GetSessionsSearchData()
        If m_SessionsSearchData.NumRows > 0 Then
            lLastPosition = m_SessionsSearchData.NumRows - 99

            If lLastPosition < 1 Then
                lLastPosition = 1
            End If

            lPosition = m_SessionsSearchData.Position + m_MaxRows
            If lPosition > lLastPosition Then
                lPosition = lLastPosition
            End If
            m_SessionsSearchData.Position = lPosition
        End If

        lblError.Text = ""
        lblError.Visible = False

        lReturnValue = FillSessions()

        If lReturnValue <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Steps back one page, clamped at 1. Position 151 goes to 51, then to 1.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrev.Click
        Dim lPosition As Integer
        Dim lReturnValue As Integer

        Call GetSessionsSearchData()

        If m_SessionsSearchData.NumRows > 0 Then
            lPosition = m_SessionsSearchData.Position - m_MaxRows
            If lPosition < 1 Then
                lPosition = 1
            End If
            m_SessionsSearchData.Position = lPosition
        End If

        lblError.Text = ""
        lblError.Visible = False

        lReturnValue = FillSessions()

        If lReturnValue <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
        End If
    End Sub



End Class
