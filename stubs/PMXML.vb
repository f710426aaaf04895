' Stand-in for the outside library PMXML (see README): written from its callers in src/.

Namespace PMXML

    Public Class clsPMXML
        Inherits Global.DB.PMTable
    End Class

End Namespace
