' Stand-in for the outside library PMCodesDB (see README): code tables and their codes (tables
' code_tables, codes), written from its callers in src/ (Options, modLineupFunctions).

Namespace PMCodesDB

    Public Class clsPMCodesDB
        Inherits Global.DB.PMTable

        ''' <summary>Code Code of code table CT_ID.</summary>
        Public Function Retrieve(ByVal CT_ID As String, ByVal Code As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [CD_ID], [CT_ID], [Code], [Description] FROM codes WHERE [CT_ID] = ? AND [Code] = ?", Columns, Data, Count, CT_ID, Code)
        End Function

        ''' <summary>All codes of the system code table named TableName (e.g. "Language").</summary>
        Public Function RetrieveSystemAll(ByVal TableName As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT c.[Code], c.[Description], c.[CD_ID] FROM codes c JOIN code_tables t ON t.[CT_ID] = c.[CT_ID] " &
                         "WHERE t.[Name] = ? AND t.[System] = 1 ORDER BY c.[Description], c.[Code]", Columns, Data, Count, TableName)
        End Function
    End Class

End Namespace
