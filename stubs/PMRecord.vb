' Stand-in for the outside library PMRecord (see README): written from its callers in src/.

Namespace PMRecord

    Public Class clsPMRecord
        Inherits Global.DB.PMTable
    End Class

End Namespace
