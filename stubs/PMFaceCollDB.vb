' Stand-in for the outside library PMFaceCollDB (see README): written from its callers in src/.

Namespace PMFaceCollDB

    Public Class clsPMFaceCollDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
