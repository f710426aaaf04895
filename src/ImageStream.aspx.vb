Imports PMObjectDB
Imports FacialRecognition.modImage

Public Class ImageStream
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Dim OID As String
            Dim View As Integer
            Dim ImageData() As Byte
            Dim ClipData() As Byte
            Dim ReturnCode As Integer
            Dim ErrorMessage As String
            Dim Rotation As Integer
            Dim X As Integer
            Dim Y As Integer
            Dim Width As Integer
            Dim Height As Integer
            Dim Brightness As Integer
            Dim Contrast As Integer
            Dim Mirror As Integer

            ' Work happens only on first load. View 0 selects the full image and 1 the thumbnail,
            ' and any larger View ends the request with an empty response.
            OID = Request.QueryString.Item("O_ID")
            If Request.QueryString.Item("View") <> "" Then
                View = CInt(Request.QueryString.Item("View"))
            End If
            If View > 1 Then Exit Sub
            ' An empty O_ID also ends the request. Otherwise braces are added only on the sides
            ' that lack them, so abc and {abc both become {abc}.
            If OID = "" Then
                Exit Sub
            End If
            'PRONTO-481 - Security Vulnerability
            'Added "{" & OID & "}" as OID must be there.
            If Not OID.StartsWith("{") Then
                OID = "{" & OID
            End If
            If Not OID.EndsWith("}") Then
                OID = OID & "}"
            End If
            ' Each edit parameter defaults to 0 when it is absent or empty.
            Rotation = 0
            If Request.QueryString.Item("Rotation") <> "" Then
                Rotation = CInt(Request.QueryString.Item("Rotation"))
            End If
            X = 0
            If Request.QueryString.Item("X") <> "" Then
                X = CInt(Request.QueryString.Item("X"))
            End If
            Y = 0
            If Request.QueryString.Item("Y") <> "" Then
                Y = CInt(Request.QueryString.Item("Y"))
            End If
            Width = 0
            If Request.QueryString.Item("Width") <> "" Then
                Width = CInt(Request.QueryString.Item("Width"))
            End If
            Height = 0
            If Request.QueryString.Item("Height") <> "" Then
                Height = CInt(Request.QueryString.Item("Height"))
            End If
            Brightness = 0
            If Request.QueryString.Item("Brightness") <> "" Then
                Brightness = CInt(Request.QueryString.Item("Brightness"))
            End If
            Contrast = 0
            If Request.QueryString.Item("Contrast") <> "" Then
                Contrast = CInt(Request.QueryString.Item("Contrast"))
            End If
            Mirror = 0
            If Request.QueryString.Item("Mirror") <> "" Then
                Mirror = CInt(Request.QueryString.Item("Mirror"))
            End If

            ' A failed lookup leaves the response empty.
            ReturnCode = Retrieve_Image(OID, View, ImageData, ErrorMessage)
            If ReturnCode <> 0 Then
                Exit Sub
            End If
            ' The image is edited only when some change is asked for: brightness and contrast
            ' count when nonzero in either sign, the other values only when positive. The edited
            ' bytes in ClipData then replace the original data.
            If Rotation > 0 Or X > 0 Or Y > 0 Or Width > 0 Or
               Height > 0 Or Brightness <> 0 Or Contrast <> 0 Or
               Mirror > 0 Then
                ReturnCode = Edit_Image(ImageData, Rotation, X, Y,
                                        Width, Height, Brightness,
                                        Contrast, Mirror, ClipData,
                                        ErrorMessage)
                If ReturnCode <> 0 Then
                    Exit Sub
                End If
                ImageData = ClipData
            End If

            ' Bytes are written only when the array's upper bound is above 1, that is, when it
            ' holds at least three bytes.
            If UBound(ImageData) > 1 Then
                Response.BinaryWrite(ImageData)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the image bytes for an O_ID using the session's connection settings. It returns 0 with
    ''' ImageData filled on success, and 1 with ErrorMsg set otherwise, including when a runtime
    ''' error reaches Error_Handler.
    ''' </summary>
    Private Function Retrieve_Image(ByVal O_ID As String,
                                ByVal View As Integer,
                                ByRef ImageData() As Byte,
                                ByRef ErrorMsg As String) As Integer
        Dim i As Integer
        Dim ReturnCode As Integer
        Dim ObjectDB As clsPMObjectDB
        Dim RecDelim() As String
        Dim ColDelim() As String
        Dim Rec() As Object
        Dim nRecords As Long
        On Error GoTo Error_Handler

        Retrieve_Image = 1

        ObjectDB = New clsPMObjectDB
        With ObjectDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
            ' View 0 reads the full object; any other value that reaches here, 1 or a negative
            ' number, reads the thumbnail.
            If View = 0 Then
                ReturnCode = .Retrieve(O_ID, RecDelim, ColDelim, Rec, nRecords)
            Else
                ReturnCode = .ThumbnailRetrieveFullOID(O_ID, RecDelim, ColDelim, Rec, nRecords)
            End If
            If ReturnCode <> 0 Then
                ErrorMsg = .LastError
                Exit Function
            End If
        End With

        If nRecords < 1 Then
            ErrorMsg = "Image not found."
            Exit Function
        End If

        ' The first returned record's data is taken as the image bytes and becomes ImageData.
        i = UBound(Rec(0)) + 1
        ReDim ImageData(i)
        ImageData = Rec(0)
        Return 0
' The return value stays at the 1 set on entry.
Error_Handler:
        ErrorMsg = "Unable to retrieve image:  " & Err.Number & " " & Err.Description
    End Function
End Class
