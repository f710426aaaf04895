' Stand-in for the outside library PMEventsDB (see README): written from its callers in src/.

Namespace PMEventsDB

    Public Class clsPMEventsDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
