' Stand-in for the outside library PMThumbnailTypeDB (see README): written from its callers in src/.

Namespace PMThumbnailTypeDB

    Public Class clsPMThumbnailTypeDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
