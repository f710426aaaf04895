' Stand-in for the outside library PMDatabaseModes (see README): written from its callers in src/.

Namespace PMDatabaseModes

    Public Class clsPMDatabaseMode
        Inherits Global.DB.PMTable
    End Class

End Namespace
