' Stand-in for the outside library PMChartDB (see README): written from its callers in src/.

Namespace PMChartDB

    Public Class clsPMChartDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
