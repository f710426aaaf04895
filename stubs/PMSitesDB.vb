' Stand-in for the outside library PMSitesDB (see README): written from its callers in src/.

Namespace PMSitesDB

    Public Class clsPMSitesDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
