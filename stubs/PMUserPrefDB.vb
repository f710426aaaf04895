' Stand-in for the outside library PMUserPrefDB (see README): written from its callers in src/.

Namespace PMUserPrefDB

    Public Class clsPMUserPrefDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
