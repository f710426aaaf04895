' Stand-in for the outside library PMThumbnailTypeDB: the thumbnail sizes (table thumbnail_types).
' Written from its callers in src/.

Namespace PMThumbnailTypeDB

    Public Class clsPMThumbnailTypeDB
        Inherits Global.DB.PMTable

        ''' <summary>All thumbnail types, the default (lowest Position) first: ThumbnailType_ID, Code, Description, Width, Height.</summary>
        Public Function RetrieveAll(ByRef Columns() As String, ByRef Data() As String, ByRef Count As Long) As Integer
            Dim nRows As Integer
            Dim nRc As Integer = Query("SELECT [ThumbnailType_ID], [Code], [Description], [Width], [Height] FROM thumbnail_types ORDER BY [Position], [Code]",
                                       Columns, Data, nRows)
            Count = nRows
            Return nRc
        End Function
    End Class

End Namespace
