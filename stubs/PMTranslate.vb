' Stand-in for the outside library PMTranslate (see README): written from its callers in src/.

Namespace PMTranslate

    Public Class clsPMTranslate
        Inherits Global.DB.PMTable
    End Class

End Namespace
