Imports System.Data.Odbc
Imports System.IO

''' <summary>What the tests share besides the site: the repository's files and the site's database.</summary>
Public Module TestData

    ''' <summary>The repository's root (the folder holding src/Web.config).</summary>
    Public Function Root() As String
        Dim oDir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While oDir IsNot Nothing AndAlso Not File.Exists(Path.Combine(oDir.FullName, "src", "Web.config"))
            oDir = oDir.Parent
        End While
        Return oDir.FullName
    End Function

    ''' <summary>The site's database (DB_NAME, as the test script names it).</summary>
    Public Function Db() As OdbcConnection
        Dim oConn As New OdbcConnection("Driver={PostgreSQL Unicode};Server=localhost;Port=5432;Database=" &
                                        If(Environment.GetEnvironmentVariable("DB_NAME"), "mugshot") & ";Uid=PELLETO;Pwd=<DB_PASSWORD>")
        oConn.Open()
        Return oConn
    End Function

    ''' <summary>The first cell of a query (Nothing when there is no row).</summary>
    Public Function Cell(ByVal Sql As String, ByVal ParamArray Args() As Object) As Object
        Using oConn As OdbcConnection = Db(), oCmd As New OdbcCommand(Sql, oConn)
            For Each oArg As Object In Args
                oCmd.Parameters.AddWithValue("", oArg)
            Next
            Dim oValue As Object = oCmd.ExecuteScalar()
            Return If(IsDBNull(oValue), Nothing, oValue)
        End Using
    End Function

    ''' <summary>Form fields to post: name, value, name, value ...</summary>
    Public Function Fields(ByVal ParamArray NamesAndValues() As String) As Dictionary(Of String, String)
        Dim oFields As New Dictionary(Of String, String)
        For i As Integer = 0 To NamesAndValues.Length - 2 Step 2
            oFields(NamesAndValues(i)) = NamesAndValues(i + 1)
        Next
        Return oFields
    End Function
End Module
