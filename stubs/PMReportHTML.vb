' Stand-in for the outside library PMReportHTML (see README): written from its callers in src/.

Namespace PMReportHTML

    Public Class clsPMReportHTML
        Inherits Global.DB.PMTable
    End Class

End Namespace
