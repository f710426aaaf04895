''' <summary>
''' Serves a page for viewing and editing annotations and eye coordinates on a probe image paired
''' with a gallery image. Page_Load checks the session and query string, then calls ChartForEdge,
''' which can write a request file and redirect to Enhancements.aspx instead of drawing the chart.
''' Otherwise, a posted txtChartOKCancel value decides whether SaveAnnotations runs before returning
''' to Session.aspx. A first load fills hidden fields with image data, annotations and coordinates.
''' Each helper re-reads the clsSession stored under "SessionState", compares its SS_ID with the
''' query string, and resolves the probe by FP_ID or selection. On failure a helper returns 1 and
''' sets m_LastError, which DisplayError shows.
''' </summary>
Public Class Chart : Inherits clsBasePage

    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents frmChart As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblChart As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLoadingControl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnCtlReturn As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblErrorCtl As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Set to "CHARTING" on the first load.
    ''' </summary>
    Protected WithEvents lblCharting As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' These hidden fields carry the image strings, annotations and eight eye coordinates between
    ''' server and browser in both directions.
    ''' </summary>
    Protected WithEvents txtProbeImageData As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGalleryImageData As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Starts as "ERROR" on a first load. A posted "OK" saves the fields, a posted "ERROR" stops
    ''' without saving, and any other posted value skips the save and returns to Session.aspx.
    ''' </summary>
    Protected WithEvents txtChartOKCancel As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProbeAnnotations As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGalleryAnnotations As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProbeLeftEyeX As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProbeLeftEyeY As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProbeRightEyeX As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProbeRightEyeY As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGalleryLeftEyeX As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGalleryLeftEyeY As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGalleryRightEyeX As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGalleryRightEyeY As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Holds the error text for the page. Helpers write it before returning 1, and callers read it
    ''' only after a nonzero return code.
    ''' </summary>
    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim BinaryProbeImageData As String
        Dim BinaryGalleryImageData As String
        Dim GalleryAnnotations As String
        Dim Cont As Boolean
        Dim ReturnCode As Integer
        Dim TmpSS_ID As String
        Dim TmpFP_ID As String
        Dim TmpDF_ID As String
        Dim TmpO_ID As String
        Dim ProbeLeftEyeX As Integer
        Dim ProbeLeftEyeY As Integer
        Dim ProbeRightEyeX As Integer
        Dim ProbeRightEyeY As Integer
        Dim GalleryLeftEyeX As Integer
        Dim GalleryLeftEyeY As Integer
        Dim GalleryRightEyeX As Integer
        Dim GalleryRightEyeY As Integer
        Dim ProbeAnnotations As String

        ' Redirect with True ends the response, so the Exit Sub after each redirect is not
        ' normally reached.
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' SS_ID and O_ID are required. An empty FP_ID makes the helpers fall back to the selected
        ' probe, and DF_ID is passed along but not read by any helper here.
        TmpSS_ID = Request.QueryString("SS_ID")
        If Len(TmpSS_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If
        TmpFP_ID = Request.QueryString("FP_ID")
        TmpDF_ID = Request.QueryString("DF_ID")
        TmpO_ID = Request.QueryString("O_ID") ' gallery image
        If Len(TmpO_ID) <= 0 Then
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        ' Runs on every request, postbacks included. Cont turns False only after the request file
        ' is written and the redirect issued. The return code is not checked, so on a failure
        ' there Cont stays True and normal charting continues.
        ReturnCode = ChartForEdge(TmpSS_ID, TmpFP_ID, TmpDF_ID, TmpO_ID, Cont)
        If Not Cont Then
            Exit Sub
        End If

        ' A txtChartOKCancel entry in the form means the chart form was posted. Because this is a
        ' postback, the first-load block below is never reached from this branch.
        If Request.Form.Item("txtChartOKCancel") IsNot Nothing Then
            If Request.Form.Item("txtChartOKCancel") = "ERROR" Then
                Exit Sub
            End If
            If Request.Form.Item("txtChartOKCancel") = "OK" Then
                ProbeAnnotations = Request.Form.Item("txtProbeAnnotations")
                GalleryAnnotations = Request.Form.Item("txtGalleryAnnotations")
                ' An empty or non-numeric field makes CInt throw, and Page_Load has no error
                ' handler of its own.
                ProbeLeftEyeX = CInt(Request.Form.Item("txtProbeLeftEyeX"))
                ProbeLeftEyeY = CInt(Request.Form.Item("txtProbeLeftEyeY"))
                ProbeRightEyeX = CInt(Request.Form.Item("txtProbeRightEyeX"))
                ProbeRightEyeY = CInt(Request.Form.Item("txtProbeRightEyeY"))
                GalleryLeftEyeX = CInt(Request.Form.Item("txtGalleryLeftEyeX"))
                GalleryLeftEyeY = CInt(Request.Form.Item("txtGalleryLeftEyeY"))
                GalleryRightEyeX = CInt(Request.Form.Item("txtGalleryRightEyeX"))
                GalleryRightEyeY = CInt(Request.Form.Item("txtGalleryRightEyeY"))
                ' Coordinates are passed right-before-left, with X before Y for each image, to
                ' match SaveAnnotations' parameter order.
                ReturnCode = SaveAnnotations(TmpSS_ID, TmpFP_ID, TmpDF_ID, TmpO_ID, GalleryAnnotations, _
                    ProbeAnnotations, ProbeRightEyeX, ProbeLeftEyeX, ProbeRightEyeY, ProbeLeftEyeY, _
                   GalleryRightEyeX, GalleryLeftEyeX, GalleryRightEyeY, GalleryLeftEyeY)
                ' On a save failure the page stays put, shows the message and enables the return
                ' button instead of redirecting.
                If ReturnCode <> 0 Then
                    DisplayError(m_LastError)
                    Exit Sub
                End If
            End If
            Response.Redirect("Session.aspx", True)
            Exit Sub
        End If

        If Page.IsPostBack = False Then
            lblCharting.Value = "CHARTING"
            ' Seeds the OK/Cancel field with "ERROR", so a post that leaves it unchanged stops at
            ' the "ERROR" check without saving.
            txtChartOKCancel.Value = "ERROR"
            ' Images are loaded before annotations. If either call fails, the error is shown and
            ' no hidden field is filled.
            ReturnCode = RetrieveBinaryImageData(TmpSS_ID, TmpFP_ID, TmpDF_ID, TmpO_ID, BinaryGalleryImageData, BinaryProbeImageData)
            If ReturnCode <> 0 Then
                DisplayError(m_LastError)
                Exit Sub
            End If

            ReturnCode = RetrieveAnnotations(TmpSS_ID, TmpFP_ID, TmpDF_ID, TmpO_ID, _
             GalleryAnnotations, ProbeAnnotations, _
             ProbeRightEyeX, ProbeLeftEyeX, ProbeRightEyeY, ProbeLeftEyeY, _
             GalleryRightEyeX, GalleryLeftEyeX, GalleryRightEyeY, GalleryLeftEyeY)
            If ReturnCode <> 0 Then
                DisplayError(m_LastError)
                Exit Sub
            End If

            ' The error label is hidden only after both retrievals succeed.
            lblErrorCtl.Visible = False
            txtGalleryImageData.Value = BinaryGalleryImageData
            txtProbeImageData.Value = BinaryProbeImageData
            txtGalleryAnnotations.Value = GalleryAnnotations
            txtProbeAnnotations.Value = ProbeAnnotations
            txtProbeLeftEyeX.Value = CStr(ProbeLeftEyeX)
            txtProbeLeftEyeY.Value = CStr(ProbeLeftEyeY)
            txtProbeRightEyeX.Value = CStr(ProbeRightEyeX)
            txtProbeRightEyeY.Value = CStr(ProbeRightEyeY)
            txtGalleryLeftEyeX.Value = CStr(GalleryLeftEyeX)
            txtGalleryLeftEyeY.Value = CStr(GalleryLeftEyeY)
            txtGalleryRightEyeX.Value = CStr(GalleryRightEyeX)
            txtGalleryRightEyeY.Value = CStr(GalleryRightEyeY)
        End If
    End Sub

    ''' <summary>
    ''' Shows the message and enables the return button so the user has a way back to Session.aspx.
    ''' The ByRef argument is not modified.
    ''' </summary>
    Private Sub DisplayError(ByRef Message As String)
        lblErrorCtl.Text = Message
        lblErrorCtl.Visible = True
        btnCtlReturn.Enabled = True
    End Sub
    Private Sub btnCtlReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Response.Redirect("Session.aspx", True)
    End Sub

    Private Function RetrieveBinaryImageData(ByRef SS_ID As String, _
        ByRef FP_ID As String, ByRef DF_ID As String, ByRef O_ID As String, _
        ByRef BinaryGalleryImageData As String, ByRef BinaryProbeImageData As String) As Integer
        ' --------------------------------------------------------------------------
        ' PURPOSE: retrieve binary image data for gallery image 
        ' and associated probe image.
        ' Returns 1 if error.
        ' Returns 0 if success.
        ' --------------------------------------------------------------------------
        Dim ThisFilePath As String
        Dim ThisFileName As String
        Dim ImageData() As Byte
        Dim ImageLength As Long
        Dim ReturnCode As Integer
        Dim ThisProbe As clsProbe
        Dim Session As clsSession

        ' Defaults to 1 so every early Exit Function reports failure. On Error sends runtime
        ' errors to ErrorHandler, which keeps that 1.
        RetrieveBinaryImageData = 1
        On Error GoTo ErrorHandler
        ' Creates and stores an empty clsSession when none exists, so the SS_ID comparison below
        ' always has an object to read.
        If Me.Session("SessionState") Is Nothing Then
            Session = New clsSession
            Me.Session("SessionState") = Session
        End If
        Session = Me.Session("SessionState")

        ' Session info is correct ?
        If StripBrackets(Session.SS_ID) <> StripBrackets(SS_ID) Then
            m_LastError = "Please refresh the page."
            Exit Function
        End If
        ' FP_ID arrives without braces and is wrapped in "{...}" for the lookup. An empty FP_ID
        ' uses the selected probe instead.
        If Len(FP_ID) > 0 Then ThisProbe = Session.Probes.ItemByFP_ID("{" & FP_ID & "}") Else ThisProbe = Session.Probes.ItemBySelected
        If ThisProbe Is Nothing Then
            m_LastError = "Please select a probe."
            Exit Function
        End If

        ' Get the image for the probe
        ThisFileName = "images/" + ThisProbe.O_ID + ".0" + ".JPG"
        ' The probe path is built from the probe's stored O_ID used as is, with no braces added,
        ' and it is not passed through IsPathInFolder.
        ThisFilePath = Server.MapPath(ThisFileName)
        ' ReadFile fills ImageData and ImageLength and writes its own message into m_LastError
        ' when it fails.
        ReturnCode = ReadFile(ThisFilePath, ImageData, ImageLength, m_LastError)
        If ReturnCode <> 0 Then
            Exit Function
        End If
        'Convert the image data to a string
        Call ConvertImageDataToString(ImageData, BinaryProbeImageData)

        ' get the image for the gallery
        ThisFileName = "images/" + "{" + O_ID + "}" + ".0" + ".JPG"
        ' The gallery O_ID comes from the query string and is wrapped in braces, so O_ID "123"
        ' maps to "images/{123}.0.JPG".
        ThisFilePath = Server.MapPath(ThisFileName)
        ' Rejects any mapped gallery path that resolves outside the images folder before the file
        ' is read.
        If Not IsPathInFolder(ThisFilePath, Server.MapPath("images/")) Then
            m_LastError = "Invalid gallery image."
            Exit Function
        End If
        ' Reuses ImageData. The probe bytes were already converted into BinaryProbeImageData, so
        ' overwriting them here is harmless.
        ReturnCode = ReadFile(ThisFilePath, ImageData, ImageLength, m_LastError)
        If ReturnCode <> 0 Then
            Exit Function
        End If
        'Convert the image data to a string
        Call ConvertImageDataToString(ImageData, BinaryGalleryImageData)

        ' Success!
        RetrieveBinaryImageData = 0
        Exit Function
ErrorHandler:
        ' The return value stays 1 from the start, so callers see failure along with the error
        ' description.
        m_LastError = "RetrieveBinaryImageData failed. " + Err.Description
    End Function

    ''' <summary>
    ''' Resolves both paths with GetFullPath and then compares prefixes with an ordinal,
    ''' case-insensitive test.
    ''' </summary>
    Private Function IsPathInFolder(ByVal FilePath As String, ByVal FolderPath As String) As Boolean
        Dim FullFolder As String = System.IO.Path.GetFullPath(FolderPath)
        ' Appending the separator stops a sibling folder that shares the prefix from passing. For
        ' example, a folder "C:\app\images" becomes "C:\app\images\", which accepts
        ' "C:\app\images\{1}.0.JPG" but rejects "C:\app\images2\x.JPG". Any ".." segments are
        ' resolved before the comparison.
        If Not FullFolder.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            FullFolder = FullFolder & System.IO.Path.DirectorySeparatorChar.ToString()
        End If
        Return System.IO.Path.GetFullPath(FilePath).StartsWith(FullFolder, System.StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function RetrieveAnnotations(ByRef SS_ID As String, _
       ByRef FP_ID As String, ByRef DF_ID As String, ByRef O_ID As String, _
       ByRef GalleryAnnotations As String, ByRef ProbeAnnotations As String, _
       ByRef ProbeRightEyeX As Integer, ByRef ProbeLeftEyeX As Integer, _
       ByRef ProbeRightEyeY As Integer, ByRef ProbeLeftEyeY As Integer, _
       ByRef GalleryRightEyeX As Integer, ByRef GalleryLeftEyeX As Integer, _
       ByRef GalleryRightEyeY As Integer, ByRef GalleryLeftEyeY As Integer) _
       As Integer
        ' --------------------------------------------------------------------------
        ' PURPOSE: retrieve annotations and eye coordinates for chart.
        ' Returns 1 if error.
        ' Returns 0 if success.
        ' --------------------------------------------------------------------------
        Dim ReturnCode As Integer
        Dim FieldNames() As String
        Dim ResultsData() As String
        Dim ResultCount As Integer
        Dim ThisProbe As clsProbe
        Dim Session As clsSession
        Dim clsPMChartDB As PMChartDB.clsPMChartDB

        ' All outputs are reset first, so the "nothing found" return hands back empty strings and
        ' zeros, which Page_Load then writes into the hidden fields.
        RetrieveAnnotations = 1
        GalleryAnnotations = ""
        ProbeAnnotations = ""
        ProbeRightEyeX = 0
        ProbeLeftEyeX = 0
        ProbeRightEyeY = 0
        ProbeLeftEyeY = 0
        GalleryRightEyeX = 0
        GalleryLeftEyeX = 0
        GalleryRightEyeY = 0
        GalleryLeftEyeY = 0

        On Error GoTo ErrorHandler
        If Me.Session("SessionState") Is Nothing Then
            Session = New clsSession
            Me.Session("SessionState") = Session
        End If
        Session = Me.Session("SessionState")

        ' Session info is correct ?
        If StripBrackets(Session.SS_ID) <> StripBrackets(SS_ID) Then
            m_LastError = "Please refresh the page."
            Exit Function
        End If
        If Len(FP_ID) > 0 Then ThisProbe = Session.Probes.ItemByFP_ID("{" & FP_ID & "}") Else ThisProbe = Session.Probes.ItemBySelected
        If ThisProbe Is Nothing Then
            m_LastError = "Please select a probe."
            Exit Function
        End If
        ' The database object takes its DSN and credentials from the ASP.NET session on each call.
        clsPMChartDB = New PMChartDB.clsPMChartDB
        With clsPMChartDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
        End With
        With ThisProbe
            ' Looks up a record by SS_ID, the probe's O_ID and the gallery O_ID. FieldNames and
            ' ResultsData are read as parallel arrays, so the value of a column sits at the same
            ' index as its name.
            ReturnCode = clsPMChartDB.Retrieve(SS_ID, .O_ID, O_ID, FieldNames, ResultsData, ResultCount)
        End With
        If ReturnCode <> 0 Then
            m_LastError = clsPMChartDB.LastError
            Exit Function
        End If

        ' Finding no record counts as success and leaves the defaults in place.
        If ResultCount <= 0 Then
            ' nothing found
            RetrieveAnnotations = 0
            Exit Function
        End If

        Dim TmpPC_ActID As Integer
        Dim TmpGalleryAnnotation As Integer
        Dim TmpGalleryEyeLocX1 As Integer
        Dim TmpGalleryEyeLocX2 As Integer
        Dim TmpGalleryEyeLocY1 As Integer
        Dim TmpGalleryEyeLocY2 As Integer
        Dim TmpProbeEyeLocX1 As Integer
        Dim TmpProbeEyeLocX2 As Integer
        Dim TmpProbeEyeLocY1 As Integer
        Dim TmpProbeEyeLocY2 As Integer


        ' A value of -1 means the named column was not found in FieldNames.
        TmpPC_ActID = -1
        TmpGalleryAnnotation = -1
        TmpProbeEyeLocX1 = -1
        TmpProbeEyeLocX2 = -1
        TmpProbeEyeLocY1 = -1
        TmpProbeEyeLocY2 = -1
        TmpGalleryEyeLocX1 = -1
        TmpGalleryEyeLocX2 = -1
        TmpGalleryEyeLocY1 = -1
        TmpGalleryEyeLocY2 = -1
        Dim I As Integer
        ' Matches each column by exact name. If a name repeats, the later index replaces the
        ' earlier one.
        For I = 0 To UBound(FieldNames)
            If FieldNames(I) = "ProbeAnnotation" Then
                TmpPC_ActID = I
            ElseIf FieldNames(I) = "GalleryAnnotation" Then
                TmpGalleryAnnotation = I
            ElseIf FieldNames(I) = "ProbeEyeLocX1" Then
                TmpProbeEyeLocX1 = I
            ElseIf FieldNames(I) = "ProbeEyeLocX2" Then
                TmpProbeEyeLocX2 = I
            ElseIf FieldNames(I) = "ProbeEyeLocY1" Then
                TmpProbeEyeLocY1 = I
            ElseIf FieldNames(I) = "ProbeEyeLocY2" Then
                TmpProbeEyeLocY2 = I
            ElseIf FieldNames(I) = "GalleryEyeLocX1" Then
                TmpGalleryEyeLocX1 = I
            ElseIf FieldNames(I) = "GalleryEyeLocX2" Then
                TmpGalleryEyeLocX2 = I
            ElseIf FieldNames(I) = "GalleryEyeLocY1" Then
                TmpGalleryEyeLocY1 = I
            ElseIf FieldNames(I) = "GalleryEyeLocY2" Then
                TmpGalleryEyeLocY2 = I
            End If
        Next I

        ' Only the two annotation columns are checked here. A missing coordinate column keeps
        ' index -1, so reading ResultsData with it raises an error that ErrorHandler turns into a
        ' failure.
        If TmpPC_ActID = -1 Then
            m_LastError = "Unable to find ProbeAnnotation in result set."
            Exit Function
        End If
        If TmpGalleryAnnotation = -1 Then
            m_LastError = "Unable to find GalleryAnnotation in result set."
            Exit Function
        End If

        GalleryAnnotations = ResultsData(TmpGalleryAnnotation)
        ProbeAnnotations = ResultsData(TmpPC_ActID)
        ' X1/Y1 become the right eye and X2/Y2 the left eye, for both the probe and the gallery.
        ' ChartForEdge writes its fields with the same mapping.
        ProbeRightEyeX = CInt(ResultsData(TmpProbeEyeLocX1))
        ProbeLeftEyeX = CInt(ResultsData(TmpProbeEyeLocX2))
        ProbeRightEyeY = CInt(ResultsData(TmpProbeEyeLocY1))
        ProbeLeftEyeY = CInt(ResultsData(TmpProbeEyeLocY2))
        GalleryRightEyeX = CInt(ResultsData(TmpGalleryEyeLocX1))
        GalleryLeftEyeX = CInt(ResultsData(TmpGalleryEyeLocX2))
        GalleryRightEyeY = CInt(ResultsData(TmpGalleryEyeLocY1))
        GalleryLeftEyeY = CInt(ResultsData(TmpGalleryEyeLocY2))

        ' Success!
        RetrieveAnnotations = 0
        Exit Function
ErrorHandler:
        m_LastError = "RetrieveAnnotations. " + Err.Description
    End Function

    Private Function SaveAnnotations(ByRef SS_ID As String, _
            ByRef FP_ID As String, ByRef DF_ID As String, ByRef O_ID As String, _
               ByRef GalleryAnnotations As String, ByRef ProbeAnnotations As String, _
               ByVal ProbeRightEyeX As Integer, ByVal ProbeLeftEyeX As Integer, _
               ByVal ProbeRightEyeY As Integer, ByVal ProbeLeftEyeY As Integer, _
               ByVal GalleryRightEyeX As Integer, ByVal GalleryLeftEyeX As Integer, _
               ByVal GalleryRightEyeY As Integer, ByVal GalleryLeftEyeY As Integer) _
                As Integer
        Dim NewPC_ActId As String
        Dim ReturnCode As Integer
        Dim ThisProbe As clsProbe
        Dim clsPMChartDB As PMChartDB.clsPMChartDB
        Dim Session As clsSession

        ' Follows the same return-code and session pattern as the retrieval helpers.
        SaveAnnotations = 1
        On Error GoTo ErrorHandler
        If Me.Session("SessionState") Is Nothing Then
            Session = New clsSession
            Me.Session("SessionState") = Session
        End If
        Session = Me.Session("SessionState")

        ' Session info is correct ?
        If StripBrackets(Session.SS_ID) <> StripBrackets(SS_ID) Then
            m_LastError = "Please refresh the page."
            Exit Function
        End If
        If Len(FP_ID) > 0 Then ThisProbe = Session.Probes.ItemByFP_ID("{" & FP_ID & "}") Else ThisProbe = Session.Probes.ItemBySelected
        If ThisProbe Is Nothing Then
            m_LastError = "Please select a probe."
            Exit Function
        End If
        ' When both annotation strings are empty and all eight coordinates are zero, nothing is
        ' written and success is returned, so a blank chart never reaches the database.
        If Len(GalleryAnnotations) <= 0 And Len(ProbeAnnotations) <= 0 _
            And ProbeRightEyeX = 0 And ProbeLeftEyeX = 0 And ProbeRightEyeY = 0 And ProbeLeftEyeY = 0 _
            And GalleryRightEyeX = 0 And GalleryLeftEyeX = 0 And GalleryRightEyeY = 0 And GalleryLeftEyeY = 0 Then
            SaveAnnotations = 0
            Exit Function
        End If

        clsPMChartDB = New PMChartDB.clsPMChartDB
        With clsPMChartDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
        End With
        With ThisProbe
            ' InsertUpdate takes each eye's X and Y together, in the order probe right, probe
            ' left, gallery right, gallery left. This differs from this function's own parameter
            ' order.
            ReturnCode = clsPMChartDB.InsertUpdate(SS_ID, .O_ID, O_ID, ProbeAnnotations, _
                GalleryAnnotations, ProbeRightEyeX, ProbeRightEyeY, ProbeLeftEyeX, ProbeLeftEyeY, _
                GalleryRightEyeX, GalleryRightEyeY, GalleryLeftEyeX, GalleryLeftEyeY, NewPC_ActId)
        End With
        If ReturnCode <> 0 Then
            m_LastError = clsPMChartDB.LastError
            Exit Function
        End If

        ' Success!
        SaveAnnotations = 0
        Exit Function
ErrorHandler:
        m_LastError = "SaveAnnotations. " + Err.Description
    End Function

    Private Function ChartForEdge(ByRef SS_ID As String, _
           ByRef FP_ID As String, ByRef DF_ID As String, ByRef O_ID As String, _
           ByRef Cont As Boolean) As Integer
        Dim StrError As String
        Dim GalleryAnnotations As String
        Dim GalleryEyeLocX1 As Integer
        Dim GalleryEyeLocX2 As Integer
        Dim GalleryEyeLocY1 As Integer
        Dim GalleryEyeLocY2 As Integer
        Dim ProbeEyeLocX1 As Integer
        Dim ProbeEyeLocX2 As Integer
        Dim ProbeEyeLocY1 As Integer
        Dim ProbeEyeLocY2 As Integer
        Dim ProbeAnnotations As String
        Dim ReturnCode As Integer
        Dim SendFileData As String
        Dim URL As System.Uri
        Dim baseUrl As System.Uri
        Dim UploadProbeURL As String
        Dim FileBase As String
        Dim TimeStr As String
        Dim FileName As String
        Dim FilePath As String
        Dim Session As clsSession
        Dim ThisProbe As clsProbe
        Dim clsPMFRDB As PMFRDB.clsPMFRDB
        Dim SessionID As String

        ' Returns 0 with Cont True in every case where the normal page should continue. Cont
        ' becomes False only just before the redirect.
        ChartForEdge = 1
        Cont = True
        On Error GoTo ErrorHandler
        ' Both session flags must be exactly "ON", or the page charts normally.
        If Not ((Me.Session("SupportEdge") = "ON") _
            And (Me.Session("EdgePresent") = "ON")) Then
            ChartForEdge = 0
            Exit Function
        End If
        If Me.Session("SessionState") Is Nothing Then
            Session = New clsSession
            Me.Session("SessionState") = Session
        End If
        Session = Me.Session("SessionState")
        ' Unlike the other helpers, a mismatched session or a missing probe quietly falls back to
        ' normal charting instead of setting an error.
        If StripBrackets(Session.SS_ID) <> StripBrackets(SS_ID) Then
            ChartForEdge = 0
            Exit Function
        End If
        If Len(FP_ID) > 0 Then ThisProbe = Session.Probes.ItemByFP_ID("{" & FP_ID & "}") Else ThisProbe = Session.Probes.ItemBySelected
        If ThisProbe Is Nothing Then
            ChartForEdge = 0
            Exit Function
        End If
        ' A retrieval failure also falls back. m_LastError may be left set, but Page_Load does not
        ' display it on this path.
        ReturnCode = RetrieveAnnotations(SS_ID, FP_ID, DF_ID, O_ID, _
            GalleryAnnotations, ProbeAnnotations, _
            ProbeEyeLocX1, ProbeEyeLocX2, ProbeEyeLocY1, ProbeEyeLocY2, _
            GalleryEyeLocX1, GalleryEyeLocX2, GalleryEyeLocY1, GalleryEyeLocY2)
        If ReturnCode <> 0 Then
            ' early errors allowed
            ChartForEdge = 0
            Exit Function
        End If
        SessionID = Me.Session.SessionID

        ' A 14-digit year-to-second stamp. Joined to the session ID it forms the file name, so two
        ' calls from one session within the same second produce the same name.
        TimeStr = Format(Now(), "yyyyMMddHHmmss")

        ' Builds an absolute address from the scheme, host and port of the request plus the
        ' application path. The root-relative path of ProbeInsert.asmx is then resolved against
        ' that base.
        baseUrl = New System.Uri(Request.Url.GetLeftPart(System.UriPartial.Authority) + Request.ApplicationPath)
        URL = New System.Uri(baseUrl, Me.Page.ResolveUrl("ProbeInsert.asmx"))
        UploadProbeURL = URL.ToString
        ' Builds "Key: value" lines ending in CRLF. O_ID is the probe and O_ID2 the gallery, and
        ' the X1/Y1 coordinates are written as the right eye.
        SendFileData = "Action: MarkupFace" + vbCrLf
        SendFileData = SendFileData + "URL: " + UploadProbeURL + vbCrLf
        SendFileData = SendFileData + "SessionID: " + SessionID + vbCrLf
        SendFileData = SendFileData + "Site: " & Me.Session("Site") & vbCrLf
        SendFileData = SendFileData + "UserName: " & Me.Session("UserName") & vbCrLf
        SendFileData = SendFileData + "SS_ID: " + SS_ID + vbCrLf
        SendFileData = SendFileData + "O_ID: " + ThisProbe.O_ID + vbCrLf
        SendFileData = SendFileData + "O_ID2: " + O_ID + vbCrLf
        SendFileData = SendFileData + "O_IDAnnotations: " + ProbeAnnotations + vbCrLf
        SendFileData = SendFileData + "O_ID2Annotations: " + GalleryAnnotations + vbCrLf
        SendFileData = SendFileData + "O_IDRightEyeX: " + CStr(ProbeEyeLocX1) + vbCrLf
        SendFileData = SendFileData + "O_IDRightEyeY: " + CStr(ProbeEyeLocY1) + vbCrLf
        SendFileData = SendFileData + "O_IDLeftEyeX: " + CStr(ProbeEyeLocX2) + vbCrLf
        SendFileData = SendFileData + "O_IDLeftEyeY: " + CStr(ProbeEyeLocY2) + vbCrLf
        SendFileData = SendFileData + "O_ID2RightEyeX: " + CStr(GalleryEyeLocX1) + vbCrLf
        SendFileData = SendFileData + "O_ID2RightEyeY: " + CStr(GalleryEyeLocY1) + vbCrLf
        SendFileData = SendFileData + "O_ID2LeftEyeX: " + CStr(GalleryEyeLocX2) + vbCrLf
        SendFileData = SendFileData + "O_ID2LeftEyeY: " + CStr(GalleryEyeLocY2) + vbCrLf

        clsPMFRDB = New PMFRDB.clsPMFRDB
        With clsPMFRDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
        End With

        ' Records the session ID through EnchanceInsert and clears the "Enhancing" session value
        ' before the request file is written.
        ReturnCode = clsPMFRDB.EnchanceInsert(SessionID)
        Me.Session("Enhancing") = ""

        FileBase = SessionID + TimeStr
        ' The request file goes under xml/ with the ".dwfr" extension, named by the session ID
        ' followed by the timestamp.
        FileName = "xml/" + FileBase + ".dwfr"
        FilePath = Server.MapPath(FileName)
        ' WriteFileText reports a failure through StrError. A non-empty StrError returns 1 with
        ' Cont still True.
        Call WriteFileText(FilePath, SendFileData, StrError)
        If Len(StrError) > 0 Then
            m_LastError = StrError
            Exit Function
        End If
        ' Cont is cleared before the redirect so Page_Load stops even if execution were to
        ' continue. WaitCount starts at 1, and the file base is passed as Prefix.
        Cont = False
        ChartForEdge = 0
        Me.Session("WaitCount") = 1
        Response.Redirect("Enhancements.aspx?SS_ID=" + SS_ID + "&" + "Prefix=" + FileBase, True)
        Exit Function

ErrorHandler:
        ' Reached on a runtime error. The return value stays 1 and Cont stays True, so Page_Load
        ' carries on to the normal chart.
        m_LastError = "ChartForEdge failed. " + Err.Description
    End Function

End Class
