' Stand-in for the outside DB library: DB.DB calls stored procedures over ODBC, and PMTable holds
' what every PM* stand-in shares (connection settings, LastError and the result-set shape).
Imports System.Data.Odbc
Imports System.Globalization

Namespace DB

    ''' <summary>Return codes of the DB library and of the helpers that follow its convention.</summary>
    Public Module DBConstants
        Public Const gnSuccess As Integer = 0
        Public Const gnFailure As Integer = 1
    End Module

    ''' <summary>
    ''' Calls a stored procedure over ODBC. OpenQuery takes the ODBC call text ("{call P(?, ?)}" or
    ''' "{? = call P(?, ?)}"); parameters are numbered from 0 in the order of their markers, so with a
    ''' "? =" marker that marker is 0 and the arguments start at 1. The driver carries the call out:
    ''' a function's result columns fill the return marker and then the output parameters in order.
    ''' ExecuteQuery runs the call for its output parameters; RetrieveQuery opens its rows for GetNext.
    ''' Methods return gnSuccess, or gnFailure with LastError.
    ''' </summary>
    Public Class DB
        Public LastError As String = ""

        Private m_Conn As OdbcConnection
        Private m_Sql As String
        Private m_Markers As Integer
        Private ReadOnly m_Params As New SortedDictionary(Of Integer, OdbcParameter)
        Private m_Reader As OdbcDataReader

        Public Function Connect(ByVal DSN As String, ByVal UserName As String, ByVal Password As String) As Integer
            Try
                Disconnect()
                m_Conn = New OdbcConnection("DSN=" & DSN & ";UID=" & UserName & ";PWD=" & Password)
                m_Conn.Open()
                Return gnSuccess
            Catch ex As Exception
                m_Conn = Nothing
                Return Fail(ex.Message)
            End Try
        End Function

        Public Function Disconnect() As Integer
            CloseReader()
            If m_Conn IsNot Nothing Then
                m_Conn.Close()
                m_Conn = Nothing
            End If
            Return gnSuccess
        End Function

        Public Function OpenQuery(ByVal Sql As String) As Integer
            If m_Conn Is Nothing Then Return Fail("Not connected.")
            CloseReader()
            m_Sql = Sql
            m_Markers = Sql.Length - Sql.Replace("?", "").Length
            m_Params.Clear()
            Return gnSuccess
        End Function

        Public Function SetParameterByNumber(ByVal Number As Integer, ByVal Value As Object, Optional ByVal Size As Integer = 0, Optional ByVal TypeName As String = "") As Integer
            If Number < 0 OrElse Number >= m_Markers Then Return Fail("Parameter " & Number & " is not in the query.")
            m_Params(Number) = New OdbcParameter("", If(Value Is Nothing, DBNull.Value, Value))
            Return gnSuccess
        End Function

        Public Function SetParameterOutByNumber(ByVal Number As Integer, Optional ByVal Size As Integer = 255, Optional ByVal TypeName As String = "") As Integer
            If Number < 0 OrElse Number >= m_Markers Then Return Fail("Parameter " & Number & " is not in the query.")
            Dim oParam As New OdbcParameter("", OdbcType.VarChar, Math.Max(Size, 1))
            oParam.Direction = ParameterDirection.Output
            oParam.Value = ""
            m_Params(Number) = oParam
            Return gnSuccess
        End Function

        Public Function GetParameterByNumber(ByVal Number As Integer) As String
            If Not m_Params.ContainsKey(Number) Then Return ""
            Return PMTable.Text(m_Params(Number).Value)
        End Function

        ''' <summary>Runs the call for its output parameters and return value.</summary>
        Public Function ExecuteQuery() As Integer
            Try
                CloseReader()
                BuildCommand().ExecuteNonQuery()
                Return gnSuccess
            Catch ex As Exception
                Return Fail(ex.Message)
            End Try
        End Function

        ''' <summary>Runs the call and keeps its rows for GetNext and GetColumnByNumber.</summary>
        Public Function RetrieveQuery() As Integer
            Try
                CloseReader()
                m_Reader = BuildCommand().ExecuteReader()
                Return gnSuccess
            Catch ex As Exception
                Return Fail(ex.Message)
            End Try
        End Function

        Public ReadOnly Property ColumnCount() As Integer
            Get
                If m_Reader Is Nothing Then Return 0
                Return m_Reader.FieldCount
            End Get
        End Property

        Public Function GetColumnName(ByVal Number As Integer) As String
            If m_Reader Is Nothing Then Return ""
            Return m_Reader.GetName(Number)
        End Function

        ''' <summary>Moves to the next row; EOF is True when there is none.</summary>
        Public Function GetNext(ByRef EOF As Boolean) As Integer
            Try
                If m_Reader Is Nothing Then Return Fail("No query has been retrieved.")
                EOF = Not m_Reader.Read()
                Return gnSuccess
            Catch ex As Exception
                EOF = True
                Return Fail(ex.Message)
            End Try
        End Function

        Public Function GetColumnByNumber(ByVal Number As Integer) As String
            If m_Reader Is Nothing Then Return ""
            Return PMTable.Text(m_Reader.GetValue(Number))
        End Function

        ''' <summary>The call with one parameter per marker; a marker nobody set is sent as NULL.</summary>
        Private Function BuildCommand() As OdbcCommand
            If m_Conn Is Nothing Then Throw New InvalidOperationException("Not connected.")
            Dim oCmd As New OdbcCommand(m_Sql, m_Conn)
            Dim bReturnMarker As Boolean = m_Sql.TrimStart("{"c, " "c).StartsWith("?")
            For i As Integer = 0 To m_Markers - 1
                Dim oParam As OdbcParameter = Nothing
                If Not m_Params.TryGetValue(i, oParam) Then
                    If i = 0 AndAlso bReturnMarker Then
                        oParam = New OdbcParameter("", OdbcType.VarChar, 2048)
                    Else
                        oParam = New OdbcParameter("", DBNull.Value)
                    End If
                    m_Params(i) = oParam
                End If
                If i = 0 AndAlso bReturnMarker Then oParam.Direction = ParameterDirection.ReturnValue
                oCmd.Parameters.Add(oParam)
            Next
            Return oCmd
        End Function

        Private Sub CloseReader()
            If m_Reader IsNot Nothing Then
                m_Reader.Close()
                m_Reader = Nothing
            End If
        End Sub

        Private Function Fail(ByVal Message As String) As Integer
            LastError = Message
            Return gnFailure
        End Function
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
