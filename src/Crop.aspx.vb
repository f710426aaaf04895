Option Strict Off
Option Explicit On

Imports PMLineup.modLineupFunctions
Imports System.Data.SqlTypes
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color

Public Class Crop
    Inherits clsBasePage

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim BinaryImageData As String
        Dim BinaryOriginalImageData As String
        Dim UseImgManipulateCtl As Boolean
        Dim lReturn As Integer

        'Check to see if the OK or Cancel buttons were clicked
        If Not Request.Form("txtImgManipulateOKCancel") Is Nothing Then
            If Request.Form("txtImgManipulateOKCancel") = "OK" Then
                'Retrieve the LineupPanelInfo object
                Dim oPanelInfo As clsLineupPanelInfo
                If Not Session("LineupPanelInfo") Is Nothing Then
                    oPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
                Else
                    SetErrorMessage("Unable to retrieve Lineup Panel information.", True)
                    Exit Sub
                End If

                'Only a user allowed to modify images may store the edited image
                If Not CType(Session("UserRights"), clsUserRights).ImageModify Then
                    SetErrorMessage("Your account is not allowed to modify images.", True)
                    Exit Sub
                End If

                'Get the image from the html control and save it
                oPanelInfo.SaveNeeded = True

                lReturn = Me.SaveManipulatedImage(Request.Form("txtImageData"))
                If lReturn <> 0 Then
                    txtDisplayImgManipulateCtl.Value = ""
                    Exit Sub
                End If
            End If
            'If the cancel button was clicked the originally displayed image is already set.

            'Cleanup the session variables
            SessionCleanup()

            'Redirect back to the Lineup page
            Response.Redirect("Lineup.aspx?Mode=" & SessionRetrieveSM_ID(), True)
            Exit Sub
        End If

        If Me.Page.IsPostBack = False Then
            'Retrieve the image that will be cropped before doing the initial page load
            lReturn = Retrieve_Image()
            If lReturn <> 0 Then
                Exit Sub
            End If
            lReturn = Fill_Lists()
            If lReturn <> 0 Then
                Exit Sub
            End If
            lReturn = Set_Rotation()
            If lReturn <> 0 Then
                Exit Sub
            End If

            'Adds the OK button client side attribute
            Me.Add_Attributes()

            'If the user rights do not allow the management of images then don't display these buttons
            Dim oUserRights As clsUserRights
            If Not Session("UserRights") Is Nothing Then
                oUserRights = CType(Session("UserRights"), clsUserRights)
            Else
                SetErrorMessage("Unable to retrieve user rights.", True)
                Exit Sub
            End If
            If Not oUserRights.ImageModify Then
                Me.tblEditDropLists.Visible = False
                Me.tblEditButtons.Visible = False
            End If

            'Should the Edit Image called using the ImgManipulate Activex control or the Lineup Edit control (java code)?
            UseImgManipulateCtl = Me.ShouldUseImgManipulateControl()
            If UseImgManipulateCtl = False Then
                Me.tblControl.Visible = True
                Me.tblImgManipulate.Visible = False
                Me.txtUseImgManipulateCtl.Value = "False"
            ElseIf UseImgManipulateCtl = True Then
                Me.tblControl.Visible = False
                Me.tblImgManipulate.Visible = True
                Me.txtUseImgManipulateCtl.Value = "True"
                Me.txtDisplayImgManipulateCtl.Value = "Display"

                'Retrieve the binary image data to send to the image manipulate control
                'The image data is sent 2 different times - the image to be edited and also a copy of
                '      the original image data stored in a hidden variable for the cancel button use
                lReturn = RetrieveBinaryImageData(BinaryImageData, BinaryOriginalImageData)
                If lReturn <> 0 Then
                    Exit Sub
                End If
                'Add to session variables for the OK button use.
                Session.Add("BinaryImageData", BinaryImageData)
                Session.Add("BinaryOriginalImageData", BinaryOriginalImageData)
                Me.txtImageData.Value = BinaryImageData
                Me.txtOriginalImageData.Value = BinaryOriginalImageData

                'Retrieve the Hat and Beard annotation directories
                If Not Me.Session("ImageGalleryShare") Is Nothing AndAlso Len(Me.Session("ImageGalleryShare")) > 0 Then
                    Me.txtHatBeardAnnEnable.Value = "TRUE"
                    Me.txtHatAnnDirectory.Value = Me.Session("ImageGalleryShare") & "Hats\"
                    Me.txtBeardAnnDirectory.Value = Me.Session("ImageGalleryShare") & "Beards\"
                    Me.txtMiscAnnDirectory.Value = Me.Session("ImageGalleryShare") & "Misc\"
                    Me.txtAnnDirectory.Value = Me.Session("ImageGalleryShare")
                End If
            End If
        End If
    End Sub

#End Region

#Region "Private Methods"
    Private Function ShouldUseImgManipulateControl() As Boolean
        On Error GoTo ErrorHandler

        Dim oHtmlBrowser As System.Web.HttpBrowserCapabilities = Request.Browser
        Dim bImageCapture As Boolean
        Dim oUserRights As clsUserRights
        Dim bUseImgManipulateCtl As Boolean = False

        'Should the system be using Imgmanupulate or the Lineup control (determined by the configuration utility)?
        If Not Me.Session("UseImgManipulateCtl") Is Nothing Then
            If CType(Me.Session("UseImgManipulateCtl"), Boolean) = False Then
                Return False
            End If
        Else
            Return False
        End If

        'Check for image capture instead of image crop
        If (Not Me.Session("ImageCapture") Is Nothing) Then
            bImageCapture = Me.Session("ImageCapture")
        Else
            bImageCapture = False
        End If

        If bImageCapture = True Then
            Return False
        End If


        'If the user rights do not allow the management of images then don't enable the use of
        'the Image Edit Control features
        If Not Me.Session("UserRights") Is Nothing Then
            oUserRights = CType(Me.Session("UserRights"), clsUserRights)
            If oUserRights.ImageModify = False Then
                Return False
            End If
        End If

        'Can the browser support ActiveX control?
        If oHtmlBrowser.ActiveXControls Then
            Return True
        Else
            Return False
        End If

ErrorHandler:
        'there was an error
        Throw New Exception("Error deciding to use the ImgManipulate control:  " & Err().Number & " " & Err().Description)
    End Function
    Private Function RetrieveBinaryImageData(ByRef BinaryImageData As String, ByRef BinaryOriginalImageData As String) As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        Dim lReturn As Integer
        Dim sError As String
        Dim abytImage() As Byte
        Dim oImage As clsLineupImage
        Dim strOImageO_ID As String
        Dim strManipulatedOImageO_ID As String

        'Get the crop image object from the sesstion
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to find crop image.", True)
            Return lFnReturnError
        End If

        'Get the O_ID from the oImage object
        strManipulatedOImageO_ID = oImage.ManipulatedO_ID
        If Len(oImage.InsertedO_ID) > 0 Then
            strOImageO_ID = oImage.InsertedO_ID
        Else
            strOImageO_ID = oImage.O_ID
        End If

        'Retrieve the image
        lReturn = RetrieveImageByO_ID(Session("DSN"), _
                                            Session("DBUserName"), _
                                            Session("DBPassword"), _
                                            Session("Site"), _
                                            Session("UserName"), _
                                            Session("Password"), _
                                            strOImageO_ID, _
                                            abytImage, _
                                            sError)

        If lReturn <> 0 Then
            SetErrorMessage("Unable to retrieve binary image data: " & sError, True)
            Return lFnReturnError
        End If

        'Get the hex string of the image to be displayed in the control
        ConvertImageDataToString(abytImage, BinaryOriginalImageData)

        If Len(strManipulatedOImageO_ID) > 0 Then
            lReturn = RetrieveImageByO_ID(Session("DSN"), _
                                            Session("DBUserName"), _
                                            Session("DBPassword"), _
                                            Session("Site"), _
                                            Session("UserName"), _
                                            Session("Password"), _
                                            strManipulatedOImageO_ID, _
                                            abytImage, _
                                            sError)

            If lReturn <> 0 Then
                SetErrorMessage("Unable to retrieve binary image data: " & sError, True)
                Return lFnReturnError
            End If
        End If

        'Get the hex string of the image to be displayed in the control
        ConvertImageDataToString(abytImage, BinaryImageData)

        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error retrieving the binary image data:  " & Err().Number & " " & Err().Description)
    End Function

    Private Sub Add_Attributes()
        'If you use OK as the button add the client side attribute
        Me.btnOk.Attributes.Add("onclick", "return fnRetrieve_Crop_Values();")
    End Sub
    Private Function Set_Rotation() As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        Dim oImage As clsLineupImage

        'Get the crop image object from the sesstion
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to find image to crop.", True)
            Return lFnReturnError
        End If

        'Set the image rotation to be used by the rotate functions
        Me.txtRotateVal.Value = oImage.Rotation

        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error setting rotation value:  " & Err().Number & " " & Err().Description)
    End Function

    Private Function Fill_Lists() As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        'Load the list
        Dim i As Long
        Dim j As Long
        Dim oImage As clsLineupImage

        'Get the crop image object from the sesstion
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to find image to crop.", True)
            Return lFnReturnError
        End If

        'Add loop to go from -255 to 255 for values and select the value that is saved with it
        Me.lstBrightness.Items.Clear()
        j = 0
        For i = -255 To 255

            Me.lstBrightness.Items.Add(New ListItem(i, i))

            'We found were our value is in the array
            If i = oImage.Brightness Then
                lstBrightness.SelectedIndex = j
            End If

            j = j + 1
        Next

        'Add loop to go from -128 to 127 for values and select the value that is saved with it
        Me.lstContrast.Items.Clear()
        j = 0
        For i = -128 To 127

            Me.lstContrast.Items.Add(New ListItem(i, i))

            'We found were our value is in the array
            If i = oImage.Contrast Then
                lstContrast.SelectedIndex = j
            End If

            j = j + 1
        Next

        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error filling crop lists:  " & Err().Number & " " & Err().Description)
    End Function

    Private Function Retrieve_Image() As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        Dim bImageCapture As Boolean
        Dim oOldImage As clsLineupImage
        Dim oNewImage As clsLineupImage
        Dim strOImageO_ID As String
        Dim oPanelInfo As clsLineupPanelInfo

        If Not Me.Session("ImageCapture") Is Nothing Then
            bImageCapture = Me.Session("ImageCapture")
        Else
            bImageCapture = False
        End If

        If bImageCapture = False Then
            'Retrieve the LineupPanelInfo object
            If Not Session("LineupPanelInfo") Is Nothing Then
                oPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
            Else
                SetErrorMessage("Unable to retrieve Lineup Panel information.", True)
                Return lFnReturnError
            End If

            'Retrieve the selected image
            For Each oOldImage In oPanelInfo.ImageCollection
                If oOldImage.Selected = True Then Exit For
            Next
        Else
            oOldImage = New clsLineupImage
            oOldImage = CType(Me.Session("CropImageCapture"), clsLineupImage)
        End If

        'Create a new image object that has all of the same data as the original
        oNewImage = New clsLineupImage()
        oNewImage.Id = oOldImage.Id
        oNewImage.ImageCategory = oOldImage.ImageCategory
        oNewImage.O_ID = oOldImage.O_ID
        oNewImage.ManipulatedO_ID = oOldImage.ManipulatedO_ID
        oNewImage.InsertedO_ID = oOldImage.InsertedO_ID
        oNewImage.Position = oOldImage.Position
        oNewImage.Selected = oOldImage.Selected
        oNewImage.Status = oOldImage.Status

        'Update the crop image image at the object level
        'If the object is captured then the O_ID is used - there is no primary image (only the thumbnail is saved in the database)
        If Me.Session("UseImgManipulateCtl") = True Then
            'Only use the manipulated O_ID and then the inserted O_ID as these are the edited images
            If Len(oNewImage.ManipulatedO_ID) > 0 Then
                strOImageO_ID = oNewImage.ManipulatedO_ID
            ElseIf Len(oNewImage.InsertedO_ID) > 0 Then
                strOImageO_ID = oNewImage.InsertedO_ID
            Else
                strOImageO_ID = oNewImage.O_ID
            End If
        Else
            'Pass in the inserted O_ID or the O_ID of the image
            If Len(oNewImage.InsertedO_ID) > 0 Then
                strOImageO_ID = oNewImage.InsertedO_ID
            Else
                strOImageO_ID = oNewImage.O_ID
            End If
        End If

        Me.fullimg.Src = "ImageStream.aspx?O_ID=" & strOImageO_ID & _
                                  "&View=0" & _
                                  " &Rotation=" & oNewImage.Rotation & _
                                  "&X=" & oNewImage.X & _
                                  "&Y=" & oNewImage.Y & _
                                  "&Width=" & oNewImage.Width & _
                                  "&Height=" & oNewImage.Height & _
                                  "&Brightness=" & oNewImage.Brightness & _
                                  "&Contrast=" & oNewImage.Contrast & _
                                  "&Mirror=" & oNewImage.Mirror

        'Remember the new image in the session
        Session.Add("CropImage", oNewImage)
        Session.Add("OriginalImage", oOldImage)

        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error retrieving crop image:  " & Err().Number & " " & Err().Description)
    End Function

    Private Function Retrieve_Crop_Image() As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        Dim strOImageO_ID As String
        Dim oImage As clsLineupImage

        'Get the crop image object from the sesstion
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to find crop image.", True)
            Return lFnReturnError
        End If

        'Prefer the manipulated O_ID over the inserted O_ID and over the O_ID of the image
        If Len(oImage.ManipulatedO_ID) > 0 Then
            strOImageO_ID = oImage.ManipulatedO_ID
        ElseIf Len(oImage.InsertedO_ID) > 0 Then
            strOImageO_ID = oImage.InsertedO_ID
        Else
            strOImageO_ID = oImage.O_ID
        End If

        Me.fullimg.Src = "ImageStream.aspx?O_ID=" & strOImageO_ID & _
                                 "&View=0" & _
                                 " &Rotation=" & oImage.Rotation & _
                                 "&X=" & oImage.X & _
                                 "&Y=" & oImage.Y & _
                                 "&Width=" & oImage.Width & _
                                 "&Height=" & oImage.Height & _
                                 "&Brightness=" & oImage.Brightness & _
                                 "&Contrast=" & oImage.Contrast & _
                                 "&Mirror=" & oImage.Mirror

        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error retrieving crop image:  " & Err().Number & " " & Err().Description)
    End Function


    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.HandleCancel()
    End Sub

    Private Sub btnMirror_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMirror.Click
        Dim lRet As Integer
        Dim oImage As clsLineupImage

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to retrieve Image information.", True)
            Exit Sub
        End If

        'Flip the mirror.  If partially placed in mirror go to mirror all the way.
        If oImage.Mirror = 1 Then
            oImage.Mirror = 0
        Else
            oImage.Mirror = 1
        End If

        'Retrieve the image - NOTE: although this functionality has been changed and just will update the appropriate
        '     javascript variable and the focus is actually being asked for control of the image the picture is retrieved
        '     for use with an image manipulate functionality that can be added later.
        lRet = Retrieve_Crop_Image()
        If lRet <> 0 Then
            Exit Sub
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Dim lRet As Integer
        Dim oImage As clsLineupImage

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to find crop image.", True)
            Exit Sub
        End If

        'Intialize everything to default values
        oImage.Brightness = 0
        oImage.Contrast = 0
        oImage.Height = 0
        oImage.Mirror = 0
        oImage.Rotation = 0
        oImage.Width = 0
        oImage.X = 0
        oImage.Y = 0

        'Populate the Drop down lists again with the default values.
        lRet = Fill_Lists()
        If lRet <> 0 Then
            Exit Sub
        End If

        'Retrieve the image - NOTE: although this functionality has been changed and just will update the appropriate
        '     javascript variable and the focus is actually being asked for control of the image the picture is retrieved
        '     for use with an image manipulate functionality that can be added later.
        lRet = Retrieve_Crop_Image()
        If lRet <> 0 Then
            Exit Sub
        End If
    End Sub

    Private Sub btnRotate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotate.Click
        Dim lRet As Integer
        Dim oImage As clsLineupImage

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to retrieve Image information.", True)
            Exit Sub
        End If

        'Change the rotation value by increments of 90 degrees
        oImage.Rotation = oImage.Rotation + 90
        If oImage.Rotation > 270 Then
            oImage.Rotation = 0
        End If

        'Retrieve the image - NOTE: although this functionality has been changed and just will update the appropriate
        '     javascript variable and the focus is actually being asked for control of the image the picture is retrieved
        '     for use with an image manipulate functionality that can be added later.
        lRet = Retrieve_Crop_Image()
        If lRet <> 0 Then
            Exit Sub
        End If

        'When rotating set the rotational value over in the javascript
        lRet = Set_Rotation()
        If lRet <> 0 Then
            Exit Sub
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim ArrayOfVals() As String
        Dim bImageCapture As Boolean
        Dim oImage As clsLineupImage
        Dim oPanelInfo As clsLineupPanelInfo
        Dim oOldImage As clsLineupImage

        If (Not Me.Session("ImageCapture") Is Nothing) Then
            bImageCapture = Me.Session("ImageCapture")
        Else
            bImageCapture = False
        End If

        'If there are changes to the dimensions then get them
        'Hold the quardinant information of the a successful crop in this control
        If Me.txtCropVal.Value <> "" Then
            ArrayOfVals = Me.txtCropVal.Value.Split(",")
        End If

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to retrieve Image information.", True)
            Exit Sub
        End If

        If Not ArrayOfVals Is Nothing AndAlso UBound(ArrayOfVals) > 1 Then
            oImage.X = CType(ArrayOfVals(0), Integer)
            oImage.Y = CType(ArrayOfVals(1), Integer)
            oImage.Width = CType(ArrayOfVals(2), Integer)
            oImage.Height = CType(ArrayOfVals(3), Integer)
        End If

        If bImageCapture = False Then
            'Retrieve the LineupPanelInfo object
            If Not Me.Session("LineupPanelInfo") Is Nothing Then
                oPanelInfo = CType(Me.Session("LineupPanelInfo"), clsLineupPanelInfo)
            Else
                SetErrorMessage("Unable to retrieve Lineup Panel information.", True)
                Exit Sub
            End If

            'Retrieve the selected image
            For Each oOldImage In oPanelInfo.ImageCollection
                If oOldImage.Selected = True Then
                    'Update the values used.
                    oOldImage.Brightness = oImage.Brightness
                    oOldImage.Contrast = oImage.Contrast
                    oOldImage.X = oImage.X
                    oOldImage.Y = oImage.Y
                    oOldImage.Height = oImage.Height
                    oOldImage.Width = oImage.Width
                    oOldImage.Rotation = oImage.Rotation
                    oOldImage.Mirror = oImage.Mirror
                    If Me.Session("UseImgManipulateCtl") <> True Then
                        oOldImage.ManipulatedO_ID = ""
                    End If
                    Exit For
                End If
            Next

            oPanelInfo.SaveNeeded = True

            'Cleanup the session variables
            SessionCleanup()

            'Redirect back to the Lineup page
            Response.Redirect("Lineup.aspx?Mode=" & SessionRetrieveSM_ID(), True)
        End If
    End Sub

    Private Sub lstBrightness_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrightness.SelectedIndexChanged
        Dim lRet As Integer
        Dim oImage As clsLineupImage

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to retrieve Image information.", True)
            Exit Sub
        End If

        'Set the image
        oImage.Brightness = lstBrightness.SelectedValue

        'Retrieve the image - NOTE: although this functionality has been changed and just will update the appropriate
        '     javascript variable and the focus is actually being asked for control of the image the picture is retrieved
        '     for use with an image manipulate functionality that can be added later.
        lRet = Retrieve_Crop_Image()
        If lRet <> 0 Then
            Exit Sub
        End If
    End Sub

    Private Sub btnInvert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInvert.Click
        Dim lRet As Integer
        Dim oImage As clsLineupImage

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to retrieve Image information.", True)
            Exit Sub
        End If

        'Change the rotation value by increments of 180 degrees
        oImage.Rotation = oImage.Rotation + 180
        If oImage.Rotation = 360 Then
            oImage.Rotation = 0
        ElseIf oImage.Rotation > 360 Then
            oImage.Rotation = 90
        End If

        'Flip the mirror.  If partially placed in mirror go to mirror all the way.
        If oImage.Mirror = 1 Then
            oImage.Mirror = 0
        Else
            oImage.Mirror = 1
        End If

        'Retrieve the image - NOTE: although this functionality has been changed and just will update the appropriate
        '     javascript variable and the focus is actually being asked for control of the image the picture is retrieved
        '     for use with an image manipulate functionality that can be added later.
        lRet = Retrieve_Crop_Image()
        If lRet <> 0 Then
            Exit Sub
        End If

    End Sub

    Private Sub lstContrast_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstContrast.SelectedIndexChanged
        Dim lRet As Integer
        Dim oImage As clsLineupImage

        'Retrieve the crop image object
        If Not Me.Session("CropImage") Is Nothing Then
            oImage = CType(Me.Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to retrieve Image information.", True)
            Exit Sub
        End If

        'Set the image
        oImage.Contrast = lstContrast.SelectedValue

        'Retrieve the image - NOTE: although this functionality has been changed and just will update the appropriate
        '     javascript variable and the focus is actually being asked for control of the image the picture is retrieved
        '     for use with an image manipulate functionality that can be added later.
        lRet = Retrieve_Crop_Image()
        If lRet <> 0 Then
            Exit Sub
        End If
    End Sub

    Private Function Save_Image(ByVal Image As clsLineupImage) As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        Dim agbytCropImageArray() As Byte
        Dim agbytEditedImage() As Byte
        Dim oDBLevel As clsDBLevel
        Dim lReturnCode As Integer
        Dim strError As String
        Dim lColImageEdit As Long
        Dim lRowCount As Long
        Dim Columns() As String
        Dim ColumnData() As String
        Dim strImageF_ID As String
        Dim agbytThumbnail() As Byte
        Dim iCol As Long
        Dim colKey As Long
        Dim oDBLevels As Collection
        Dim oFieldsDB As PMFieldsDB.clsPMFieldsDB
        Dim oMUGObjectDB As PMObjectDB.clsPMObjectDB
        Dim oMUGRecordDB As PMRecordDB.clsPMRecordDB
        Dim oMUGThumbnailTypeDB As PMThumbnailTypeDB.clsPMThumbnailTypeDB
        Dim strFieldTag As String
        Dim strFieldData As String
        Dim strDSTID As String
        Dim strCurrentThumbTypeID As String
        Dim strThumbTypeID As String
        Dim strThumbnailO_ID As String
        Dim Context As String
        Dim strDID As String

        'Retrieve the image to crop
        If Not Session("CropImageArray") Is Nothing Then
            agbytCropImageArray = CType(Session("CropImageArray"), Byte())
        Else
            SetErrorMessage("Unable to retrieve image to crop.", True)
            Return lFnReturnError
        End If

        'Get the parent DB Info
        If Not Session("DB_Display_Level") Is Nothing Then
            oDBLevels = CType(Session("DB_Display_Level"), Collection)
            oDBLevel = CType(oDBLevels(oDBLevels.Count()), clsDBLevel)
        Else
            SetErrorMessage("Unable to retrieve Database Information.", True)
            Return lFnReturnError
        End If

        'Get the image field F_ID
        If Not Session("ImageField") Is Nothing Then
            strImageF_ID = CType(Session("ImageField"), String)
        Else
            SetErrorMessage("Unable to retrieve Image Field F_ID.", True)
            Return lFnReturnError
        End If

        'Edit the Image
        lReturnCode = Edit_Image(agbytCropImageArray, Image.Rotation, _
                                                                     Image.X, _
                                                                     Image.Y, Image.Width, _
                                                                     Image.Height, _
                                                                     Image.Brightness, _
                                                                     Image.Contrast, _
                                                                     Image.Mirror, _
                                                                     agbytEditedImage, _
                                                                     strError)
        If lReturnCode <> 0 Then
            SetErrorMessage(strError, True)
            Return lFnReturnError
        End If

        'Save the image thumbnail
        'Retrieve the record object
        oMUGRecordDB = New PMRecordDB.clsPMRecordDB()
        'Set required values
        oMUGRecordDB.DSN = Session("DSN")
        oMUGRecordDB.DBUserName = Session("DBUserName")
        oMUGRecordDB.DBPassword = Session("DBPassword")
        oMUGRecordDB.Site = Session("Site")
        oMUGRecordDB.SI_ID = Session("SI_ID")
        oMUGRecordDB.UserName = Session("UserName")
        oMUGRecordDB.Password = Session("Password")

        'Retrieve the primary image F_ID and the DST_ID that affects the insert.
        'Get Captures database structure
        oFieldsDB = New PMFieldsDB.clsPMFieldsDB()

        'Set required values
        oFieldsDB.DSN = Session("DSN")
        oFieldsDB.DBUserName = Session("DBUserName")
        oFieldsDB.DBPassword = Session("DBPassword")

        'Retrieve the Image field information
        lReturnCode = oFieldsDB.Retrieve(strImageF_ID, _
                                                               Columns, _
                                                               ColumnData, _
                                                               lRowCount)
        If lReturnCode <> 0 Then
            SetErrorMessage(oFieldsDB.LastError.ToString(), True)
            Return lFnReturnError
        End If

        'Were we able to return rows
        If lRowCount < 1 Then
            SetErrorMessage("No Image field.", True)
            Return lFnReturnError
        End If

        For iCol = 0 To UBound(Columns)
            If Columns(iCol) = "D_ID" Then
                colKey = iCol
                Exit For
            End If
        Next
        strDID = ColumnData(colKey)

        'Insert into the object level only - do not update the primary image O_ID,
        'The primary image must be deleted or some other process for removing the old
        'primary image from the record and database must happen before the record can
        'be updated with the new primary image.
        'Set up the record object to go to the object level
        oMUGObjectDB = New PMObjectDB.clsPMObjectDB()
        'Set required values
        oMUGObjectDB.DSN = Session("DSN")
        oMUGObjectDB.DBUserName = Session("DBUserName")
        oMUGObjectDB.DBPassword = Session("DBPassword")
        oMUGObjectDB.Site = Session("Site")
        oMUGObjectDB.UserName = Session("UserName")
        oMUGObjectDB.Password = Session("Password")

        'Determine if the D_ID is the person level
        If strDID = oDBLevel.D_ID Then
            'Check to see if there is a record in this view off this person that has
            'already been added.
            lReturnCode = _
                oMUGObjectDB.RetrieveRecordViewsSR(oDBLevel.D_ID, _
                                                   oDBLevel.R_ID, _
                                                   Columns, _
                                                   ColumnData, _
                                                   lRowCount)

            'Were we able to return rows
            If lRowCount > 0 Then
                SetErrorMessage("This image must be deleted before another can be taken.", True)
                Return lFnReturnError
            End If

            'There is no record in this view so we can add one.
            oMUGRecordDB.D_ID = oDBLevel.D_ID
            oMUGRecordDB.R_ID = oDBLevel.R_ID
            oMUGRecordDB.Parent_D_ID = ""
            oMUGRecordDB.Parent_R_ID = ""
        Else
            oMUGRecordDB.D_ID = strDID
            oMUGRecordDB.R_ID = ""
            oMUGRecordDB.Parent_D_ID = oDBLevel.D_ID
            oMUGRecordDB.Parent_R_ID = oDBLevel.R_ID
        End If
        oMUGRecordDB.Top_D_ID = oDBLevel.Top_D_ID
        oMUGRecordDB.Top_R_ID = oDBLevel.Top_R_ID

        'Initialize
        lReturnCode = oMUGRecordDB.Init()
        If lReturnCode <> 0 Then
            SetErrorMessage(oMUGRecordDB.LastError.ToString(), True)
            Return lFnReturnError
        End If

        'Does the record already exist in this view.
        If oMUGRecordDB.R_ID = "" Then
            'Nope
            oMUGRecordDB.ClearRecord()
            'Here we need to save the image.
            'We just need to insert and return all columns.  Not just a record
            'Setup the object to "Save" the record.
            lReturnCode = oMUGRecordDB.InsertAndUpdate()
            If lReturnCode <> 0 Then
                SetErrorMessage(oMUGRecordDB.LastError.ToString(), True)
                Return lFnReturnError
            End If

            'Now that item has been inserted lets get just the image field to update with its data.
            'Retrieve that image field value into the oMUGRecord object.
            'Get the field Tag for the ID
            strFieldTag = oMUGRecordDB.GetFieldTagById(strImageF_ID)
            If strFieldTag = "" Then
                SetErrorMessage("Field Id is not valid.", True)
                Return lFnReturnError
            End If


            'Get the value for that tag
            oMUGRecordDB.GetFieldVal(strFieldTag, strFieldData)
            If strFieldData = "" Then
                SetErrorMessage("Unable to retrieve value for field.", True)
                Return lFnReturnError
            End If
        Else
            'Yep
            'Retrieve the record
            lReturnCode = oMUGRecordDB.Retrieve(Columns, ColumnData, lRowCount)
            If lReturnCode <> 0 Then
                SetErrorMessage(oMUGRecordDB.LastError.ToString(), True)
                Return lFnReturnError
            End If

            'Get the field Tag for the ID
            strFieldTag = oMUGRecordDB.GetFieldTagById(strImageF_ID)
            If strFieldTag = "" Then
                SetErrorMessage("Field Id is not valid.", True)
                Return lFnReturnError
            End If

            'Get the value for that tag
            oMUGRecordDB.GetFieldVal(strFieldTag, strFieldData)
            If strFieldData = "" Then
                SetErrorMessage("Unable to retrieve value for field.", True)
                Return lFnReturnError
            End If
        End If

        'Insert the image definition in the object level
        Context = ""
        lReturnCode = oMUGObjectDB.Insert(oMUGRecordDB.D_ID, oMUGRecordDB.R_ID, strImageF_ID, strFieldData, _
                                                        agbytEditedImage, _
                                                        "Image", _
                                                        "Retrievable", _
                                                        "DigitalCamera", _
                                                        "File", _
                                                        "JPEG", _
                                                        "JFIF", _
                                                        0, _
                                                        Context, _
                                                        "", _
                                                        "", _
                                                        0, _
                                                        0, _
                                                        "", _
                                                        strDSTID)
        If lReturnCode <> 0 Then
            SetErrorMessage("Image Insertion error:" & oMUGObjectDB.LastError & ".", True)
            Return lFnReturnError
        End If

        'Save object level thumbnail for the  new image.
        'Generate a thumbnail
        lReturnCode = GenerateThumbnail(agbytEditedImage, agbytThumbnail, strError)
        If lReturnCode <> 0 Then
            SetErrorMessage(strError, True)
            Return lFnReturnError
        End If
        oMUGThumbnailTypeDB = New PMThumbnailTypeDB.clsPMThumbnailTypeDB()

        'Set required values
        oMUGThumbnailTypeDB.DSN = Session("DSN")
        oMUGThumbnailTypeDB.DBUserName = Session("DBUserName")
        oMUGThumbnailTypeDB.DBPassword = Session("DBPassword")
        oMUGThumbnailTypeDB.Site = Session("Site")
        'Retrieve the record
        lReturnCode = oMUGThumbnailTypeDB.RetrieveAll(Columns, _
                                                      ColumnData, _
                                                      lRowCount)
        If lReturnCode <> 0 Then
            SetErrorMessage(oMUGThumbnailTypeDB.LastError.ToString(), True)
            Return lFnReturnError
        Else
            'Get the column with the name
            strCurrentThumbTypeID = "ThumbnailType_ID"
            'Get the column number from the datasets.
            'that matches this column name
            lColImageEdit = FindIndex(Columns, _
                                      strCurrentThumbTypeID)
            If lColImageEdit = 0 Then
                SetErrorMessage("Column not found in result set", True, "ThumbnailType_ID")
                Return lFnReturnError
            End If

            'From the data for that column get the first value that matches our search criteria
            'Need to note that all column in a record are loaded on initial startup with default values
            strThumbTypeID = ColumnData(lColImageEdit - 1)

            Context = ""
            lReturnCode = oMUGObjectDB.ThumbnailInsert(oMUGRecordDB.D_ID, oMUGRecordDB.R_ID, strImageF_ID, _
                                                      strFieldData, _
                                                      agbytThumbnail, _
                                                      "Image", _
                                                      "DigitalCamera", _
                                                      "File", _
                                                      "JPEG", _
                                                      "JFIF", 0, _
                                                      Context, _
                                                      strDSTID, _
                                                      strThumbTypeID, _
                                                      strThumbnailO_ID)
            If lReturnCode <> 0 Then
                SetErrorMessage(oMUGObjectDB.LastError.ToString(), True)
                Return lFnReturnError
            End If
        End If

        UpdateCategories(oMUGRecordDB.D_ID, oMUGRecordDB.R_ID)

        'Update the image count
        oDBLevel.ImageOffset = oDBLevel.ImageOffset + 1

        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error saving crop image:  " & Err().Number & " " & Err().Description)
    End Function

    Private Function UpdateCategories(ByVal D_ID As String, ByVal R_ID As String) As Integer

        Dim lReturn As Integer
        Dim oObjCtgyDB As PMObjectCtgyDB.clsPMObjectCtgyDB

        On Error GoTo ErrorHandler

        oObjCtgyDB = New PMObjectCtgyDB.clsPMObjectCtgyDB
        oObjCtgyDB.DSN = CType(Session("DSN"), String)
        oObjCtgyDB.DBUserName = CType(Session("DBUserName"), String)
        oObjCtgyDB.DBPassword = CType(Session("DBPassword"), String)

        lReturn = oObjCtgyDB.ChangeRecord(D_ID, R_ID)
        If lReturn <> 0 Then
            SetErrorMessage(oObjCtgyDB.LastError.ToString(), True)
            Exit Function
        End If

        Exit Function
ErrorHandler:
        'there was an error
        Throw New Exception("Error updating image categories:  " & Err().Number & " " & Err().Description)
    End Function

    Private Sub HandleCancel()
        Dim bImageCapture As Boolean

        'Get if this is an image capture or an image crop
        If (Not Me.Session("ImageCapture") Is Nothing) Then
            bImageCapture = Me.Session("ImageCapture")
        Else
            bImageCapture = False
        End If

        'Cleanup the session variables
        SessionCleanup()

        'Here we do not want to do anything but close the window or redirect if crop was used
        If bImageCapture = False Then
            'Redirect back to the Lineup page
            Response.Redirect("Lineup.aspx?Mode=" & SessionRetrieveSM_ID(), True)
        End If
    End Sub

    'Occurs when the OK button is clicked in the ImgManipulate control and the binary image data
    'has been transmitted to the code behind page
    Private Function SaveManipulatedImage(ByVal BinaryImageData As String) As Integer
        On Error GoTo ErrorHandler
        Const lFnReturnError As Integer = 1

        Dim oImage As clsLineupImage
        Dim strError As String
        Dim oMUGObjectDB As PMObjectDB.clsPMObjectDB
        Dim abytThumbnail() As Byte
        Dim lRetVal As Integer
        Dim abytOldImageProperties() As String
        Dim abytOldImageData() As String
        Dim aobjOldImageObjects() As Object
        Dim lOldImageRowCount As Long
        Dim strSaveProcessString As String
        Dim strOImageO_ID As String
        Dim bInsertOperation As Boolean
        Dim oPanelInfo As clsLineupPanelInfo
        Dim oImageTemp As clsLineupImage

        'Convert the BinaryImageData (which is sent in as a string) to bytes
        strSaveProcessString = "Calling ConvertImageDataToByte ... "
        ConvertImageDataToByte(BinaryImageData, abytThumbnail)

        'Retrieve the associated LineupImage object from the session
        If Not Session("CropImage") Is Nothing Then
            strSaveProcessString = "Getting CropImage Info ... "
            oImage = CType(Session("CropImage"), clsLineupImage)
        Else
            SetErrorMessage("Unable to find crop image.", True)
            Return lFnReturnError
        End If

        'Retrieve the LineupPanelInfo object
        If Not Session("LineupPanelInfo") Is Nothing Then
            strSaveProcessString = "Getting LineupPanelInfo ... "
            oPanelInfo = CType(Session("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            SetErrorMessage("Unable to retrieve Lineup Panel information.", True)
            Return lFnReturnError
        End If

        'Setup the object database
        strSaveProcessString = "Setting up MUGObjectDB ... "
        oMUGObjectDB = New PMObjectDB.clsPMObjectDB
        oMUGObjectDB.DSN = CType(Session("DSN"), String)
        oMUGObjectDB.DBUserName = CType(Session("DBUserName"), String)
        oMUGObjectDB.DBPassword = CType(Session("DBPassword"), String)
        oMUGObjectDB.Site = CType(Session("Site"), String)
        oMUGObjectDB.UserName = CType(Session("UserName"), String)

        'Retrieve the original image object
        'PRIMARY IMAGE - Single Thumbnail record
        '  -Need to save and retrieve this information regardless of if this is a primary object
        '  -If this image is from a capture then no database information will be displayed(ONLY connected to thumbnail)

        'Retrieve the image information
        strSaveProcessString = "Calling MUGObjectDB.Retrieve  ... "
        If Len(oImage.InsertedO_ID) > 0 Then
            strOImageO_ID = oImage.InsertedO_ID
        Else
            strOImageO_ID = oImage.O_ID
        End If
        lRetVal = oMUGObjectDB.Retrieve(strOImageO_ID, abytOldImageProperties, _
                                        abytOldImageData, _
                                        aobjOldImageObjects, _
                                        lOldImageRowCount)
        If lRetVal <> 0 Then
            SetErrorMessage("Error retrieving primary image: " & oMUGObjectDB.LastError.ToString(), True)
            Return lFnReturnError
        Else
            If lOldImageRowCount <> 1 Then
                SetErrorMessage("Error retrieving primary image: 1 row expected - " & lOldImageRowCount & " rows retrieved.", True)
                Return lFnReturnError
            End If
        End If

        'Determine if the image is an insert or update operation in the database
        If Len(oImage.ManipulatedO_ID) > 0 Then
            'Update operation
            bInsertOperation = False
            strSaveProcessString = "Calling MUGObjectDB.Replace ... "
            lRetVal = oMUGObjectDB.Replace(abytThumbnail, oImage.ManipulatedO_ID)
            If lRetVal <> 0 Then
                SetErrorMessage("Error updating manipulated image: " & oMUGObjectDB.LastError.ToString(), True)
                Return lFnReturnError
            End If
        Else
            bInsertOperation = True
            'Insert opeation
            strSaveProcessString = "Calling MUGObjectDB.InsertLl ... "
            lRetVal = oMUGObjectDB.InsertLlNoSecurity( _
                                            abytThumbnail, _
                                            abytOldImageData(FindIndex(abytOldImageProperties, "ObjectTypeCode") - 1), _
                                            abytOldImageData(FindIndex(abytOldImageProperties, "ObjectStatusCode") - 1), _
                                            abytOldImageData(FindIndex(abytOldImageProperties, "ImportTypeCode") - 1), _
                                            abytOldImageData(FindIndex(abytOldImageProperties, "ImportMethodCode") - 1), _
                                            abytOldImageData(FindIndex(abytOldImageProperties, "CompressionCode") - 1), _
                                            abytOldImageData(FindIndex(abytOldImageProperties, "ObjectFormatCode") - 1), _
                                            0, _
                                            strError, _
                                            "", _
                                            "", _
                                            0, _
                                            0, _
                                            oImage.O_ID, _
                                            oImage.ManipulatedO_ID)
            strSaveProcessString = "Called MUGObjectDB.InsertLl  ... "
            strSaveProcessString = "Return from MUGObjectDB.InsertLl = " & lRetVal & " ... "
            If lRetVal <> 0 Then
                strSaveProcessString = "Return Error String from MUGObjectDB.InsertLl = " & oMUGObjectDB.LastError
                SetErrorMessage("Error inserting manipulated image: " & oMUGObjectDB.LastError.ToString(), True)
                Return lFnReturnError
            End If
        End If

        strSaveProcessString = "For Each oImage in oPanelInfo ... "
        For Each oImageTemp In oPanelInfo.ImageCollection
            If oImageTemp.Selected = True Then
                oImageTemp.Brightness = 0
                oImageTemp.Contrast = 0
                oImageTemp.X = 0
                oImageTemp.Y = 0
                oImageTemp.Height = 0
                oImageTemp.Width = 0
                oImageTemp.Rotation = 0
                oImageTemp.Mirror = 0

                'Used to remember which image was cropped for alternating edit/crops
                oImageTemp.ManipulatedO_ID = oImage.ManipulatedO_ID

                'If the object is being inserted into the database then the CID ID will be saved as a new object
                'rather than an empty object with the retrieval reference being the O_ID so a realod from the database
                'will pick up on the reference to this crop immage that is stored in the database as the O_ID
                'of the inserted image.  If an object is being updated instead of inserted then the O_ID is the
                '   retrieval reference.  Therefore after the update the values must be cleared so if the page is reloaded
                '   the inserted crop image will still display
                If bInsertOperation = False Then
                    oImageTemp.OCI_ID = ""
                End If

                Exit For
            End If
        Next
        strSaveProcessString = "Exiting SaveManipulatedImage ... "
        Return 0

ErrorHandler:
        'there was an error
        Throw New Exception("Error saving image from control: " & strSaveProcessString & " : " & Err.Number & " " & Err.Description)
    End Function

    'Cleans the session of used variables
    Private Sub SessionCleanup()
        'Cleanup the session variables
        Me.Session.Remove("BinaryImageData")
        Me.Session.Remove("BinaryOriginalImageData")
        Me.Session.Remove("CropImage")
        Me.Session.Remove("OriginalImage")
        Me.Session.Remove("ImageCapture")
        Me.Session.Remove("CropImageArray")
        Me.Session.Remove("CropImageCapture")
    End Sub

    'Retrieves the Search Mode ID - returns "" if not found
    Private Function SessionRetrieveSM_ID() As String
        Dim strSMID As String = ""

        If Not Session("SearchMode") Is Nothing Then
            Dim oSearchMode As clsSearchMode = CType(Session("SearchMode"), clsSearchMode)
            If oSearchMode.SM_ID <> "" Then
                strSMID = oSearchMode.SM_ID
            Else
                strSMID = "0"
            End If
        End If

        Return strSMID
    End Function

    Private Sub btnCtlReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Me.HandleCancel()
    End Sub
#End Region

End Class
