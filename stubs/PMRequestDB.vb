' Stand-in for the outside library PMRequestDB (see README): written from its callers in src/.

Namespace PMRequestDB

    Public Class clsPMRequestDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
