''' <summary>
''' The page shows the signed-in user's contact details and any existing watch list entry for the
''' probe named by FP_ID, lets the user edit them, and writes both back. Page_Load checks the
''' session, requires SS_ID and FP_ID in the query string and copies them into hidden inputs, then
''' fills the form through Display on first load only. Display runs DisplayUserInfo and then
''' DisplayWatchListInfo, and Save validates the form, updates the user record and then inserts or
''' updates the watch list row. Each of these functions returns 0 on success and 1 on failure,
''' leaving the failure text in m_LastError for the caller to pass to SetErrorMessage.
''' </summary>
Public Class WatchList
    Inherits clsBasePage

    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents theBody As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmWatchList As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    Protected WithEvents btnReturn As System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents lblUserInfo As System.Web.UI.WebControls.Label
    Protected WithEvents lblLastName As System.Web.UI.WebControls.Label
    Protected WithEvents txtLastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFirstName As System.Web.UI.WebControls.Label
    Protected WithEvents txtFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPhone As System.Web.UI.WebControls.Label
    Protected WithEvents txtPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmail As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAgency As System.Web.UI.WebControls.Label
    Protected WithEvents txtAgency As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWatchList As System.Web.UI.WebControls.Label
    Protected WithEvents lblAdditionalEmail As System.Web.UI.WebControls.Label
    Protected WithEvents txtAdditionalEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblReason As System.Web.UI.WebControls.Label
    Protected WithEvents txtReason As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSS_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtFP_ID As System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Holds the failure text set by DisplayUserInfo, DisplayWatchListInfo or Save; callers read it
    ''' only after one of them has returned a nonzero result.
    ''' </summary>
    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '------------------------------------------------------------------------------------------------------------------------------
        '   Inputs:     sender.
        '               e.
        '
        '   Outputs:    None.
        '
        '   Revisions:  None.
        '------------------------------------------------------------------------------------------------------------------------------
        Dim sSS_ID As String
        Dim sFP_ID As String

        ' A request without the "Started" session value is redirected to FacialRecognition.aspx;
        ' passing True to Redirect ends the response, so the rest of the handler does not run.
        If (Session("Started") Is Nothing) Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Both query values are read on every request, postbacks included, so the page URL must
        ' keep SS_ID and FP_ID; a missing parameter gives Nothing, whose Len is 0, so it also
        ' redirects.
        sSS_ID = Request.QueryString("SS_ID")
        If (Len(sSS_ID) <= 0) Then
            '   Force this page to close because it is being invoked via an invalid path.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        Else
            ' Storing the value in a hidden input keeps it in the form for ReturnToCaller and the
            ' watch list calls on later postbacks.
            txtSS_ID.Value = sSS_ID
        End If

        sFP_ID = Request.QueryString("FP_ID")
        If (Len(sFP_ID) <= 0) Then
            '   Force this page to close because it is being invoked via an invalid path.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        Else
            txtFP_ID.Value = sFP_ID
        End If

        ' The error label is hidden at the start of every request, so a message shows only for the
        ' request that set it.
        lblError.Text = ""
        lblError.Visible = False
        ' Only the first load fills the form; on a postback the text boxes keep the values the
        ' user posted, so btnSave_Click saves their edits rather than freshly loaded data.
        If (Page.IsPostBack = False) Then
            Logo.Src = CStr(Session("Logo"))

            If (Session("CloseDisable") = "ON") Then
                Me.btnClose.Enabled = False
            End If

            Display()
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Writes a script into the response that asks the browser to close its top-level window;
        ' nothing else is rendered or saved here.
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Private Sub ReturnToCaller()
        ' Returns to the session display for the same SS_ID taken from the hidden input, ending
        ' this response.
        Response.Redirect("SessionDisplay.aspx?SS_ID=" & txtSS_ID.Value, True)
    End Sub

    Private Sub btnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReturn.Click
        ReturnToCaller()
    End Sub

    Private Sub Display()
        Dim lError As Integer

        ' Save stays disabled unless both lookups succeed, so a form that was only partly loaded
        ' cannot be submitted.
        btnSave.Enabled = False

        ' Clearing first means a failed lookup leaves empty boxes instead of stale values.
        txtLastName.Text = ""
        txtFirstName.Text = ""
        txtPhone.Text = ""
        txtAgency.Text = ""
        txtEmail.Text = ""
        txtAdditionalEmail.Text = ""
        txtReason.Text = ""

        ' The user lookup runs first; when it fails, the watch list is not queried at all.
        lError = DisplayUserInfo()
        If (lError <> 0) Then
            SetErrorMessage(m_LastError)
            Exit Sub
        End If

        lError = DisplayWatchListInfo()
        If (lError <> 0) Then
            SetErrorMessage(m_LastError)
            Exit Sub
        End If

        btnSave.Enabled = True
    End Sub

    ''' <summary>
    ''' Looks up the session's UserName; Fill with index 0 loads the first returned row into the
    ''' object's properties, which are then copied into the five contact boxes. Returns 1 on a
    ''' lookup error or when no user matches.
    ''' </summary>
    Private Function DisplayUserInfo() As Integer
        Dim lError As Integer
        Dim sUsernames() As String
        Dim sUserDescriptions() As String
        Dim lNumUsers As Integer
        ' Starts at 1 so that every path except the final Else reports failure.
        Dim lErrorNumber As Integer = 1

        Dim oPMUsersDB As New PMUsersDB.clsPMUsersDB

        oPMUsersDB.DSN = Session.Item("DSN")
        oPMUsersDB.DBUserName = Session.Item("DBUserName")
        oPMUsersDB.DBPassword = Session.Item("DBPassword")
        oPMUsersDB.Site = Session.Item("Site")

        lError = oPMUsersDB.Retrieve(Session.Item("UserName"), sUsernames, sUserDescriptions, lNumUsers)
        If (lError <> 0) Then
            m_LastError = oPMUsersDB.LastError
        ElseIf (lNumUsers <= 0) Then
            m_LastError = "Unknown username '" & Session.Item("UserName")
        Else
            oPMUsersDB.Fill(0, sUsernames, sUserDescriptions, lNumUsers)

            txtLastName.Text = oPMUsersDB.Last_Name
            txtFirstName.Text = oPMUsersDB.First_Name
            txtPhone.Text = oPMUsersDB.Phone
            txtAgency.Text = oPMUsersDB.Agency
            txtEmail.Text = oPMUsersDB.Email

            lErrorNumber = 0
        End If

        DisplayUserInfo = lErrorNumber
    End Function


    ''' <summary>
    ''' Reads the watch list entry for FP_ID as parallel arrays of column names and values. Finding
    ''' no entry is not an error: it returns 0 and leaves the additional email and reason boxes
    ''' empty for a new entry.
    ''' </summary>
    Private Function DisplayWatchListInfo() As Integer
        Dim sWLColumns() As String
        Dim sWLData() As String
        Dim lError As Integer
        Dim lPosition As Integer
        Dim lNumItems As Integer
        Dim lErrorNumber As Integer = 1

        Dim oPMFRDB As New PMFRDB.clsPMFRDB

        With oPMFRDB
            .DSN = Session.Item("DSN")
            .DBUserName = Session.Item("DBUserName")
            .DBPassword = Session.Item("DBPassword")
            .Site = Session.Item("Site")
            .UserName = Session.Item("UserName")
        End With

        lError = oPMFRDB.WatchListRetrieve(txtFP_ID.Value, sWLColumns, sWLData, lNumItems)
        If (lError <> 0) Then
            m_LastError = oPMFRDB.LastError
        ElseIf (lNumItems <= 0) Then
            lErrorNumber = 0
        Else
            ' The result is used as a 1-based position: a "Reason" column found second gives 2 and
            ' reads sWLData(1), while zero or less leaves the box empty.
            lPosition = FindIndex(sWLColumns, "SendToList")
            If (lPosition > 0) Then
                txtAdditionalEmail.Text = sWLData(lPosition - 1)
            End If

            lPosition = FindIndex(sWLColumns, "Reason")
            If (lPosition > 0) Then
                txtReason.Text = sWLData(lPosition - 1)
            End If

            lErrorNumber = 0
        End If

        DisplayWatchListInfo = lErrorNumber
    End Function

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure, setting its message and
    ''' moving focus to that box. Only when all checks pass does it update the user and then the
    ''' watch list, returning 0 only if both writes succeed.
    ''' </summary>
    Private Function Save() As Integer
        Dim oPMUsersDB As PMUsersDB.clsPMUsersDB
        Dim oPMFRDB As PMFRDB.clsPMFRDB
        Dim sValues() As String
        Dim sMessage As String
        Dim lError As Integer
        Dim i As Integer
        Dim sUsernames() As String
        Dim sUserDescriptions() As String
        Dim lNumUsers As Integer
        Dim lErrorNumber As Integer = 1

        If (Len(Trim(txtLastName.Text)) <= 0) Then
            m_LastError = "Please fill in last name."
            txtLastName.Focus()
        ElseIf (Len(Trim(txtFirstName.Text)) <= 0) Then
            m_LastError = "Please fill in first name."
            txtFirstName.Focus()
        ElseIf (Len(Trim(txtPhone.Text)) <= 0) Then
            m_LastError = "Please fill in phone number."
            txtPhone.Focus()
        ElseIf (Len(Trim(txtEmail.Text)) <= 0) Then
            m_LastError = "Please fill in email address."
            txtEmail.Focus()
        ElseIf (Len(Trim(txtAgency.Text)) <= 0) Then
            m_LastError = "Please fill in Agency."
            txtAgency.Focus()
        ElseIf (Len(Trim(txtReason.Text)) <= 0) Then
            m_LastError = "Please fill in submission reason."
            txtReason.Focus()
        ElseIf (InStr(txtEmail.Text, "@") <= 0) Then
            m_LastError = "Invalid email address."
            txtEmail.Focus()
        Else
            '   Validate email address(es)
            If (Len(Trim(txtAdditionalEmail.Text)) > 0) Then
                ' split up multiple email addresses
                sValues = Split(txtAdditionalEmail.Text, ";")

                ' The additional emails are split on ";", so "x@a;y@b" gives two entries that both
                ' pass, while "x@a;" leaves an empty last entry that fails and ends Save with 1.
                For i = LBound(sValues) To UBound(sValues)
                    If (InStr(sValues(i), "@") <= 0) Then
                        m_LastError = "Invalid additional email addresses."
                        txtAdditionalEmail.Focus()
                        Save = lErrorNumber
                        Exit Function
                    End If
                Next i
            End If

            oPMUsersDB = New PMUsersDB.clsPMUsersDB

            oPMUsersDB.DSN = Session.Item("DSN")
            oPMUsersDB.DBUserName = Session.Item("DBUserName")
            oPMUsersDB.DBPassword = Session.Item("DBPassword")
            oPMUsersDB.Site = Session.Item("Site")

            ' The stored record is loaded again so the object holds its current values before the
            ' five edited properties are overwritten and UpdateEx3 writes them.
            lError = oPMUsersDB.Retrieve(Session.Item("UserName"), sUsernames, sUserDescriptions, lNumUsers)
            If (lError <> 0) Then
                m_LastError = oPMUsersDB.LastError
            ElseIf (lNumUsers <= 0) Then
                m_LastError = "Unknown username '" & Session.Item("UserName")
            Else
                oPMUsersDB.Fill(0, sUsernames, sUserDescriptions, lNumUsers)

                oPMUsersDB.Last_Name = txtLastName.Text
                oPMUsersDB.First_Name = txtFirstName.Text
                oPMUsersDB.Phone = txtPhone.Text
                oPMUsersDB.Agency = txtAgency.Text
                oPMUsersDB.Email = txtEmail.Text

                lError = oPMUsersDB.UpdateEx3()
                If (lError <> 0) Then
                    m_LastError = oPMUsersDB.LastError
                Else
                    ' The watch list is written only after the user update succeeds; if
                    ' WatchListInsUpd then fails, the user update already made is not undone by
                    ' this code.
                    oPMFRDB = New PMFRDB.clsPMFRDB

                    '   Now handle the watch list insert/update
                    With oPMFRDB
                        .DSN = Session.Item("DSN")
                        .DBUserName = Session.Item("DBUserName")
                        .DBPassword = Session.Item("DBPassword")
                        .Site = Session.Item("Site")
                        .UserName = Session.Item("UserName")
                    End With
                    ' The same call both inserts and updates, keyed by the FP_ID held in the
                    ' hidden input.
                    lError = oPMFRDB.WatchListInsUpd(txtFP_ID.Value, txtAdditionalEmail.Text, txtReason.Text, sMessage)
                    If (lError <> 0) Then
                        m_LastError = oPMFRDB.LastError
                    Else
                        lErrorNumber = 0
                    End If
                End If
            End If
        End If

        Save = lErrorNumber
    End Function

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim lError As Integer

        ' The outcome goes through SetErrorMessage either way; on success the second argument
        ' False is passed together with the confirmation text.
        lError = Save()
        If (lError <> 0) Then
            SetErrorMessage(m_LastError)
        Else
            SetErrorMessage("Probe was saved to the WatchList database.", False)
        End If
    End Sub
End Class
