' Stand-in for the outside library PMOS (see README): written from its callers in src/.

Namespace PMOS

    Public Class clsPMOS
        Inherits Global.DB.PMTable
    End Class

End Namespace
