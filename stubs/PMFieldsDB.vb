' Stand-in for the outside library PMFieldsDB (see README): written from its callers in src/.
' clsPMFieldsDB reads one field definition (table fields) by its F_ID.

Namespace PMFieldsDB

    Public Class clsPMFieldsDB
        Inherits Global.DB.PMTable

        ''' <summary>Field F_ID: F_ID, D_ID, Tag, Prompt, FieldTypeCode, CT_ID, InsUpd, Position, Rel_D_ID, AddressProc, WebWidth, WebType.</summary>
        Public Function Retrieve(ByVal F_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [F_ID], [D_ID], [Tag], [Prompt], [FieldTypeCode], [CT_ID], [InsUpd], [Position], [Rel_D_ID], [AddressProc], [WebWidth], [WebType] " &
                         "FROM fields WHERE [F_ID] = ?::uuid", Columns, Data, Count, PMRecordDB.Uid(F_ID))
        End Function
    End Class

End Namespace
