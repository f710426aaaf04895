' Stand-in for the outside library PMLayoutsDB (see README): written from its callers in src/.
' clsPMLayoutsDB reads form layouts (table layouts): one per database and screen code
' (UniversalRetrieve, UniversalDisplay, UniversalFullDisplay).

Namespace PMLayoutsDB

    Public Class clsPMLayoutsDB
        Inherits Global.DB.PMTable

        ''' <summary>The layout of D_ID with the screen code: LA_ID, D_ID, Code, Description (no row when none).</summary>
        Public Function RetrieveByCode(ByVal Code As String, ByVal D_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [LA_ID], [D_ID], [Code], [Description] FROM layouts WHERE [Code] = ? AND [D_ID] = ?::uuid",
                         Columns, Data, Count, If(Code, ""), PMRecordDB.Uid(D_ID))
        End Function
    End Class

End Namespace
