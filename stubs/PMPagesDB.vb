' Stand-in for the outside library PMPagesDB (see README): written from its callers in src/.

Namespace PMPagesDB

    Public Class clsPMPagesDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
