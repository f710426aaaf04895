' Stand-in for the outside library PMSearchDB (see README): written from its callers in src/.

Namespace PMSearchDB

    Public Class clsPMSearchDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
