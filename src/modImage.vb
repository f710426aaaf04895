' Edits and converts images held as byte arrays with System.Drawing. Edit_Image runs a fixed
' pipeline: the brightness and contrast filters each decode the bytes into a bitmap and re-encode
' it as JPEG, then the image is decoded once for mirroring, percentage-based cropping and
' right-angle rotation before being saved as JPEG bytes. Each step returns DB.gnSuccess or
' DB.gnFailure, and the pipeline stops at the first failure with its message in ErrorMsg.
' GenerateThumbnail makes a fixed-size JPEG thumbnail, and two helpers convert bytes to and from a
' hexadecimal string.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports PMBitmap_Edit.clsBitmapFilter
Imports System.Text

Module modImage

  Public Function Edit_Image(ByVal SourceImage() As Byte, ByVal Rotation As Integer, _
    ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, _
    ByVal Brightness As Integer, ByVal Contrast As Integer, ByVal Mirror As Integer, _
    ByRef NewImage() As Byte, ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler
    Dim oImage As System.Drawing.Image = Nothing
    Dim iReturn As Integer

    Edit_Image = DB.gnFailure

    ' An array of zero or one byte returns success without assigning NewImage, so the caller keeps
    ' its previous value.
    If UBound(SourceImage) <= 0 Then
      Return (DB.gnSuccess)
    End If

    Dim iCount As Integer = (UBound(SourceImage) - LBound(SourceImage)) + 1
    Dim oStream As System.IO.MemoryStream = New System.IO.MemoryStream
    Dim oNewStream As System.IO.MemoryStream
    oStream.Write(SourceImage, 0, iCount)

    ' The filters work on the encoded stream, so each one that runs re-encodes the image as JPEG
    ' before the next step.
    If Brightness <> 0 Then
      iReturn = modImage.Image_Brightness(oStream, Brightness, oNewStream, ErrorMsg)
      If iReturn <> DB.gnSuccess Then
        Exit Function
      End If
      oStream = oNewStream
    End If

    If Contrast <> 0 Then
      iReturn = modImage.Image_Contrast(oStream, Contrast, oNewStream, ErrorMsg)
      If iReturn <> DB.gnSuccess Then
        Exit Function
      End If
      oStream = oNewStream
    End If

    oImage = System.Drawing.Image.FromStream(oStream)

    ' Any positive Mirror flips the image horizontally in place.
    If Mirror > 0 Then
      iReturn = modImage.Image_Mirror(oImage, ErrorMsg)
      If iReturn <> DB.gnSuccess Then
        Exit Function
      End If
    End If
    ' Cropping runs before rotation and is passed Rotation, because the target size it picks
    ' depends on whether the image will be turned afterward.
    If X > 0 Or Y > 0 Or Width > 0 Or Height > 0 Then
      Dim oCropImage As Image = Nothing
      iReturn = modImage.Image_Crop(oImage, X, Y, Width, Height, Rotation, oCropImage, ErrorMsg)
      If iReturn <> DB.gnSuccess Then
        Exit Function
      End If
      oImage = oCropImage
    End If
    ' Only 90, 180 and 270 rotate; any other positive value passes through unchanged.
    If Rotation > 0 Then
      iReturn = modImage.Image_Rotate(oImage, Rotation, ErrorMsg)
      If iReturn <> DB.gnSuccess Then
        Exit Function
      End If
    End If

    Dim oOutput As System.IO.MemoryStream = New System.IO.MemoryStream
    ' The output is JPEG whatever the source format.
    oImage.Save(oOutput, System.Drawing.Imaging.ImageFormat.Jpeg)

    NewImage = oOutput.ToArray()
    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error editing image:  " & Err.Number & " " & Err.Description
    Exit Function
  End Function

  Private Function Image_Rotate(ByRef Image As System.Drawing.Image, ByVal Rotation As Integer, _
    ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler

    Image_Rotate = DB.gnFailure

    If Rotation = 90 Then
      Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
    ElseIf Rotation = 180 Then
      Image.RotateFlip(RotateFlipType.Rotate180FlipNone)
    ElseIf Rotation = 270 Then
      Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
    End If

    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error rotating image:  " & Err.Number & " " & Err.Description
    Exit Function
  End Function

  Private Function Image_Mirror(ByRef Image As System.Drawing.Image, _
    ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler

    Image_Mirror = DB.gnFailure

    Image.RotateFlip(RotateFlipType.RotateNoneFlipX)

    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error mirroring image:  " & Err.Number & " " & Err.Description
    Exit Function
  End Function

  Private Function Image_Brightness(ByVal ImageStream As System.IO.MemoryStream, _
  ByVal Brightness As Integer, ByRef NewImageStream As System.IO.MemoryStream, ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler

    Image_Brightness = DB.gnFailure
    ' The bitmap is built from the incoming stream and changed by the external filter; a False
    ' result becomes a failure with its own message.
    Dim Bitmap As New System.Drawing.Bitmap(ImageStream)
    Dim bReturn As Boolean
    bReturn = PMBitmap_Edit.clsBitmapFilter.Brightness(Bitmap, Brightness)
    If bReturn = False Then
      ErrorMsg = "Error applying brightness value."
      Bitmap.Dispose()
      Exit Function
    End If
    NewImageStream = New System.IO.MemoryStream
    Bitmap.Save(NewImageStream, ImageFormat.Jpeg)
    Bitmap.Dispose()

    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error changing image brightness:  " & Err.Number & " " & Err.Description
    Exit Function
  End Function

  Private Function Image_Contrast(ByVal ImageStream As System.IO.MemoryStream, _
  ByVal Contrast As Integer, ByRef NewImageStream As System.IO.MemoryStream, ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler

    Image_Contrast = DB.gnFailure
    ' Convert.ToSByte throws for values outside -128 to 127, so such a Contrast fails through the
    ' handler.
    Dim Contrast8 As SByte = Convert.ToSByte(Contrast)
    Dim Bitmap As New System.Drawing.Bitmap(ImageStream)
    Dim bReturn As Boolean
    bReturn = PMBitmap_Edit.clsBitmapFilter.Contrast(Bitmap, Contrast8)
    If bReturn = False Then
      ErrorMsg = "Error applying contrast value."
      Bitmap.Dispose()
      Exit Function
    End If
    NewImageStream = New System.IO.MemoryStream
    Bitmap.Save(NewImageStream, ImageFormat.Jpeg)
    Bitmap.Dispose()

    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error changing image contrast:  " & Err.Number & " " & Err.Description
    Exit Function
  End Function

  ''' <summary>
  ''' Crop_X and Crop_Y are the left and top edges, and Crop_Width and Crop_Height the right and
  ''' bottom edges, all as percentages of the image size; being ByRef, the clamping below also
  ''' changes the caller's variables.
  ''' </summary>
  Private Function Image_Crop(ByVal Image As System.Drawing.Image, _
    ByRef Crop_X As Integer, ByRef Crop_Y As Integer, ByRef Crop_Width As Integer, _
    ByRef Crop_Height As Integer, ByVal Rotation As Integer, ByRef NewImage As System.Drawing.Image, _
    ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler
    Dim iSourceWidth As Integer
    Dim iSourceHeight As Integer
    Dim iTargetWidth As Integer
    Dim iTargetHeight As Integer
    Dim iTargetX As Integer = 0
    Dim iTargetY As Integer = 0

    Image_Crop = DB.gnFailure

    iSourceWidth = Image.Width
    iSourceHeight = Image.Height
    ' Values over 100 are clamped to 100; negative values are not adjusted.
    If Crop_X > 100 Then
      Crop_X = 100
    End If
    If Crop_Y > 100 Then
      Crop_Y = 100
    End If
    If Crop_Width > 100 Then
      Crop_Width = 100
    End If
    If Crop_Height > 100 Then
      Crop_Height = 100
    End If
    ' A right edge left of the left edge, or a bottom above the top, returns failure without
    ' setting ErrorMsg.
    If Crop_Width < Crop_X Then
      Exit Function
    End If
    If Crop_Height < Crop_Y Then
      Exit Function
    End If
    ' Reduce the source width and height based on the X & Y offsets
    iSourceWidth = iSourceWidth - Crop_X
    iSourceHeight = iSourceHeight - Crop_Y

    Dim iImageHeight As Integer
    Dim iImageWidth As Integer

    iImageHeight = Image.Height
    iImageWidth = Image.Width

    ' Calculate the target and source X and Y offsets.
    iTargetX = CType((iImageWidth * (Crop_X / 100)), Integer)
    iTargetY = CType((iImageHeight * (Crop_Y / 100)), Integer)
    iSourceWidth = CType((iImageWidth * ((Crop_Width - Crop_X) / 100)), Integer)
    iSourceHeight = CType((iImageHeight * ((Crop_Height - Crop_Y) / 100)), Integer)

    ' Make sure that the math did not create a width or height that will be too large.
    If (iTargetX + iSourceWidth) > Image.Width Then
      iSourceWidth = Image.Width - iTargetX
    End If
    If (iTargetY + iSourceHeight) > Image.Height Then
      iSourceHeight = Image.Height - iTargetY
    End If

    ' The target bitmap is 4:5 portrait once any rotation is applied: landscape with no rotation
    ' gives width / 1.25 by width (800 x 1000 in the example), 90 or 270 gives width * 1.25 by
    ' width so the later turn makes it portrait, and otherwise it is height / 1.25 by height.
    If (Rotation = 0) And Image.Width > Image.Height Then
      ' Landscape, no rotation
      iTargetHeight = Image.Width
      iTargetWidth = Image.Width / 1.25
    ElseIf Rotation = 90 Or Rotation = 270 Then
      ' Rotate - Landscape or Portrait, doesn't matter
      iTargetHeight = Image.Width
      iTargetWidth = Image.Width * 1.25
    Else
      iTargetHeight = Image.Height
      iTargetWidth = Image.Height / 1.25
    End If

    ' NOW CROP...
    Dim oTargetBmp As New System.Drawing.Bitmap(iTargetWidth, iTargetHeight)
    Dim oGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oTargetBmp)
    Dim targetRect As New System.Drawing.Rectangle(0, 0, iTargetWidth, iTargetHeight)
    ' DrawImage stretches the source rectangle to fill the whole target, so the cropped region's
    ' aspect ratio is not kept.
    oGraphics.DrawImage(Image, targetRect, iTargetX, iTargetY, iSourceWidth, iSourceHeight, GraphicsUnit.Pixel)
    oGraphics.Dispose()

    NewImage = oTargetBmp

    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error cropping image:  " & Err.Number & " " & Err.Description
    Return (DB.gnFailure)
  End Function

  Public Function GenerateThumbnail(ByVal FullImage() As Byte, _
  ByRef ThumbImage() As Byte, ByRef ErrorMsg As String) As Integer
    On Error GoTo ErrorHandler
    Dim oOutput As System.IO.MemoryStream = New System.IO.MemoryStream
    Dim iCount As Integer
    Dim oStream As System.IO.MemoryStream
    Dim img As System.Drawing.Image

    GenerateThumbnail = DB.gnFailure

    iCount = (UBound(FullImage) - LBound(FullImage)) + 1
    oStream = New System.IO.MemoryStream
    oStream.Write(FullImage, 0, iCount)

    img = System.Drawing.Image.FromStream(oStream)
    If img.Height > 0 And img.Width > 0 Then
      Dim ImageCallBack As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
      ' The thumbnail is always 100 x 125 pixels, whatever the aspect ratio of the source.
      Dim thumbnail As System.Drawing.Image = img.GetThumbnailImage(100, 125, ImageCallBack, IntPtr.Zero)
      thumbnail.Save(oOutput, System.Drawing.Imaging.ImageFormat.Jpeg)
      thumbnail.Dispose()
    Else
      img.Save(oOutput, System.Drawing.Imaging.ImageFormat.Jpeg)
    End If
    img.Dispose()

    ThumbImage = oOutput.ToArray()

    Return (DB.gnSuccess)

ErrorHandler:
    ErrorMsg = "Error generating thumbnail image:  " & Err.Number & " " & Err.Description
    Return (DB.gnFailure)
  End Function

  ''' <summary>
  ''' Always returns False, so thumbnail generation is never asked to stop.
  ''' </summary>
  Private Function ThumbnailCallback() As Boolean
    Dim Abort As Boolean = False
    Return (Abort)
  End Function

  Public Sub ConvertImageDataToString(ByVal Image() As Byte, ByRef BinaryImageData As String)
    Dim iByte As Integer
    Dim [sByte] As String

    BinaryImageData = ""

    Dim ImageData As New StringBuilder
    ' Each byte becomes two uppercase hex digits; Hex gives a single digit below 16, hence the
    ' padding, so {10, 255} becomes 0AFF and an empty array gives an empty string.
    For iByte = 0 To UBound(Image)
      [sByte] = Hex(Image(iByte))
      If Len([sByte]) = 1 Then
        [sByte] = "0" & [sByte]
      End If
      ImageData.Append([sByte])
    Next
    BinaryImageData = ImageData.ToString
  End Sub
  Public Sub ConvertImageDataToByte(ByVal BinaryImageData As String, ByRef Image() As Byte)
    Dim I As Integer = 0
    Dim J As Integer = 0
    Dim V As String

    ' Inverse of ConvertImageDataToString, so 0AFF becomes {10, 255}; the string must have even
    ' length and only hex digits, since Substring or CByte otherwise throw and this routine traps
    ' no errors.
    ReDim Image(BinaryImageData.Length \ 2 - 1)
    Do While I < BinaryImageData.Length
      V = "&H" 'to hex
      V = V & BinaryImageData.Substring(I, 2)
      Image(J) = CByte(V)
      I = I + 2 'fast forward
      J = J + 1
    Loop
  End Sub

End Module
