' Stand-in for the outside library PMRecordDB (see README): written from its callers in src/.

Namespace PMRecordDB

    Public Class clsPMRecordDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
