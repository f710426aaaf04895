' Stand-in for the outside library PMReportHTML: makes one page of HTML from a layout file and the
' data a print run gathered (PMReportBlobsDB). Written from its callers in src/.
'
' A layout is a plain HTML file with placeholders {{Name}} (values are HTML-encoded; an unknown
' name gives ""):
' - The part between <!--ROW--> and <!--/ROW--> is repeated for each image of the page. In it
'   (and only these): {{Image}} (the image's src), {{Position}}, {{Index}} (1.. on the page),
'   {{O_ID}}, {{R_ID}}, {{D_ID}} and the values gathered for that image (its record's field tags,
'   ObjectCategory, Candidate).
' - Anywhere: {{Name:n}} is Name of the n-th image of the page (layouts that place images
'   themselves, e.g. two side by side); the report's values (UserName, FirstName, LastName, Site,
'   SiteDescription, PrintDate, ReportIdentifier, ReportDescription, LineupIdentifier,
'   LineupDescription, LineupNarrative); ReportId, Count, Offset, PerPage, Page, Pages, Parameter1.
' Images per page: PageCount when above 0, else NumObjectsPerPage of the layout's row in reports
' (by file name), else the highest n of {{Name:n}}, else all images.
' A case report (FRSession: ReportId 0, Parameter1 = the case's SS_ID) gathers nothing beforehand:
' its one page has a row for each probe of the case ({{Image}}, {{Position}}, {{FP_ID}}, {{O_ID}},
' {{Comment}}, {{SearchStatus}}, {{ResultCount}}, {{BestScore}}), and inside a row the part
' between <!--RESULT--> and <!--/RESULT--> is repeated for each of the probe's best five face-match
' results ({{Pos}}, {{Score}}, {{Image}}, {{O_ID}}, {{R_ID}}, {{D_ID}} and the result record's
' field values). The report's values are CaseId, CaseDescription, SecondaryDesc, Requester,
' RequestAgency, InvestigativeLead, CaseCreated, CaseOwner, UserName, Site and PrintDate.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.Odbc

Namespace PMReportHTML

    Public Class clsPMReportHTML
        Inherits Global.DB.PMTable

        ''' <summary>
        ''' True: the images are written into the page itself (data: URLs), so no image file is left
        ''' under the images folder. False: each image is written to ImagesPhysPath as
        ''' rpt[ReportId]_[Position] and referenced through ImagesSubPath.
        ''' </summary>
        Public HideImage As Boolean

        ''' <summary>A value the layout may show as {{Parameter1}} (the FR session id for FRSession prints).</summary>
        Public Parameter1 As String = ""

        Private Shared ReadOnly Placeholder As New Regex("\{\{([A-Za-z0-9_]+)(?::([0-9]+))?\}\}")
        Private Shared ReadOnly RowBlock As New Regex("<!--ROW-->(.*?)<!--/ROW-->", RegexOptions.Singleline)
        Private Shared ReadOnly ResultBlock As New Regex("<!--RESULT-->(.*?)<!--/RESULT-->", RegexOptions.Singleline)

        ' the results shown under each probe of a case report
        Private Const CaseResults As Integer = 5

        ''' <summary>
        ''' The HTML of the page of run ReportId that starts at image PageOffset, laid out by the file
        ''' LayoutFullPath. PageOffset comes back moved onto a page start within the run, PageCount as
        ''' the number of images a page holds. Throws (with LastError set) when it cannot.
        ''' </summary>
        Public Function ProcessReport(ByVal ReportId As Integer, ByRef PageOffset As Integer, ByVal LayoutFullPath As String,
                                      ByVal ImagesPhysPath As String, ByVal ImagesSubPath As String, ByRef PageCount As Integer) As String
            Try
                Dim sLayout As String = File.ReadAllText(LayoutFullPath)
                Dim oReport As Dictionary(Of String, String) = Nothing
                Dim oRows As List(Of Dictionary(Of String, String)) = Nothing
                Dim oResults As New Dictionary(Of Dictionary(Of String, String), List(Of Dictionary(Of String, String)))
                Dim bCase As Boolean = ReportId = 0 AndAlso Global.PMObjectDB.ObjectData.Id(Parameter1) IsNot Nothing
                If bCase Then
                    ReadCase(Parameter1.Trim(), ImagesPhysPath, ImagesSubPath, oReport, oRows, oResults)
                Else
                    ReadRun(ReportId, ImagesPhysPath, ImagesSubPath, oReport, oRows)
                End If

                ' a case is one item on one page, whatever it holds
                Dim nPerPage As Integer = If(bCase, Math.Max(1, oRows.Count), PageCount)
                If nPerPage <= 0 Then nPerPage = LayoutPerPage(Path.GetFileName(LayoutFullPath))
                If nPerPage <= 0 Then
                    For Each oMatch As Match In Placeholder.Matches(sLayout)
                        If oMatch.Groups(2).Success Then nPerPage = Math.Max(nPerPage, CInt(oMatch.Groups(2).Value))
                    Next
                End If
                If nPerPage <= 0 Then nPerPage = Math.Max(1, oRows.Count)

                Dim nOffset As Integer = Math.Max(0, PageOffset)
                If nOffset >= oRows.Count Then nOffset = Math.Max(0, ((oRows.Count - 1) \ nPerPage) * nPerPage)
                Dim oPage As List(Of Dictionary(Of String, String)) = oRows.GetRange(nOffset, Math.Min(nPerPage, oRows.Count - nOffset))

                oReport("ReportId") = CStr(ReportId)
                oReport("Count") = CStr(oRows.Count)
                oReport("Offset") = CStr(nOffset)
                oReport("PerPage") = CStr(nPerPage)
                oReport("Page") = CStr(nOffset \ nPerPage + 1)
                oReport("Pages") = CStr(Math.Max(1, (oRows.Count + nPerPage - 1) \ nPerPage))
                oReport("Parameter1") = Global.PMObjectDB.ObjectData.Str(Parameter1)

                ' the repeated part, once for each image of the page
                sLayout = RowBlock.Replace(sLayout, Function(oBlock As Match)
                                                        Dim oHtml As New StringBuilder()
                                                        For i As Integer = 0 To oPage.Count - 1
                                                            oPage(i)("Index") = CStr(i + 1)
                                                            Dim oRowResults As List(Of Dictionary(Of String, String)) = Nothing
                                                            oResults.TryGetValue(oPage(i), oRowResults)
                                                            oHtml.Append(FillRow(oBlock.Groups(1).Value, oPage(i), oRowResults, oReport, oPage))
                                                        Next
                                                        Return oHtml.ToString()
                                                    End Function)
                PageOffset = nOffset
                PageCount = If(bCase, 1, nPerPage)
                Return Fill(sLayout, Nothing, oReport, oPage)
            Catch ex As Exception
                Fail(ex)
                Throw New ApplicationException("Report could not be made: " & ex.Message, ex)
            End Try
        End Function

        ' A repeated part for Row: its <!--RESULT--> parts once for each of Results, the rest from Row.
        Private Shared Function FillRow(ByVal Block As String, ByVal Row As Dictionary(Of String, String), ByVal Results As List(Of Dictionary(Of String, String)),
                                        ByVal Report As Dictionary(Of String, String), ByVal Page As List(Of Dictionary(Of String, String))) As String
            Dim oHtml As New StringBuilder()
            Dim nAt As Integer = 0
            For Each oMatch As Match In ResultBlock.Matches(Block)
                oHtml.Append(Fill(Block.Substring(nAt, oMatch.Index - nAt), Row, Report, Page))
                If Results IsNot Nothing Then
                    For Each oResult As Dictionary(Of String, String) In Results
                        oHtml.Append(Fill(oMatch.Groups(1).Value, oResult, Report, Page))
                    Next
                End If
                nAt = oMatch.Index + oMatch.Length
            Next
            oHtml.Append(Fill(Block.Substring(nAt), Row, Report, Page))
            Return oHtml.ToString()
        End Function

        ' Replaces the placeholders of Text: Name:n from the n-th image of the page, else Name from
        ' Row (when inside the repeated part), else from the report's values.
        Private Shared Function Fill(ByVal Text As String, ByVal Row As Dictionary(Of String, String), ByVal Report As Dictionary(Of String, String),
                                     ByVal Page As List(Of Dictionary(Of String, String))) As String
            Return Placeholder.Replace(Text, Function(oMatch As Match)
                                                 Dim sName As String = oMatch.Groups(1).Value
                                                 Dim sValue As String = Nothing
                                                 If oMatch.Groups(2).Success Then
                                                     Dim n As Integer = CInt(oMatch.Groups(2).Value)
                                                     If n >= 1 AndAlso n <= Page.Count Then Page(n - 1).TryGetValue(sName, sValue)
                                                 ElseIf Row IsNot Nothing Then
                                                     Row.TryGetValue(sName, sValue)
                                                 Else
                                                     Report.TryGetValue(sName, sValue)
                                                 End If
                                                 ' an image src is a URL already (a data: URL or a path)
                                                 If sName = "Image" Then Return Global.PMObjectDB.ObjectData.Str(sValue)
                                                 Return System.Web.HttpUtility.HtmlEncode(Global.PMObjectDB.ObjectData.Str(sValue))
                                             End Function)
        End Function

        ' Reads the run: the report's values (position 0) and, in position order, each image with its values.
        Private Sub ReadRun(ByVal ReportId As Integer, ByVal ImagesPhysPath As String, ByVal ImagesSubPath As String,
                            ByRef Report As Dictionary(Of String, String), ByRef Rows As List(Of Dictionary(Of String, String)))
            Report = New Dictionary(Of String, String)
            Rows = New List(Of Dictionary(Of String, String))
            Dim oByPosition As New Dictionary(Of Integer, Dictionary(Of String, String))
            Using oConn As OdbcConnection = Connect()
                Using oReader As OdbcDataReader = Command(oConn, "SELECT [Position], [O_ID], [R_ID], [D_ID], [Data] FROM report_blobs " &
                                                          "WHERE [ReportId] = ? ORDER BY [Position]", New Object() {ReportId}).ExecuteReader()
                    While oReader.Read()
                        Dim nPosition As Integer = CInt(oReader.GetValue(0))
                        Dim oRow As New Dictionary(Of String, String)
                        oRow("Position") = CStr(nPosition)
                        oRow("O_ID") = Text(oReader.GetValue(1))
                        oRow("R_ID") = Text(oReader.GetValue(2))
                        oRow("D_ID") = Text(oReader.GetValue(3))
                        oRow("Image") = ""
                        If Not IsDBNull(oReader.GetValue(4)) Then
                            oRow("Image") = ImageSource(CType(oReader.GetValue(4), Byte()), "rpt" & ReportId & "_" & nPosition, ImagesPhysPath, ImagesSubPath)
                        End If
                        Rows.Add(oRow)
                        oByPosition(nPosition) = oRow
                    End While
                End Using
                Using oReader As OdbcDataReader = Command(oConn, "SELECT [Position], [Tag], [Value] FROM report_blob_values WHERE [ReportId] = ?",
                                                          New Object() {ReportId}).ExecuteReader()
                    While oReader.Read()
                        Dim nPosition As Integer = CInt(oReader.GetValue(0))
                        Dim sTag As String = CStr(oReader.GetValue(1))
                        If nPosition = 0 Then
                            Report(sTag) = Text(oReader.GetValue(2))
                        ElseIf oByPosition.ContainsKey(nPosition) AndAlso Not oByPosition(nPosition).ContainsKey(sTag) Then
                            oByPosition(nPosition)(sTag) = Text(oReader.GetValue(2))
                        End If
                    End While
                End Using
            End Using
        End Sub

        ' Reads case SS_ID for a case report: its values, a row for each probe, and each probe's best
        ' face-match results (images removed from review left out) with their records' values.
        Private Sub ReadCase(ByVal SS_ID As String, ByVal ImagesPhysPath As String, ByVal ImagesSubPath As String,
                             ByRef Report As Dictionary(Of String, String), ByRef Rows As List(Of Dictionary(Of String, String)),
                             ByVal Results As Dictionary(Of Dictionary(Of String, String), List(Of Dictionary(Of String, String))))
            Report = New Dictionary(Of String, String)
            Rows = New List(Of Dictionary(Of String, String))
            Dim sKey As String = SS_ID.Trim("{"c, "}"c)
            Dim sBest As String = "SELECT r.[FP_ID], r.[Pos], r.[Score], r.[O_ID], r.[R_ID], r.[D_ID], " &
                                 "row_number() OVER (PARTITION BY r.[FP_ID] ORDER BY r.[Pos]) AS [N] " &
                                 "FROM fr_results r JOIN fr_probes p ON p.[FP_ID] = r.[FP_ID] " &
                                 "WHERE p.[SS_ID] = CAST(? AS uuid) AND r.[DF_ID] IS NULL AND r.[ResultType] = ? " &
                                 "AND NOT EXISTS (SELECT 1 FROM fr_removed_images x WHERE x.[SS_ID] = p.[SS_ID] AND x.[O_ID] = r.[O_ID])"
            Dim oArgs() As Object = {SS_ID, Global.PMFaceFind.FaceMatcher.ResultType}
            Using oConn As OdbcConnection = Connect()
                Using oReader As OdbcDataReader = Command(oConn, "SELECT s.[Id], s.[Description], s.[SecondaryDesc], s.[Requester], s.[RequestAgency], " &
                                                          "s.[InvestigativeLead], s.[DT_Created], u.[UserName] FROM fr_sessions s " &
                                                          "LEFT JOIN users u ON u.[U_ID] = s.[U_ID] WHERE s.[SS_ID] = CAST(? AS uuid)", New Object() {SS_ID}).ExecuteReader()
                    If Not oReader.Read() Then Throw New ApplicationException("The case was not found.")
                    Dim sNames() As String = {"CaseId", "CaseDescription", "SecondaryDesc", "Requester", "RequestAgency", "InvestigativeLead", "CaseCreated", "CaseOwner"}
                    For i As Integer = 0 To sNames.Length - 1
                        Report(sNames(i)) = Text(oReader.GetValue(i))
                    Next
                End Using
                Report("UserName") = Global.PMObjectDB.ObjectData.Str(UserName)
                Report("Site") = Global.PMObjectDB.ObjectData.Str(Site)
                Report("PrintDate") = DateTime.Now.ToString("yyyy-MM-dd HH:mm")

                Dim oByProbe As New Dictionary(Of String, List(Of Dictionary(Of String, String)))
                Using oReader As OdbcDataReader = Command(oConn, "SELECT p.[FP_ID], p.[O_ID], p.[Comment], o.[Data], " &
                                                          "(SELECT s.[Status] FROM fr_searches s WHERE s.[FP_ID] = p.[FP_ID] ORDER BY s.[SEARCH_ID] DESC LIMIT 1), " &
                                                          "(SELECT COUNT(*) FROM (" & sBest & ") t WHERE t.[FP_ID] = p.[FP_ID]), " &
                                                          "(SELECT max(t.[Score]) FROM (" & sBest & ") t WHERE t.[FP_ID] = p.[FP_ID]) " &
                                                          "FROM fr_probes p JOIN objects o ON o.[O_ID] = p.[O_ID] " &
                                                          "WHERE p.[SS_ID] = CAST(? AS uuid) ORDER BY p.[Position], p.[DT_Created]",
                                                          New Object() {SS_ID, oArgs(1), SS_ID, oArgs(1), SS_ID}).ExecuteReader()
                    While oReader.Read()
                        Dim oRow As New Dictionary(Of String, String)
                        oRow("Position") = CStr(Rows.Count + 1)
                        oRow("FP_ID") = Text(oReader.GetValue(0))
                        oRow("O_ID") = Text(oReader.GetValue(1))
                        oRow("Comment") = Text(oReader.GetValue(2))
                        oRow("Image") = If(IsDBNull(oReader.GetValue(3)), "",
                                           ImageSource(CType(oReader.GetValue(3), Byte()), "case" & sKey & "_" & Rows.Count + 1, ImagesPhysPath, ImagesSubPath))
                        oRow("SearchStatus") = Text(oReader.GetValue(4))
                        oRow("ResultCount") = Text(oReader.GetValue(5))
                        oRow("BestScore") = Text(oReader.GetValue(6))
                        Rows.Add(oRow)
                        Results(oRow) = New List(Of Dictionary(Of String, String))
                        oByProbe(oRow("FP_ID")) = Results(oRow)
                    End While
                End Using

                Dim oByResult As New Dictionary(Of String, Dictionary(Of String, String))
                Using oReader As OdbcDataReader = Command(oConn, "SELECT t.[FP_ID], t.[Pos], t.[Score], t.[O_ID], t.[R_ID], t.[D_ID], o.[Data] " &
                                                          "FROM (" & sBest & ") t JOIN objects o ON o.[O_ID] = t.[O_ID] WHERE t.[N] <= ? ORDER BY t.[FP_ID], t.[Pos]",
                                                          New Object() {SS_ID, oArgs(1), CaseResults}).ExecuteReader()
                    While oReader.Read()
                        Dim sFP_ID As String = Text(oReader.GetValue(0))
                        If Not oByProbe.ContainsKey(sFP_ID) Then Continue While
                        Dim oResult As New Dictionary(Of String, String)
                        oResult("Pos") = Text(oReader.GetValue(1))
                        oResult("Score") = Text(oReader.GetValue(2))
                        oResult("O_ID") = Text(oReader.GetValue(3))
                        oResult("R_ID") = Text(oReader.GetValue(4))
                        oResult("D_ID") = Text(oReader.GetValue(5))
                        oResult("Image") = If(IsDBNull(oReader.GetValue(6)), "",
                                              ImageSource(CType(oReader.GetValue(6), Byte()), "case" & sKey & "_" & sFP_ID.Trim("{"c, "}"c) & "_" & oResult("Pos"), ImagesPhysPath, ImagesSubPath))
                        oByProbe(sFP_ID).Add(oResult)
                        oByResult(sFP_ID & "|" & oResult("Pos")) = oResult
                    End While
                End Using

                ' the result records' field values (the code's description for coded fields)
                Using oReader As OdbcDataReader = Command(oConn, "SELECT t.[FP_ID], t.[Pos], rv.[Tag], COALESCE(cd.[Description], rv.[Value]) " &
                                                          "FROM (" & sBest & ") t JOIN record_values rv ON rv.[R_ID] = t.[R_ID] " &
                                                          "LEFT JOIN fields f ON f.[D_ID] = t.[D_ID] AND f.[Tag] = rv.[Tag] " &
                                                          "LEFT JOIN codes cd ON cd.[CT_ID] = f.[CT_ID] AND cd.[Code] = rv.[Value] WHERE t.[N] <= ?",
                                                          New Object() {SS_ID, oArgs(1), CaseResults}).ExecuteReader()
                    While oReader.Read()
                        Dim oResult As Dictionary(Of String, String) = Nothing
                        If oByResult.TryGetValue(Text(oReader.GetValue(0)) & "|" & Text(oReader.GetValue(1)), oResult) AndAlso
                           Not oResult.ContainsKey(CStr(oReader.GetValue(2))) Then
                            oResult(CStr(oReader.GetValue(2))) = Text(oReader.GetValue(3))
                        End If
                    End While
                End Using
            End Using
        End Sub

        ' The src of an image: a data: URL (HideImage), else the file Name written under ImagesPhysPath.
        Private Function ImageSource(ByVal Image() As Byte, ByVal Name As String, ByVal ImagesPhysPath As String, ByVal ImagesSubPath As String) As String
            Dim sMime As String = Global.PMObjectDB.ObjectData.MimeType(Image)
            If HideImage Then Return "data:" & sMime & ";base64," & Convert.ToBase64String(Image)
            Dim sName As String = Name & "." & sMime.Substring(6).Replace("jpeg", "jpg")
            File.WriteAllBytes(Path.Combine(ImagesPhysPath, sName), Image)
            Return ImagesSubPath & sName
        End Function

        ' NumObjectsPerPage of the layout file's row in reports; 0 when there is none.
        Private Function LayoutPerPage(ByVal FileName As String) As Integer
            Dim oValue As Object = Value("SELECT [NumObjectsPerPage] FROM reports WHERE lower([FileName]) = lower(?) ORDER BY [Position] LIMIT 1", FileName)
            If oValue Is Nothing Then Return 0
            Return CInt(oValue)
        End Function
    End Class

End Namespace
