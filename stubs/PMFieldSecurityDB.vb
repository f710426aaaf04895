' Stand-in for the outside library PMFieldSecurityDB (see README): written from its callers in src/.
' clsPMFieldSecurityDB reads table field_security: per user (or every user) and database, the flags
' of field tags, optionally for one record. Results are parallel lists Tags()/Flags() of Count items.

Namespace PMFieldSecurityDB

    Public Class clsPMFieldSecurityDB
        Inherits Global.DB.PMTable

        Private Function Retrieve(ByVal U_ID As Object, ByVal D_ID As Object, ByVal R_ID As Object, ByRef Tags() As String, ByRef Flags() As String, ByRef Count As Integer) As Integer
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim n As Integer
            If Query("SELECT [Tag], string_agg([Flags], ',' ORDER BY [Flags]) FROM field_security " &
                     "WHERE [D_ID] = ?::uuid AND ([U_ID] IS NULL OR [U_ID] = ?::uuid) AND ([R_ID] IS NULL OR [R_ID] = ?::uuid) " &
                     "GROUP BY [Tag] ORDER BY [Tag]", Columns, Data, n,
                     PMRecordDB.Uid(D_ID), PMRecordDB.Uid(U_ID), PMRecordDB.Uid(R_ID)) <> 0 Then Return 1
            ReDim Tags(n - 1)
            ReDim Flags(n - 1)
            For i As Integer = 0 To n - 1
                Tags(i) = Data(i * 2)
                Flags(i) = Data(i * 2 + 1)
            Next
            Count = n
            Return 0
        End Function

        ''' <summary>The user's field flags in a database (rules for single records left out).</summary>
        Public Function RetrieveForUser(ByVal U_ID As Object, ByVal D_ID As Object, ByRef Tags() As String, ByRef Flags() As String, ByRef Count As Integer) As Integer
            Return Retrieve(U_ID, D_ID, Nothing, Tags, Flags, Count)
        End Function

        ''' <summary>The user's field flags for one record of a database.</summary>
        Public Function RetrieveForUserRec(ByVal U_ID As Object, ByVal D_ID As Object, ByVal R_ID As Object, ByRef Tags() As String, ByRef Flags() As String, ByRef Count As Integer) As Integer
            Return Retrieve(U_ID, D_ID, R_ID, Tags, Flags, Count)
        End Function
    End Class

End Namespace
