' Stand-in for the outside library PMPageFormatsDB (see README): written from its callers in src/.
' clsPMPageFormatsDB reads the formats of a layout page (table page_formats): each an XML document
' stored as UTF-16LE bytes.
Imports System.Data.Odbc

Namespace PMPageFormatsDB

    Public Class clsPMPageFormatsDB
        Inherits Global.DB.PMTable

        ''' <summary>The formats of page PA_ID: PF_ID, PA_ID per row, and in Binary each row's format bytes (Byte()).</summary>
        Public Function RetrieveAll(ByVal PA_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Binary() As Object, ByRef Count As Integer) As Integer
            Try
                Dim Rows As New List(Of String)
                Dim Blobs As New List(Of Object)
                Using oConn As OdbcConnection = Connect()
                    Using oReader As OdbcDataReader = Command(oConn, "SELECT [PF_ID], [PA_ID], [Format] FROM page_formats WHERE [PA_ID] = ?::uuid ORDER BY [PF_ID]",
                                                              New Object() {PMRecordDB.Uid(PA_ID)}).ExecuteReader()
                        Columns = New String() {"PF_ID", "PA_ID", Nothing}
                        While oReader.Read()
                            Rows.Add(Text(oReader.GetValue(0)))
                            Rows.Add(Text(oReader.GetValue(1)))
                            Blobs.Add(CType(oReader.GetValue(2), Byte()))
                        End While
                    End Using
                End Using
                Data = Rows.ToArray()
                Binary = Blobs.ToArray()
                Count = Blobs.Count
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
