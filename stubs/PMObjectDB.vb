' Stand-in for the outside library PMObjectDB: image objects (table objects) - insert, read back,
' replace, thumbnails (table thumbnails, made from the image when none is stored) and the image
' views of a record. Written from its callers in src/.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

Namespace PMObjectDB

    Public Class clsPMObjectDB
        Inherits Global.DB.PMTable

        ''' <summary>The success return code (InsertFace imports it from this class).</summary>
        Public Const PMOKAY As Integer = 0

        ' The object's describing columns, in the order Retrieve returns them.
        Private Const ObjectColumns As String =
            "o.[O_ID], o.[R_ID], o.[D_ID], o.[C_ID], c.[Code] AS [ObjectCategoryCode], o.[ObjectType] AS [ObjectTypeCode], " &
            "o.[ObjectStatusCode], o.[ImportTypeCode], o.[ImportMethodCode], o.[CompressionCode], o.[ObjectFormatCode], " &
            "o.[Format], o.[Position], o.[LeftEyeX], o.[LeftEyeY], o.[RightEyeX], o.[RightEyeY], o.[F_ID], o.[Parent_O_ID], " &
            "o.[UserName], o.[DT_Created]"

        ''' <summary>
        ''' Reads one object. Columns/Values describe it (one row, stride UBound(Columns)); Data(0) is
        ''' the image as Byte(). An unknown id, or an object without image data, gives Count 0.
        ''' </summary>
        Public Function Retrieve(ByVal O_ID As String, ByRef Columns() As String, ByRef Values() As String, ByRef Data() As Object, ByRef Count As Integer) As Integer
            Return ReadObject("SELECT " & ObjectColumns & ", o.[Data] AS [Blob] FROM objects o " &
                              "LEFT JOIN object_categories c ON c.[C_ID] = o.[C_ID] " &
                              "WHERE o.[O_ID] = CAST(? AS uuid) AND o.[Data] IS NOT NULL", O_ID, Columns, Values, Data, Count)
        End Function

        ''' <summary>
        ''' Reads the thumbnail of the full object O_ID, in the shape of Retrieve. The newest stored
        ''' thumbnail is used; without one, a JPEG of the default thumbnail size is made from the
        ''' image and stored.
        ''' </summary>
        Public Function ThumbnailRetrieveFullOID(ByVal O_ID As String, ByRef Columns() As String, ByRef Values() As String, ByRef Data() As Object, ByRef Count As Integer) As Integer
            Try
                Dim sId As Object = ObjectData.Id(O_ID)
                Dim nStored As Object = Value("SELECT COUNT(*) FROM thumbnails WHERE [O_ID] = CAST(? AS uuid)", sId)
                If CInt(nStored) = 0 Then
                    Dim nRc As Integer = MakeThumbnail(sId)
                    If nRc <> 0 Then Return nRc
                End If
            Catch ex As Exception
                Return Fail(ex)
            End Try
            Return ReadObject("SELECT o.[O_ID], t.[TO_ID], t.[ThumbnailType_ID], 'Image' AS [ObjectTypeCode], 'JPEG' AS [CompressionCode], " &
                              "'JFIF' AS [ObjectFormatCode], t.[DT_Created], t.[Data] AS [Blob] FROM thumbnails t " &
                              "JOIN objects o ON o.[O_ID] = t.[O_ID] WHERE t.[O_ID] = CAST(? AS uuid) " &
                              "ORDER BY t.[DT_Created] DESC LIMIT 1", O_ID, Columns, Values, Data, Count)
        End Function

        ''' <summary>
        ''' Stores a new object that belongs to no record (probe, inserted face, edited copy). The
        ''' new id comes back in O_ID, unbraced (callers name files images/{O_ID}.0.jpg).
        ''' Parent_O_ID is the object an edited copy was made from. Callers pass "" and 0 for the
        ''' four values after Context, which this store does not keep.
        ''' </summary>
        Public Function InsertLlNoSecurity(ByVal Data() As Byte, ByVal ObjectTypeCode As String, ByVal ObjectStatusCode As String,
                                           ByVal ImportTypeCode As String, ByVal ImportMethodCode As String, ByVal CompressionCode As String,
                                           ByVal ObjectFormatCode As String, ByVal Position As Integer, ByRef Context As String,
                                           ByVal Text1 As String, ByVal Text2 As String, ByVal Number1 As Integer, ByVal Number2 As Integer,
                                           ByVal Parent_O_ID As String, ByRef O_ID As String) As Integer
            Return InsertObject(Nothing, Nothing, Nothing, Nothing, Data, ObjectTypeCode, ObjectStatusCode, ImportTypeCode,
                                ImportMethodCode, CompressionCode, ObjectFormatCode, Position, Parent_O_ID, O_ID)
        End Function

        ''' <summary>
        ''' Stores a new object of record R_ID in database D_ID (the record must exist there). F_ID is
        ''' the image field; FieldData, when it names an object category (code or C_ID), sets the
        ''' category. Position 0 takes the next position of the record. The new id comes back in O_ID.
        ''' </summary>
        Public Function Insert(ByVal D_ID As String, ByVal R_ID As String, ByVal F_ID As String, ByVal FieldData As String,
                               ByVal Data() As Byte, ByVal ObjectTypeCode As String, ByVal ObjectStatusCode As String,
                               ByVal ImportTypeCode As String, ByVal ImportMethodCode As String, ByVal CompressionCode As String,
                               ByVal ObjectFormatCode As String, ByVal Position As Integer, ByRef Context As String,
                               ByVal Text1 As String, ByVal Text2 As String, ByVal Number1 As Integer, ByVal Number2 As Integer,
                               ByVal Parent_O_ID As String, ByRef O_ID As String) As Integer
            Try
                If Value("SELECT COUNT(*) FROM records WHERE [R_ID] = CAST(? AS uuid) AND [D_ID] = CAST(? AS uuid)",
                         ObjectData.Id(R_ID), ObjectData.Id(D_ID)) = 0 Then
                    Return Fail("Record " & R_ID & " not found in database " & D_ID & ".")
                End If
            Catch ex As Exception
                Return Fail(ex)
            End Try
            Return InsertObject(D_ID, R_ID, F_ID, FieldData, Data, ObjectTypeCode, ObjectStatusCode, ImportTypeCode,
                                ImportMethodCode, CompressionCode, ObjectFormatCode, Position, Parent_O_ID, O_ID)
        End Function

        ''' <summary>
        ''' Stores Thumbnail as a thumbnail of the full object Full_O_ID (of record R_ID) with the
        ''' given thumbnail type ("" = the default type). The thumbnail's id comes back in ThumbO_ID.
        ''' </summary>
        Public Function ThumbnailInsert(ByVal D_ID As String, ByVal R_ID As String, ByVal F_ID As String, ByVal FieldData As String,
                                        ByVal Thumbnail() As Byte, ByVal ObjectTypeCode As String, ByVal ImportTypeCode As String,
                                        ByVal ImportMethodCode As String, ByVal CompressionCode As String, ByVal ObjectFormatCode As String,
                                        ByVal Position As Integer, ByRef Context As String, ByVal Full_O_ID As String,
                                        ByVal ThumbnailType_ID As String, ByRef ThumbO_ID As String) As Integer
            If Thumbnail Is Nothing OrElse Thumbnail.Length = 0 Then Return Fail("No thumbnail data.")
            Try
                If Value("SELECT COUNT(*) FROM objects WHERE [O_ID] = CAST(? AS uuid) AND ([R_ID] = CAST(? AS uuid) OR CAST(? AS uuid) IS NULL)",
                         ObjectData.Id(Full_O_ID), ObjectData.Id(R_ID), ObjectData.Id(R_ID)) = 0 Then
                    Return Fail("Object " & Full_O_ID & " not found for record " & R_ID & ".")
                End If
                Dim gId As Guid = Guid.NewGuid()
                Dim nRc As Integer = Exec("INSERT INTO thumbnails ([TO_ID], [O_ID], [ThumbnailType_ID], [Data], [UserName]) " &
                                          "VALUES (CAST(? AS uuid), CAST(? AS uuid), COALESCE(CAST(? AS uuid), " &
                                          "(SELECT [ThumbnailType_ID] FROM thumbnail_types ORDER BY [Position] LIMIT 1)), ?, ?)",
                                          gId.ToString(), ObjectData.Id(Full_O_ID), ObjectData.Id(ThumbnailType_ID), Thumbnail, ObjectData.Str(UserName))
                If nRc <> 0 Then Return nRc
                ThumbO_ID = Text(gId)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Replaces the image of object O_ID; its thumbnails are dropped (made again on demand).</summary>
        Public Function Replace(ByVal Data() As Byte, ByVal O_ID As String) As Integer
            If Data Is Nothing OrElse Data.Length = 0 Then Return Fail("No image data.")
            Try
                If Value("SELECT COUNT(*) FROM objects WHERE [O_ID] = CAST(? AS uuid)", ObjectData.Id(O_ID)) = 0 Then
                    Return Fail("Object " & O_ID & " not found.")
                End If
            Catch ex As Exception
                Return Fail(ex)
            End Try
            Dim nRc As Integer = Exec("UPDATE objects SET [Data] = ?, [Thumbnail] = NULL WHERE [O_ID] = CAST(? AS uuid)", Data, ObjectData.Id(O_ID))
            If nRc <> 0 Then Return nRc
            Return Exec("DELETE FROM thumbnails WHERE [O_ID] = CAST(? AS uuid)", ObjectData.Id(O_ID))
        End Function

        ''' <summary>The record of an object; "" when the object belongs to none (or is unknown).</summary>
        Public Function RetrieveR_ID(ByVal O_ID As String, ByRef R_ID As String) As Integer
            Dim D_ID As String = ""
            Return RetrieveR_ID_D_ID(O_ID, R_ID, D_ID)
        End Function

        ''' <summary>The record and records database of an object; both "" when it belongs to none.</summary>
        Public Function RetrieveR_ID_D_ID(ByVal O_ID As String, ByRef R_ID As String, ByRef D_ID As String) As Integer
            Dim saCols() As String = Nothing, saData() As String = Nothing, nRows As Integer
            Dim nRc As Integer = Query("SELECT [R_ID], [D_ID] FROM objects WHERE [O_ID] = CAST(? AS uuid)", saCols, saData, nRows, ObjectData.Id(O_ID))
            If nRc <> 0 Then Return nRc
            R_ID = ""
            D_ID = ""
            If nRows > 0 Then
                R_ID = saData(0)
                D_ID = saData(1)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' The image views of record R_ID (of D_ID, "" for any): O_ID, ObjectCategoryCode,
        ''' ObjectCategoryDesc, Prompt (the image field's prompt, else the category description),
        ''' Position; in position order.
        ''' </summary>
        Public Function RetrieveRecordViewsSR(ByVal D_ID As String, ByVal R_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Long) As Integer
            Dim nRows As Integer
            Dim nRc As Integer = Query("SELECT o.[O_ID], COALESCE(c.[Code], '') AS [ObjectCategoryCode], COALESCE(c.[Description], '') AS [ObjectCategoryDesc], " &
                                       "COALESCE(NULLIF(f.[Prompt], ''), c.[Description], o.[ObjectType]) AS [Prompt], o.[Position] " &
                                       "FROM objects o LEFT JOIN object_categories c ON c.[C_ID] = o.[C_ID] " &
                                       "LEFT JOIN fields f ON f.[F_ID] = o.[F_ID] " &
                                       "WHERE o.[R_ID] = CAST(? AS uuid) AND (CAST(? AS uuid) IS NULL OR o.[D_ID] = CAST(? AS uuid)) " &
                                       "AND o.[Data] IS NOT NULL ORDER BY o.[Position], o.[DT_Created]",
                                       Columns, Data, nRows, ObjectData.Id(R_ID), ObjectData.Id(D_ID), ObjectData.Id(D_ID))
            Count = nRows
            Return nRc
        End Function

        ' Runs a query whose last column is the image; the other columns come back as text.
        Private Function ReadObject(ByVal Sql As String, ByVal O_ID As String, ByRef Columns() As String, ByRef Values() As String, ByRef Data() As Object, ByRef Count As Integer) As Integer
            Try
                Using oConn As Odbc.OdbcConnection = Connect()
                    Using oReader As Odbc.OdbcDataReader = Command(oConn, Sql, New Object() {ObjectData.Id(O_ID)}).ExecuteReader()
                        Dim nCols As Integer = oReader.FieldCount - 1
                        Dim oValues As New List(Of String)
                        Dim oBlobs As New List(Of Object)
                        ReDim Columns(nCols)
                        For i As Integer = 0 To nCols - 1
                            Columns(i) = oReader.GetName(i)
                        Next
                        Count = 0
                        While oReader.Read()
                            For i As Integer = 0 To nCols - 1
                                oValues.Add(Text(oReader.GetValue(i)))
                            Next
                            oBlobs.Add(CType(oReader.GetValue(nCols), Byte()))
                            Count += 1
                        End While
                        Values = oValues.ToArray()
                        Data = oBlobs.ToArray()
                    End Using
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function InsertObject(ByVal D_ID As String, ByVal R_ID As String, ByVal F_ID As String, ByVal FieldData As String,
                                      ByVal Data() As Byte, ByVal ObjectTypeCode As String, ByVal ObjectStatusCode As String,
                                      ByVal ImportTypeCode As String, ByVal ImportMethodCode As String, ByVal CompressionCode As String,
                                      ByVal ObjectFormatCode As String, ByVal Position As Integer, ByVal Parent_O_ID As String,
                                      ByRef O_ID As String) As Integer
            If Data Is Nothing OrElse Data.Length = 0 Then Return Fail("No image data.")
            Dim sCompression As String = ObjectData.Str(CompressionCode)
            Dim sFormat As String = ObjectData.Str(ObjectFormatCode)
            ' the core Format column: the compression, or the file format when uncompressed (BMP)
            Dim sCoreFormat As String = IIf(sCompression = "" Or UCase(sCompression) = "NONE", sFormat, sCompression)
            Dim gId As Guid = Guid.NewGuid()
            Dim nRc As Integer = Exec("INSERT INTO objects ([O_ID], [R_ID], [D_ID], [F_ID], [C_ID], [ObjectType], [ObjectStatusCode], [ImportTypeCode], " &
                                      "[ImportMethodCode], [CompressionCode], [ObjectFormatCode], [Format], [Position], [Data], [Parent_O_ID], [UserName]) " &
                                      "SELECT CAST(? AS uuid), CAST(? AS uuid), CAST(? AS uuid), CAST(? AS uuid), " &
                                      "(SELECT [C_ID] FROM object_categories WHERE [Code] = ? OR CAST([C_ID] AS text) = lower(btrim(?, '{}')) LIMIT 1), " &
                                      "?, ?, ?, ?, ?, ?, ?, " &
                                      "CASE WHEN ? > 0 THEN ? ELSE COALESCE((SELECT MAX([Position]) + 1 FROM objects WHERE [R_ID] = CAST(? AS uuid)), 1) END, " &
                                      "?, CAST(? AS uuid), ?",
                                      gId.ToString(), ObjectData.Id(R_ID), ObjectData.Id(D_ID), ObjectData.Id(F_ID),
                                      ObjectData.Str(FieldData), ObjectData.Str(FieldData),
                                      IIf(ObjectData.Str(ObjectTypeCode) = "", "Image", ObjectData.Str(ObjectTypeCode)), ObjectData.Str(ObjectStatusCode),
                                      ObjectData.Str(ImportTypeCode), ObjectData.Str(ImportMethodCode), sCompression, sFormat, sCoreFormat,
                                      Position, Position, ObjectData.Id(R_ID),
                                      Data, ObjectData.Id(Parent_O_ID), ObjectData.Str(UserName))
            If nRc <> 0 Then Return nRc
            O_ID = UCase(gId.ToString())
            Return 0
        End Function

        ' Makes and stores the default-size thumbnail of an object from its image.
        Private Function MakeThumbnail(ByVal O_ID As Object) As Integer
            Dim saCols() As String = Nothing, saData() As String = Nothing, nRows As Integer
            Dim nRc As Integer = Query("SELECT [ThumbnailType_ID], [Width], [Height] FROM thumbnail_types ORDER BY [Position] LIMIT 1", saCols, saData, nRows)
            If nRc <> 0 Then Return nRc
            Dim sType As Object = Nothing
            Dim nWidth As Integer = 100, nHeight As Integer = 125
            If nRows > 0 Then
                sType = saData(0)
                nWidth = CInt(saData(1))
                nHeight = CInt(saData(2))
            End If
            Dim oImage As Object = Value("SELECT [Data] FROM objects WHERE [O_ID] = CAST(? AS uuid)", O_ID)
            ' no image: nothing to make, the read then finds no row
            If oImage Is Nothing Then Return 0
            Dim abThumb() As Byte = ObjectData.Thumbnail(CType(oImage, Byte()), nWidth, nHeight)
            Return Exec("INSERT INTO thumbnails ([O_ID], [ThumbnailType_ID], [Data], [UserName]) VALUES (CAST(? AS uuid), CAST(? AS uuid), ?, ?)",
                        O_ID, sType, abThumb, ObjectData.Str(UserName))
        End Function
    End Class

    ''' <summary>Helpers shared by the object, collection and report stand-ins.</summary>
    Friend Module ObjectData

        ''' <summary>A GUID argument as sent to the database: Nothing for "" (SQL NULL), braces allowed.</summary>
        Public Function Id(ByVal Value As String) As Object
            If Value Is Nothing OrElse Value.Trim() = "" Then Return Nothing
            Return Value.Trim()
        End Function

        ''' <summary>A text argument: "" for Nothing (the columns are NOT NULL).</summary>
        Public Function Str(ByVal Value As Object) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
            Return CStr(Value)
        End Function

        ''' <summary>A JPEG that fits Width x Height, keeping the proportions; never larger than the image.</summary>
        Public Function Thumbnail(ByVal Image() As Byte, ByVal Width As Integer, ByVal Height As Integer) As Byte()
            Using oIn As New MemoryStream(Image), oSource As System.Drawing.Image = System.Drawing.Image.FromStream(oIn)
                Dim dScale As Double = Math.Min(1.0, Math.Min(Width / oSource.Width, Height / oSource.Height))
                Dim nW As Integer = Math.Max(1, CInt(Math.Round(oSource.Width * dScale)))
                Dim nH As Integer = Math.Max(1, CInt(Math.Round(oSource.Height * dScale)))
                Using oThumb As New Bitmap(nW, nH, PixelFormat.Format24bppRgb)
                    Using oGraphics As Graphics = Graphics.FromImage(oThumb)
                        oGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                        oGraphics.DrawImage(oSource, 0, 0, nW, nH)
                    End Using
                    Using oOut As New MemoryStream()
                        oThumb.Save(oOut, ImageFormat.Jpeg)
                        Return oOut.ToArray()
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>The MIME type of an image by its first bytes.</summary>
        Public Function MimeType(ByVal Image() As Byte) As String
            If Image IsNot Nothing AndAlso Image.Length > 1 AndAlso Image(0) = &H42 AndAlso Image(1) = &H4D Then Return "image/bmp"
            If Image IsNot Nothing AndAlso Image.Length > 3 AndAlso Image(0) = &H89 AndAlso Image(1) = &H50 Then Return "image/png"
            If Image IsNot Nothing AndAlso Image.Length > 3 AndAlso Image(0) = &H47 AndAlso Image(1) = &H49 Then Return "image/gif"
            Return "image/jpeg"
        End Function
    End Module

End Namespace
