' Stand-in for the outside library PMFRDB (see README): written from its callers in src/.

Namespace PMFRDB

    Public Class clsPMFRDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
