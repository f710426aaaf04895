' Stand-in for the outside library PMFieldsDB (see README): written from its callers in src/.

Namespace PMFieldsDB

    Public Class clsPMFieldsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
