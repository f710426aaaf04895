' Takes an uploaded image and turns it into a probe of the current session. The file is checked by
' its reported content type and by decoding it, then saved as a JPEG under a GUID name. An
' uploaded BMP within a configured size limit is also saved as a BMP. The bytes read back from
' disk are stored through clsPMObjectDB, and the probe is registered through clsPMFRDB under
' m_Session.SS_ID. A clsProbe is then added to the session's Probes, the JPEG is moved to a name
' built from the new object id, and the user is sent to SessionDisplay.aspx. Every handler reloads
' the shared session state through GetSessionState.
Imports System.Drawing
Imports System.Web
Imports System.IO
Imports PMObjectDB
Imports PMUsersDB
Imports PMFRDB
Imports System.Configuration
Partial Public Class Probe
    Inherits clsBasePage

    ''' <summary>
    ''' Refreshed from Session("SessionState") by GetSessionState; it is not kept between requests.
    ''' </summary>
    Private m_Session As clsSession

    Private Sub GetSessionState()
        If Session("SessionState") Is Nothing Then
            m_Session = New clsSession
            Session("SessionState") = m_Session
        End If

        ' Reading back from Session means the field always refers to the object held in the
        ' session.
        m_Session = CType(Session("SessionState"), clsSession)

    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False
        ' Button visibility is set from the session feature flags only on the first request; only
        ' the value "ON" shows a button.
        If IsPostBack = False Then
            If Session("AddProbeFromSearch") = "ON" Then
                btnSearch.Visible = True
            End If
            If Session("AddProbesFromFolder") = "ON" Then
                btnAddProbeMulti.Visible = True
            End If
        End If
    End Sub



    Private Sub btnVideo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVideo.Click
        Response.Redirect("VideoFrame.aspx", True)
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Dim oPMFRDB As PMFRDB.clsPMFRDB
        Dim oSRCDB As PMObjectDB.clsPMObjectDB
        Dim v_Err As Integer

        Dim v_O_ID As String
        Dim v_FP_ID As String
        Dim v_Msg As String
        Dim v_ProbeMsg As String

        GetSessionState()
        ' Without a session id there is nothing to add a probe to, so the user goes back to the
        ' start page.
        If Len(m_Session.SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If


        If (Not (txtFilename.PostedFile Is Nothing) And txtFilename.Value <> String.Empty) Then

            Dim v_ContentType As String = txtFilename.PostedFile.ContentType.ToLower

            ' The browser-reported type must match one of these exact lowercase strings; any other
            ' value falls through to "Not a valid image."
            Select Case v_ContentType
                Case "image/pjpeg", "image/jpeg", "image/jpg", "image/gif", "image/bmp", "image/x-png", "image/png"
                    Dim ContentLength As Int32 = txtFilename.PostedFile.ContentLength
                    Dim v_oStream As System.IO.Stream
                    v_oStream = txtFilename.PostedFile.InputStream
                    ' Declared with upper bound ContentLength, so the array has ContentLength+1
                    ' elements; the read fills the first ContentLength of them.
                    Dim m As Byte() = New [Byte](ContentLength) {}
                    v_oStream.Read(m, 0, ContentLength)
                    v_oStream.Close()

                    Dim tmpImg As Image
                    ' Throws when the bytes cannot be decoded as an image; that case is reported
                    ' as not a valid image.
                    Dim ms As New MemoryStream(m)
                    Try
                        tmpImg = Image.FromStream(ms)
                    Catch ex As ArgumentException
                        ms.Dispose()
                        SetErrorMessage("Not a valid image.", False, Nothing)
                        Exit Sub
                    End Try

                    ' The GUID gives each upload its own temporary file names. Every accepted
                    ' format is re-encoded to JPEG here.
                    Dim guid As System.Guid = System.Guid.NewGuid()
                    Dim jpgpath As String = Server.MapPath("images/" & guid.ToString() & ".jpg")
                    tmpImg.Save(jpgpath, System.Drawing.Imaging.ImageFormat.Jpeg)

                    Dim v_processbmp As Boolean = False
                    Dim v_BMPO_ID As String = ""
                    Dim v_BMPMsg As String = ""
                    Dim bmppath As String


                    'get the bmp save capability
                    Session("BMPEnable") = ConfigurationManager.AppSettings("BMPEnable")
                    Session("BMPMaxSize") = ConfigurationManager.AppSettings("BMPMaxSize")
                    If Session("BMPEnable") = "ON" Then

                        'If BMP is enabled; we need to check the size of the upload file,
                        'otherwise we will load the file to the DB each time we add a probe
                        'from an image file that is a bmp
                        'If BMPMaxSize is not numeric or less than 10, it defaults to 100000
                        Dim BMPMaxSize As Integer = 100000
                        ' For example, "50000" gives 50000, while "5" or "abc" leaves the limit at
                        ' 100000.
                        If IsNumeric(Session("BMPMaxSize")) Then
                            BMPMaxSize = CInt(Session("BMPMaxSize"))
                            If BMPMaxSize < 10 Then
                                BMPMaxSize = 100000
                            End If
                        End If

                        ' Only uploads reported as image/bmp whose length is within the limit get
                        ' the extra BMP copy. For example, an 80000-byte BMP qualifies under the
                        ' default limit, while a 150000-byte BMP does not.
                        If ContentLength <= BMPMaxSize And _
                                txtFilename.PostedFile.ContentType.ToLower = "image/bmp" Then
                            bmppath = Server.MapPath("images/" & guid.ToString() & ".bmp")
                            tmpImg.Save(bmppath, System.Drawing.Imaging.ImageFormat.Bmp)
                            v_processbmp = True
                        End If
                    End If


                    ' The image is disposed before its source stream, because an image loaded from
                    ' a stream uses that stream for as long as the image lives.
                    tmpImg.Dispose()
                    ms.Dispose()

                    ' The JPEG is read back from disk so the stored bytes match the saved file.
                    ' The array is sized to the file length.
                    Dim fs As New FileStream(jpgpath, FileMode.Open, FileAccess.Read)
                    m = New [Byte](CInt(fs.Length) - 1) {}
                    fs.Read(m, 0, CInt(fs.Length))
                    Call fs.Close()

                    oSRCDB = New PMObjectDB.clsPMObjectDB


                    With oSRCDB
                        .DSN = CStr(Session("DSN"))
                        .DBUserName = CStr(Session("DBUserName"))
                        .DBPassword = CStr(Session("DBPassword"))
                        .Site = CStr(Session("Site"))
                        .UserName = CStr(Session("UserName"))
                    End With

                    ' Stores the JPEG bytes; the code then uses v_O_ID as the new object's id for
                    ' the probe, the clsProbe and the final file name.
                    v_Err = oSRCDB.InsertLlNoSecurity(m, "Image", _
                                                       "Retrievable", "DigitalCamera", "File", _
                                                        "JPEG", "JFIF", 0, _
                                                        v_Msg, "", "", 0, 0, "", v_O_ID)


                    ' On failure both temporary files are deleted so they do not build up in the
                    ' images folder.
                    If v_Err <> 0 Then
                        SetErrorMessage(oSRCDB.LastError, False, Nothing)
                        File.Delete(jpgpath)
                        If v_processbmp = True Then File.Delete(bmppath)
                        Exit Sub
                    End If

                    ' The BMP file is read back and deleted at once, then stored as a second
                    ' object whose id goes into v_BMPO_ID.
                    If v_processbmp = True Then
                        fs = New FileStream(bmppath, FileMode.Open, FileAccess.Read)
                        m = New [Byte](CInt(fs.Length) - 1) {}
                        fs.Read(m, 0, CInt(fs.Length))
                        Call fs.Close()
                        File.Delete(bmppath)
                        v_Err = oSRCDB.InsertLlNoSecurity(m, "Image", "Retrievable", "DigitalCamera", _
                                                        "File", "NONE", "BMP", 0, v_BMPMsg, _
                                                        "", "", 0, 0, "", v_BMPO_ID)
                        ' The BMP file is already gone, so only the JPEG is cleaned up here.
                        If v_Err <> 0 Then
                            SetErrorMessage(oSRCDB.LastError, False, Nothing)
                            File.Delete(jpgpath)
                            Exit Sub
                        End If
                    End If

                    oPMFRDB = New PMFRDB.clsPMFRDB

                    With oPMFRDB
                        .DSN = CStr(Session("DSN"))
                        .DBUserName = CStr(Session("DBUserName"))
                        .DBPassword = CStr(Session("DBPassword"))
                        .Site = CStr(Session("Site"))
                        .UserName = CStr(Session("UserName"))
                    End With

                    ' The BMP variant receives both object ids. Without a BMP, only the JPEG id is
                    ' passed.
                    If v_processbmp = True Then
                        ' use the v_O_ID as the Original_O_ID
                        v_Err = oPMFRDB.ProbeAddBMP(m_Session.SS_ID, v_O_ID, v_BMPO_ID, v_ProbeMsg, v_FP_ID)
                    Else
                        'use v_O_ID as the Original_O_ID
                        v_Err = oPMFRDB.ProbeAdd(m_Session.SS_ID, v_O_ID, v_ProbeMsg, v_FP_ID)
                    End If

                    ' After a failed registration, only the temporary JPEG is removed.
                    If v_Err <> 0 Then
                        SetErrorMessage(oPMFRDB.LastError, False, Nothing)
                        File.Delete(jpgpath)
                        Exit Sub
                    End If

                    Dim v_Probe As clsProbe


                    ' Eye coordinates start at zero, and both the O_ID fields hold the JPEG object
                    ' id. The BMP ids stay empty strings when no BMP was stored.
                    v_Probe = New clsProbe
                    With v_Probe
                        .FP_ID = v_FP_ID
                        .LeftEyeX = 0
                        .LeftEyeY = 0
                        .O_ID = v_O_ID
                        .Original_O_ID = v_O_ID
                        .RightEyeX = 0
                        .RightEyeY = 0
                        .BMP_O_ID = v_BMPO_ID
                        .BMP_Original_O_ID = v_BMPO_ID
                    End With

                    ' Adding the probe to the session-held list lets later pages see it without
                    ' asking the database again.
                    m_Session.Probes.Add(v_Probe)

                    ' save the file to the images folder
                    Dim destjpeg As String = Server.MapPath("images/{" & v_O_ID & "}.0.jpg")
                    'Move, so the file is not left in images and building up.
                    File.Move(jpgpath, destjpeg)

                    Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)
                ' Any other reported content type is refused before any file is read.
                Case Else
                    SetErrorMessage("Not a valid image.", False, Nothing)

            End Select


        End If


    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        '----.----.----.----.----.----.----.----.----.----.----.----.----.----.----.----
        GetSessionState()

        ' Returns to the session display when a session id exists; otherwise it goes to the start
        ' page.
        If Len(m_Session.SS_ID) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)

    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        '----.----.----.----.----.----.----.----.----.----.----.----.----.----.----.----

        Response.Redirect("Search.aspx", True)

    End Sub
    Private Sub btnAddProbeMulti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddProbeMulti.Click
        '----.----.----.----.----.----.----.----.----.----.----.----.----.----.----.----
        GetSessionState()

        ' Passes the current session id as it stands, without the empty-id check the other
        ' handlers make.
        Response.Redirect("ProbeAddMulti.aspx?SS_ID=" & m_Session.SS_ID, True)

    End Sub
End Class
