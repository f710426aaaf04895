' Stand-in for the outside library PMAddressDB (see README): written from its callers in src/.

Namespace PMAddressDB

    Public Class clsPMAddressDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
