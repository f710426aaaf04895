' Stand-in for the outside library PMSessionDB (see README): licence connections (table
' licence_connections), one row per web session holding a licence of an application, written from its
' caller in src/ (clsLicense). ServerIP, ServerName and ServerPath name the web server the rows come from.

Namespace PMSessionDB

    Public Class clsPMSessionDB
        Inherits Global.DB.PMTable

        Public ServerIP As String = ""
        Public ServerName As String = ""
        Public ServerPath As String = ""

        Private Const CONNECTION_COLUMNS As String = "SELECT c.[SessionID], c.[App], u.[UserName], c.[U_ID], c.[IP], c.[Host], c.[ServerName], c.[DT_Created] " &
                                                     "FROM licence_connections c LEFT JOIN users u ON u.[U_ID] = c.[U_ID] "

        ''' <summary>The connections of application App, on every server (what the licence counts).</summary>
        Public Function Retrieve(ByVal App As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(CONNECTION_COLUMNS & "WHERE c.[App] = ? ORDER BY c.[DT_Created]", Columns, Data, Count, App)
        End Function

        ''' <summary>The connection of session SessionID to application App, if it holds one.</summary>
        Public Function RetrieveById(ByVal SessionID As String, ByVal App As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(CONNECTION_COLUMNS & "WHERE c.[SessionID] = ? AND c.[App] = ?", Columns, Data, Count, SessionID, App)
        End Function

        ''' <summary>Records that session SessionID of user U_ID holds application App (again: replaces the row).</summary>
        Public Function Insert(ByVal SessionID As String, ByVal App As String, ByVal U_ID As String, ByVal IP As String, ByVal Host As String) As Integer
            If Len(SessionID) = 0 OrElse Len(App) = 0 Then Return Fail("A connection needs a session id and an application.")
            Return Exec("INSERT INTO licence_connections ([SessionID], [App], [U_ID], [IP], [Host], [ServerIP], [ServerName], [ServerPath]) " &
                        "VALUES (?, ?, CAST(NULLIF(?, '') AS uuid), ?, ?, ?, ?, ?) ON CONFLICT ([SessionID], [App]) DO UPDATE SET " &
                        "[U_ID] = EXCLUDED.[U_ID], [IP] = EXCLUDED.[IP], [Host] = EXCLUDED.[Host], [ServerIP] = EXCLUDED.[ServerIP], " &
                        "[ServerName] = EXCLUDED.[ServerName], [ServerPath] = EXCLUDED.[ServerPath], [DT_Created] = now()",
                        SessionID, App, If(U_ID, ""), If(IP, ""), If(Host, ""), If(ServerIP, ""), If(ServerName, ""), If(ServerPath, ""))
        End Function

        Public Function Delete(ByVal SessionID As String, ByVal App As String) As Integer
            Return Exec("DELETE FROM licence_connections WHERE [SessionID] = ? AND [App] = ?", SessionID, App)
        End Function

        ''' <summary>Releases every connection of session SessionID.</summary>
        Public Function DeleteAll(ByVal SessionID As String) As Integer
            Return Exec("DELETE FROM licence_connections WHERE [SessionID] = ?", SessionID)
        End Function

        ''' <summary>
        ''' Clears the connections of App left by an earlier run of this web server (same ServerName and
        ''' ServerPath): the application has just started, so none of its sessions is alive.
        ''' </summary>
        Public Function CleanByApp(ByVal App As String) As Integer
            Return Exec("DELETE FROM licence_connections WHERE [App] = ? AND [ServerName] = ? AND [ServerPath] = ?",
                        App, If(ServerName, ""), If(ServerPath, ""))
        End Function
    End Class

End Namespace
