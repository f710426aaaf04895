' Stand-in for the outside library PMReportBlobsDB: gathers what one print run shows. A run has a
' numeric ReportId ("0" = nothing gathered); its images are rows of report_blobs (one a position),
' its named values rows of report_blob_values (position 0 = the whole report). Also writes the
' print activity. Written from its callers in src/.
Imports System.Data.Odbc

Namespace PMReportBlobsDB

    Public Class clsPMReportBlobsDB
        Inherits Global.DB.PMTable

        ''' <summary>Gathers the image O_ID at position 1 of a new run; its id comes back in ReportId ("0" when there is no such image).</summary>
        Public Function BlobsFillOne(ByVal O_ID As String, ByRef ReportId As String) As Integer
            Return FillObjects("SELECT 1, o.[O_ID], o.[R_ID], o.[D_ID], o.[Data] FROM objects o WHERE o.[O_ID] = CAST(? AS uuid)",
                               ReportId, True, Id(O_ID))
        End Function

        ''' <summary>
        ''' Gathers the image O_ID at Position of run ReportId (a new run when ReportId is "" or "0"),
        ''' replacing the image there; ReportId comes back ("0" when the run holds nothing).
        ''' </summary>
        Public Function BlobsFillOnePos(ByVal O_ID As String, ByVal Position As Integer, ByRef ReportId As String) As Integer
            Return FillObjects("SELECT CAST(? AS int), o.[O_ID], o.[R_ID], o.[D_ID], o.[Data] FROM objects o WHERE o.[O_ID] = CAST(? AS uuid)",
                               ReportId, False, Position, Id(O_ID))
        End Function

        ''' <summary>
        ''' Gathers the images of lineup OC_ID at their positions (an edited copy where there is one)
        ''' with the lineup's Identifier, Description and Narrative, into a new run.
        ''' </summary>
        Public Function BlobsFillGroup(ByVal OC_ID As String, ByRef ReportId As String) As Integer
            Dim nRc As Integer = FillObjects("SELECT i.[Position], src.[O_ID], src.[R_ID], src.[D_ID], img.[Data] " &
                                             "FROM object_collection_instances i " &
                                             "JOIN objects src ON src.[O_ID] = COALESCE(i.[O_ID], i.[InsertedO_ID]) " &
                                             "JOIN objects img ON img.[O_ID] = COALESCE(i.[ManipulatedO_ID], i.[InsertedO_ID], i.[O_ID]) " &
                                             "WHERE i.[OC_ID] = CAST(? AS uuid)", ReportId, True, Id(OC_ID))
            If nRc <> 0 OrElse ReportId = "0" Then Return nRc
            nRc = Exec("INSERT INTO report_blob_values ([ReportId], [Position], [Tag], [Value]) " &
                       "SELECT CAST(? AS int), 0, t.[Tag], t.[Value] FROM object_collections c, LATERAL (VALUES " &
                       "('LineupIdentifier', c.[Identifier]), ('LineupDescription', c.[Description]), ('LineupNarrative', c.[Narrative])) " &
                       "AS t([Tag], [Value]) WHERE c.[OC_ID] = CAST(? AS uuid) " &
                       "ON CONFLICT ([ReportId], [Position], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]", CInt(ReportId), Id(OC_ID))
            If nRc <> 0 Then Return nRc
            Return Exec("INSERT INTO report_blob_values ([ReportId], [Position], [Tag], [Value]) " &
                        "SELECT CAST(? AS int), i.[Position], 'Candidate', CAST(i.[Candidate] AS text) FROM object_collection_instances i " &
                        "WHERE i.[OC_ID] = CAST(? AS uuid) " &
                        "ON CONFLICT ([ReportId], [Position], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]", CInt(ReportId), Id(OC_ID))
        End Function

        ''' <summary>Gathers the images of record R_ID (of D_ID) in their order at positions 1, 2, ... of a new run.</summary>
        Public Function BlobsFillRecord(ByVal D_ID As String, ByVal R_ID As String, ByRef ReportId As String) As Integer
            Return FillObjects("SELECT CAST(row_number() OVER (ORDER BY o.[Position], o.[DT_Created]) AS int), o.[O_ID], o.[R_ID], o.[D_ID], o.[Data] " &
                               "FROM objects o WHERE o.[R_ID] = CAST(? AS uuid) AND (CAST(? AS uuid) IS NULL OR o.[D_ID] = CAST(? AS uuid))",
                               ReportId, True, Id(R_ID), Id(D_ID), Id(D_ID))
        End Function

        ''' <summary>Adds who prints and when (position 0): UserName, FirstName, LastName, Site, SiteDescription, PrintDate.</summary>
        Public Function BlobsFillUser(ByVal ReportId As String) As Integer
            Return Exec("INSERT INTO report_blob_values ([ReportId], [Position], [Tag], [Value]) " &
                        "SELECT CAST(? AS int), 0, t.[Tag], t.[Value] FROM (SELECT CAST(? AS text) AS [UserName], CAST(? AS text) AS [Site]) p " &
                        "LEFT JOIN users u ON u.[UserName] = p.[UserName] LEFT JOIN sites s ON s.[Code] = p.[Site], LATERAL (VALUES " &
                        "('UserName', p.[UserName]), ('FirstName', COALESCE(u.[FirstName], '')), ('LastName', COALESCE(u.[LastName], '')), " &
                        "('Site', p.[Site]), ('SiteDescription', COALESCE(s.[Description], '')), " &
                        "('PrintDate', to_char(now(), 'YYYY-MM-DD HH24:MI'))) AS t([Tag], [Value]) " &
                        "ON CONFLICT ([ReportId], [Position], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]",
                        RunId(ReportId), Str(UserName), Str(Site))
        End Function

        ''' <summary>
        ''' Adds, for each gathered image of a record, the record's field values (the code's
        ''' description for coded fields) and the image's category; and the layout Layout_ID's
        ''' Identifier and Description (position 0) as ReportIdentifier and ReportDescription.
        ''' </summary>
        Public Function BlobsFillData(ByVal Layout_ID As String, ByVal ReportId As String) As Integer
            Dim nRc As Integer = Exec("INSERT INTO report_blob_values ([ReportId], [Position], [Tag], [Value]) " &
                                      "SELECT b.[ReportId], b.[Position], rv.[Tag], COALESCE(cd.[Description], rv.[Value]) FROM report_blobs b " &
                                      "JOIN record_values rv ON rv.[R_ID] = b.[R_ID] " &
                                      "LEFT JOIN fields f ON f.[D_ID] = b.[D_ID] AND f.[Tag] = rv.[Tag] " &
                                      "LEFT JOIN codes cd ON cd.[CT_ID] = f.[CT_ID] AND cd.[Code] = rv.[Value] " &
                                      "WHERE b.[ReportId] = CAST(? AS int) " &
                                      "ON CONFLICT ([ReportId], [Position], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]", RunId(ReportId))
            If nRc <> 0 Then Return nRc
            nRc = Exec("INSERT INTO report_blob_values ([ReportId], [Position], [Tag], [Value]) " &
                       "SELECT b.[ReportId], b.[Position], 'ObjectCategory', COALESCE(c.[Description], '') FROM report_blobs b " &
                       "JOIN objects o ON o.[O_ID] = b.[O_ID] LEFT JOIN object_categories c ON c.[C_ID] = o.[C_ID] " &
                       "WHERE b.[ReportId] = CAST(? AS int) " &
                       "ON CONFLICT ([ReportId], [Position], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]", RunId(ReportId))
            If nRc <> 0 Then Return nRc
            Return Exec("INSERT INTO report_blob_values ([ReportId], [Position], [Tag], [Value]) " &
                        "SELECT CAST(? AS int), 0, t.[Tag], t.[Value] FROM reports r, LATERAL (VALUES " &
                        "('ReportIdentifier', r.[Identifier]), ('ReportDescription', r.[Description])) AS t([Tag], [Value]) " &
                        "WHERE r.[R_ID] = CAST(? AS uuid) " &
                        "ON CONFLICT ([ReportId], [Position], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]", RunId(ReportId), Id(Layout_ID))
        End Function

        ''' <summary>The number of images gathered for run ReportId.</summary>
        Public Function RetrieveCount(ByVal ReportId As Integer, ByRef Count As Integer) As Integer
            Try
                Count = CInt(Value("SELECT COUNT(*) FROM report_blobs WHERE [ReportId] = ?", ReportId))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Logs an ObjectPrint action for each image of run ReportId.</summary>
        Public Function ActivityInsert(ByVal ReportId As String) As Integer
            Return Exec("INSERT INTO log ([Site], [UserName], [Action], [O_ID], [Reason]) " &
                        "SELECT ?, ?, 'ObjectPrint', '{' || upper(CAST([O_ID] AS text)) || '}', 'Report ' || CAST([ReportId] AS text) " &
                        "FROM report_blobs WHERE [ReportId] = CAST(? AS int) AND [O_ID] IS NOT NULL ORDER BY [Position]",
                        Str(Site), Str(UserName), RunId(ReportId))
        End Function

        ''' <summary>Records that run ReportId is printed with layout ReportDescription; the new print id comes back in PrintId.</summary>
        Public Function PrintActivityInsert(ByVal ReportId As String, ByVal ReportDescription As String, ByVal PrintDescription As String,
                                            ByVal Comment As String, ByRef PrintId As String) As Integer
            Try
                PrintId = CStr(Value("INSERT INTO print_activity ([ReportId], [ReportDescription], [PrintDescription], [Comment], [Site], [UserName]) " &
                                     "VALUES (CAST(? AS int), ?, ?, ?, ?, ?) RETURNING [PrintId]",
                                     RunId(ReportId), Str(ReportDescription), Str(PrintDescription), Str(Comment), Str(Site), Str(UserName)))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Deletes what was gathered for run ReportId.</summary>
        Public Function BlobsEmpty(ByVal ReportId As String) As Integer
            If Not IsNumeric(ReportId) Then Return Fail("Invalid report id '" & ReportId & "'.")
            Dim nRc As Integer = Exec("DELETE FROM report_blob_values WHERE [ReportId] = ?", CInt(ReportId))
            If nRc <> 0 Then Return nRc
            Return Exec("DELETE FROM report_blobs WHERE [ReportId] = ?", CInt(ReportId))
        End Function

        ' Inserts the rows (Position, O_ID, R_ID, D_ID, Data) of Sql into run ReportId - a new run
        ' when NewRun or ReportId is not a run yet - and gives back its id, "0" when it holds nothing.
        Private Function FillObjects(ByVal Sql As String, ByRef ReportId As String, ByVal NewRun As Boolean, ByVal ParamArray Args() As Object) As Integer
            Try
                Dim nRun As Integer = 0
                If Not NewRun AndAlso IsNumeric(ReportId) Then nRun = CInt(ReportId)
                If nRun <= 0 Then nRun = CInt(Value("SELECT nextval('report_id_seq')"))
                Dim oArgs As New List(Of Object)({nRun, Str(Site), Str(UserName)})
                oArgs.AddRange(Args)
                Dim nRc As Integer = Exec("INSERT INTO report_blobs ([ReportId], [Site], [UserName], [Position], [O_ID], [R_ID], [D_ID], [Data]) " &
                                          "SELECT CAST(? AS int), ?, ?, q.* FROM (" & Sql & ") q " &
                                          "ON CONFLICT ([ReportId], [Position]) DO UPDATE SET [O_ID] = EXCLUDED.[O_ID], [R_ID] = EXCLUDED.[R_ID], " &
                                          "[D_ID] = EXCLUDED.[D_ID], [Data] = EXCLUDED.[Data]", oArgs.ToArray())
                If nRc <> 0 Then Return nRc
                ReportId = IIf(CInt(Value("SELECT COUNT(*) FROM report_blobs WHERE [ReportId] = ?", nRun)) > 0, CStr(nRun), "0")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' A run id argument: the number, or 0 for none.
        Private Shared Function RunId(ByVal ReportId As String) As Integer
            If IsNumeric(ReportId) Then Return CInt(ReportId)
            Return 0
        End Function

        Private Shared Function Id(ByVal Value As String) As Object
            Return Global.PMObjectDB.ObjectData.Id(Value)
        End Function

        Private Shared Function Str(ByVal Value As Object) As String
            Return Global.PMObjectDB.ObjectData.Str(Value)
        End Function
    End Class

End Namespace
