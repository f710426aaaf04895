' Stand-in for the outside library PMDatabasesDB (see README): written from its callers in src/.

Namespace PMDatabasesDB

    Public Class clsPMDatabasesDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
