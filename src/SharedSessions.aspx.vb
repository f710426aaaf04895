Option Strict Off
Option Explicit On

Imports System.Web.UI.WebControls
Imports PMFRDB
Imports PMUsersDB

Partial Public Class SharedSessions
    Inherits clsBasePage

#Region "PageGlobals"
    ''' <summary>
    ''' Holds the message from the last failed helper. SaveUser and DisplaySharedUsers set it, and
    ''' their callers pass it to SetErrorMessage.
    ''' </summary>
    Dim m_LastError As String
#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'DEFECT #4879 - Safeguard to make sure all exit points will 
        'successfully exit the procedure
        On Error GoTo Page_Load_Error

        Dim lReturn As Integer
        'Ensure that the session variables available.
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        ' Cleared on every request, postbacks included, so an earlier error does not stay on
        ' screen after a later action succeeds.
        lblError.Text = ""
        lblError.Visible = False

        ' The query string is read only on the first load. On postbacks this block is skipped, and
        ' the session id comes from txtSS_ID instead.
        If Page.IsPostBack = False Then

            'Logo
            Logo.Src = Session("Logo")
            'Disable the close functionality
            'SCR 40926
            If Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            Dim SessionID As String
            SessionID = Request.QueryString("SS_ID")
            If Len(SessionID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If
            ' Storing the id in txtSS_ID carries it across postbacks. SaveUser and
            ' DisplaySharedUsers read it from there rather than from the query string.
            txtSS_ID.Value = SessionID

            lReturn = DisplaySharedUsers()
            If lReturn <> 0 Then
                SetErrorMessage(m_LastError)
                Exit Sub
            End If
        End If

        ' Normal completion must leave here; otherwise it would fall into the handler below, which
        ' always throws.
        Exit Sub

Page_Load_Error:
        ' Any runtime error in Page_Load becomes an exception carrying the VB error number and
        ' description.
        Throw New Exception("SharedSessions.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

    End Sub

    Protected Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<" & "script>window.top.close();<" & "/script>")
    End Sub

    ''' <summary>
    ''' When a LogoffURL is set, the whole session is abandoned before leaving. Otherwise only the
    ''' search data and state keys are removed, and the rest of Session, including Started, remains
    ''' for Logon.aspx.
    ''' </summary>
    Protected Sub btnLogon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogon.Click
		
        Dim LogoffURLText As String
        LogoffURLText = Session("LogoffURL")

        If Len(LogoffURLText) > 0 Then
			
			' Reset the sessions search data
            Session.Remove("SessionsSearchData")
            Session.Remove("SessionState")
            Session.Abandon()

            ' Now clean up, do not show empty results
            Response.Redirect(LogoffURLText, True)
        Else
			
			' Reset the sessions search data
            Session.Remove("SessionsSearchData")
            Session.Remove("SessionState")
			
			' Return to the logon page...
            Response.Redirect("Logon.aspx")
        End If
    End Sub

    Private Sub btnSession_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSession.Click
        Response.Redirect("Session.aspx")
    End Sub

    ''' <summary>
    ''' Shares this session with the typed user. On success it shows a confirmation and rebuilds the
    ''' table so the new user appears; on failure it stops after the error, leaving the message
    ''' label as it was.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim lReturn As Integer
        lblError.Text = ""
        lblError.Visible = False

        lReturn = SaveUser(txtUser.Text)

        If lReturn <> 0 Then
            SetErrorMessage(m_LastError)
            Exit Sub
        End If

        ' The user name is HTML-encoded because the label renders its text as markup.
        lblMessage.Text = "The user '" & Server.HtmlEncode(txtUser.Text) & "' can view this session."

        lReturn = DisplaySharedUsers()
        If lReturn <> 0 Then
            SetErrorMessage(m_LastError)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Looks up the user name to get its U_ID, then shares the session held in txtSS_ID with that
    ''' id. Returns 0 on success, or 1 with m_LastError set.
    ''' </summary>
    Private Function SaveUser(ByVal UserName As String) As Integer
        Dim lReturn As Integer
        Dim UserColumns() As String
        Dim UserValues() As String
        Dim lCount As Integer
        Dim objUserNames As PMUsersDB.clsPMUsersDB
        Dim UserID As String
        Dim objFR As PMFRDB.clsPMFRDB
        ' Stays 1 on the early returns and on every jump to SaveUser_Error; only the end of the
        ' successful path sets it to 0.
        Dim lErrorNumber As Integer = 1

        On Error GoTo SaveUser_Error

        'Clear Username
        If Len(Trim(UserName)) <= 0 Then
            m_LastError = "Please fill in username."
            Return lErrorNumber
        End If

        'Does not enter his own username
        If UCase(UserName) = UCase(Session("UserName")) Then
            m_LastError = "The username should be different from your own."
            Return lErrorNumber
        End If

        'Can only enter 1 username
        objUserNames = New PMUsersDB.clsPMUsersDB
        With objUserNames
            .DBPassword = Session("DBPassword")
            .DBUserName = Session("DBUserName")
            .DSN = Session("DSN")
            .Site = Session("Site")
        End With
        lReturn = objUserNames.Retrieve(UserName, UserColumns, UserValues, lCount)
        If lReturn <> 0 Then
            m_LastError = objUserNames.LastError
            GoTo SaveUser_Error
        End If
        ' A lookup that succeeds but returns no rows means the name does not exist.
        If lCount <= 0 Then
            m_LastError = "This username '" & Server.HtmlEncode(UserName) & "' is not known."
            GoTo SaveUser_Error
        End If

        ' FindIndex is treated as one-based, with 0 meaning not found. For example, a result of 3
        ' becomes index 2 into UserValues, which is read as parallel to UserColumns.
        lReturn = FindIndex(UserColumns, "U_ID")
        If lReturn = 0 Then
            m_LastError = "Unable to find U_ID Column."
            GoTo SaveUser_Error
        End If
        lReturn = lReturn - 1

        'Retrieve user id
        UserID = UserValues(lReturn)
		
        objFR = New PMFRDB.clsPMFRDB
        With objFR
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        lReturn = objFR.SharedUser(txtSS_ID.Value, UserID)
        If lReturn <> 0 Then
            m_LastError = objFR.LastError
            GoTo SaveUser_Error
        End If

        lErrorNumber = 0

SaveUser_Error:
        objFR = Nothing
        objUserNames = Nothing

        ' A GoTo from a failed check leaves Err empty, so the message set above survives. Only a
        ' real runtime error replaces it with the prefixed description.
        If lErrorNumber <> 0 Then
            If Len(Err.Description) <> 0 Then
                m_LastError = "SaveUser failed. " & Err.Description
            End If
        End If
        Return lErrorNumber
    End Function

    ''' <summary>
    ''' Rebuilds tblSessions from scratch: a header row from the column names, then one row per
    ''' shared user, or one row of "None" when there are none. Returns 0 on success, or 1 with
    ''' m_LastError set.
    ''' </summary>
    Private Function DisplaySharedUsers() As Integer
        'DEFECT #4948
        Dim objFR As PMFRDB.clsPMFRDB
        Dim lReturn As Integer
        Dim Values() As String
        Dim Columns() As String
        Dim ValueCount As Integer
        Dim ColumnCount As Integer
        Dim ValueIDX As Integer
        Dim oRow As System.Web.UI.WebControls.TableRow
        Dim oCell As System.Web.UI.WebControls.TableCell
        Dim oColumnHeading As System.Web.UI.WebControls.TableHeaderCell
        Dim ColumnIDX As Integer
        Dim RowIDX As Integer
        Dim lErrorNumber As Integer = 1

        On Error GoTo DisplaySharedUsers_Error

        ' Cleared first because the table is rebuilt after each save; without this, rows from
        ' earlier builds would pile up.
        tblSessions.Rows.Clear()

        lblStatus.Text = "Users Sharing this Session:"

        'Add columns from database
        objFR = New PMFRDB.clsPMFRDB
        With objFR
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        lReturn = objFR.SharedRetrieve(txtSS_ID.Value, Columns, Values, ValueCount)
        If lReturn <> 0 Then
            m_LastError = objFR.LastError
            GoTo DisplaySharedUsers_Error
        End If

        ' UBound gives the highest index, and the loops run while the index is below it, so
        ' columns 0 through UBound-1 are rendered. With four elements in Columns, ColumnCount is 3
        ' and three columns appear.
        ColumnCount = UBound(Columns)

        ColumnIDX = 0

        oRow = New System.Web.UI.WebControls.TableRow

        Do While (ColumnIDX < ColumnCount)
            'DEFECT #4944
            If Columns(ColumnIDX) = "U_ID" Then
                oColumnHeading = New System.Web.UI.WebControls.TableHeaderCell
                'DEFECT #4944
                oColumnHeading.HorizontalAlign = HorizontalAlign.Left
                'DEFECT #4944
                oColumnHeading.Text = "Delete"
                oRow.Cells.Add(oColumnHeading)

            Else
                oColumnHeading = New System.Web.UI.WebControls.TableHeaderCell
                oColumnHeading.HorizontalAlign = HorizontalAlign.Left
                'DEFECT #4944
                oColumnHeading.Text = Columns(ColumnIDX)
                oRow.Cells.Add(oColumnHeading)

            End If
            ColumnIDX = ColumnIDX + 1
        Loop

        'Add header row
        tblSessions.Rows.Add(oRow)

        ' An empty result still gets one placeholder row, so the table never shows only headers.
        If ValueCount <= 0 Then
            ColumnIDX = 0
            oRow = New System.Web.UI.WebControls.TableRow

            Do While (ColumnIDX < ColumnCount)
                oCell = New System.Web.UI.WebControls.TableCell
                oCell.HorizontalAlign = HorizontalAlign.Left
                oCell.Text = "None"
                oRow.Cells.Add(oCell)

                ColumnIDX = ColumnIDX + 1
            Loop

            'Add data row
            tblSessions.Rows.Add(oRow)
        End If

        ' Values is one flat array read row by row. ValueIDX advances once per rendered cell and
        ' is never reset, so with ColumnCount 3 the second row's first cell is Values(3).
        ValueIDX = 0
        For RowIDX = 0 To ValueCount - 1
            ColumnIDX = 0
            oRow = New System.Web.UI.WebControls.TableRow
            oRow.VerticalAlign = VerticalAlign.Top
            Do While (ColumnIDX < ColumnCount)
                'DEFECT #4948 - URL includes session id passed


                If Columns(ColumnIDX) = "U_ID" Then
                    oCell = New System.Web.UI.WebControls.TableCell
                    oCell.HorizontalAlign = HorizontalAlign.Left
                    ' The query values are URL-encoded first. The whole URL is then HTML-encoded
                    ' for the href attribute, which turns & into &amp;, and the browser decodes it
                    ' back before following the link to SharedSessionRemove.
                    If Len(Values(ValueIDX)) > 0 Then
                        'DEFECT #4944
                        oCell.Text = "<a href=""" & Server.HtmlEncode("SharedSessionRemove.aspx?SS_ID=" & Server.UrlEncode(txtSS_ID.Value) & "&U_ID=" & Server.UrlEncode(StripBrackets(Values(ValueIDX)))) & """>Delete</a>"
                    Else
                        ' An empty id gives an empty cell, so no delete link is built for a blank
                        ' user.
                        oCell.Text = ""
                    End If
                    oRow.Cells.Add(oCell)
                Else
                    ' Other values are HTML-encoded because cell text is rendered as markup.
                    oCell = New System.Web.UI.WebControls.TableCell
                    oCell.HorizontalAlign = HorizontalAlign.Left
                    'DEFECT #4944
                    oCell.Text = Server.HtmlEncode(Values(ValueIDX))
                    oRow.Cells.Add(oCell)
                End If
                ColumnIDX = ColumnIDX + 1
                ValueIDX = ValueIDX + 1
            Loop

            'Add data row
            tblSessions.Rows.Add(oRow)
        Next RowIDX

        ' The count shown is ValueCount, the number of data rows the library returned.
        lblStatus.Text = "Users Sharing this Session: (Count: " & CStr(ValueCount) & ")"

        lErrorNumber = 0

DisplaySharedUsers_Error:
        objFR = Nothing

        If lErrorNumber <> 0 Then
            If Len(Err.Description) <> 0 Then
                m_LastError = "DisplaySharedUsers failed. " & Err.Description
            End If
        End If
        Return lErrorNumber

    End Function

End Class
