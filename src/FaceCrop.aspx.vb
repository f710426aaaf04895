Imports WELTETIX.Database
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports PMBitmap_Edit.clsPMBitmap_Edit
Imports PMBitmap_Edit.IMG
Imports PMSessionDB.clsPMSessionDB
Imports PMSearchModesDB.clsSearchMode
Imports PMLinkDB.clsPMLinkDB

Partial Public Class FaceCrop
    Inherits Global.FacialRecognition.clsBasePage

    Dim m_LastError As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '''Beginning of Automatic Load Image block of web page'''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If Session.IsNewSession Then
            ' A new session has no face paths or rights, so there is nothing to crop.
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Site and UserName are both required. Len of a missing item is 0, so a missing item
        ' redirects too.
        If Len(Session.Item("Site")) <= 0 Then
            ' redirect to logon page
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        If Len(Session.Item("UserName")) <= 0 Then
            ' redirect to logon page
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''End of Automatic Load Image block of web page'''

        If Not Request.Form.Item("txtImgManipulateOKCancel") Is Nothing Then
            'Cancel or OK button has been pushed on Web Controls, return to main ChoosePhoto.asp page

            If Request.Form.Item("txtImgManipulateOKCancel") = "ERROR" Then
                'return if no image has been loaded
                Exit Sub
            ElseIf Request.Form.Item("txtImgManipulateOKCancel") = "OK" Then
                'perform an OK "hit" like the main ChoosePhoto.asp
                Dim liRtn As Integer

                'Save image and update session variables

                liRtn = SaveManipulatedImage(Request.Form.Item("txtImageData"))

                ' On a failed save the page stays up with the error, and the eye positions are not
                ' stored.
                If liRtn <> 0 Then
                    DisplayError(m_LastError)
                    Exit Sub
                End If

                ' The eye positions are stored only after the image is saved. They stay "0" unless
                ' the client changed the hidden fields.
                Session.Item("LeftEyeX") = txtLeftEyeX.Value
                Session.Item("LeftEyeY") = txtLeftEyeY.Value
                Session.Item("RightEyeX") = txtRightEyeX.Value
                Session.Item("RightEyeY") = txtRightEyeY.Value
            End If

            ' Reached for OK and for any value other than ERROR.
            Response.Redirect("Lineup.aspx?Mode=" & SessionRetrieveSM_ID(), True)
            Exit Sub
        End If

        If Not Page.IsPostBack Then

            Dim lRights As clsUserRights

            ' Without rights the page shows the error and leaves the hidden fields unset.
            If Not Session.Item("UserRights") Is Nothing Then
                lRights = CType(Session.Item("UserRights"), clsUserRights)
            Else
                DisplayError("Unable to retrieve user rights.")
                Exit Sub
            End If

            If lRights.PoseCorrection Then
                txtPoseCorrectionEnable.Value = "TRUE"
            Else
                txtPoseCorrectionEnable.Value = "FALSE"
            End If

            lblCropping.Value = "CROPPING"
            ' ERROR is the default, so a post that the client did not change returns without
            ' leaving the page.
            txtImgManipulateOKCancel.Value = "ERROR"

            Dim lRtn As Integer
            Dim BinaryImageDisplay As String
            Dim BinaryImageOrigDisplay As String


            ' Both images must be read. A failure stops before the eye fields are reset.
            lRtn = RetrieveBinaryImageData(BinaryImageDisplay, BinaryImageOrigDisplay)

            If lRtn <> 0 Then
                DisplayError(m_LastError)
                Exit Sub
            End If

            lblErrorCtl.Visible = False


            txtLeftEyeX.Value = "0"
            txtLeftEyeY.Value = "0"
            txtRightEyeX.Value = "0"
            txtRightEyeY.Value = "0"

            'Perform Post Back Page Here
            txtImageData.Value = BinaryImageDisplay
            txtOriginalImageData.Value = BinaryImageOrigDisplay

        End If

    End Sub

    ''' <summary>
    ''' Enabling return gives the user a way back after any failure.
    ''' </summary>
    Private Sub DisplayError(ByRef Message As String)
        'Load page with error displayed
        lblErrorCtl.Text = Message
        lblErrorCtl.Visible = True
        btnCtlReturn.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns "" when no search mode is in session, giving "Lineup.aspx?Mode=". Returns "0" when
    ''' SM_ID is empty.
    ''' </summary>
    Private Function SessionRetrieveSM_ID() As String

        ' This function retrieves the current search mode object
        ' and returns the ID of that object ... it simply simplifies
        ' the retrieval of the object, so our code is less cluttered.

        SessionRetrieveSM_ID = ""

        If (Session.Item("SearchMode") Is Nothing = False) Then
            Dim lObj As clsSearchMode
            lObj = CType(Session.Item("SearchMode"), clsSearchMode)
            If (lObj.SM_ID <> "") Then
                SessionRetrieveSM_ID = lObj.SM_ID
            Else
                SessionRetrieveSM_ID = "0"
                ' always happens when first getting started
            End If
        End If

    End Function

    Private Sub btnCtlReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCtlReturn.Click

        'User is aborting process, go back to main ChoosePhoto.asp page:
        Response.Redirect("Lineup.aspx?Mode=" & SessionRetrieveSM_ID() & "", True)

    End Sub

    Private Function RetrieveBinaryImageData(ByRef BinaryImageData As String, ByRef BinaryOriginalImageData As String) As Integer

        Dim ImagePath As String
        Dim uBytes() As Byte
        Dim iRtn As Integer

        Const lFAILURE As Integer = 1

        On Error GoTo ErrorHandler

        'get the image data from the Face_Path file
        ImagePath = Server.MapPath(Session.Item("FacePath"))

        Dim lsize As Long
        ' uBytes and lsize are reused for the original image below.
        iRtn = ReadFile(ImagePath, uBytes, lsize, m_LastError)
        If iRtn <> 0 Then
            Return lFAILURE
        End If
        ConvertImageDataToString(uBytes, BinaryImageData)


        ImagePath = Server.MapPath(Session.Item("FaceOrigPath"))
        iRtn = ReadFile(ImagePath, uBytes, lsize, m_LastError)
        If iRtn <> 0 Then
            Return lFAILURE
        End If
        ConvertImageDataToString(uBytes, BinaryOriginalImageData)

        Return 0

ErrorHandler:
        m_LastError = "RetrieveBinaryImageData failed. " & Err.Description
        Return lFAILURE

    End Function

    ''' <summary>
    ''' There is no error handler here, so a conversion error propagates to Page_Load.
    ''' </summary>
    Private Function SaveManipulatedImage(ByVal BinaryImageData As String) As Integer

        'Store the new manipulated image in a file, update related session variables

        Dim FilePath As String
        Dim ServerFilePath As String
        Dim guid As Guid
        Dim ByteImageData() As Byte

        Const lFAILURE As Integer = 1

        ConvertImageDataToByte(BinaryImageData, ByteImageData)


        ' A new GUID gives each save its own file, and the relative path is what goes into
        ' session.
        guid = System.Guid.NewGuid()    'generate unique file name
        FilePath = "images/" & guid.ToString & ".jpg"

        'Create the new jpg file.
        ServerFilePath = Server.MapPath(FilePath)
        Dim lRtn As Integer
        ' UBound is the last index, one less than the byte count: 1,000 bytes pass 999.
        lRtn = WriteFile(ServerFilePath, ByteImageData, UBound(ByteImageData), m_LastError)
        If lRtn = 0 Then
            ' FacePath and SearchFace change only after a successful write.
            Session.Item("FacePath") = FilePath
            Session.Item("SearchFace") = ByteImageData

            ' return success!
            SaveManipulatedImage = 0
        Else
            SaveManipulatedImage = lFAILURE
        End If

    End Function

End Class
