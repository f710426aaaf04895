' Stand-in for the outside library PMReportsDB: the print layouts of a print type (table reports),
' for a records database and search mode or for all. Written from its callers in src/.

Namespace PMReportsDB

    Public Class clsPMReportsDB
        Inherits Global.DB.PMTable

        Private Const LayoutColumns As String =
            "SELECT [R_ID], [Identifier], [Description], [FileName], [CodeType], [Growth], [Width_Heighth_Ratio], [T_ID], " &
            "[NumObjectsPerPage], [Printer], [ReportFormatCode_ID], [ReportFormatCode], COALESCE([SM_ID], '') AS [SM_ID] " &
            "FROM reports WHERE [ReportType] = ? "
        Private Const LayoutOrder As String = "ORDER BY [Position], [Description]"

        ''' <summary>The layouts of ReportType for records database D_ID and search mode SM_ID (a NULL D_ID or SM_ID fits all).</summary>
        Public Function RetrieveTypeByD_IDMode(ByVal ReportType As String, ByVal D_ID As String, ByVal SM_ID As String,
                                               ByRef Fields() As String, ByRef Values() As String, ByRef Count As Integer) As Integer
            Return Query(LayoutColumns & "AND ([D_ID] IS NULL OR [D_ID] = CAST(? AS uuid)) " &
                         "AND (COALESCE([SM_ID], '') = '' OR upper(btrim([SM_ID], '{}')) = upper(btrim(?, '{}'))) " & LayoutOrder,
                         Fields, Values, Count, ReportType, Global.PMObjectDB.ObjectData.Id(D_ID), Global.PMObjectDB.ObjectData.Str(SM_ID))
        End Function

        ''' <summary>The layouts of ReportType for records database D_ID (a NULL D_ID fits all).</summary>
        Public Function RetrieveTypeByD_ID(ByVal ReportType As String, ByVal D_ID As String,
                                           ByRef Fields() As String, ByRef Values() As String, ByRef Count As Integer) As Integer
            Return Query(LayoutColumns & "AND ([D_ID] IS NULL OR [D_ID] = CAST(? AS uuid)) " & LayoutOrder,
                         Fields, Values, Count, ReportType, Global.PMObjectDB.ObjectData.Id(D_ID))
        End Function

        ''' <summary>All layouts of ReportType.</summary>
        Public Function RetrieveByType(ByVal ReportType As String, ByRef Fields() As String, ByRef Values() As String, ByRef Count As Integer) As Integer
            Return Query(LayoutColumns & LayoutOrder, Fields, Values, Count, ReportType)
        End Function
    End Class

End Namespace
