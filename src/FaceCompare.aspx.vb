''' <summary>
''' Shows a probe image beside a candidate image. On the first request it copies the ids from the
''' query string into hidden fields, then takes one of two paths. When edge support is on, it writes
''' a key/value instruction file and hands off to Enhancements.aspx. Otherwise it loads both JPEG
''' files as strings into hidden fields. On postback, the value posted in txtFaceCompareOKCancel
''' chooses the next page. The hidden fields carry the ids between requests, and the clsSession
''' stored under "SessionState" supplies the probe.
''' </summary>
Public Class Compare
    Inherits clsBasePage

    Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
    Protected WithEvents frmFaceCompare As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblFaceCompare As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblLoadingControl As System.Web.UI.WebControls.Label
    Protected WithEvents btnCtlReturn As System.Web.UI.WebControls.Button
    Protected WithEvents lblErrorCtl As System.Web.UI.WebControls.Label
    Protected WithEvents lblComparing As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtImageRightData As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtImageLeftData As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtFaceCompareOKCancel As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtSS_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtFP_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDF_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtO_ID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtResultType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtRedirect As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtCombinedType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtPoseEnabled As System.Web.UI.HtmlControls.HtmlInputHidden

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Dim SS_ID As String
        Dim FP_ID As String
        Dim DF_ID As String
        Dim O_ID As String
        Dim ResultType As String
        Dim CombinedType As String
        Dim BinaryImageRightData As String
        Dim BinaryImageLeftData As String
        Dim iReturn As Integer

        Dim Cont As Boolean

        ' The form value is Nothing on the first GET, so this branch only handles a posted-back
        ' page.
        If Not Request.Form("txtFaceCompareOKCancel") Is Nothing Then
            ' "ERROR" is the value preset below. With txtRedirect set to "REDIRECT", all six ids
            ' go on to SideBySideOne.aspx. Without it, nothing happens and the page renders again.
            ' Any other posted value returns to Session.aspx.
            If Request.Form("txtFaceCompareOKCancel") = "ERROR" Then
                If txtRedirect.Value = "REDIRECT" Then
                    Response.Redirect("SideBySideOne.aspx?SS_ID=" & txtSS_ID.Value & "&FP_ID=" & txtFP_ID.Value & "&DF_ID=" & txtDF_ID.Value & "&O_ID=" & txtO_ID.Value & "&ResultType=" & txtResultType.Value & "&CombinedType=" & txtCombinedType.Value)
                    Exit Sub
                End If
            Else
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If
        ElseIf Page.IsPostBack = False Then
            txtPoseEnabled.Value = Session.Item("PoseEnabled")

            SS_ID = Request.QueryString.Item("SS_ID")
            ' SS_ID and O_ID are required. FP_ID, DF_ID, ResultType and CombinedType may be empty;
            ' an empty FP_ID later means the selected probe is used.
            If Len(SS_ID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If
            txtSS_ID.Value = SS_ID

            FP_ID = Request.QueryString.Item("FP_ID")
            txtFP_ID.Value = FP_ID

            DF_ID = Request.QueryString.Item("DF_ID")
            txtDF_ID.Value = DF_ID

            ResultType = Request.QueryString.Item("ResultType")
            txtResultType.Value = ResultType

            CombinedType = Request.QueryString.Item("CombinedType")
            txtCombinedType.Value = CombinedType

            O_ID = Request.QueryString.Item("O_ID")
            If Len(O_ID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If
            txtO_ID.Value = O_ID

            iReturn = CompareForEdge(SS_ID, FP_ID, DF_ID, O_ID, Cont)

            ' Cont becomes False only after the edge instruction file was written and the redirect
            ' to Enhancements.aspx was issued. In every other case the normal comparison
            ' continues.
            If Cont = False Then
                Exit Sub
            End If

            lblComparing.Value = "COMPARING"

            ' Preset so that a postback which leaves the field unchanged takes the "ERROR" branch
            ' above.
            txtFaceCompareOKCancel.Value = "ERROR"

            ' Left is the probe's image, right is the candidate named by O_ID.
            iReturn = RetrieveBinaryImageData(SS_ID, FP_ID, DF_ID, O_ID, BinaryImageRightData, BinaryImageLeftData)
            ' DisplayError shows the message and enables the return button, leaving the image
            ' fields empty.
            If iReturn <> 0 Then
                DisplayError(m_LastError)
                Exit Sub
            End If
            lblErrorCtl.Visible = False
            txtImageRightData.Value = BinaryImageRightData
            txtImageLeftData.Value = BinaryImageLeftData

        End If
    End Sub

    Private Sub DisplayError(ByRef Message As String)
        lblErrorCtl.Text = Message
        lblErrorCtl.Visible = True
        btnCtlReturn.Enabled = True
    End Sub

    Private Sub btnCtlReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Response.Redirect("Session.aspx", True)
    End Sub


    ''' <summary>
    ''' The local variable Session hides the page's Session property, so the ASP.NET session is
    ''' reached through Me.Session. Returns 0 after both images are converted, and 1 with
    ''' m_LastError set at the first failure.
    ''' </summary>
    Private Function RetrieveBinaryImageData(ByRef SS_ID As String, _
                                            ByRef FP_ID As String, _
                                            ByRef DF_ID As String, _
                                            ByRef O_ID As String, _
                                            ByRef BinaryImageRightData As String, _
                                            ByRef BinaryImageLeftData As String) As Integer


        On Error GoTo ErrHandler

        Dim Session As clsSession
        Dim Probe As clsProbe
        Dim Filename1 As String
        Dim RelativeFilename1 As String
        Dim Filename2 As String
        Dim RelativeFilename2 As String
        Dim DataLoad() As Byte
        Dim LengthLoad As Long
        Dim iReturn As Integer

        If Me.Session.Item("SessionState") Is Nothing Then
            Session = New clsSession
            Me.Session.Item("SessionState") = Session
        End If

        Session = Me.Session.Item("SessionState")

        ' Both ids pass through StripBrackets before comparing. A mismatch means the cached state
        ' belongs to a different SS_ID, so no image is read.
        If StripBrackets(Session.SS_ID) <> StripBrackets(SS_ID) Then
            m_LastError = "Please refresh the page."
            Return 1
        End If

        If Len(FP_ID) > 0 Then Probe = Session.Probes.ItemByFP_ID("{" & FP_ID & "}") Else Probe = Session.Probes.ItemBySelected

        If Probe Is Nothing Then
            m_LastError = "Please select a probe."
            Return 1
        End If

        ' Probe.O_ID is used as stored, while the query O_ID gets braces added below. A probe O_ID
        ' "{P}" gives "images/{P}.0.JPG".
        RelativeFilename1 = "images/" & Probe.O_ID & ".0.JPG"

        Filename1 = Server.MapPath(RelativeFilename1)


        ' m_LastError is handed to ReadFile, so a failure here returns 1 with whatever message it
        ' left there.
        iReturn = ReadFile(Filename1, DataLoad, LengthLoad, m_LastError)
        If iReturn <> 0 Then
            Return 1
        End If
        ConvertImageDataToString(DataLoad, BinaryImageLeftData)

        RelativeFilename2 = "images/" & "{" & O_ID & "}.0.JPG"


        Filename2 = Server.MapPath(RelativeFilename2)

        ' Accepts only a file directly inside the images folder. For example, O_ID "x/y" gives
        ' "images/{x/y}.0.JPG", whose directory is "images/{x", so it is rejected before any read.
        If Not IsInFolder(Filename2, Server.MapPath("images")) Then
            m_LastError = "Image not found."
            Return 1
        End If

        ' DataLoad is reused; the left image was already converted to a string, so overwriting the
        ' buffer is harmless.
        iReturn = ReadFile(Filename2, DataLoad, LengthLoad, m_LastError)
        If iReturn <> 0 Then
            Return 1
        End If
        ConvertImageDataToString(DataLoad, BinaryImageRightData)

        Return 0
ErrHandler:
        m_LastError = "RetrieveBinaryImageData failed. " & Err.Description
        Return 1
    End Function

    Private Function IsInFolder(ByVal Filename As String, ByVal Folder As String) As Boolean
        ' Trailing separators are trimmed because GetDirectoryName returns a path without one.
        ' "…\images\" and "…\images" then compare equal, case-insensitively. A file in a subfolder
        ' does not match.
        Dim FullFolder As String = System.IO.Path.GetFullPath(Folder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar)
        Dim FullDirectory As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Filename))
        Return String.Equals(FullFolder, FullDirectory, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns 0 with Cont True whenever the edge path does not apply (edge support off, SS_ID
    ''' mismatch, no probe), so the caller carries on with the normal comparison. The preset result
    ''' of 1 stands when the file write fails or a runtime error occurs; Cont stays True in those
    ''' cases too.
    ''' </summary>
    Private Function CompareForEdge(ByRef SS_ID As String, _
                                   ByRef FP_ID As String, _
                                   ByRef DF_ID As String, _
                                   ByRef O_ID As String, _
                                   ByRef Cont As Boolean) As Integer
        Dim Session As clsSession
        Dim Probe As clsProbe
        Dim ProcessID As String
        Dim DateTimeString As String
        Dim RelativeFilename As String
        Dim FullFilename As String
        Dim fi As Uri
        Dim uPI As Uri
        Dim XMLFilename As String
        Dim ErrorCode As Integer
        Dim WriteError As String
        Dim PMFRDB As PMFRDB.clsPMFRDB

        CompareForEdge = 1
        Cont = True

        On Error GoTo ErrHandler

        ' Both the "SupportEdge" and "EdgePresent" items must be "ON".
        If Not (Me.Session.Item("SupportEdge") = "ON" And Me.Session.Item("EdgePresent") = "ON") Then
            Return 0
        End If

        If Me.Session.Item("SessionState") Is Nothing Then
            Session = New clsSession
            Me.Session.Item("SessionState") = Session
        End If

        Session = Me.Session.Item("SessionState")

        If StripBrackets(Session.SS_ID) <> StripBrackets(SS_ID) Then
            Return 0
        End If

        If Len(FP_ID) > 0 Then Probe = Session.Probes.ItemByFP_ID("{" & FP_ID & "}") Else Probe = Session.Probes.ItemBySelected

        If Probe Is Nothing Then
            Return 0
        End If

        ' The ASP.NET session id becomes the process key. EnchanceInsert registers it here, and
        ' Enhancements.aspx polls EnchanceCheck with the same Session.SessionID.
        ProcessID = Me.Session.SessionID
        ' A 14-digit timestamp is appended, so each request in the same session gets its own file
        ' name unless two requests fall within one second.
        DateTimeString = Format(Now(), "yyyyMMddHHmmss")
        ' Builds the scheme, host and port plus the application path, then resolves
        ' ProbeInsert.asmx against it. The resulting absolute URL is written to the file.
        fi = New Uri(Request.Url.GetLeftPart(System.UriPartial.Authority) _
                & Request.ApplicationPath)
        uPI = New Uri(fi, Me.Page.ResolveUrl("ProbeInsert.asmx"))
        Dim URL As String
        URL = uPI.ToString()

        ' XMLFilename holds the file's content, not a name: "Key: value" lines joined by CRLF.
        XMLFilename = "Action: ShowFaceCompare" & vbCrLf
        XMLFilename = XMLFilename & "URL: " & URL & vbCrLf
        XMLFilename = XMLFilename & "SessionID: " & ProcessID & vbCrLf
        XMLFilename = XMLFilename & "Site: " & Me.Session.Item("Site") & vbCrLf
        XMLFilename = XMLFilename & "UserName: " & Me.Session.Item("UserName") & vbCrLf
        XMLFilename = XMLFilename & "O_ID: " & Probe.O_ID & vbCrLf
        ' CR and LF are removed from the query O_ID so it cannot add extra lines to the key/value
        ' text.
        XMLFilename = XMLFilename & "O_ID2: " & O_ID.Replace(vbCr, "").Replace(vbLf, "") & vbCrLf
        ' Only the exact value "TRUE" gives ON; anything else, including a missing item, gives
        ' OFF.
        If (Me.Session.Item("PoseEnabled") = "TRUE") Then
            XMLFilename = XMLFilename & "PoseEnabled: ON" & vbCrLf
        Else
            XMLFilename = XMLFilename & "PoseEnabled: OFF" & vbCrLf
        End If
        PMFRDB = New PMFRDB.clsPMFRDB
        With PMFRDB
            .DSN = Me.Session.Item("DSN")
            .DBUserName = Me.Session.Item("DBUserName")
            .DBPassword = Me.Session.Item("DBPassword")
        End With


        ErrorCode = PMFRDB.EnchanceInsert(ProcessID)

        ' Enhancements.aspx stops polling when "Enhancing" is "NO", so clearing it lets the
        ' polling run.
        Me.Session.Item("Enhancing") = ""

        ' The file name matches the path Enhancements.aspx rebuilds from its Prefix query value:
        ' "xml/" & Prefix & ".dwfr".
        RelativeFilename = "xml/" & ProcessID & DateTimeString & ".dwfr"
        FullFilename = Server.MapPath(RelativeFilename)

        ' WriteFileText reports through WriteError. A non-empty message returns 1 with Cont still
        ' True, so the page falls back to the normal image comparison.
        WriteFileText(FullFilename, XMLFilename, WriteError)
        If Len(WriteError) > 0 Then
            m_LastError = "CompareForEdge failed. " & WriteError
            Exit Function
        End If


        Cont = False
        CompareForEdge = 0

        ' Enhancements.aspx adds 1 before each display, so its first poll shows "(2)".
        Me.Session.Item("WaitCount") = 1


        ' SS_ID is passed on so Enhancements.aspx can later redirect to SessionDisplay.aspx, and
        ' Prefix names the instruction file.
        Response.Redirect("Enhancements.aspx?SS_ID=" & SS_ID & "&Prefix=" & ProcessID & DateTimeString, True)

        Exit Function

' Reached on a runtime error; the preset result of 1 and Cont True are left unchanged.
ErrHandler:
        m_LastError = "CompareForEdge failed. " & Err.Description

    End Function

End Class
