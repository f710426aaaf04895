' Stand-in for the outside library PMLayoutsDB (see README): written from its callers in src/.

Namespace PMLayoutsDB

    Public Class clsPMLayoutsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
