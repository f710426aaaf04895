' Stand-in for the outside library PMSitesDB (see README): the sites table, written from its callers
' in src/ (Logon).

Namespace PMSitesDB

    Public Class clsPMSitesDB
        Inherits Global.DB.PMTable

        Private Const SITE_COLUMNS As String = "SELECT [SI_ID], [L_ID], [Code], [Description], [LocalGroup], [GlobalGroup], [LDAP], [ExpungeLabel] FROM sites "

        Public Function RetrieveByCode(ByVal SiteCode As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(SITE_COLUMNS & "WHERE [Code] = ?", Columns, Data, Count, SiteCode)
        End Function

        Public Function Retrieve(ByVal SI_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(SITE_COLUMNS & "WHERE [SI_ID] = ?", Columns, Data, Count, SI_ID)
        End Function

        ''' <summary>The site's captions for the lineup menu (Label, NewLabel) and its UseButtons flag.</summary>
        Public Function RetrieveLineupName(ByVal SiteCode As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [SI_ID], [Label], [NewLabel], [UseButtons] FROM sites WHERE [Code] = ?", Columns, Data, Count, SiteCode)
        End Function
    End Class

End Namespace
