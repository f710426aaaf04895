' Stand-in for the outside library PMBitmap_Edit: the pixel filters modImage applies to a bitmap in
' place (brightness, contrast). Written from its callers in src/.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace PMBitmap_Edit

    Public Class clsBitmapFilter

        ''' <summary>Adds Amount (-255..255) to every colour channel of Bitmap. False when it cannot.</summary>
        Public Shared Function Brightness(ByVal Bitmap As Bitmap, ByVal Amount As Integer) As Boolean
            Dim nAdd As Integer = Math.Max(-255, Math.Min(255, Amount))
            Return Apply(Bitmap, Function(v As Integer) v + nAdd)
        End Function

        ''' <summary>
        ''' Stretches (positive) or flattens (negative) every colour channel of Bitmap around the
        ''' middle grey: factor ((100 + Amount) / 100)^2, Amount clamped to -100..100.
        ''' </summary>
        Public Shared Function Contrast(ByVal Bitmap As Bitmap, ByVal Amount As SByte) As Boolean
            Dim dFactor As Double = (100.0 + Math.Max(-100, Math.Min(100, CInt(Amount)))) / 100.0
            dFactor *= dFactor
            Return Apply(Bitmap, Function(v As Integer) CInt(((v / 255.0 - 0.5) * dFactor + 0.5) * 255.0))
        End Function

        ' Maps each R, G and B byte of the bitmap through Map (clamped to 0..255), in place.
        Private Shared Function Apply(ByVal Bitmap As Bitmap, ByVal Map As Func(Of Integer, Integer)) As Boolean
            If Bitmap Is Nothing Then Return False
            Try
                Dim abTable(255) As Byte
                For i As Integer = 0 To 255
                    abTable(i) = CByte(Math.Max(0, Math.Min(255, Map(i))))
                Next
                Dim oRect As New Rectangle(0, 0, Bitmap.Width, Bitmap.Height)
                Dim oData As BitmapData = Bitmap.LockBits(oRect, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                Try
                    Dim nBytes As Integer = Math.Abs(oData.Stride) * oData.Height
                    Dim abPixels(nBytes - 1) As Byte
                    Marshal.Copy(oData.Scan0, abPixels, 0, nBytes)
                    For y As Integer = 0 To oData.Height - 1
                        Dim nRow As Integer = y * Math.Abs(oData.Stride)
                        For x As Integer = 0 To oData.Width - 1
                            Dim p As Integer = nRow + x * 4
                            ' B, G, R; the alpha byte stays
                            abPixels(p) = abTable(abPixels(p))
                            abPixels(p + 1) = abTable(abPixels(p + 1))
                            abPixels(p + 2) = abTable(abPixels(p + 2))
                        Next
                    Next
                    Marshal.Copy(abPixels, 0, oData.Scan0, nBytes)
                Finally
                    Bitmap.UnlockBits(oData)
                End Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
