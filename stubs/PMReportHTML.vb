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
                ReadRun(ReportId, ImagesPhysPath, ImagesSubPath, oReport, oRows)

                Dim nPerPage As Integer = PageCount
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
                                                            oHtml.Append(Fill(oBlock.Groups(1).Value, oPage(i), oReport, oPage))
                                                        Next
                                                        Return oHtml.ToString()
                                                    End Function)
                PageOffset = nOffset
                PageCount = nPerPage
                Return Fill(sLayout, Nothing, oReport, oPage)
            Catch ex As Exception
                Fail(ex)
                Throw New ApplicationException("Report could not be made: " & ex.Message, ex)
            End Try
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
                            oRow("Image") = ImageSource(CType(oReader.GetValue(4), Byte()), ReportId, nPosition, ImagesPhysPath, ImagesSubPath)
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

        ' The src of an image: a data: URL (HideImage), else a file written under ImagesPhysPath.
        Private Function ImageSource(ByVal Image() As Byte, ByVal ReportId As Integer, ByVal Position As Integer,
                                     ByVal ImagesPhysPath As String, ByVal ImagesSubPath As String) As String
            Dim sMime As String = Global.PMObjectDB.ObjectData.MimeType(Image)
            If HideImage Then Return "data:" & sMime & ";base64," & Convert.ToBase64String(Image)
            Dim sName As String = "rpt" & ReportId & "_" & Position & "." & sMime.Substring(6).Replace("jpeg", "jpg")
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
