' Stand-in for the outside library PMSrchCustomDB (see README): written from its callers in src/.
' clsPMSrchCustomDB lists the custom searches of a database (table custom_searches).

Namespace PMSrchCustomDB

    Public Class clsPMSrchCustomDB
        Inherits Global.DB.PMTable

        ''' <summary>The custom searches of one type (0 = image searches, 1 = record searches) of D_ID: SD_ID, Description, SearchingProc, D_ID, Type.</summary>
        Public Function RetrieveType(ByVal D_ID As String, ByVal SearchType As Integer, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [SD_ID], [Description], [SearchingProc], [D_ID], [Type] FROM custom_searches " &
                         "WHERE [D_ID] = ?::uuid AND [Type] = ? ORDER BY [Description]", Columns, Data, Count, PMRecordDB.Uid(D_ID), SearchType)
        End Function
    End Class

End Namespace
