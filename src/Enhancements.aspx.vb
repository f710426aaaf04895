Imports WELTETIX.Database
Imports PMSessionDB.clsPMSessionDB
Imports PMSessionDB.clsSM_ID_Parameters
Imports PMSearchModesDB.clsSearchMode
Imports PMEventsDB.clsPMEventsDB
Imports PMFRDB.clsPMFRDB
Imports PMSearchDB.clsPMSearchDB
Imports PMObjCollDB.clsPMObjCollDB


''' <summary>
''' Class: Enhancements
''' Extends: Page
'''
''' Purpose: Checks if enhancement finished
''' </summary>
Partial Public Class Enhancements
    Inherits Global.FacialRecognition.clsBasePage

    ''' <summary>
    ''' Holds the message from the last failed status check; Page_Load copies it into lblError when
    ''' ProcessMessage returns non-zero.
    ''' </summary>
    Dim m_LastError As String

    ''' <summary>
    ''' Event: Page_Load
    ''' Extends: Base
    ''' Accepts: Sender as object, e - event arguments
    ''' Returns: N/A
    ''' 
    ''' Purpose: Initial load page functions
    ''' </summary>
    ''' <remarks>
    ''' Reads database for state of enhancement on every load
    ''' </remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Any runtime error below is rethrown as an Exception carrying the error number and
        ' description.
        On Error GoTo ErrorHandler

        ' Without the Started flag there is no usable session, so the user is sent back to the
        ' logon page.
        If Session.Item("Started") Is Nothing Then
            ' session is no longer active!
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Dim Waiting As Boolean


        ' SS_ID is kept in a hidden field on first load so postbacks from the buttons still have
        ' it.
        If Not Page.IsPostBack Then
            theBody.Style.Add("BACKGROUND-IMAGE", Session.Item("LogonBackground"))
            If Session.Item("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            Dim SS_ID_Str As String
            SS_ID_Str = CStr(Request.QueryString("SS_ID"))
            ' Len of a missing query value is 0, so an absent or empty SS_ID also redirects.
            If Len(SS_ID_Str) <= 0 Then
                Response.Redirect("FacialRecognition.aspx", True)
                Exit Sub
            End If
            txtSS_ID.Value = SS_ID_Str

        End If

        Dim strPrefix As String
        strPrefix = Request.QueryString("Prefix")
        ' Prefix "abc" gives "xml/abc.dwfr". The refresh tag carries only SS_ID, so reloads from
        ' it leave txtURL empty.
        If Len(strPrefix) > 0 Then
            Dim strTMP As String
            strTMP = "xml/" & strPrefix & ".dwfr"
            txtURL.Value = strTMP
        Else
            txtURL.Value = ""
        End If


        ' always reset the refresh tag, we add it back if still waiting for enhancment completion
        mtaRefresh.Text = ""

        ' Set to NO after a failed check, so later loads stop here without a refresh tag and
        ' polling ends.
        If Session.Item("Enhancing") = "NO" Then
            ' we are still running, but the enhancing is disabled
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        ' increment the wait count before calling ProcessMessage
        ' so it shows you a starting count of 1 instead of 0
        Session.Item("WaitCount") = Session.Item("WaitCount") + 1
        ' The count lives in session, so each 5-second reload adds one to it.
        lblMessage.Text = "Enhancing ... (" & Session.Item("WaitCount") & ")"


        ' check the status of the enhancement
        ' Waiting is output variable = true if we are not ready yet
        Dim lRtn As Integer
        lRtn = ProcessMessage(Waiting)

        ' A failure turns enhancing off for the whole session, which stops every further poll.
        If lRtn <> 0 Then
            lblError.Text = m_LastError
            lblError.Visible = True
            lblMessage.Text = "Searching has aborted."
            Session.Item("Enhancing") = "NO"
        Else
            If Waiting Then
                ' we're not done with the enhancement yet
                ' so add in the refresh tag to reload ourself in 5 seconds
                mtaRefresh.Text = "<META http-equiv=""Refresh"" content=""5;url=Enhancements.aspx?SS_ID=" & Server.HtmlEncode(txtSS_ID.Value) & """>"

            Else
                ' we're done enhancing, transition to the display page
                Response.Redirect("SessionDisplay.aspx?SS_ID=" & txtSS_ID.Value, True)


            End If
        End If

        ' Keeps the normal path from falling into the error handler.
        Exit Sub

ErrorHandler:
        Throw New Exception("Enhancements.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
        Exit Sub
    End Sub

    Private Sub btnCtlReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCtlReturn.Click
        Response.Redirect("Session.aspx")
    End Sub


    ''' <summary>
    ''' Function: ProcessMessage
    ''' Extends: N/A
    ''' Accepts: Waiting as boolean - output, true if the enhancement is not ready yet
    ''' Returns: Integer 1 if error in function or the check returned an error
    '''          Integer 0 on success
    '''
    ''' Purpose: Checks the state of the enhancement in the database
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function ProcessMessage(ByRef Waiting As Boolean) As Integer

        Dim lRtn As Integer

        Dim bDone As Boolean

        ' Callers test only for zero, so any non-zero code means failure.
        Const lFAILURE As Integer = 1
        Const lSUCCESS As Integer = 0

        ' assume we are not done
        Waiting = True

        On Error GoTo ErrorHandler

        Dim objFR As New PMFRDB.clsPMFRDB
        With objFR
            .DSN = Session.Item("DSN")
            .DBUserName = Session.Item("DBUserName")
            .DBPassword = Session.Item("DBPassword")
        End With

        ' The check is keyed by the ASP.NET session ID, not by SS_ID.
        lRtn = objFR.EnchanceCheck(Session.SessionID, bDone)
        If (lRtn <> 0) Then
            m_LastError = objFR.LastError
            ProcessMessage = lFAILURE
            Exit Function
        End If

        ' if we are still waiting for the search to complete,
        ' we're done
        If bDone = False Then
            ' When bDone is False, Waiting stays True and the page keeps refreshing. Only a True
            ' bDone reaches the code below and ends the wait.
            ProcessMessage = lSUCCESS
            Exit Function
        End If


        ' we are done!
        Waiting = False
        ProcessMessage = lSUCCESS
        Exit Function

' Errors from any step, including setting up objFR, come back as failure with the message in
' m_LastError.
ErrorHandler:
        m_LastError = "Searching failed. " & Err.Description
        ProcessMessage = lFAILURE

    End Function


End Class
