' Stand-in for the outside library PMSessionDB (see README): written from its callers in src/.

Namespace PMSessionDB

    Public Class clsPMSessionDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
