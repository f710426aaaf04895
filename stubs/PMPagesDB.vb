' Stand-in for the outside library PMPagesDB (see README): written from its callers in src/.
' clsPMPagesDB reads the pages of a form layout (table pages), in page order.

Namespace PMPagesDB

    Public Class clsPMPagesDB
        Inherits Global.DB.PMTable

        ''' <summary>The pages of layout LA_ID: PA_ID, LA_ID, PageNumber, Description.</summary>
        Public Function RetrieveAll(ByVal LA_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [PA_ID], [LA_ID], [PageNumber], [Description] FROM pages WHERE [LA_ID] = ?::uuid ORDER BY [PageNumber]",
                         Columns, Data, Count, PMRecordDB.Uid(LA_ID))
        End Function
    End Class

End Namespace
