' Stand-in for the outside library PMReportBlobsDB (see README): written from its callers in src/.

Namespace PMReportBlobsDB

    Public Class clsPMReportBlobsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
