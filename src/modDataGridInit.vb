''' <summary>
''' Sets up an ASP.NET DataGrid whose columns already exist, copying captions from a string array
''' onto grid columns 1 onward, hiding any column captioned R_ID and deleting the trailing columns
''' the array marks as hidden. Grid column 0 is never touched, so array entry N lands on grid column
''' N+1. The three functions share the same array scan, header loop and removal loop; the later two
''' add header widths and then date formats from arrays indexed like Columns. Each returns
''' DB.gnSuccess, or DB.gnFailure with LastError set when a runtime error is trapped.
''' </summary>
Module modDataGridInit

  Public Function Init(ByVal Columns() As String, ByRef oDataGrid As System.Web.UI.WebControls.DataGrid, ByRef LastError As String) As Integer
    On Error GoTo ErrorHandler
    Const ProcName As String = "Init"
    Dim I As Integer
    Dim Index As Integer
    Dim First_R_ID_Field As Integer
    Dim Last_Header_Field As Integer
    Dim Last_Bound_Field As Integer
    Dim oDataGridColumn As System.Web.UI.WebControls.DataGridColumn

    Init = DB.gnFailure

    Last_Header_Field = UBound(Columns) + 1
    If Columns(UBound(Columns)) Is Nothing Then
      Last_Header_Field = Last_Header_Field - 1
    End If

    ' The first Parent_R_ID or Nothing entry marks where the hidden part of the array begins.
    For I = 0 To UBound(Columns)
      If Columns(I) = "Parent_R_ID" Or Columns(I) Is Nothing Then
        ' After this point in the array are only Hidden columns
        First_R_ID_Field = I
        Exit For
      End If
    Next

    ' Zero covers both no marker and a marker at entry 0; either way every entry gets a caption
    ' and only grid columns beyond the array's reach are removed.
    If First_R_ID_Field = 0 Then
      First_R_ID_Field = UBound(Columns) + 1
    End If

    Index = 0
    Last_Bound_Field = oDataGrid.Columns.Count - 1
    ' Example: Columns = {Name, R_ID, Parent_R_ID, X} on a six-column grid gives Last_Header_Field
    ' 4 and First_R_ID_Field 2; I = 1 captions Name, I = 2 captions and hides R_ID, I = 3 exits,
    ' and three removals leave columns 0 to 2.
    For I = 1 To Last_Bound_Field
      If I > Last_Header_Field Or I > First_R_ID_Field Then
        Exit For
      End If
      ' A Nothing entry keeps the column as it was; any later Nothing already ended the loop, so
      ' only entry 0 can reach here.
      If Columns(Index) Is Nothing Then
        ' Do nothing
      Else
        oDataGrid.Columns(I).HeaderText = Columns(Index)
        ' The column is hidden rather than removed, and only for an entry of exactly R_ID.
        If oDataGrid.Columns(I).HeaderText = "R_ID" Then
          oDataGrid.Columns(I).Visible = False
        End If
      End If
      Index = Index + 1
    Next
    ' Each Remove shifts later columns down, so deleting at the same position Last_Bound_Field -
    ' First_R_ID_Field times clears everything from there to the end.
    For I = First_R_ID_Field + 1 To Last_Bound_Field
      ' Remove hidden Columns
      oDataGridColumn = oDataGrid.Columns(First_R_ID_Field + 1)
      oDataGrid.Columns.Remove(oDataGridColumn)
    Next

    Return DB.gnSuccess
ErrorHandler:
    ' On a trapped error, captions already set stay changed and hidden columns are not removed;
    ' the return value is still DB.gnFailure.
    LastError = "Error initializing datagrid:  " & Err.Number & " " & Err.Description
    Exit Function
  End Function
  Public Function InitEx(ByVal Columns() As String, ByVal ColumnsSize() As String, ByRef oDataGrid As System.Web.UI.WebControls.DataGrid, ByRef LastError As String) As Integer
    On Error GoTo ErrorHandler
    Const ProcName As String = "InitEx"
    Dim I As Integer
    Dim Index As Integer
    Dim First_R_ID_Field As Integer
    Dim Last_Header_Field As Integer
    Dim Last_Bound_Field As Integer
    Dim oDataGridColumn As System.Web.UI.WebControls.DataGridColumn
    Dim c As New System.Web.UI.WebControls.UnitConverter

    InitEx = DB.gnFailure

    Last_Header_Field = UBound(Columns) + 1
    If Columns(UBound(Columns)) Is Nothing Then
      Last_Header_Field = Last_Header_Field - 1
    End If

    For I = 0 To UBound(Columns)
      If Columns(I) = "Parent_R_ID" Or Columns(I) Is Nothing Then
        ' After this point in the array are only Hidden columns
        First_R_ID_Field = I
        Exit For
      End If
    Next

    If First_R_ID_Field = 0 Then
      First_R_ID_Field = UBound(Columns) + 1
    End If

    Index = 0
    Last_Bound_Field = oDataGrid.Columns.Count - 1
    For I = 1 To Last_Bound_Field
      If I > Last_Header_Field Or I > First_R_ID_Field Then
        Exit For
      End If
      If Columns(Index) Is Nothing Then
        ' Do nothing
      Else
        oDataGrid.Columns(I).HeaderText = Columns(Index)
        If oDataGrid.Columns(I).HeaderText = "R_ID" Then
          oDataGrid.Columns(I).Visible = False
        End If
        ' ColumnsSize must reach every index the loop visits; an empty or Nothing size leaves the
        ' width alone, and a string UnitConverter cannot parse, unlike 120px or 25%, ends in the
        ' handler.
        If Len(ColumnsSize(Index)) > 0 Then
          oDataGrid.Columns(I).HeaderStyle.Width = _
            DirectCast(c.ConvertFromString(ColumnsSize(Index)), Web.UI.WebControls.Unit)
        End If
      End If
      Index = Index + 1
    Next
    For I = First_R_ID_Field + 1 To Last_Bound_Field
      ' Remove hidden Columns
      oDataGridColumn = oDataGrid.Columns(First_R_ID_Field + 1)
      oDataGrid.Columns.Remove(oDataGridColumn)
    Next

    Return DB.gnSuccess
ErrorHandler:
    LastError = "Error initializing datagrid (Ex):  " & Err.Number & " " & Err.Description
    Exit Function
  End Function
  Public Function InitExEx(ByVal Columns() As String, ByVal ColumnsSize() As String, _
    ByVal ColumnsType() As String, ByRef oDataGrid As System.Web.UI.WebControls.DataGrid, _
    ByRef LastError As String) As Integer
    On Error GoTo ErrorHandler
    Const ProcName As String = "InitExEx"
    Dim I As Integer
    Dim Index As Integer
    Dim First_R_ID_Field As Integer
    Dim Last_Header_Field As Integer
    Dim Last_Bound_Field As Integer
    Dim oBoundColumn As System.Web.UI.WebControls.BoundColumn
    Dim oDataGridColumn As System.Web.UI.WebControls.DataGridColumn
    Dim c As New System.Web.UI.WebControls.UnitConverter
    Dim sDateFormat As String
    Dim sDateTimeFormat As String

    InitExEx = DB.gnFailure

    Last_Header_Field = UBound(Columns) + 1
    If Columns(UBound(Columns)) Is Nothing Then
      Last_Header_Field = Last_Header_Field - 1
    End If

    For I = 0 To UBound(Columns)
      If Columns(I) = "Parent_R_ID" Or Columns(I) Is Nothing Then
        ' After this point in the array are only Hidden columns
        First_R_ID_Field = I
        Exit For
      End If
    Next

    If First_R_ID_Field = 0 Then
      First_R_ID_Field = UBound(Columns) + 1
    End If

    ' This is the default format for dates.
    sDateFormat = System.Configuration.ConfigurationManager.AppSettings("DateFormat")
    sDateTimeFormat = System.Configuration.ConfigurationManager.AppSettings("DateTimeFormat")

    Index = 0
    Last_Bound_Field = oDataGrid.Columns.Count - 1
    For I = 1 To Last_Bound_Field
      If I > Last_Header_Field Or I > First_R_ID_Field Then
        Exit For
      End If
      If Columns(Index) Is Nothing Then
        ' Do nothing
      Else
        oDataGrid.Columns(I).HeaderText = Columns(Index)
        If oDataGrid.Columns(I).HeaderText = "R_ID" Then
          oDataGrid.Columns(I).Visible = False
        End If
        If Len(ColumnsSize(Index)) > 0 Then
          oDataGrid.Columns(I).HeaderStyle.Width = _
            DirectCast(c.ConvertFromString(ColumnsSize(Index)), Web.UI.WebControls.Unit)
        End If
        ' Assigning to oBoundColumn needs the column to be a BoundColumn; any other column type
        ' raises a cast error and ends in the handler.
        If ColumnsType(Index) = "Date" Then
          ' Format as a date.
          oBoundColumn = oDataGrid.Columns(I)
          ' A setting such as dd/MM/yyyy yields {0:dd/MM/yyyy}; with no setting the standard short
          ' date pattern {0:d} is used.
          If Len(sDateFormat) > 0 Then
            oBoundColumn.DataFormatString = "{0:" & sDateFormat & "}"
          Else
            oBoundColumn.DataFormatString = "{0:d}"
          End If
        End If
        If ColumnsType(Index) = "DateTime" Then
          ' Unlike Date, DateTime has no fallback: with no setting the column keeps its existing
          ' format.
          If Len(sDateTimeFormat) > 0 Then
            ' Format as a date/time.
            oBoundColumn = oDataGrid.Columns(I)
            oBoundColumn.DataFormatString = "{0:" & sDateTimeFormat & "}"
          End If
        End If

      End If
      Index = Index + 1
    Next
    For I = First_R_ID_Field + 1 To Last_Bound_Field
      ' Remove hidden Columns
      oDataGridColumn = oDataGrid.Columns(First_R_ID_Field + 1)
      oDataGrid.Columns.Remove(oDataGridColumn)
    Next

    Return DB.gnSuccess
ErrorHandler:
    LastError = "Error initializing datagrid (ExEx):  " & Err.Number & " " & Err.Description
    Exit Function
  End Function
End Module
