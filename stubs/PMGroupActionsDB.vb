' Stand-in for the outside library PMGroupActionsDB (see README): user rights, written from its
' callers in src/ (Logon, modDatabases). A user holds every action right except those a row of
' denied_actions denies him, in one database (D_ID) or in all of them (D_ID NULL).

Namespace PMGroupActionsDB

    Public Class clsPMGroupActionsDB
        Inherits Global.DB.PMTable

        Private Const DENIED As String = "FROM denied_actions a JOIN users u ON u.[U_ID] = a.[U_ID] " &
                                         "WHERE upper(u.[UserName]) = upper(?) AND (a.[D_ID] IS NULL OR a.[D_ID] = ?)"

        ''' <summary>0 when the user holds the right Action in database D_ID; 1 (with LastError) when not.</summary>
        Public Function CheckUserEx(ByVal UserName As String, ByVal Action As String, ByVal D_ID As String) As Integer
            Try
                If Value("SELECT [U_ID] FROM users WHERE upper([UserName]) = upper(?)", UserName) Is Nothing Then
                    Return Fail("User " & UserName & " is not registered.")
                End If
                If Value("SELECT 1 " & DENIED & " AND a.[Code] = ?", UserName, D_ID, Action) IsNot Nothing Then
                    Return Fail("User " & UserName & " does not hold the right " & Action & ".")
                End If
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>The action codes denied to the user in database D_ID: one column (Code), one code a row.</summary>
        Public Function CheckUserAllEx(ByVal UserName As String, ByVal D_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT DISTINCT a.[Code] " & DENIED & " ORDER BY a.[Code]", Columns, Data, Count, UserName, D_ID)
        End Function
    End Class

End Namespace
