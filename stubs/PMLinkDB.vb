' Stand-in for the outside library PMLinkDB (see README): written from its callers in src/.
' clsPMLinkDB reads record links (table links): per database the field whose value ties its records
' to records of other databases (the same value in their link field = the same person). Linked
' objects are those of the record itself and of every record linked to it.

Namespace PMLinkDB

    Public Class clsPMLinkDB
        Inherits Global.DB.PMTable

        ''' <summary>The link definition of D_ID: LK_ID, D_ID, F_ID, Tag, Prompt (no row when none).</summary>
        Public Function Retrieve(ByVal D_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT l.[LK_ID], l.[D_ID], l.[F_ID], f.[Tag], f.[Prompt] FROM links l JOIN fields f ON f.[F_ID] = l.[F_ID] " &
                         "WHERE l.[D_ID] = ?::uuid", Columns, Data, Count, PMRecordDB.Uid(D_ID))
        End Function

        ''' <summary>A record's value of field F_ID: Value, R_ID (no row when it has none).</summary>
        Public Function RetrieveValue(ByVal D_ID As String, ByVal F_ID As String, ByVal R_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT rv.[Value], r.[R_ID] FROM records r JOIN fields f ON f.[D_ID] = r.[D_ID] AND f.[F_ID] = ?::uuid " &
                         "JOIN record_values rv ON rv.[R_ID] = r.[R_ID] AND rv.[Tag] = f.[Tag] WHERE r.[R_ID] = ?::uuid AND r.[D_ID] = ?::uuid",
                         Columns, Data, Count, PMRecordDB.Uid(F_ID), PMRecordDB.Uid(R_ID), PMRecordDB.Uid(D_ID))
        End Function

        ''' <summary>The objects of record R_ID and of the records linked to it: O_ID, R_ID, D_ID, ObjectCategoryCode, C_ID.</summary>
        Public Function RetrieveObject(ByVal D_ID As String, ByVal R_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return RetrieveObjectByCat(D_ID, R_ID, "", Columns, Data, Count)
        End Function

        ''' <summary>As RetrieveObject, for one image category (C_ID; "" = all).</summary>
        Public Function RetrieveObjectByCat(ByVal D_ID As String, ByVal R_ID As String, ByVal C_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Dim Category As String = If(PMRecordDB.Uid(C_ID), "")
            Return Query("WITH mine AS (SELECT rv.[Value] AS v FROM links l JOIN fields f ON f.[F_ID] = l.[F_ID] " &
                         "  JOIN record_values rv ON rv.[R_ID] = ?::uuid AND rv.[Tag] = f.[Tag] WHERE l.[D_ID] = ?::uuid AND rv.[Value] <> ''), " &
                         "linked AS (SELECT ?::uuid AS r_id UNION " &
                         "  SELECT rv.[R_ID] FROM links l JOIN fields f ON f.[F_ID] = l.[F_ID] JOIN records r ON r.[D_ID] = l.[D_ID] " &
                         "  JOIN record_values rv ON rv.[R_ID] = r.[R_ID] AND rv.[Tag] = f.[Tag] JOIN mine ON upper(rv.[Value]) = upper(mine.v)) " &
                         "SELECT o.[O_ID], o.[R_ID], o.[D_ID], coalesce(oc.[Code], '') AS [ObjectCategoryCode], o.[C_ID] " &
                         "FROM linked JOIN objects o ON o.[R_ID] = linked.r_id LEFT JOIN object_categories oc ON oc.[C_ID] = o.[C_ID] " &
                         "WHERE ? = '' OR o.[C_ID]::text = ? ORDER BY (o.[R_ID] = ?::uuid) DESC, o.[DT_Created], o.[Position], o.[O_ID]",
                         Columns, Data, Count, PMRecordDB.Uid(R_ID), PMRecordDB.Uid(D_ID), PMRecordDB.Uid(R_ID), Category, Category, PMRecordDB.Uid(R_ID))
        End Function
    End Class

End Namespace
