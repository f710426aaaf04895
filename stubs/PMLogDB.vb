' Stand-in for the outside library PMLogDB (see README): written from its callers in src/.

Namespace PMLogDB

    Public Class clsPMLogDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
