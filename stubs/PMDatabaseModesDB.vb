' Stand-in for the outside library PMDatabaseModesDB (see README): which databases each search mode
' may search (table database_modes), written from its caller in src/ (Logon).

Namespace PMDatabaseModesDB

    Public Class clsPMDatabaseModesDB
        Inherits Global.DB.PMTable

        Public Function RetrieveAll(ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [DM_ID], [SM_ID], [D_ID], [Disabled] FROM database_modes ORDER BY [SM_ID], [DM_ID]", Columns, Data, Count)
        End Function
    End Class

End Namespace
