''' <summary>
''' Host glue, not part of the first commit: the DataGrid every page's markup declares (Web.config maps
''' asp:DataGrid to this class). Mono's DataGrid cannot read back the view state it saves on a postback:
''' it takes the saved control style (set when a page sizes the grid, e.g. Height) for data-source
''' columns, and it reads one saved state per column of the markup even after the page removed spare
''' columns (modDataGridInit.InitEx). The control style is left out of the view state (the pages set it
''' again on every request), and columns removed before the state was saved are removed again first.
''' </summary>
Public Class MonoDataGrid
    Inherits DataGrid

    Protected Overrides Function SaveViewState() As Object
        Dim Pieces() As Object = TryCast(MyBase.SaveViewState(), Object())
        If Pieces IsNot Nothing AndAlso Pieces.Length > 9 Then Pieces(9) = Nothing
        Return Pieces
    End Function

    Protected Overrides Sub LoadViewState(ByVal SavedState As Object)
        Dim Pieces() As Object = TryCast(SavedState, Object())
        Dim SavedColumns() As Object = Nothing
        If Pieces IsNot Nothing AndAlso Pieces.Length > 1 Then SavedColumns = TryCast(Pieces(1), Object())
        If SavedColumns IsNot Nothing Then
            While Columns.Count > SavedColumns.Length
                Columns.RemoveAt(Columns.Count - 1)
            End While
        End If
        MyBase.LoadViewState(SavedState)
    End Sub
End Class
