' Stand-in for the outside library PMFieldSecurity (see README): written from its callers in src/.

Namespace PMFieldSecurity

    Public Class clsPMFieldSecurity
        Inherits Global.DB.PMTable
    End Class

End Namespace
