Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO

Partial Public Class ProbeEdit
    Inherits clsBasePage
    ''' <summary>
    ''' Holds the message from the most recent failing helper. The helpers fill it from a database
    ''' component's LastError, from their own text or from Err.Description, and Page_Load passes it
    ''' to DisplayError when RetrieveBinaryImageData or SaveManipulatedImage returns nonzero.
    ''' </summary>
    Private m_LastError As String

    ''' <summary>
    ''' Checks the session and query string, then takes one of three paths. It may hand the edit off
    ''' through ProbeEditForEdge, act on the result the manipulate form posted back, or, on a first
    ''' request, fill hidden fields with the probe's image data so client script can edit it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim SS_ID As String
        Dim FP_ID As String
        Dim Mode As String
        Dim RetCode As Integer
        Dim FoundURL As Boolean
        Dim BinaryImageData As String
        Dim BinaryOriginalImageData As String
        Dim BinaryBMPImageData As String
        Dim BinaryOriginalBMPImageData As String
        Dim LeftEyeX As Integer
        Dim LeftEyeY As Integer
        Dim RightEyeX As Integer
        Dim RightEyeY As Integer
        Dim BMPData As String

        ' A request without the "Started" session value goes back to the start page; Redirect with
        ' True ends the response, so the Return after it only matters if it does not.
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Return
        End If
        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Return
        End If
        ' Copying the query values into hidden fields lets the ERROR branch rebuild its redirect
        ' from these field values on a postback.
        txtSS_ID.Value = SS_ID
        FP_ID = Request.QueryString("FP_ID")
        If Len(FP_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Return
        End If
        txtFP_ID.Value = FP_ID
        Mode = Request.QueryString("Mode")
        If Len(SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Return
        End If
        txtMode.Value = Mode
        ' ProbeEditForEdge sets FoundURL to False only after it has written its hand-off file and
        ' redirected; in every skip case it leaves FoundURL True and normal editing continues
        ' here. Its return code is not used.
        RetCode = ProbeEditForEdge(SS_ID, FP_ID, Mode, FoundURL)
        If FoundURL = False Then Return
        ' A posted txtImgManipulateOKCancel means the browser is returning from the manipulate
        ' form; "ERROR" takes one path and every other value, "OK" included, ends in a redirect to
        ' the session display.
        If Not Request.Form("txtImgManipulateOKCancel") Is Nothing Then
            ' With ERROR, the page redirects to ProbeSimpleEdit only when txtRedirect holds
            ' "REDIRECT"; otherwise nothing here runs and the page renders again.
            If Request.Form("txtImgManipulateOKCancel") = "ERROR" Then
                ' pose of probe can not be saved so return to no editng upload page
                If txtRedirect.Value = "REDIRECT" Then
                    Response.Redirect("ProbeSimpleEdit.aspx?SS_ID=" & txtSS_ID.Value & "&FP_ID=" & txtFP_ID.Value & "&Mode=" & txtMode.Value)
                    Return
                End If
            Else
                If Request.Form("txtImgManipulateOKCancel") = "OK" Then
                    ' Each coordinate starts at 0 and is replaced only when its field is numeric,
                    ' so a blank or non-numeric field is saved as zero instead of raising a
                    ' conversion error.
                    LeftEyeX = 0
                    LeftEyeY = 0
                    RightEyeX = 0
                    RightEyeY = 0
                    If IsNumeric(txtLeftEyeX.Value) Then LeftEyeX = CInt(txtLeftEyeX.Value)
                    If IsNumeric(txtLeftEyeY.Value) Then LeftEyeY = CInt(txtLeftEyeY.Value)
                    If IsNumeric(txtRightEyeX.Value) Then RightEyeX = CInt(txtRightEyeX.Value)
                    If IsNumeric(txtRightEyeY.Value) Then RightEyeY = CInt(txtRightEyeY.Value)
                    BinaryImageData = CType(Request.Form("txtImageData"), String)
                    BMPData = ""
                    ' BMP data is read only when the session enables BMP; otherwise BMPData stays
                    ' empty, and SaveManipulatedImage skips the BMP insert because its length is
                    ' not above 1.
                    If Me.Session("BMPEnable") = "ON" Then
                        BMPData = CType(Request.Form("txtBMPImageData"), String)
                    End If
                    RetCode = SaveManipulatedImage(SS_ID, FP_ID, Mode, LeftEyeX, LeftEyeY, RightEyeX, RightEyeY, BinaryImageData, BMPData)
                    ' A failed save shows the message and stays on this page instead of
                    ' redirecting.
                    If RetCode <> 0 Then
                        DisplayError(m_LastError)
                        Return
                    End If
                End If
                ' Reached after a successful OK save and for any other posted value, so a cancel
                ' returns to the session display without saving anything.
                Response.Redirect("SessionDisplay.aspx?SS_ID=" & SS_ID, True)
                Return
            End If
        ElseIf Not Page.IsPostBack Then
            ' tell image manipulate page that we are editing
            lblImageEditing.Value = "EDITING"
            ' Seeding the result field with ERROR means the next post counts as a failed edit
            ' unless the client changes this value.
            txtImgManipulateOKCancel.Value = "ERROR"
            txtPoseEnabled.Value = Session("PoseEnabled")
            ' Fills the four strings with the current and original JPEG data and, when BMP is
            ' enabled, the BMP data; on failure only the error and the Return button are shown.
            RetCode = RetrieveBinaryImageData(FP_ID, BinaryImageData, BinaryOriginalImageData, BinaryBMPImageData, BinaryOriginalBMPImageData)
            If RetCode <> 0 Then
                DisplayError(m_LastError)
                Return
            End If
            lblErrorCtl.Visible = False
            ' reset values that manipulate use and these default values will come back
            txtLeftEyeX.Value = "0"
            txtLeftEyeY.Value = "0"
            txtRightEyeX.Value = "0"
            txtRightEyeY.Value = "0"
            ' send image data arrays to clients because ASP.NET can see server variables in manipulate form
            txtImageData.Value = BinaryImageData
            txtOriginalImageData.Value = BinaryOriginalImageData
            ' The BMP fields are set only when BMP is enabled, so otherwise they keep whatever
            ' value the markup gives them.
            If Me.Session("BMPEnable") = "ON" Then
                txtBMPEnabled.Value = "TRUE"
                txtBMPMaxSize.Value = CType(Me.Session("BMPMaxSize"), String)
                txtBMPImageData.Value = BinaryBMPImageData
                txtOriginalBMPImageData.Value = BinaryOriginalBMPImageData
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the message and enables the Return button, the page's way out after a failure; Message
    ''' is passed ByRef but is not changed.
    ''' </summary>
    Private Sub DisplayError(ByRef Message As String)
        lblErrorCtl.Text = Message
        lblErrorCtl.Visible = True
        btnCtlReturn.Enabled = True
        Return
    End Sub

    ''' <summary>
    ''' Reads SS_ID from the query string rather than the hidden field; a missing value goes back to
    ''' the start page instead.
    ''' </summary>
    Private Sub btnCtlReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Dim SS_ID As String

        SS_ID = Request.QueryString("SS_ID")
        If Len(SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Return
        End If
        Response.Redirect("SessionDisplay.aspx?SS_ID=" & SS_ID, True)
        Return
    End Sub

    ''' <summary>
    ''' Does a two-stage lookup: the probe record gives object IDs by column name, then the object
    ''' store gives the bytes for each ID, which are converted to strings. It returns 0 on success
    ''' and 1 with m_LastError set on any failure, including runtime errors caught by On Error.
    ''' </summary>
    Private Function RetrieveBinaryImageData(ByRef FP_ID As String, ByRef BinaryImageData As String, ByRef BinaryOriginalImageData As String, _
                                                ByRef BinaryBMPImageData As String, ByRef BinaryOriginalBMPImageData As String) As Integer
        Dim objFRDB As PMFRDB.clsPMFRDB
        Dim Results As Integer
        Dim Image() As Object
        Dim ImageLength As Integer
        Dim ReturnedImage() As Byte
        Dim IC As Integer
        Dim ImageDB As PMObjectDB.clsPMObjectDB
        Dim Columns() As String
        Dim Data() As String
        Dim Records As Integer
        Dim RC As Integer
        Dim O_ID_IC As Integer
        Dim Original_O_ID_IC As Integer
        Dim BMP_O_ID_IC As Integer
        Dim Original_BMP_O_ID_IC As Integer
        Dim LeftEyeX_IC As Integer
        Dim LeftEyeY_IC As Integer
        Dim RightEyeX_IC As Integer
        Dim RightEyeY_IC As Integer
        Dim O_ID As String
        Dim Original_O_ID As String
        Dim BMP_O_ID As String
        Dim Original_BMP_O_ID As String
        Dim ErrorReturn As Integer

        ErrorReturn = 1
        On Error GoTo ErrorHandler

        ' Every database component on this page gets its connection settings from the same session
        ' values before use.
        objFRDB = New PMFRDB.clsPMFRDB
        With objFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        ' ProbeRetrieve fills Columns with names and Data with values at matching indexes, and
        ' sets Records to the number of rows found.
        Results = objFRDB.ProbeRetrieve(FP_ID, Columns, Data, Records)
        If Results <> 0 Then
            m_LastError = objFRDB.LastError
            Return ErrorReturn
        End If
        If Records <= 0 Then
            m_LastError = "Unknown probe id."
            Return ErrorReturn
        End If
        ' Indexes start at -1 so an unmatched column can be told apart; the eye position indexes
        ' are found here but never read.
        O_ID_IC = -1
        Original_O_ID_IC = -1
        BMP_O_ID_IC = -1
        Original_BMP_O_ID_IC = -1
        LeftEyeX_IC = -1
        LeftEyeY_IC = -1
        RightEyeX_IC = -1
        RightEyeY_IC = -1
        ' The BMP outputs are cleared first so they are empty whenever BMP is off or an ID is
        ' skipped below.
        BinaryBMPImageData = ""
        BinaryOriginalBMPImageData = ""
        ' Matching by name makes the column order from ProbeRetrieve irrelevant; if a name
        ' repeats, the last index found wins.
        For IC = 0 To UBound(Columns)
            If Columns(IC) = "O_ID" Then
                O_ID_IC = IC
            ElseIf Columns(IC) = "Original_O_ID" Then
                Original_O_ID_IC = IC
            ElseIf Columns(IC) = "LeftEyeX" Then
                LeftEyeX_IC = IC
            ElseIf Columns(IC) = "LeftEyeY" Then
                LeftEyeY_IC = IC
            ElseIf Columns(IC) = "RightEyeX" Then
                RightEyeX_IC = IC
            ElseIf Columns(IC) = "RightEyeY" Then
                RightEyeY_IC = IC
            ElseIf Columns(IC) = "BMP_O_ID" Then
                BMP_O_ID_IC = IC
            ElseIf Columns(IC) = "Original_BMP_O_ID" Then
                Original_BMP_O_ID_IC = IC
            End If
        Next IC
        ' An index still at -1 makes this read raise an error, which the handler reports as a
        ' RetrieveBinaryImageData failure.
        O_ID = Data(O_ID_IC)
        Original_O_ID = Data(Original_O_ID_IC)
        BMP_O_ID = Data(BMP_O_ID_IC)
        Original_BMP_O_ID = Data(Original_BMP_O_ID_IC)
        ImageDB = New PMObjectDB.clsPMObjectDB
        With ImageDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        ' Retrieve reuses Columns, Data and Records, overwriting the probe results, which is why
        ' the IDs were copied out just before; Image(0) holds the first record's bytes.
        RC = ImageDB.Retrieve(O_ID, Columns, Data, Image, Records)
        If RC <> 0 Then
            m_LastError = ImageDB.LastError
            Return ErrorReturn
        End If
        If Records <= 0 Then
            m_LastError = "The image was not found."
            Return ErrorReturn
        End If
        ' UBound plus one is the byte count, e.g. a 1000-byte image has UBound 999 and ImageLength
        ' 1000; the assignment that follows makes ReturnedImage the retrieved array itself.
        ImageLength = UBound(Image(0)) + 1
        ReDim ReturnedImage(ImageLength)
        ReturnedImage = Image(0)
        ' The parentheses pass ReturnedImage as an expression, so ConvertImageDataToString cannot
        ' reassign the local variable even if its parameter is ByRef.
        ConvertImageDataToString((ReturnedImage), BinaryImageData)
        ' Equal IDs mean the current image is the original, so its string is reused instead of
        ' fetching the same object twice.
        If O_ID = Original_O_ID Then
            BinaryOriginalImageData = BinaryImageData
        Else
            ' need on demand retieval because edit button might have been enabled on a server version of the app.
            RC = ImageDB.Retrieve(Original_O_ID, Columns, Data, Image, Records)
            If RC <> 0 Then
                m_LastError = ImageDB.LastError
                Return ErrorReturn
            End If
            If Records <= 0 Then
                m_LastError = "The original image was not found."
                Return ErrorReturn
            End If
            ImageLength = UBound(Image(0)) + 1
            ReDim ReturnedImage(ImageLength)
            ReturnedImage = Image(0)
            ConvertImageDataToString((ReturnedImage), BinaryOriginalImageData)
        End If
        If Me.Session("BMPEnable") = "ON" Then
            ' An ID of two characters or fewer is treated as absent, so no BMP is fetched and the
            ' output stays empty.
            If Len(BMP_O_ID) > 2 Then
                RC = ImageDB.Retrieve(BMP_O_ID, Columns, Data, Image, Records)
                If RC <> 0 Then
                    m_LastError = ImageDB.LastError
                    Return ErrorReturn
                End If
                If Records <= 0 Then
                    m_LastError = "The BMP image was not found."
                    Return ErrorReturn
                End If
                ImageLength = UBound(Image(0)) + 1
                ReDim ReturnedImage(ImageLength)
                ReturnedImage = Image(0)
                ConvertImageDataToString((ReturnedImage), BinaryBMPImageData)
            End If
            If Len(Original_BMP_O_ID) > 2 Then
                ' As with the JPEG, matching IDs reuse the string already built.
                If BMP_O_ID = Original_BMP_O_ID Then
                    BinaryOriginalBMPImageData = BinaryBMPImageData
                Else
                    ' need on demand retrieval because edit button might be enabled on server version of the app.
                    RC = ImageDB.Retrieve(Original_BMP_O_ID, Columns, Data, Image, Records)
                    If RC <> 0 Then
                        m_LastError = ImageDB.LastError
                        Return ErrorReturn
                    End If
                    If Records <= 0 Then
                        m_LastError = "The Original BMP image was not found."
                        Return ErrorReturn
                    End If
                    ImageLength = UBound(Image(0)) + 1
                    ReDim ReturnedImage(ImageLength)
                    ReturnedImage = Image(0)
                    ConvertImageDataToString((ReturnedImage), BinaryOriginalBMPImageData)
                End If
            End If
        End If
        Return 0

' Any runtime error jumps here, and its description is appended to a fixed prefix so the caller
' can show it.
ErrorHandler:
        m_LastError = "RetrieveBinaryImageData failed. " & Err.Description
        Return ErrorReturn
    End Function
    ''' <summary>
    ''' Runs the same probe lookup as the first half of RetrieveBinaryImageData but returns only the
    ''' four object IDs; ProbeEditForEdge uses it to describe the probe without loading any image
    ''' bytes.
    ''' </summary>
    Private Function RetrieveProbeData(ByRef FP_ID As String, ByRef O_ID As String, ByRef Original_O_ID As String, _
                                                ByRef BMP_O_ID As String, ByRef Original_BMP_O_ID As String) As Integer
        Dim objFRDB As PMFRDB.clsPMFRDB
        Dim Results As Integer
        Dim Columns() As String
        Dim Data() As String
        Dim Records As Integer
        Dim IC As Integer
        Dim O_ID_IC As Integer
        Dim Original_O_ID_IC As Integer
        Dim BMP_O_ID_IC As Integer
        Dim Original_BMP_O_ID_IC As Integer
        Dim LeftEyeX_IC As Integer
        Dim LeftEyeY_IC As Integer
        Dim RightEyeX_IC As Integer
        Dim RightEyeY_IC As Integer
        Dim ErrorReturn As Integer

        ErrorReturn = 1
        On Error GoTo ErrorHandler

        objFRDB = New PMFRDB.clsPMFRDB
        With objFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        Results = objFRDB.ProbeRetrieve(FP_ID, Columns, Data, Records)
        If Results <> 0 Then
            m_LastError = objFRDB.LastError
            Return ErrorReturn
        End If
        If Records <= 0 Then
            m_LastError = "Unknown probe id."
            Return ErrorReturn
        End If
        O_ID_IC = -1
        Original_O_ID_IC = -1
        BMP_O_ID_IC = -1
        Original_BMP_O_ID_IC = -1
        LeftEyeX_IC = -1
        LeftEyeY_IC = -1
        RightEyeX_IC = -1
        RightEyeY_IC = -1
        For IC = 0 To UBound(Columns)
            If Columns(IC) = "O_ID" Then
                O_ID_IC = IC
            ElseIf Columns(IC) = "Original_O_ID" Then
                Original_O_ID_IC = IC
            ElseIf Columns(IC) = "LeftEyeX" Then
                LeftEyeX_IC = IC
            ElseIf Columns(IC) = "LeftEyeY" Then
                LeftEyeY_IC = IC
            ElseIf Columns(IC) = "RightEyeX" Then
                RightEyeX_IC = IC
            ElseIf Columns(IC) = "RightEyeY" Then
                RightEyeY_IC = IC
            ElseIf Columns(IC) = "BMP_O_ID" Then
                BMP_O_ID_IC = IC
            ElseIf Columns(IC) = "Original_BMP_O_ID" Then
                Original_BMP_O_ID_IC = IC
            End If
        Next IC
        ' As above, a column that is not found leaves its index at -1, and the read raises an
        ' error that the handler turns into a return of 1.
        O_ID = Data(O_ID_IC)
        Original_O_ID = Data(Original_O_ID_IC)
        BMP_O_ID = Data(BMP_O_ID_IC)
        Original_BMP_O_ID = Data(Original_BMP_O_ID_IC)
        Return 0

        ' Probe retrieve failed for some reason. Record the error
ErrorHandler:
        m_LastError = "RetrieveProbeData failed. " & Err.Description
        Return ErrorReturn

    End Function

    Private Function SaveManipulatedImage(ByRef SS_ID As String, ByRef FP_ID As String, ByRef Mode As String, _
                                            ByVal LeftEyeX As Integer, ByVal LeftEyeY As Integer, _
                                            ByVal RightEyeX As Integer, ByVal RightEyeY As Integer, _
                                            ByRef BinaryImageData As String, ByRef BinaryBMPImageData As String) As Integer
        ' Purpose : This function extracts image data from manipulated image, inserts it new image to 
        '           database and updates the probe entry.
        Dim FunctionReturn As Integer
        ' The order is: insert the JPEG, insert the BMP if any, add or update the probe to point
        ' at the new IDs, save the eye positions, then write the JPEG file. Each failing step
        ' returns 1 at once, and this function has no On Error handler, so runtime errors reach
        ' the caller.
        Dim Image() As Byte
        Dim Results As Integer
        Dim ReturnedID As String
        Dim ReturnedBMPID As String
        Dim ImageExtent As String
        Dim BMPExtent As String
        Dim ImageDB As PMObjectDB.clsPMObjectDB
        Dim ImageFRDB As PMFRDB.clsPMFRDB
        Dim ImageFileName As String

        FunctionReturn = 1
        ' Turns the posted string back into bytes in Image.
        ConvertImageDataToByte(BinaryImageData, Image)
        ImageDB = New PMObjectDB.clsPMObjectDB
        ReturnedBMPID = ""
        With ImageDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        ' Stores the edited JPEG as a new object; ReturnedID receives the new ID, which the probe
        ' calls and the file name below use.
        Results = ImageDB.InsertLlNoSecurity(Image, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", _
                                                "JFIF", 0, ImageExtent, "", "", 0, 0, "", ReturnedID)
        If Results <> 0 Then
            SetErrorMessage(ImageDB.LastError, False)
            Return FunctionReturn
        End If
        ' A BMP is stored only when it is enabled and more than one character was posted;
        ' otherwise ReturnedBMPID stays empty and the non-BMP probe calls are chosen below.
        If Session("BMPEnable") = "ON" Then
            If Len(BinaryBMPImageData) > 1 Then
                ' Image is reused for the BMP bytes, which is why the JPEG string is converted
                ' again before the file is written.
                ConvertImageDataToByte(BinaryBMPImageData, Image)
                Results = ImageDB.InsertLlNoSecurity(Image, "Image", "Retrievable", "DigitalCamera", "File", "NONE", _
                                                        "BMP", 0, BMPExtent, "", "", 0, 0, "", ReturnedBMPID)
                If Results <> 0 Then
                    SetErrorMessage(ImageDB.LastError, False)
                    Return FunctionReturn
                End If
            End If
        End If
        ImageFRDB = New PMFRDB.clsPMFRDB
        With ImageFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With
        ' Mode "ADD" creates a probe in session SS_ID, and any other Mode, empty included, edits
        ' probe FP_ID. In both cases the BMP variant is chosen only when a BMP ID came back from
        ' the insert.
        If Mode = "ADD" Then
            If Len(ReturnedBMPID) > 1 Then
                Results = ImageFRDB.ProbeAddBMP(SS_ID, ReturnedID, ReturnedBMPID, ImageFileName, FP_ID)
            Else
                Results = ImageFRDB.ProbeAdd(SS_ID, ReturnedID, ImageFileName, FP_ID)
            End If
            If Results <> 0 Then
                SetErrorMessage(ImageFRDB.LastError, False)
                Return FunctionReturn
            End If
        Else
            If Len(ReturnedBMPID) > 1 Then
                Results = ImageFRDB.ProbeEditBMP(FP_ID, ReturnedID, ReturnedBMPID)
            Else
                Results = ImageFRDB.ProbeEdit(FP_ID, ReturnedID)
            End If
            If Results <> 0 Then
                SetErrorMessage(ImageFRDB.LastError, False)
                Return FunctionReturn
            End If
        End If
        ' Eye positions are saved by FP_ID after the probe has been added or edited.
        Results = ImageFRDB.ProbeEyePositions(FP_ID, LeftEyeX, LeftEyeY, RightEyeX, RightEyeY)
        If Results <> 0 Then
            SetErrorMessage(ImageFRDB.LastError, False)
            Return FunctionReturn
        End If
        ' Converted again because Image may now hold the BMP bytes.
        ConvertImageDataToByte(BinaryImageData, Image)
        ' The file is named after the new JPEG ID in braces, e.g. an ID abc gives
        ' images/{abc}.0.jpg, mapped to its physical path.
        ImageFileName = Server.MapPath("images/{" & ReturnedID & "}.0.jpg")
        ' UBound plus one passes the whole byte array as the length to write.
        Results = WriteFile(ImageFileName, Image, UBound(Image) + 1, m_LastError)
        If Results <> 0 Then
            SetErrorMessage(m_LastError, False)
            Return FunctionReturn
        End If
        FunctionReturn = 0
        Return FunctionReturn
    End Function
    ''' <summary>
    ''' When the SupportEdge and EdgePresent session flags are both ON and the session's stored
    ''' SS_ID matches, it writes a text file describing the probe and redirects to
    ''' Enhancements.aspx. Cont goes False only after that file is written, and every skip path
    ''' returns 0 with Cont True.
    ''' </summary>
    Private Function ProbeEditForEdge(ByRef SS_ID As String, ByRef FP_ID As String, ByRef Mode As String, ByRef Cont As Boolean) As Integer
        Dim O_ID As String
        Dim Original_O_ID As String
        Dim BMP_O_ID As String
        Dim Original_BMP_O_ID As String
        Dim RelativeURL As String
        Dim RC As Integer
        Dim uri1 As System.Uri
        Dim uri2 As System.Uri
        Dim objFRDB As PMFRDB.clsPMFRDB
        Dim SessionID As String
        Dim URL As String
        Dim Tag As String
        Dim FileName As String
        Dim FileError As String
        Dim strProbeEditData As String
        Dim objSession As clsSession
        Dim ProcessID As String

        Dim ErrorReturn As Integer

        ErrorReturn = 1
        Cont = True
        On Error GoTo ErrorHandler

        If (Not (Me.Session("SupportEdge") = "ON" And Me.Session("EdgePresent") = "ON")) Then
            Return 0
        End If
        'Do the check that the Session has been created
        If Me.Session("SessionState") Is Nothing Then
            objSession = New clsSession
            Me.Session("SessionState") = objSession
        End If
        objSession = CType(Me.Session("SessionState"), clsSession)
        ' The IDs are compared after StripBrackets on both sides; a mismatch skips the hand-off
        ' and editing carries on in this page.
        If StripBrackets(objSession.SS_ID) <> StripBrackets(SS_ID) Then
            Return 0
        End If
        RC = RetrieveProbeData(FP_ID, O_ID, Original_O_ID, BMP_O_ID, Original_BMP_O_ID)
        If RC <> 0 Then
            ' do not force edge on an error
            Return 0
        End If
        'Get the page url. we send this to the enhancements component to create
        'the XML file with this url. It will alert the page if any enhancement is
        'completed. 
        SessionID = Session.SessionID
        ' A 14-digit timestamp down to the second, which makes the file name unique for one
        ' session within each second.
        Tag = Format(Now(), "yyyyMMddHHmmss")
        ' uri1 is the scheme, host and port plus the application path, and uri2 resolves
        ' ProbeInsert.asmx against it, giving an absolute service URL to put in the file.
        uri1 = New System.Uri(String.Concat(Request.Url.GetLeftPart(UriPartial.Authority), Request.ApplicationPath))
        uri2 = New System.Uri(uri1, Me.Page.ResolveUrl("ProbeInsert.asmx"))
        URL = uri2.ToString()
        ' The file is a list of "Key: value" lines ending in CRLF. Key spellings such as
        ' Origin_O_ID are part of the format as written here, so renaming one changes what the
        ' file holds.
        strProbeEditData = "Action: Probe" & vbCrLf
        strProbeEditData &= "Mode: " & Mode & vbCrLf
        strProbeEditData &= "URL: " & URL & vbCrLf
        strProbeEditData &= "SessionID: " & SessionID & vbCrLf
        strProbeEditData &= "Site: " & Session("Site") & vbCrLf
        strProbeEditData &= "UserName: " & Session("UserName") & vbCrLf
        strProbeEditData &= "SS_ID: " & SS_ID & vbCrLf
        strProbeEditData &= "FP_ID: " & FP_ID & vbCrLf
        strProbeEditData &= "O_ID: " & O_ID & vbCrLf
        strProbeEditData &= "Origin_O_ID: " & Original_O_ID & vbCrLf
        ' A PoseEnabled session value of "TRUE" is written as ON and any other value as OFF.
        If (Me.Session("PoseEnabled") = "TRUE") Then
            strProbeEditData &= "PoseEnabled: ON" & vbCrLf
        Else
            strProbeEditData &= "PoseEnabled: OFF" & vbCrLf
        End If
        strProbeEditData &= "BMPEnabled: " & Session("BMPEnable") & vbCrLf
        strProbeEditData &= "BMPMaxSize: " & Session("BMPMaxSize") & vbCrLf
        strProbeEditData &= "BMPO_ID: " & BMP_O_ID & vbCrLf
        strProbeEditData &= "BMPOrigin_O_ID: " & Original_BMP_O_ID & vbCrLf

        ' Only the DSN and credentials are set on this component, unlike the others on this page.
        objFRDB = New PMFRDB.clsPMFRDB
        With objFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
        End With

        RC = objFRDB.EnchanceInsert(SessionID)
        ' The Enhancing session value is cleared before the hand-off.
        Me.Session("Enhancing") = ""

        ' ProcessID is the session ID followed by the timestamp; it is used both as the .dwfr file
        ' name under xml and as the Prefix query value, so the two always match.
        ProcessID = SessionID & Tag
        FileName = "xml/" & ProcessID & ".dwfr"
        RelativeURL = Server.MapPath(FileName)
        ' A write error is only placed in FileError, and Cont is still set to False and the
        ' redirect still runs.
        WriteFileText(RelativeURL, strProbeEditData, FileError)
        Cont = False

        ErrorReturn = 0
        Me.Session("WaitCount") = 1
        Response.Redirect("Enhancements.aspx?SS_ID=" & SS_ID & "&Prefix=" & ProcessID, True)
        Return ErrorReturn
' Reached on a runtime error; it returns ErrorReturn, which is 1 unless the error comes after it
' was set to 0. An error before the file is written leaves Cont True, so Page_Load goes on with
' normal editing.
ErrorHandler:
        m_LastError = "ProbeEditForEdge failed. " & Err.Description
        Return ErrorReturn
    End Function

End Class
