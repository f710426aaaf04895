' Stand-in for the outside library PMFieldSecurityDB (see README): written from its callers in src/.

Namespace PMFieldSecurityDB

    Public Class clsPMFieldSecurityDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
