' Stand-in for the outside library PMObjectCtgyDB (see README): written from its callers in src/.

Namespace PMObjectCtgyDB

    Public Class clsPMObjectCtgyDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
