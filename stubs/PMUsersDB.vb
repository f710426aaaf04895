' Stand-in for the outside library PMUsersDB (see README): written from its callers in src/.

Namespace PMUsersDB

    Public Class clsPMUsersDB
        Inherits Global.DB.PMTable
    End Class

End Namespace
