' Stand-in for the outside library PMUserDBPrefDB (see README): written from its callers in src/.

Namespace PMUserDBPrefDB

    Public Class clsPMUserDBPrefDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
