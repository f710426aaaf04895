' Shows the records of a related table in a paged, selectable grid, for the database level on top
' of the session's "DB_Display_Level" stack, and lets the user pick one to open. On first load,
' Page_Load fetches the rows through clsPMRecordDB and keeps only displayable columns. It caches
' the column names, sizes and row data in session under keys prefixed with the level's D_ID, turns
' them into XML stored in the level's SearchData, and binds the grid from that XML. The arrow,
' pager and selection handlers read the cached column arrays back, rebuild the columns with
' InitEx, change the page or selection, and rebind from SearchData. Update saves the chosen record
' id and grid position in the top level and redirects to DataRelational.aspx, while Close pops the
' level and returns to DataImage.aspx.
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.DataGridColumn
Imports System.Xml
Imports PMCodesDB
Imports PMLayoutsDB
Imports PMPageFormatsDB
Imports PMPagesDB
Imports PMFieldsDB
Imports PMRecordDB
Imports PMRecord

Imports PMSrchCustomDB
Imports PMLogDB
Imports PMLogActionDB
Imports PMTranslate
Imports PMSearchDB
Imports PMSearchCDB
Imports PMFRDB
Imports PMSearchModesDB
Imports PMLinkDB
Imports PMAddressDB
Imports PMDatabasesDB
Imports PMReportsDB
Imports PMBitmap_Edit
Imports PMXML
Imports PMReportHTML
Imports PMFaceFind
Imports PMSessionDB
Imports PMOS


''' <summary>
''' The handlers keep no instance state between requests; what they need comes from Session, mainly
''' the level collection whose last item is the level being shown.
''' </summary>
Public Class DataRelationalList
    Inherits clsBasePage

    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents frmRelationalList As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents divPosition As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents datagridRelationalList As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnPrev As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblPage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPageCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ArrowUp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ArrowDown As Global.System.Web.UI.WebControls.LinkButton

    Private m_LastError As String

    ''' <summary>
    ''' Requires Session("Started"), otherwise the user is sent to FacialRecognition.aspx. The error
    ''' label is cleared on every request, so a message shows only for the request that set it. On
    ''' first load the order matters: records are cached in session before the arrays are read back,
    ''' InitEx builds the columns before binding, and SearchData is set before BindXMLData reads it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim DBInfo As clsDBLevel
        Dim Cols() As String
        Dim ColSize() As String
        Dim Data() As String
        Dim ColValues() As String
        Dim ErrorMessage As String
        Dim ErrorFlag As Boolean
        Dim DBLevels As Collection
        Dim XMLData As XmlDocument
        Dim ColTemp() As String
        Dim retval As Integer

        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        If Not Page.IsPostBack Then

            ' Buttons start disabled so that any early exit below leaves none usable;
            ' EnableButtons turns Update back on and NavInit sets Next and Prev.
            retval = DisableButtons()
            If retval <> 0 Then Exit Sub

            If Not Session("DB_Display_Level") Is Nothing Then
                DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
                ' The Collection is 1-based, so Item(Count) is the most recently pushed level, the
                ' one this page shows.
                DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
            Else
                SetErrorMessage("Unable to retrieve resultset.", True, ErrorMessage)
                Exit Sub
            End If

            retval = Retrieve_Relational_Records(DBInfo)
            If retval <> 0 Then Exit Sub

            retval = EnableButtons(DBInfo)
            If retval <> 0 Then Exit Sub

            Cols = DirectCast(Session(DBInfo.D_ID & "Relational_Cols"), String())
            Data = DirectCast(Session(DBInfo.D_ID & "Relational_Data"), String())
            ColSize = DirectCast(Session(DBInfo.D_ID & "Relational_ColsSize"), String())
            ' Data is Nothing when the query found no rows, because the adjust step is then
            ' skipped and Nothing is cached.
            If Data Is Nothing Then
                SetErrorMessage("No relational results.", False, ErrorMessage)
                btnUpdate.Enabled = False
                Exit Sub
            End If

            retval = InitEx(Cols, ColSize, datagridRelationalList, ErrorMessage)
            If retval <> 0 Then Exit Sub


            retval = CreateXML(Cols, Data, ColValues, XMLData, ErrorMessage)
            If retval <> 0 Then Exit Sub


            DBInfo.SearchData = XMLData

            ' Restores the page and row saved by btnUpdate_Click, so coming back to this list
            ' shows the same position as before.
            datagridRelationalList.CurrentPageIndex = DBInfo.ResultPage
            datagridRelationalList.SelectedIndex = DBInfo.ResultItem
            ' NavInit runs after binding so it reads the PageCount and CurrentPageIndex of the
            ' bound grid.
            BindXMLData()
            NavInit()
        End If

    End Sub
    Private Function DisableButtons() As Integer

        btnUpdate.Enabled = False
        btnNext.Enabled = False
        btnPrev.Enabled = False

        Return 0

    End Function
    ''' <summary>
    ''' Returns 1 only when the level stack is missing from session. Next and Prev stay off here,
    ''' because NavInit enables them from the page count.
    ''' </summary>
    Private Function EnableButtons(ByRef oDBLevel As clsDBLevel) As Integer

        Dim ErrorMessage As String

        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel

        'Use Session("DB_Display_Level") to pick the level of database d_id.
        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(1), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve resultset.", True, ErrorMessage)
            Return 1
        End If

        btnUpdate.Enabled = True
        btnNext.Enabled = False
        btnPrev.Enabled = False

        Return 0

    End Function
    ''' <summary>
    ''' Reads the current level's SearchData through an XmlNodeReader into a DataSet whose inferred
    ''' tables become the data source; with no DataMember set, the grid binds the first table.
    ''' Relies on Page_Load having stored SearchData, so later postbacks rebind without querying
    ''' again.
    ''' </summary>
    Private Sub BindXMLData()

        Dim DBLevels As Collection

        Dim I_ID As String
        Dim DBInfo As clsDBLevel

        Dim DsXML As DataSet = New DataSet
        Dim XMLReader As XmlNodeReader

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve resultset.", True)
            Return
        End If

        XMLReader = New XmlNodeReader(DBInfo.SearchData)
        DsXML.ReadXml(XMLReader)

        datagridRelationalList.DataSource = DsXML
        datagridRelationalList.DataBind()
        ' Height follows the rows on the current page at 20 pixels each: 12 rows give a 240-pixel
        ' grid.
        datagridRelationalList.Height = New Unit(datagridRelationalList.Items.Count * 20)

    End Sub


    Private Sub datagridRelationalList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles datagridRelationalList.ItemDataBound

        ' Header, footer, pager and separator rows are skipped; only data rows, including the
        ' selected one, get the click behaviour.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            ' When user mouses over the row, the cursor is changed to a hand
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")

            'When user clicks the row, fire a server-side postback through
            'the link button in the first cell
            Dim cell As Int32 = 0
            Dim control As Int32 = 0
            ' Requires the first control of cell 0 to be a LinkButton; with Option Strict Off the
            ' Control is converted at run time and the conversion throws for any other type. The
            ' onclick script posts back as that button would, so a click anywhere on the row
            ' raises the button's command.
            Dim btn As LinkButton = e.Item.Cells(CType(cell, Int32)).Controls(control)
            e.Item.Attributes.Add("onclick", ClientScript.GetPostBackClientHyperlink(btn, ""))
        End If
    End Sub

    ''' <summary>
    ''' Moves the highlight up one row within the current page and stops at row 0; with no selection
    ''' (-1) nothing changes. The columns are rebuilt from the cached names and sizes before
    ''' BindXMLData, so the new SelectedIndex is drawn in the selected style.
    ''' </summary>
    Sub Arrow_Up(ByVal sender As Object, ByVal e As EventArgs)

        Dim Cols() As String

        Dim ColSize() As String
        Dim Data() As String
        Dim ColValues() As String
        Dim ErrorMessage As String
        Dim ErrorFlag As Boolean
        Dim retval As Integer

        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel

        'Highlight the row
        If datagridRelationalList.SelectedIndex > 0 Then
            datagridRelationalList.SelectedIndex = datagridRelationalList.SelectedIndex - 1
        End If

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve resultset.", True)
            Return
        End If

        Cols = DirectCast(Session(DBInfo.D_ID & "Relational_Cols"), String())
        Data = DirectCast(Session(DBInfo.D_ID & "Relational_Data"), String())
        ColSize = DirectCast(Session(DBInfo.D_ID & "Relational_ColsSize"), String())

        retval = InitEx(Cols, ColSize, datagridRelationalList, ErrorMessage)
        If retval <> 0 Then
            SetErrorMessage(ErrorMessage, True)
            Return
        End If

        BindXMLData()

    End Sub

    ''' <summary>
    ''' Moves the highlight down one row and stops at the page's last row: with 10 rows, index 9
    ''' stays 9, while no selection (-1) becomes 0. After that it does the same rebuild and rebind
    ''' as Arrow_Up.
    ''' </summary>
    Sub Arrow_Down(ByVal sender As Object, ByVal e As EventArgs)

        Dim Cols() As String

        Dim ColSize() As String
        Dim Data() As String
        Dim ColValues() As String
        Dim ErrorMessage As String
        Dim ErrorFlag As Boolean
        Dim retval As Integer

        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel

        'Highlight the row.
        If datagridRelationalList.SelectedIndex < datagridRelationalList.Items.Count - 1 Then
            datagridRelationalList.SelectedIndex = datagridRelationalList.SelectedIndex + 1
        End If

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve resultset.", True)
            Return
        End If

        Cols = DirectCast(Session(DBInfo.D_ID & "Relational_Cols"), String())
        Data = DirectCast(Session(DBInfo.D_ID & "Relational_Data"), String())
        ColSize = DirectCast(Session(DBInfo.D_ID & "Relational_ColsSize"), String())

        retval = InitEx(Cols, ColSize, datagridRelationalList, ErrorMessage)
        If retval <> 0 Then
            SetErrorMessage(ErrorMessage, True)
            Return

        End If
        BindXMLData()
    End Sub

    ''' <summary>
    ''' Handles the Next, Prev, Last and numbered pager buttons through their CommandArgument. Next
    ''' and Prev stay within 0 to PageCount-1, and every change of page selects row 0 of the new
    ''' page. The new position is not written to the level; only btnUpdate_Click does that.
    ''' </summary>
    Sub PagerButtonClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim Cols() As String

        Dim ColSize() As String
        Dim Data() As String
        Dim ColValues() As String
        Dim ErrorMessage As String
        Dim ErrorFlag As Boolean
        Dim NextPage As String


        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel
        Dim retval As Integer

        ' sender is read late bound, which Option Strict Off allows, so the sender must expose a
        ' CommandArgument property.
        NextPage = CType(sender.CommandArgument, String)    'which page user clicked ("next", "prev", "last" or the page number)

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve resultset.", True)
            Return
        End If

        Cols = DirectCast(Session(DBInfo.D_ID & "Relational_Cols"), String())
        ColSize = DirectCast(Session(DBInfo.D_ID & "Relational_ColsSize"), String())

        retval = InitEx(Cols, ColSize, datagridRelationalList, ErrorMessage)
        If retval <> 0 Then
            SetErrorMessage(ErrorMessage, True)
            Return
        End If

        Select Case NextPage
            Case "next"
                If datagridRelationalList.CurrentPageIndex < datagridRelationalList.PageCount - 1 Then
                    datagridRelationalList.CurrentPageIndex = datagridRelationalList.CurrentPageIndex + 1
                    datagridRelationalList.SelectedIndex = 0
                End If
            Case "prev"
                If datagridRelationalList.CurrentPageIndex > 0 Then
                    datagridRelationalList.CurrentPageIndex = datagridRelationalList.CurrentPageIndex - 1
                    datagridRelationalList.SelectedIndex = 0
                End If
            Case "last"
                datagridRelationalList.CurrentPageIndex = datagridRelationalList.PageCount - 1
                datagridRelationalList.SelectedIndex = 0
            ' Any other argument is converted straight to the zero-based CurrentPageIndex; a
            ' non-numeric string makes Convert.ToInt32 throw.
            Case Else
                'Here user clicked one of the pager buttons.
                'Button label contains the page number.
                datagridRelationalList.CurrentPageIndex = Convert.ToInt32(NextPage)
                datagridRelationalList.SelectedIndex = 0

        End Select
        BindXMLData()
        NavInit()
    End Sub

    ''' <summary>
    ''' Sets Next and Prev from the position: a single page (or none) disables both, the first page
    ''' enables only Next, the last page only Prev, and a middle page both. The label shows the
    ''' index plus one, so index 2 of 5 pages reads "3 of 5".
    ''' </summary>
    Private Sub NavInit()

        If datagridRelationalList.PageCount <= 1 Then
            btnNext.Enabled = False
            btnPrev.Enabled = False
        ElseIf datagridRelationalList.PageCount > 1 And datagridRelationalList.CurrentPageIndex = 0 Then
            btnNext.Enabled = True
            btnPrev.Enabled = False
        ElseIf datagridRelationalList.PageCount > 1 And datagridRelationalList.CurrentPageIndex = datagridRelationalList.PageCount - 1 Then
            btnNext.Enabled = False
            btnPrev.Enabled = True
        Else
            btnNext.Enabled = True
            btnPrev.Enabled = True
        End If
        Dim txtOf As String = "of"
        lblPageCount.Text = CType(datagridRelationalList.CurrentPageIndex + 1, String) & " " & txtOf & " " & datagridRelationalList.PageCount

    End Sub

    ''' <summary>
    ''' Raised by the grid's built-in pager. Unlike PagerButtonClick, it restores the selected row
    ''' from the level's saved ResultItem instead of resetting it to 0.
    ''' </summary>
    Private Sub datagridRelationalList_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles datagridRelationalList.PageIndexChanged

        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel
        Dim ErrorMessage As String

        datagridRelationalList.CurrentPageIndex = e.NewPageIndex

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve database information.", True)
            Return
        End If

        ' The requested e.NewPageIndex is kept for binding.
        datagridRelationalList.CurrentPageIndex = e.NewPageIndex
        datagridRelationalList.SelectedIndex = DBInfo.ResultItem

        BindXMLData()
        NavInit()

    End Sub
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim DBInfo As clsDBLevel
        Dim tmpReturn As String
        Dim DBLevels As Collection

        'Remove last table from stack and redirect to the previous db level.
        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            ' Pops the current level off the stack; the new last item is the level this page was
            ' opened from, and its record and database ids build the DataImage.aspx query. Without
            ' a stack, a new clsDBLevel supplies its default ids.
            DBLevels.Remove(DBLevels.Count)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            'Can't find any levels - back up to the top
            DBInfo = New clsDBLevel
        End If

        ' Passing True to Redirect ends the response here.
        Response.Redirect("DataImage.aspx?R_ID=" & StripBrackets(DBInfo.R_ID) & "&D_ID=" & StripBrackets(DBInfo.D_ID), True)
    End Sub

    ''' <summary>
    ''' Runs after a row's select command changes SelectedIndex. It rebuilds the columns and rebinds
    ''' so the new selection is drawn, but stores nothing, because btnUpdate_Click reads the
    ''' selection later.
    ''' </summary>
    Private Sub datagridRelationalList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles datagridRelationalList.SelectedIndexChanged

        Dim Cols() As String
        Dim ColSize() As String
        Dim Data() As String
        Dim ColValues() As String
        Dim retval As Integer
        Dim ErrorMessage As String
        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
            DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve resultset.", True)
            Return
        End If

        Cols = DirectCast(Session(DBInfo.D_ID & "Relational_Cols"), String())
        Data = DirectCast(Session(DBInfo.D_ID & "Relational_Data"), String())
        ColSize = DirectCast(Session(DBInfo.D_ID & "Relational_ColsSize"), String())

        retval = InitEx(Cols, ColSize, datagridRelationalList, ErrorMessage)
        If retval <> 0 Then
            SetErrorMessage(ErrorMessage, True)
            Return
        End If

        BindXMLData()

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim DBLevels As Collection
        Dim DBInfo As clsDBLevel

        If Not Session("DB_Display_Level") Is Nothing Then
            DBLevels = DirectCast(Session("DB_Display_Level"), Collection)
        Else
            SetErrorMessage("Unable to retrieve database information.", True)
            Return
        End If
        DBInfo = DirectCast(DBLevels.Item(DBLevels.Count), clsDBLevel)
        ' Requires a selected row, since SelectedItem is Nothing when SelectedIndex is -1; the
        ' record id is taken as the displayed text of cell 1. ResultPage and ResultItem are the
        ' values Page_Load restores on return.
        DBInfo.R_ID = datagridRelationalList.SelectedItem.Cells(1).Text
        DBInfo.ResultPage = datagridRelationalList.CurrentPageIndex
        DBInfo.ResultItem = datagridRelationalList.SelectedIndex

        Response.Redirect("DataRelational.aspx?R_ID=" & StripBrackets(DBInfo.R_ID) & "&D_ID=" & StripBrackets(DBInfo.D_ID), True)
    End Sub
    ''' <summary>
    ''' Returns 1 on a reported failure and 0 on success; any runtime error jumps to ErrorHandler
    ''' and is rethrown as an Exception carrying Err.Number and Err.Description. Connection and
    ''' login values come from session, the level's top, parent and own ids select the related
    ''' table, and an empty R_ID asks for all of its records.
    ''' </summary>
    Private Function Retrieve_Relational_Records(ByVal DBInfo As clsDBLevel) As Integer

        On Error GoTo ErrorHandler

        Dim retval As Integer
        Dim RelRecordDB As PMRecordDB.clsPMRecordDB

        Dim Col() As String
        Dim Cols() As String
        Dim ColSize() As String
        Dim Data() As String
        Dim ColData() As String
        Dim ColHidden() As Boolean

        Dim NumRows As Long

        Dim ErrorNumber As Integer
        Dim ErrorMessage As String
        Dim ErrorSource As String

        Retrieve_Relational_Records = 1

        RelRecordDB = New PMRecordDB.clsPMRecordDB
        RelRecordDB.DSN = CStr(Session("DSN"))
        RelRecordDB.DBUserName = CStr(Session("DBUserName"))
        RelRecordDB.DBPassword = CStr(Session("DBPassword"))
        RelRecordDB.Site = CStr(Session("Site"))
        RelRecordDB.SI_ID = CStr(Session("SI_ID"))
        RelRecordDB.UserName = CStr(Session("UserName"))
        RelRecordDB.Password = CStr(Session("Password"))

        RelRecordDB.Top_D_ID = DBInfo.Top_D_ID
        RelRecordDB.Top_R_ID = DBInfo.Top_R_ID
        RelRecordDB.Parent_D_ID = DBInfo.Parent_D_ID
        RelRecordDB.Parent_R_ID = DBInfo.Parent_R_ID
        RelRecordDB.D_ID = DBInfo.D_ID
        RelRecordDB.R_ID = ""

        retval = RelRecordDB.Init()
        ' retval is an Integer tested as a Boolean, so any nonzero code counts as failure.
        If retval Then
            SetErrorMessage(RelRecordDB.LastError, True, ErrorMessage)
            Return 1
        End If

        ' Data comes back as one flat array, row after row, with one value per entry of Col in
        ' each row.
        retval = RelRecordDB.RetrieveAllEx(Col, Data, NumRows)
        If retval Then
            SetErrorMessage(RelRecordDB.LastError, True, ErrorMessage)
            Return 1
        End If

        ' With no records returned, Cols, ColData and ColSize stay Nothing and are stored that
        ' way. Page_Load then sees Data Is Nothing and shows "No relational results."
        If NumRows > 0 Then

            retval = RelationalAdjustColumns(RelRecordDB, Col, Data, NumRows, Cols, ColData, ColSize)
            If retval <> 0 Then
                SetErrorMessage("Unable to adjust relational columns.", True, ErrorMessage)
                Return 1
            End If

        End If

        ' The old entries for this D_ID are removed before the new arrays are added, so the three
        ' keys describe the same result set.
        Session.Remove(DBInfo.D_ID & "Relational_Cols")
        Session.Remove(DBInfo.D_ID & "Relational_ColsSize")
        Session.Remove(DBInfo.D_ID & "Relational_Data")

        Session.Add(DBInfo.D_ID & "Relational_Cols", Cols)
        Session.Add(DBInfo.D_ID & "Relational_Data", ColData)
        Session.Add(DBInfo.D_ID & "Relational_ColsSize", ColSize)

        Return 0

ErrorHandler:
        Throw New System.Exception("Error retrieving relational record List:  " & CStr(Err.Number) & " " & Err.Description)

    End Function

    ''' <summary>
    ''' Chooses which source columns the grid shows and compacts the names, sizes and data to match.
    ''' R_ID is kept under its own name with no size. Any other column is kept only if it has a
    ''' non-empty prompt and one of seven simple field types, and the prompt becomes its heading.
    ''' Returns 0 on success, and runtime errors are rethrown as an Exception.
    ''' </summary>
    Private Function RelationalAdjustColumns( _
            ByRef RelRecordDB As PMRecordDB.clsPMRecordDB, _
            ByRef SrcCol() As String, _
            ByRef SrcData() As String, _
            ByVal NumRows As Long, _
            ByRef DestCol() As String, _
            ByRef DestData() As String, _
            ByRef DestColSize() As String _
        ) As Integer

        'Adjust the column names to be used with 
        'relational table.


        On Error GoTo ErrorHandler

        Dim ColType As String
        Dim J As Long
        Dim I As Long
        Dim Index As Long
        Dim Index2 As Long
        Dim NumCols As Integer
        Dim Include As Boolean
        Dim NewCol As Integer
        Dim ColCol() As Boolean
        Dim Prompt As String
        Dim WebWidth As String
        Dim WebType As String
        Dim SubFieldID As String

        RelationalAdjustColumns = 1

        ' UBound gives the last index, so NumCols is one less than the column count: 6 columns
        ' give NumCols = 5 and rows of 6 values.
        NumCols = UBound(SrcCol)
        ReDim ColCol(NumCols)

        For I = 0 To NumCols
            ColCol(I) = False
        Next I

        NewCol = 0

        For I = 0 To NumCols
            If SrcCol(I) = "R_ID" Then
                NewCol = NewCol + 1
                ' Each ReDim Preserve sets the upper bound to the new count, so DestCol and
                ' DestColSize end with one unused trailing slot: keeping 3 columns gives indexes 0
                ' to 3, with slot 3 left Nothing.
                ReDim Preserve DestCol(NewCol)
                ReDim Preserve DestColSize(NewCol)

                DestCol(NewCol - 1) = SrcCol(I)
                ColCol(I) = True
            Else

                RelRecordDB.GetFieldPrompt(SrcCol(I), Prompt)
                If Prompt <> "" Then
                    'Must add the column.
                    Call RelRecordDB.GetFieldTypeCode(SrcCol(I), ColType)
                    If ColType = "Alphanumeric" _
                            Or ColType = "Numeric" _
                            Or ColType = "YesNo" _
                            Or ColType = "Date" _
                            Or ColType = "DateTime" _
                            Or ColType = "Text" _
                            Or ColType = "SingleSelectList" Then
                        NewCol = NewCol + 1
                        ReDim Preserve DestCol(NewCol)
                        ReDim Preserve DestColSize(NewCol)

                        DestCol(NewCol - 1) = Prompt
                        ColCol(I) = True
                        WebType = ""
                        WebWidth = ""
                        Call RelRecordDB.GetFieldWebWidth(SrcCol(I), WebWidth)
                        Call RelRecordDB.GetFieldWebType(SrcCol(I), WebType)
                        If Len(WebWidth) > 0 Then
                            ' The width string is followed directly by the web type string to form
                            ' the size given to InitEx; with no width the size is empty.
                            DestColSize(NewCol - 1) = WebWidth & WebType
                        Else
                            DestColSize(NewCol - 1) = ""
                        End If
                    End If
                End If
            End If
        Next I


        Index2 = 0

        ' DestData holds NewCol values per row plus one trailing slot: 3 rows of 2 kept columns
        ' give indexes 0 to 6, of which 0 to 5 are filled.
        ReDim DestData(NewCol * NumRows)
        For J = 0 To NumRows - 1
            ' Row J of SrcData starts at J*(NumCols+1). With 5 source columns and columns 0 and 2
            ' kept, row 1 copies SrcData(5) and SrcData(7) into DestData(2) and DestData(3).
            Index = J * (NumCols + 1)
            For I = 0 To NumCols
                If ColCol(I) Then
                    DestData(Index2) = SrcData(Index + I)
                    Index2 = Index2 + 1
                End If
            Next I
        Next J

        Return 0

ErrorHandler:
        Throw New System.Exception("Error retrieving relational record columns:  " & CStr(Err.Number) & " " & Err.Description)

    End Function

End Class
