' Stand-in for the outside library PMISGroup (see README): written from its callers in src/.

Namespace PMISGroup

    Public Class clsPMISGroup
        Inherits Global.DB.PMTable
    End Class

End Namespace
