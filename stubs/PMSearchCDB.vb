' Stand-in for the outside library PMSearchCDB (see README): written from its callers in src/.

Namespace PMSearchCDB

    Public Class clsPMSearchCDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
