Imports PMObjectDB
Imports PMFRDB
Imports System.Drawing.Imaging
''' <summary>
''' Page that receives a camera frame posted back from the browser in hidden fields, stores it as a
''' search image and adds it to the session's probes. On first load it may instead hand capture off
''' to the desktop helper and redirect away.
''' </summary>
Public Class VideoFrame
    Inherits clsBasePage

    Private m_Session As clsSession
    Private m_LastError As String


    ' NOTE  Security is checked on EDGE connect NOT ON INSERT!!!
    ' NOTE  One cannot assume that if this Insert is called directly that you can insert into ANY Database.


    ' This code places HTML form elements and programmatic HTML table cell colors.
    ' It uses a clsSession class to manage the user's session.  The clsSession class
    ' is session state persistent because its properties are saved to an SQL server.

    ' ------------------------------------------------------
    '               Get Session State
    ' ------------------------------------------------------
    Private Sub GetSessionState()
        ' Create session object variable.
        If Me.Session("SessionState") Is Nothing Then
            ' Create a new session state object.
            m_Session = New clsSession
            ' Place the session ID in a session variable.
            Me.Session("SessionState") = m_Session
        End If
        ' ReStore session state object from a session variable.
        m_Session = CType(Me.Session("SessionState"), clsSession)
    End Sub
    ' ------------------------------------------------------
    '               Page Load
    ' ------------------------------------------------------
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intError As Integer
        Dim Cont As Boolean
        Dim sMsg As String
        Dim sResult As String

        ' Be sure the session has been started.
        If Me.Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False
        ' lblResult is absent on the first request. "OK" submits the frame, "NOT OK" shows the
        ' client's message, and any other value shows a generic message. The last two both
        ' re-offer capture and return.
        If Not Request.Form.Item("lblResult") Is Nothing Then
            'result does not exist for the first time when page is fired
            sResult = Request.Form.Item("lblResult")
            sMsg = Request.Form.Item("lblErrorMsg")
            If sResult = "OK" Then
                VideoFrameSubmission()
            ElseIf sResult = "NOT OK" Then
                If Len(sMsg) > 0 Then
                    ' The message comes from the posted form, so it is HTML-encoded before
                    ' display.
                    lblMessage.Text = Server.HtmlEncode(sMsg)
                    btnCapture.Visible = True
                    btnCtlReturn.Visible = True
                Else
                    lblMessage.Text = "A video frame was not captured. No Error returned."
                    btnCapture.Visible = True
                    btnCtlReturn.Visible = True
                End If
            Else
                lblMessage.Text = "A video frame was not captured."
                btnCapture.Visible = True
                btnCtlReturn.Visible = True
            End If
        End If

        ' Force a end of Live Video.
        If Not Page.IsPostBack Then
            ' Cont comes back False only after the helper handoff has redirected. In that case the
            ' page must not be set up for browser capture. When edge is off or there is no SS_ID,
            ' Cont stays True and the page carries on.
            intError = VideoForEdge(Cont)
            If Not Cont Then Exit Sub
            lblSubmitting.Value = "SUBMITTING"

            Add_Attributes()
        End If

    End Sub

    Private Sub Add_Attributes()
        ' Retry runs in client script first.
        Me.btnCapture.Attributes.Add("onclick", "fnCaptureRetry();")
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order. The object insert yields sFPId, ProbeAdd turns it into
    ''' sFR_ID, and the probe joins the session. Only then is the image file written. Any failing
    ''' step shows its error and stops.
    ''' </summary>
    Private Sub VideoFrameSubmission()
        Dim sTmp As String
        Dim sMsg As String
        Dim lLen As Integer
        Dim sFPId As String
        Dim sFR_ID As String
        Dim sO_ID As String
        Dim lError As Integer
        Dim sPath As String
        Dim vImage As Byte()
        Dim sPrfile As String
        Dim sType As String

        ' Get session object.
        GetSessionState()
        ' There is nothing we can do without the SS_ID.
        If Len(m_Session.SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Get object data.
        sTmp = lblVideoFrame.Value
        ' The hidden field holds the frame as text and is converted to bytes before storing.
        Call ConvertImageDataToByte(sTmp, vImage)
        Dim objPMObjectDB As New clsPMObjectDB
        With objPMObjectDB
            .DSN = CStr(Session.Item("DSN"))
            .DBUserName = CStr(Session.Item("DBUserName"))
            .DBPassword = CStr(Session.Item("DBPassword"))
            .Site = CStr(Session.Item("Site"))
            .UserName = CStr(Session.Item("UserName"))
        End With
        lError = objPMObjectDB.InsertLlNoSecurity(vImage, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, sO_ID, "", "", 0, 0, "", sFPId)
        If lError <> 0 Then
            SetErrorMessage(objPMObjectDB.LastError, False)
            Exit Sub
        End If

        Dim objPMFRDB As New clsPMFRDB
        With objPMFRDB
            .DSN = CStr(Session.Item("DSN"))
            .DBUserName = CStr(Session.Item("DBUserName"))
            .DBPassword = CStr(Session.Item("DBPassword"))
            .Site = CStr(Session.Item("Site"))
            .UserName = CStr(Session.Item("UserName"))
        End With
        ' The object id from the insert becomes the probe's image, and ProbeAdd returns the FR id
        ' used as FP_ID.
        lError = objPMFRDB.ProbeAdd(m_Session.SS_ID, sFPId, sPrfile, sFR_ID)
        If lError <> 0 Then
            SetErrorMessage(objPMFRDB.LastError, False)
            Exit Sub
        End If

        Dim objProbe As New clsProbe
        With objProbe
            .FP_ID = sFR_ID
            ' Eye positions are left at zero.
            .LeftEyeX = 0
            .LeftEyeY = 0
            .O_ID = sFPId
            .Original_O_ID = sFPId
            .RightEyeX = 0
            .RightEyeY = 0
        End With
        m_Session.Probes.Add(objProbe)

        ' Everything succeeded so build path.
        sPath = Server.MapPath("images/{" & sFPId & "}.0.jpg")

        ' Build photo
        lLen = UBound(vImage) + 1
        ' The length is a byte count, e.g. UBound 1023 gives 1024 bytes. The file name is
        ' images/{sFPId}.0.jpg.
        lError = WriteFile(sPath, vImage, lLen, sMsg)
        If lError <> 0 Then
            SetErrorMessage(sMsg, False)
            Exit Sub
        End If

        Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
    End Sub

    Private Sub ReturnToSession()

        ' Get session object.
        GetSessionState()
        ' There is nothing we can do without the SS_ID.
        If Len(m_Session.SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If
        Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
    End Sub

    Private Sub btnCtlReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCtlReturn.Click
        ReturnToSession()
    End Sub

    ''' <summary>
    ''' Returns 0 with Cont True when edge is not in use or there is no SS_ID. Otherwise it writes a
    ''' .dwfr request file and redirects to Enhancements with Cont False. If an error is trapped it
    ''' returns 1, leaves Cont True and sets m_LastError.
    ''' </summary>
    Private Function VideoForEdge(ByRef Cont As Boolean) As Integer
        Dim sMsg As String
        Dim sPath As String
        Dim lError As Integer
        Dim sCastToSS_ID As String
        Dim sPrfile As String
        Dim sDateTime As String
        Dim sPrefix As String
        Dim sXmlPath As String
        Dim objPMFRDB As PMFRDB.clsPMFRDB
        Dim objSession As clsSession
        Dim sClient_Id As String
        Dim sName As String
        Dim sContent As String
        Dim sUrl As String
        Dim uriPmxenCommunicationPath As Uri
        Dim uriResolvedPath As Uri

        VideoForEdge = 1
        Cont = True
        On Error GoTo LocalError

        ' Both session flags must be exactly "ON".
        If Not (Me.Session.Item("SupportEdge") = "ON" And Me.Session.Item("EdgePresent") = "ON") Then
            Return 0
        End If

        ' This function starts the connection edge.dll A count of the frames must start here.
        ' Get session object.
        If Me.Session("SessionState") Is Nothing Then
            ' Create a new session state object.
            objSession = New clsSession
            ' Place the session ID in a session variable.
            Me.Session("SessionState") = objSession
        End If
        ' ReStore session session object from the session variable.
        objSession = CType(Me.Session("SessionState"), clsSession)
        ' There is nothing we can do without the SS_ID.
        If Len(objSession.SS_ID) <= 0 Then Return 0

        ' The SS_ID goes into the request file and query string without brackets.
        sCastToSS_ID = modGUID.StripBrackets(objSession.SS_ID)
        sClient_Id = Session.SessionID
        sDateTime = Format$(Now, "yyyyMMddHHmmss")
        'NOTE:  The syntax below for VideoFrameGrabber element CAPTURES THE FRAMES UNTIL THE EDGE PC RUNS OUT OF MEMORY.  MUST BE SENT TO EDGE PROG BY USER.
        uriPmxenCommunicationPath = New Uri(Request.Url.GetLeftPart(UriPartial.Authority) & Request.ApplicationPath)
        ' The helper posts frames to ProbeInsert.asmx under this same application, built from the
        ' request host plus the application path.
        uriResolvedPath = New Uri(uriPmxenCommunicationPath, Page.ResolveUrl("ProbeInsert.asmx"))
        sUrl = uriResolvedPath.ToString
        ' The request is "Key: value" lines, each ended by CRLF.
        sContent = "Action: VideoGrabFrame" & vbCrLf
        sContent = sContent & "URL: " & sUrl & vbCrLf
        sContent = sContent & "SessionID: " & sClient_Id & vbCrLf
        sContent = sContent & "Site: " & Session.Item("Site") & vbCrLf
        sContent = sContent & "UserName: " & Session.Item("UserName") & vbCrLf
        sContent = sContent & "SS_ID: " & sCastToSS_ID & vbCrLf

        objPMFRDB = New clsPMFRDB
        With objPMFRDB
            .DSN = CStr(Me.Session.Item("DSN"))
            .DBUserName = CStr(Me.Session.Item("DBUserName"))
            .DBPassword = CStr(Me.Session.Item("DBPassword"))
        End With
        lError = objPMFRDB.EnchanceInsert(sClient_Id)
        If lError <> 0 Then
            m_LastError = objPMFRDB.LastError
            Exit Function
        End If

        Session("Enhancing") = ""
        ' The Prefix passed to Enhancements is this same name, ASP.NET session id plus timestamp,
        ' without folder or extension.
        sName = sClient_Id & sDateTime
        sPrefix = "xml/" & sName & ".dwfr"
        sXmlPath = Server.MapPath(sPrefix)
        lError = WriteFileText(sXmlPath, sContent, sMsg)
        If lError <> 0 Then
            m_LastError = sMsg
            Exit Function
        End If

        ' Set before the redirect so Page_Load stops on return.
        Cont = False
        VideoForEdge = 0
        ' Restarts the wait counter shown while waiting.
        Me.Session("WaitCount") = 1
        Response.Redirect("Enhancements.aspx?SS_ID=" & sCastToSS_ID & "&" & "Prefix=" & sName, True)
        Exit Function
' The return value is still 1 and Cont is still True here.
LocalError:
        m_LastError = "VideoForEdge failed. " & Err.Description
    End Function

End Class
