' Stand-in for the outside library PMReportsDB (see README): written from its callers in src/.

Namespace PMReportsDB

    Public Class clsPMReportsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
