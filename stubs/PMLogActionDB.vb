' Stand-in for the outside library PMLogActionDB (see README): which actions are logged (table
' log_actions), written from its caller in src/ (modDatabases.CheckUserRights).

Namespace PMLogActionDB

    Public Class clsPMLogActionDB
        Inherits Global.DB.PMTable

        ''' <summary>The action's row when its use is logged; no row when it is not.</summary>
        Public Function Retrieve(ByVal Code As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [Code], [Description], [Logged] FROM log_actions WHERE [Code] = ? AND [Logged] = 1",
                         Columns, Data, Count, Code)
        End Function
    End Class

End Namespace
