' Stand-in for the outside library PMDatabaseModesDB (see README): written from its callers in src/.

Namespace PMDatabaseModesDB

    Public Class clsPMDatabaseModesDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
