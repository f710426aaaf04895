' Stand-in for the outside face engine PMFaceFind (see README): written from its callers in src/.
' clsPMFaceFind.FindFace ranks the gallery faces of a database against a face; FaceMatcher is the
' one pixel matcher behind it and behind the queued probe searches of PMFRDB.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO

Namespace PMFaceFind

    Public Class clsPMFaceFind
        Inherits Global.DB.PMTable

        ' Eye positions of the face passed to FindFace, as text; "0" or empty = not set.
        Public LeftEyeX As String = ""
        Public LeftEyeY As String = ""
        Public RightEyeX As String = ""
        Public RightEyeY As String = ""

        ''' <summary>
        ''' Ranks the front faces of database D_ID (only records the search SearchID finds when it is
        ''' above 0) by similarity to Face. Images gets their O_IDs, best first, 0-based.
        ''' </summary>
        Public Function FindFace(ByVal Face() As Byte, ByVal D_ID As String, ByVal SearchID As Integer, ByRef Images() As String, ByRef Count As Integer) As Integer
            Try
                Count = 0
                Images = New String() {}
                If Face Is Nothing OrElse Face.Length < 3 Then Return Fail("There is no face image to search with.")
                Dim sD_ID As String = PMFRDB.FRCommon.IdText(D_ID, "D_ID")
                Dim oRecords As HashSet(Of String) = Nothing
                If SearchID > 0 Then oRecords = PMFRDB.FRCommon.SearchRecords(Me, SearchID)
                Dim oProbe As New FaceMatcher.Face(Face, Num(LeftEyeX), Num(LeftEyeY), Num(RightEyeX), Num(RightEyeY))
                Dim oGallery As DataTable = FaceMatcher.Gallery(Me, Site, sD_ID)
                Dim oFound As List(Of FaceMatcher.Candidate) = FaceMatcher.Rank(oProbe, oGallery, oRecords)
                Images = oFound.ConvertAll(Function(c) c.O_ID).ToArray()
                Count = Images.Length
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Shared Function Num(ByVal Text As String) As Integer
            If IsNumeric(Text) Then Return CInt(Text)
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' The stand-in face engine. A face becomes a small grey grid: cut around the eyes, or the whole
    ''' image where neither face of a pair has eyes set (when only one has, the other one's eyes are
    ''' taken at the engine's fixed proportions). Two faces score 0..1000 from the mean difference of
    ''' their grids.
    ''' </summary>
    Friend NotInheritable Class FaceMatcher

        ' the one result type the engine produces
        Public Const ResultType As Integer = 1
        Public Const ResultTypeDesc As String = "Face Match"
        ' candidates kept per search
        Public Const MaxCandidates As Integer = 100

        Private Const GridWidth As Integer = 16
        Private Const GridHeight As Integer = 20
        ' a mean grey difference of this much (of 255) scores 0
        Private Const ZeroScoreDifference As Double = 64.0

        Public Class Candidate
            Public O_ID As String
            Public R_ID As String
            Public D_ID As String
            Public Score As Integer
        End Class

        ''' <summary>A face image with its eye positions (0 = not set) and its grids, made when needed.</summary>
        Public Class Face
            Private ReadOnly m_Image As Bitmap
            Private ReadOnly m_Eyes() As Integer
            Private m_Whole() As Double
            Private m_AroundEyes() As Double

            Public Sub New(ByVal Data() As Byte, ByVal LeftEyeX As Integer, ByVal LeftEyeY As Integer, ByVal RightEyeX As Integer, ByVal RightEyeY As Integer)
                Try
                    Using oStream As New MemoryStream(Data)
                        Using oImage As Image = Image.FromStream(oStream)
                            m_Image = New Bitmap(oImage)
                        End Using
                    End Using
                Catch ex As Exception
                    Throw New ApplicationException("The face image cannot be read as a picture.")
                End Try
                m_Eyes = {LeftEyeX, LeftEyeY, RightEyeX, RightEyeY}
            End Sub

            Public ReadOnly Property HasEyes As Boolean
                Get
                    Return Not ((m_Eyes(0) = 0 AndAlso m_Eyes(1) = 0) OrElse (m_Eyes(2) = 0 AndAlso m_Eyes(3) = 0))
                End Get
            End Property

            ''' <summary>The grid around the eyes (set, else at the fixed proportions), or of the whole image.</summary>
            Public Function Grid(ByVal AroundEyes As Boolean) As Double()
                If Not AroundEyes Then
                    If m_Whole Is Nothing Then m_Whole = MakeGrid(m_Image, New Rectangle(0, 0, m_Image.Width, m_Image.Height))
                    Return m_Whole
                End If
                If m_AroundEyes Is Nothing Then
                    Dim aiEyes() As Integer = m_Eyes
                    If Not HasEyes Then
                        aiEyes = New Integer(3) {}
                        FixedEyes(m_Image.Width, m_Image.Height, aiEyes(0), aiEyes(1), aiEyes(2), aiEyes(3))
                    End If
                    m_AroundEyes = MakeGrid(m_Image, FaceBox(m_Image.Width, m_Image.Height, aiEyes(0), aiEyes(1), aiEyes(2), aiEyes(3)))
                End If
                Return m_AroundEyes
            End Function
        End Class

        ''' <summary>The grey grid of part of an image, stretched to the full 0..255 range.</summary>
        Private Shared Function MakeGrid(ByVal Picture As Bitmap, ByVal Box As Rectangle) As Double()
            Dim oValues(GridWidth * GridHeight - 1) As Double
            Using oSmall As New Bitmap(GridWidth, GridHeight)
                Using oGraphics As Graphics = Graphics.FromImage(oSmall)
                    oGraphics.InterpolationMode = InterpolationMode.HighQualityBilinear
                    oGraphics.DrawImage(Picture, New Rectangle(0, 0, GridWidth, GridHeight), Box, GraphicsUnit.Pixel)
                End Using
                For y As Integer = 0 To GridHeight - 1
                    For x As Integer = 0 To GridWidth - 1
                        Dim c As Color = oSmall.GetPixel(x, y)
                        oValues(y * GridWidth + x) = 0.299 * c.R + 0.587 * c.G + 0.114 * c.B
                    Next
                Next
            End Using
            Dim dMin As Double = 255, dMax As Double = 0
            For Each d As Double In oValues
                dMin = Math.Min(dMin, d)
                dMax = Math.Max(dMax, d)
            Next
            If dMax - dMin > 1 Then
                For i As Integer = 0 To oValues.Length - 1
                    oValues(i) = (oValues(i) - dMin) * 255.0 / (dMax - dMin)
                Next
            End If
            Return oValues
        End Function

        ''' <summary>The part of the image around the eyes (all of it when they make no sensible box).</summary>
        Private Shared Function FaceBox(ByVal Width As Integer, ByVal Height As Integer, ByVal LeftEyeX As Integer, ByVal LeftEyeY As Integer, ByVal RightEyeX As Integer, ByVal RightEyeY As Integer) As Rectangle
            Dim oAll As New Rectangle(0, 0, Width, Height)
            Dim dEyes As Double = Math.Sqrt((RightEyeX - LeftEyeX) ^ 2 + (RightEyeY - LeftEyeY) ^ 2)
            If dEyes < 4 Then Return oAll
            Dim dCenterX As Double = (LeftEyeX + RightEyeX) / 2.0, dCenterY As Double = (LeftEyeY + RightEyeY) / 2.0
            Dim oBox As New Rectangle(CInt(dCenterX - 1.1 * dEyes), CInt(dCenterY - 1.0 * dEyes), CInt(2.2 * dEyes), CInt(2.75 * dEyes))
            oBox.Intersect(oAll)
            If oBox.Width < 4 OrElse oBox.Height < 4 Then Return oAll
            Return oBox
        End Function

        ''' <summary>0..1000: 1000 for equal grids, 0 from a mean difference of ZeroScoreDifference on.</summary>
        Public Shared Function Score(ByVal A() As Double, ByVal B() As Double) As Integer
            Dim dSum As Double = 0
            For i As Integer = 0 To A.Length - 1
                dSum += Math.Abs(A(i) - B(i))
            Next
            Dim dMean As Double = dSum / A.Length
            Return CInt(Math.Round(1000.0 * Math.Max(0.0, 1.0 - dMean / ZeroScoreDifference)))
        End Function

        ''' <summary>
        ''' The front faces of records (columns O_ID, R_ID, D_ID, Data and the eyes) of the databases of
        ''' a site (all sites when Site is empty), or of one database when D_ID is given.
        ''' </summary>
        Public Shared Function Gallery(ByVal Owner As Global.DB.PMTable, ByVal Site As String, Optional ByVal D_ID As String = "") As DataTable
            Dim sSql As String = "SELECT o.[O_ID], o.[R_ID], o.[D_ID], o.[Data], o.[LeftEyeX], o.[LeftEyeY], o.[RightEyeX], o.[RightEyeY] " &
                "FROM objects o JOIN object_categories c ON c.[C_ID] = o.[C_ID] " &
                "JOIN databases d ON d.[D_ID] = o.[D_ID] JOIN sites s ON s.[SI_ID] = d.[SI_ID] " &
                "WHERE c.[Code] = 'FaceFront' AND o.[R_ID] IS NOT NULL AND o.[Data] IS NOT NULL"
            Dim oArgs As New List(Of Object)
            If Len(D_ID) > 0 Then
                sSql &= " AND o.[D_ID] = CAST(? AS uuid)"
                oArgs.Add(D_ID)
            ElseIf Len(Site) > 0 Then
                sSql &= " AND upper(s.[Code]) = upper(?)"
                oArgs.Add(Site)
            End If
            Return PMFRDB.FRCommon.Table(Owner, sSql & " ORDER BY o.[O_ID]", oArgs.ToArray())
        End Function

        ''' <summary>
        ''' Scores every gallery face (only those of Records, by R_ID, when Records is given) against
        ''' the probe; best first, at most MaxCandidates. Unreadable gallery images are left out.
        ''' </summary>
        Public Shared Function Rank(ByVal Probe As Face, ByVal Faces As DataTable, Optional ByVal Records As HashSet(Of String) = Nothing) As List(Of Candidate)
            Dim oFound As New List(Of Candidate)
            For Each oRow As DataRow In Faces.Rows
                Dim sR_ID As String = Global.DB.PMTable.Text(oRow("R_ID"))
                If Records IsNot Nothing AndAlso Not Records.Contains(sR_ID) Then Continue For
                Dim oFace As Face
                Try
                    oFace = New Face(CType(oRow("Data"), Byte()), CInt(oRow("LeftEyeX")), CInt(oRow("LeftEyeY")), CInt(oRow("RightEyeX")), CInt(oRow("RightEyeY")))
                Catch ex As ApplicationException
                    Continue For
                End Try
                Dim bAroundEyes As Boolean = Probe.HasEyes OrElse oFace.HasEyes
                oFound.Add(New Candidate With {.O_ID = Global.DB.PMTable.Text(oRow("O_ID")), .R_ID = sR_ID,
                                               .D_ID = Global.DB.PMTable.Text(oRow("D_ID")), .Score = Score(Probe.Grid(bAroundEyes), oFace.Grid(bAroundEyes))})
            Next
            oFound.Sort(Function(a, b) If(a.Score <> b.Score, b.Score.CompareTo(a.Score), String.CompareOrdinal(a.O_ID, b.O_ID)))
            If oFound.Count > MaxCandidates Then oFound.RemoveRange(MaxCandidates, oFound.Count - MaxCandidates)
            Return oFound
        End Function

        ''' <summary>Eye finding of the stand-in: the eyes sit at fixed proportions of the image.</summary>
        Public Shared Sub FixedEyes(ByVal Width As Integer, ByVal Height As Integer, ByRef LeftEyeX As Integer, ByRef LeftEyeY As Integer, ByRef RightEyeX As Integer, ByRef RightEyeY As Integer)
            LeftEyeX = CInt(Width * 0.35)
            RightEyeX = CInt(Width * 0.65)
            LeftEyeY = CInt(Height * 0.42)
            RightEyeY = LeftEyeY
        End Sub
    End Class

End Namespace
