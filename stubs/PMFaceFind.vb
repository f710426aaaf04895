' Stand-in for the outside library PMFaceFind (see README): written from its callers in src/.

Namespace PMFaceFind

    Public Class clsPMFaceFind
        Inherits Global.DB.PMTable
    End Class

End Namespace
