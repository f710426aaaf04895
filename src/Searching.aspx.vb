Option Strict Off
Option Explicit On

Imports PMFR = PMFRDB.clsPMFRDB

Public Class Searching
    Inherits clsBasePage

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Waiting As Boolean 'True if we should wait longer for search results

        ' Any runtime error in this handler is rethrown from ErrorExit as a plain Exception
        ' carrying the VB error number and description.
        On Error GoTo ErrorExit

        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
        End If

        If Not Page.IsPostBack Then 'first time called/loaded

            Me.theBody.Style.Add("BACKGROUND-IMAGE", CStr(Session("LogonBackground")))

            If Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            'get query string passed searching id
            Dim m_ss_id As String
            m_ss_id = Request.QueryString("SS_ID")
            If Len(m_ss_id) <= 0 Then
                Response.Redirect("FacialRecognition.aspx", True)
            End If
            'hidden field passed to other pages
            Me.txtSS_ID.Value = m_ss_id

        End If 'first time called

        ' The refresh tag is cleared on every load, so the page stops reloading unless this
        ' request sets it again below.
        Me.mtaRefresh.Text = ""

        'check if still searching
        If Session("Searching") = "NO" Then
            ' Searching is set to "NO" after an abort, so button postbacks on the aborted page do
            ' not restart polling.
            Exit Sub
        End If

        'searching ... 

        Me.lblError.Text = ""
        Me.lblError.Visible = False

        'keep count of each reload
        Session("WaitCount") = Session("WaitCount") + 1
        ' The first load shows "(1)", since an unset WaitCount is Nothing, which late binding adds
        ' as 0.
        Me.lblMessage.Text = "Searching ... (" & Session("WaitCount") & ")"

        Dim result As Integer
        result = ProcessMessage(Waiting)
        If result <> 0 Then 'error
            'Display the error msg and allow reduced functionality on the web site.
            Me.lblError.Text = m_LastError
            Me.lblError.Visible = True
            Me.lblMessage.Text = "Searching has aborted."
            Session("Searching") = "NO"
            Exit Sub
        End If

        ' The reload is a plain GET after 5 seconds, so it is not a postback and SS_ID is read
        ' from the query string again. It is URL-encoded for the query and HTML-encoded for the
        ' attribute.
        If Waiting Then
            'Call page to 'refresh' so we can reprocess message
            Me.mtaRefresh.Text = "<META http-equiv=""Refresh"" content=""5;url=Searching.aspx?SS_ID=" & Server.HtmlEncode(Server.UrlEncode(Me.txtSS_ID.Value)) & """>"
        Else
            'done searching
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & Me.txtSS_ID.Value, True)
        End If

        Exit Sub

ErrorExit:
        Throw New Exception("Searching.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Private Sub btnCtlReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Response.Redirect("Session.aspx")
    End Sub

    Private Function ProcessMessage(ByRef Waiting As Boolean) As Integer
        ' **************************************************************************/
        ' ProcessMessage
        '
        ' returns:
        ' 0 = successful
        ' else 1 = error and m_LastError
        ' Waiting is set = true if we need to check for more results
        ' **************************************************************************/
        Dim names() As String 'node names in xml record
        Dim data() As String 'node values in xml record
        Dim max_data As Integer 'upper bound of names()
        Dim rc As Integer
        Dim hMTA As PMFR
        Dim name_count As Integer 'offset of the current row in data()
        Dim name_index As Integer 'column number of search_id's probe_status
        Dim data_index As Integer 'column number of data() 'well really the row which we only look at one row
        Dim nodeValue As String 'value for a search_id's probe_status
        Dim data_count As Integer 'number of rows

        'default return value not done searching
        ProcessMessage = 1

        ' Waiting stays True on a retrieve error, but the caller checks the return code before
        ' reading it.
        Waiting = True

        hMTA = New PMFR

        With hMTA
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
        End With

        rc = hMTA.SessionRetrieve(txtSS_ID.Value, names, data, data_count)
        If rc <> 0 Then 'error
            m_LastError = hMTA.LastError
            Exit Function
        End If

        ' A session with no rows counts as finished and goes straight to the results page.
        If data_count <= 0 Then
            'no records found
            Waiting = False
            Return 0 'successful
        End If

        'set UBound
        max_data = UBound(names)

        'determine name_index (column) of probe_status
        For data_index = 0 To max_data
            ' If no column is named PROBE_STATUS, name_index stays 0 and the first column is read.
            If names(data_index) = "PROBE_STATUS" Then
                name_index = data_index
            End If
        Next data_index

        'get text in probe_status for each probe
        '1 row of data is repeated for each probe_id in the session

        'set these once
        data_index = 0
        name_count = 0

        ' The first row whose status is one of the three cases decides the result, and later rows
        ' are not read. For example, statuses "COMPLETED", "SEARCH STARTED" give Waiting = True.
        For data_index = 0 To data_count - 1
            'determine name_index current columns value of probe_status
            nodeValue = data(name_count + name_index)

            'compare with search status of busy or completed

            Select Case nodeValue
                Case "BUILDING"
                    ' any 1 busy (waiting for message) - done waiting
                    Waiting = False
                    Return 0 'successful
                Case "SEARCH REQUESTED"
                    'probe not searched yet - still waiting
                    Waiting = True
                    Return 0 'successful
                Case "SEARCH STARTED"
                    'probe searching in progress - still waiting
                    Waiting = True
                    Return 0 'successful
                Case Else
                    'continue checking for all other statuses
            End Select

            name_count = name_count + max_data
        Next data_index

        'If get to this point all search statuses are completed
        'done waiting
        Waiting = False
        Return 0 'successful

    End Function

End Class
