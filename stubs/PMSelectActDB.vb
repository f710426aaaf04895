' Stand-in for the outside library PMSelectActDB (see README): written from its callers in src/.

Namespace PMSelectActDB

    Public Class clsPMSelectActDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
