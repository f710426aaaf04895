' Stand-in for the outside library PMObjCollDB (see README): written from its callers in src/.

Namespace PMObjCollDB

    Public Class clsPMObjCollDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
