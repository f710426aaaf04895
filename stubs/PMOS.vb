' Stand-in for the outside library PMOS (see README): the logon's operating-system security layer,
' written from its callers in src/ (Logon, PasswordChange). Sites, users and passwords live in the
' tables sites and users.

Namespace PMOS

    Public Class clsPMOS
        Inherits Global.DB.PMTable

        ''' <summary>"Admin" lets ChangeUserPassword replace a password without the old one.</summary>
        Public AppType As String = ""

        ''' <summary>Days a changed password stays valid (for users whose password expires at all).</summary>
        Private Const PASSWORD_DAYS As Integer = 90

        ''' <summary>
        ''' Opens the database with the connection settings. Succeeds for any UserName, also one that
        ''' is not registered (the logon page calls it before the user is known, e.g. "ANONYMOUS").
        ''' </summary>
        Public Function Init() As Integer
            Try
                Value("SELECT 1")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' The sites the logon page offers. OS group security is not in use here, so OSSecurity comes
        ''' back False and every site is listed.
        ''' </summary>
        Public Function RetrieveSites(ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer, ByRef OSSecurity As Boolean) As Integer
            OSSecurity = False
            Return Query("SELECT [SI_ID], [L_ID], [Code], [Description], [LocalGroup], [GlobalGroup], [LDAP], [ExpungeLabel] " &
                         "FROM sites ORDER BY [Description], [Code]", Columns, Data, Count)
        End Function

        ''' <summary>
        ''' Brings the OS user into the site: without OS groups here, the user must be registered and
        ''' the site must exist.
        ''' </summary>
        Public Function AdjustUserGroups(ByVal SI_ID As String) As Integer
            Try
                If Value("SELECT 1 FROM sites WHERE [SI_ID] = ?", SI_ID) Is Nothing Then Return Fail("Unknown site " & SI_ID & ".")
                If UserId() Is Nothing Then Return Fail("User " & UserName & " is not registered.")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' PasswordIsValid is False when the user's password has expired (DT_PasswordExpires in the
        ''' past); a user without an expiry date never expires. DateExpires is that date.
        ''' </summary>
        Public Function GetPasswordExpiration(ByVal SiteCode As String, ByRef PasswordIsValid As Boolean, ByRef DateExpires As Date) As Integer
            Dim sColumns() As String = Nothing, sData() As String = Nothing, nCount As Integer
            If Query("SELECT [DT_PasswordExpires], CASE WHEN [DT_PasswordExpires] <= now() THEN 1 ELSE 0 END AS [Expired] " &
                     "FROM users WHERE upper([UserName]) = upper(?)", sColumns, sData, nCount, UserName) <> 0 Then Return 1
            If nCount = 0 Then Return Fail("User " & UserName & " is not registered.")
            PasswordIsValid = (sData(1) = "0")
            DateExpires = If(sData(0) = "", Date.MaxValue, CDate(sData(0)))
            Return 0
        End Function

        ''' <summary>
        ''' Replaces the user's password. The old password must match, except that an "Admin" AppType
        ''' may pass an empty old password. A password that expires is then valid for PASSWORD_DAYS more.
        ''' </summary>
        Public Function ChangeUserPassword(ByVal SiteCode As String, ByVal OldPassword As String, ByVal NewPassword As String) As Integer
            Try
                If Len(NewPassword) = 0 Then Return Fail("The new password may not be empty.")
                Dim oCurrent As Object = Value("SELECT [Password] FROM users WHERE upper([UserName]) = upper(?)", UserName)
                If oCurrent Is Nothing Then Return Fail("User " & UserName & " is not registered.")
                Dim bAdmin As Boolean = String.Equals(AppType, "Admin", StringComparison.OrdinalIgnoreCase)
                If Not (bAdmin AndAlso Len(OldPassword) = 0) AndAlso CStr(oCurrent) <> OldPassword Then
                    Return Fail("The old password is not correct.")
                End If
                Return Exec("UPDATE users SET [Password] = ?, [DT_PasswordExpires] = CASE WHEN [DT_PasswordExpires] IS NULL THEN NULL " &
                            "ELSE greatest([DT_PasswordExpires], now() + make_interval(days => ?)) END WHERE upper([UserName]) = upper(?)",
                            NewPassword, PASSWORD_DAYS, UserName)
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function UserId() As Object
            Return Value("SELECT [U_ID] FROM users WHERE upper([UserName]) = upper(?)", UserName)
        End Function
    End Class

End Namespace
