' Stand-in for the outside library PMUserDBPrefDB (see README): the user's language, written from its
' caller in src/ (Logon). The language is the one kept with the user's preferences (user_preferences,
' saved by the Options page), else the default preferences' language, else English.

Namespace PMUserDBPrefDB

    Public Class clsPMUserDBPrefDB
        Inherits Global.DB.PMTable

        Public Function UserLanguageCode(ByRef LanguageCode As String) As Integer
            Try
                Dim oLanguage As Object = Value("SELECT p.[Language] FROM user_preferences p LEFT JOIN users u ON u.[U_ID] = p.[U_ID] " &
                                                "WHERE p.[U_ID] IS NULL OR upper(u.[UserName]) = upper(?) " &
                                                "ORDER BY p.[U_ID] NULLS LAST LIMIT 1", UserName)
                LanguageCode = If(oLanguage Is Nothing OrElse CStr(oLanguage) = "", "English", CStr(oLanguage))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
