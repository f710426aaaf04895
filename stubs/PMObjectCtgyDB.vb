' Stand-in for the outside library PMObjectCtgyDB (see README): image categories (table
' object_categories), written from its callers in src/ (Logon, Options, Lineup, LinkedImages, Crop,
' modLineupFunctions).

Namespace PMObjectCtgyDB

    Public Class clsPMObjectCtgyDB
        Inherits Global.DB.PMTable

        ''' <summary>The categories of the site with this code, and those of every site (SI_ID NULL).</summary>
        Public Function RetrieveAll(ByVal SiteCode As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT c.[C_ID], c.[Code], c.[Description], c.[Disabled], c.[SI_ID] FROM object_categories c " &
                         "WHERE c.[SI_ID] IS NULL OR c.[SI_ID] = (SELECT s.[SI_ID] FROM sites s WHERE s.[Code] = ?) " &
                         "ORDER BY c.[Disabled], c.[Code]", Columns, Data, Count, SiteCode)
        End Function

        ''' <summary>
        ''' After images were added to record R_ID of database D_ID: each of its images that has no
        ''' category is put in the front-face category (FaceFront), the one the pages work with.
        ''' </summary>
        Public Function ChangeRecord(ByVal D_ID As String, ByVal R_ID As String) As Integer
            Return Exec("UPDATE objects SET [C_ID] = (SELECT c.[C_ID] FROM object_categories c WHERE c.[Code] = 'FaceFront' AND c.[Disabled] <> 1 " &
                        "ORDER BY c.[SI_ID] NULLS FIRST LIMIT 1) WHERE [D_ID] = ? AND [R_ID] = ? AND [C_ID] IS NULL", D_ID, R_ID)
        End Function
    End Class

End Namespace
