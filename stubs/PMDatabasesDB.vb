' Stand-in for the outside library PMDatabasesDB (see README): the records databases (table
' databases), written from its callers in src/ (Logon, Lineup, modDatabases, the relational pages).

Namespace PMDatabasesDB

    Public Class clsPMDatabasesDB
        Inherits Global.DB.PMTable

        Private Const DATABASE_COLUMNS As String = "SELECT d.[D_ID], d.[Description], d.[TableName], d.[WebExportLabel], d.[SearchProc], d.[AlertProc], " &
                                                   "d.[SI_ID], d.[Parent_D_ID], d.[Position] FROM databases d "

        Public Function Retrieve(ByVal D_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(DATABASE_COLUMNS & "WHERE d.[D_ID] = ?", Columns, Data, Count, D_ID)
        End Function

        ''' <summary>
        ''' The top-level databases (those without a parent) of site SI_ID, in their order. App names
        ''' the application asking (1 = this web application); every top-level database serves it.
        ''' The caller checks the user's rights in each.
        ''' </summary>
        Public Function RetrieveTopUserAppEx(ByVal SI_ID As String, ByVal App As Integer, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(DATABASE_COLUMNS & "WHERE d.[SI_ID] = ? AND d.[Parent_D_ID] IS NULL ORDER BY d.[Position], d.[Description]",
                         Columns, Data, Count, SI_ID)
        End Function
    End Class

End Namespace
