' Stand-in for the outside DB library: DB.DB calls stored procedures over ODBC, and PMTable holds
' what every PM* stand-in shares (connection settings, LastError and the result-set shape).
Imports System.Data.Odbc
Imports System.Globalization

Namespace DB

    Public Class DB
    End Class

    ''' <summary>
    ''' Base of the PM* stand-ins. Methods return 0 on success, non-zero with LastError set on failure.
    ''' Result sets come back VB6-style: UBound(Columns) = number of columns, Data flat and row-major.
    ''' SQL may name columns as [Name]; they are sent as quoted identifiers.
    ''' </summary>
    Public Class PMTable
        Public DSN As String
        Public DBUserName As String
        Public DBPassword As String
        Public Site As String
        Public UserName As String
        Public Password As String
        Public LastError As String = ""

        Protected Function Connect() As OdbcConnection
            Dim oConn As New OdbcConnection("DSN=" & DSN & ";UID=" & DBUserName & ";PWD=" & DBPassword)
            oConn.Open()
            Return oConn
        End Function

        Protected Function Command(ByVal oConn As OdbcConnection, ByVal Sql As String, ByVal Args() As Object) As OdbcCommand
            Dim oCmd As New OdbcCommand(Sql.Replace("[", """").Replace("]", """"), oConn)
            For Each oArg As Object In Args
                If oArg Is Nothing Then oArg = DBNull.Value
                oCmd.Parameters.Add(New OdbcParameter("", oArg))
            Next
            Return oCmd
        End Function

        ''' <summary>Runs a query and returns its rows as the callers expect them.</summary>
        Protected Function Query(ByVal Sql As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer, ByVal ParamArray Args() As Object) As Integer
            Try
                Using oConn As OdbcConnection = Connect()
                    Using oReader As OdbcDataReader = Command(oConn, Sql, Args).ExecuteReader()
                        Dim nCols As Integer = oReader.FieldCount
                        Dim oRows As New List(Of String)
                        ReDim Columns(nCols)
                        For i As Integer = 0 To nCols - 1
                            Columns(i) = oReader.GetName(i)
                        Next
                        Count = 0
                        While oReader.Read()
                            For i As Integer = 0 To nCols - 1
                                oRows.Add(Text(oReader.GetValue(i)))
                            Next
                            Count += 1
                        End While
                        Data = oRows.ToArray()
                    End Using
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Runs a statement; returns 0, or 1 with LastError.</summary>
        Protected Function Exec(ByVal Sql As String, ByVal ParamArray Args() As Object) As Integer
            Try
                Using oConn As OdbcConnection = Connect()
                    Command(oConn, Sql, Args).ExecuteNonQuery()
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>First column of the first row, or Nothing when there is no row. Throws on error.</summary>
        Protected Function Value(ByVal Sql As String, ByVal ParamArray Args() As Object) As Object
            Using oConn As OdbcConnection = Connect()
                Dim oValue As Object = Command(oConn, Sql, Args).ExecuteScalar()
                If oValue Is Nothing OrElse IsDBNull(oValue) Then Return Nothing
                Return oValue
            End Using
        End Function

        Protected Function Fail(ByVal ex As Exception) As Integer
            LastError = ex.Message
            Return 1
        End Function

        Protected Function Fail(ByVal Message As String) As Integer
            LastError = Message
            Return 1
        End Function

        ''' <summary>A column value as the callers read it: GUIDs as {UPPER}, flags "1"/"0", dates CDate-parsable.</summary>
        Public Shared Function Text(ByVal oValue As Object) As String
            If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
            If TypeOf oValue Is Guid Then Return "{" & UCase(oValue.ToString()) & "}"
            If TypeOf oValue Is Boolean Then Return IIf(CBool(oValue), "1", "0")
            If TypeOf oValue Is DateTime Then Return CDate(oValue).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Return Convert.ToString(oValue, CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
