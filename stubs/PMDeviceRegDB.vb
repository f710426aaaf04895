' Stand-in for the outside library PMDeviceRegDB (see README): written from its callers in src/.

Namespace PMDeviceRegDB

    Public Class clsPMDeviceRegDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
