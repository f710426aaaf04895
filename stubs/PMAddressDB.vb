' Stand-in for the outside library PMAddressDB (see README): written from its callers in src/.
' clsPMAddressDB runs a field's address function (fields.AddressProc, e.g. address_of_record) for a
' record; its rows carry at least the column Address.

Namespace PMAddressDB

    Public Class clsPMAddressDB
        Inherits Global.DB.PMTable

        ''' <summary>The rows the address function Proc(r_id) gives for record R_ID.</summary>
        Public Function Retrieve(ByVal Proc As String, ByVal R_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            If Not PMRecordDB.IsProcName(Trim(If(Proc, ""))) Then Return Fail("'" & Proc & "' is not an address function.")
            Return Query("SELECT * FROM " & Trim(Proc) & "(?::text)", Columns, Data, Count, If(PMRecordDB.Uid(R_ID), ""))
        End Function
    End Class

End Namespace
