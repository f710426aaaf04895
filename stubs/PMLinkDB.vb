' Stand-in for the outside library PMLinkDB (see README): written from its callers in src/.

Namespace PMLinkDB

    Public Class clsPMLinkDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
