' Stand-in for the outside library PMSrchCustomDB (see README): written from its callers in src/.

Namespace PMSrchCustomDB

    Public Class clsPMSrchCustomDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
