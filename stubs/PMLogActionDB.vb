' Stand-in for the outside library PMLogActionDB (see README): written from its callers in src/.

Namespace PMLogActionDB

    Public Class clsPMLogActionDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
