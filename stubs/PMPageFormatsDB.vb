' Stand-in for the outside library PMPageFormatsDB (see README): written from its callers in src/.

Namespace PMPageFormatsDB

    Public Class clsPMPageFormatsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
