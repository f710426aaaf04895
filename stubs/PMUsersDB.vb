' Stand-in for the outside library PMUsersDB (see README): the users table, written from its callers
' in src/ (Logon, SharedSessions, WatchList). User names match without regard to case; passwords
' match exactly.

Namespace PMUsersDB

    Public Class clsPMUsersDB
        Inherits Global.DB.PMTable

        ' The user loaded by Fill, and the details UpdateEx3 writes back.
        Public U_ID As String = ""
        Public First_Name As String = ""
        Public Last_Name As String = ""
        Public Phone As String = ""
        Public Agency As String = ""
        Public Email As String = ""

        Private Const USER_COLUMNS As String = "SELECT [U_ID], [UserName], [FirstName], [LastName], [Phone], [Agency], [Email], [DT_PasswordExpires] FROM users "

        ''' <summary>0 when the user exists and the password is his; 1 otherwise.</summary>
        Public Function PasswordVerify(ByVal UserName As String, ByVal Password As String) As Integer
            Try
                Dim oPassword As Object = Value("SELECT [Password] FROM users WHERE upper([UserName]) = upper(?)", UserName)
                If oPassword Is Nothing OrElse CStr(oPassword) <> Password Then Return Fail("Invalid user name or password.")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function Retrieve(ByVal UserName As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(USER_COLUMNS & "WHERE upper([UserName]) = upper(?)", Columns, Data, Count, UserName)
        End Function

        Public Function RetrieveById(ByVal U_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(USER_COLUMNS & "WHERE [U_ID] = ?", Columns, Data, Count, U_ID)
        End Function

        ''' <summary>Loads row Row of a Retrieve result into U_ID and the detail fields.</summary>
        Public Function Fill(ByVal Row As Integer, ByVal Columns() As String, ByVal Data() As String, ByVal Count As Integer) As Integer
            If Row < 0 OrElse Row >= Count Then Return Fail("Row " & Row & " is not in the result.")
            Dim nStride As Integer = UBound(Columns)
            For i As Integer = 0 To nStride - 1
                Dim sCell As String = Data(Row * nStride + i)
                Select Case Columns(i)
                    Case "U_ID" : U_ID = sCell
                    Case "FirstName" : First_Name = sCell
                    Case "LastName" : Last_Name = sCell
                    Case "Phone" : Phone = sCell
                    Case "Agency" : Agency = sCell
                    Case "Email" : Email = sCell
                End Select
            Next
            Return 0
        End Function

        ''' <summary>Writes the detail fields back to the user loaded by Fill.</summary>
        Public Function UpdateEx3() As Integer
            If Len(U_ID) = 0 Then Return Fail("No user has been loaded.")
            Return Exec("UPDATE users SET [FirstName] = ?, [LastName] = ?, [Phone] = ?, [Agency] = ?, [Email] = ? WHERE [U_ID] = ?",
                        NotNull(First_Name), NotNull(Last_Name), NotNull(Phone), NotNull(Agency), NotNull(Email), U_ID)
        End Function

        Private Shared Function NotNull(ByVal s As String) As String
            Return If(s, "")
        End Function
    End Class

End Namespace
