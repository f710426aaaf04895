' Stand-in for the outside library PMObjectDB (see README): written from its callers in src/.

Namespace PMObjectDB

    Public Class clsPMObjectDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
