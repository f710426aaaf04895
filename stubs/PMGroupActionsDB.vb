' Stand-in for the outside library PMGroupActionsDB (see README): written from its callers in src/.

Namespace PMGroupActionsDB

    Public Class clsPMGroupActionsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
