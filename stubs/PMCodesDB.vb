' Stand-in for the outside library PMCodesDB (see README): written from its callers in src/.

Namespace PMCodesDB

    Public Class clsPMCodesDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
