' Stand-in for the outside library PMSearchModesDB (see README): written from its callers in src/.

Namespace PMSearchModesDB

    Public Class clsPMSearchModesDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
