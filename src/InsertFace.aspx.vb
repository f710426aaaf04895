Option Strict Off

Imports System.Configuration
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports PMObjectDB
Imports PMObjectDB.clsPMObjectDB

Public Class InsertFace
    Inherits clsBasePage

    ''' <summary>
    ''' Holds the message shown in lblError. It is set by SaveImage, AddToLineupCollection and
    ''' CheckUserRights.
    ''' </summary>
    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Function SaveImage(ByRef Image As Byte()) As Integer

        Dim myObject As New clsPMObjectDB
        Dim returnCode As Integer = 1
        Dim rc As Integer
        Dim O_ID As String
        'Set properties for Object
        With myObject
            ' These session values must be set before this page is used, because the database
            ' object takes its login from them.
            .DBPassword = CStr(Session.Item("DBPassword"))
            .DBUserName = CStr(Session.Item("DBUserName"))
            .DSN = CStr(Session.Item("DSN"))
            .Site = CStr(Session.Item("Site"))
            .UserName = CStr(Session.Item("UserName"))
        End With
        'Call .InsertLlNoSecurity to insert the image into the database

        rc = myObject.InsertLlNoSecurity(Image, "Image", "Retrievable", "DigitalCamera", "File", "JPEG", "JFIF", 0, "", "", "", 0, 0, "", O_ID)
        If rc <> PMOKAY Then
            'We have a buggy buggy
            m_LastError = myObject.LastError
        Else
            ' The image is added to the lineup only after the database insert succeeds. Returns 0
            ' on success and 1 on failure, with the message left in m_LastError.
            If Me.AddToLineupCollection(O_ID, True) = 0 Then
                returnCode = 0
            End If
        End If
        SaveImage = returnCode
    End Function


    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Dim myStream As Stream
        Dim uploadedimage As System.Drawing.Image
        Dim myfilestream As FileStream
        Dim myByteArrayN() As Byte
        Dim Size As Integer
        Dim mGuid As Guid
        Dim JpegFileName As String
        Dim rc As Integer

        'check if a file was uploaded
        If txtFilename.PostedFile Is Nothing Or Len(txtFilename.Value) <= 0 Then
            lblError.Text = "Please browse for an image."
            lblError.Visible = True
            Exit Sub
        Else
            'check if the file uploaded is an image
            If (Not txtFilename.PostedFile.ContentType.ToLower = "image/pjpeg") _
                    And (Not txtFilename.PostedFile.ContentType.ToLower = "image/jpeg") _
                    And (Not txtFilename.PostedFile.ContentType.ToLower = "image/jpg") _
                    And (Not txtFilename.PostedFile.ContentType.ToLower = "image/gif") _
                    And (Not txtFilename.PostedFile.ContentType.ToLower = "image/bmp") _
                    And (Not txtFilename.PostedFile.ContentType.ToLower = "image/x-png") _
                    And (Not txtFilename.PostedFile.ContentType.ToLower = "image/png") Then
                lblError.Text = "Not a valid image."
                lblError.Visible = True
                Exit Sub
            End If
        End If

        Size = CInt(txtFilename.PostedFile.ContentLength)
        ReDim myByteArrayN(Size)
        myStream = txtFilename.PostedFile.InputStream
        myStream.Read(myByteArrayN, 0, Size)
        myStream.Close()
        ' The content-type check trusts the header sent by the client. Decoding the bytes through
        ' System.Drawing is what actually rejects non-image data, by throwing.
        uploadedimage = System.Drawing.Image.FromStream(New MemoryStream(myByteArrayN))

        'Convert the image to jpeg format
        mGuid = Guid.NewGuid
        ' A new GUID per upload keeps concurrent uploads from overwriting each other's files in
        ' the images folder.
        JpegFileName = Me.Server.MapPath("images/" & mGuid.ToString & ".jpg")
        uploadedimage.Save(JpegFileName, System.Drawing.Imaging.ImageFormat.Jpeg)
        uploadedimage.Dispose()

        'Read the jpeg file
        myfilestream = New FileStream(JpegFileName, FileMode.Open, FileAccess.Read)
        ReDim myByteArrayN(CInt(myfilestream.Length) - 1)
        myfilestream.Read(myByteArrayN, 0, CInt(myfilestream.Length))
        myfilestream.Close()
        File.Delete(JpegFileName)

        'Add the face to the lineup
        Dim SuspectD_ID = ConfigurationManager.AppSettings("SuspectD_ID")

        'IF SuspectD_ID is blank then the suspect will be added to the lineup without a suspect record
        If Len(SuspectD_ID) > 0 Then

        Else
            'Here user still wants to save the image to the object table
            rc = SaveImage(myByteArrayN)
            ' On failure the user stays on this page and sees m_LastError.
            If rc <> 0 Then
                lblError.Text = m_LastError
                lblError.Visible = True
                Exit Sub
            Else
                ReturnToLineup()
            End If
        End If
    End Sub

    Private Sub ReturnToLineup()
        ' Passing True ends the response at once, so no code after a call to this runs. Mode is
        ' blank when no search mode is in the session.
        Response.Redirect("Lineup.aspx?Mode=" & Me.SessionRetrieveSM_ID, True)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        ReturnToLineup()
    End Sub

    ''' <summary>
    ''' Returns "" when there is no search mode in the session, and "0" when it has an empty SM_ID.
    ''' </summary>
    Private Function SessionRetrieveSM_ID() As String
        'retrieve search mode id; return blank if not in session
        Dim SearchModeID As String = ""
        If Not Session.Item("SearchMode") Is Nothing Then
            Dim searchmode As clsSearchMode = CType(Session.Item("SearchMode"), clsSearchMode)
            If searchmode.SM_ID <> "" Then
                SearchModeID = searchmode.SM_ID
            Else
                SearchModeID = "0"
            End If
        End If
        Return SearchModeID
    End Function

    Private Function AddToLineupCollection(ByRef O_ID As String, ByRef Inserted As Boolean) As Integer
        Dim returncode As Integer = 1

        On Error GoTo Error_Renamed

        Dim CheckForMoreImages As Boolean
        Dim i As Integer
        Dim Position As Integer
        Dim NewPosition As Integer
        Dim Count As Long
        Dim Found As Boolean
        Dim lineupimage As clsLineupImage
        Dim LineupPanelInfo As clsLineupPanelInfo

        If Session.Item("LineupPanelInfo") IsNot Nothing Then
            LineupPanelInfo = CType(Session.Item("LineupPanelInfo"), clsLineupPanelInfo)
        Else
            m_LastError = "Unable to retrieve Lineup Panel information."
            Return returncode
        End If

        'Add image information to the collection
        Position = 0
        NewPosition = 0
        CheckForMoreImages = True
        Found = False
        Count = 0

        ' Slots are keyed "1", "2", … by position. The scan stops at the first empty slot or at a
        ' slot flagged "Delete". NewPosition only advances while every slot so far is filled, so
        ' it ends as the length of the unbroken run from slot 1. Example: slots 1 and 2 filled,
        ' slot 3 empty gives NewPosition 2 and Position 3.
        Do While Count < LineupPanelInfo.ImageCollection.Count And CheckForMoreImages

            'get the lineup image from the collection
            lineupimage = New clsLineupImage
            ' A missing key must not jump to Error_Renamed. The fresh instance created just above
            ' is then tested in its place.
            On Error Resume Next
            lineupimage = CType(LineupPanelInfo.ImageCollection(CStr(Count + 1)), clsLineupImage)
            On Error GoTo Error_Renamed
            If Len(lineupimage.O_ID) > 0 Or Len(lineupimage.InsertedO_ID) > 0 Then
                'Check if it has been deleted before
                If lineupimage.Status = "Delete" Then
                    'Leave it flagged as delete
                    CheckForMoreImages = False
                    ' The slot flagged "Delete" is reused in place. lineupimage still points at
                    ' it, and Position is ignored on this path.
                    Found = True
                Else
                    'use first look
                    If Count = NewPosition Then
                        NewPosition = CInt(Count) + 1
                    End If
                End If
            Else
                'we found a empty position 
                CheckForMoreImages = False
            End If
            Count = Count + 1
        Loop

        'If not found then add it to the end.
        Position = NewPosition + 1


        'If the O_ID was not deleted before or if the face is not an existing record
        If Found = False Then
            lineupimage = New clsLineupImage
            lineupimage.OCI_ID = ""
            'this is a new photo
            'new position
            If Inserted = False Then
                lineupimage.O_ID = O_ID
            Else
                lineupimage.O_ID = ""
            End If
            lineupimage.Status = "Insert"
            lineupimage.Id = 0
            lineupimage.Candidate = 0
            lineupimage.X = 0
            lineupimage.Y = 0
            lineupimage.Height = 0
            lineupimage.Width = 0
            lineupimage.Rotation = 0
            lineupimage.Contrast = 0
            lineupimage.Mirror = 0
            lineupimage.Brightness = 0
            lineupimage.ManipulatedO_ID = ""
            If Inserted = False Then
                lineupimage.InsertedO_ID = ""
            Else
                lineupimage.InsertedO_ID = O_ID
            End If
            lineupimage.Position = Position

            'add image information to the image collection
            LineupPanelInfo.ImageCollection.Add(lineupimage, CStr(lineupimage.Position))
        Else
            'The image was already part of the lineup, update the record
            If Inserted = False Then
                lineupimage.O_ID = O_ID
            Else
                lineupimage.O_ID = ""
            End If
            lineupimage.Status = "Insert"
            lineupimage.Candidate = 0
            lineupimage.X = 0
            lineupimage.Y = 0
            lineupimage.Height = 0
            lineupimage.Width = 0
            lineupimage.Rotation = 0
            lineupimage.Contrast = 0
            lineupimage.Mirror = 0
            lineupimage.Brightness = 0
            lineupimage.ManipulatedO_ID = ""
            'OCI_ID is not reset, to keep track of the original position for reordering of the collection.
            If Inserted = False Then
                lineupimage.InsertedO_ID = ""
            Else
                lineupimage.InsertedO_ID = O_ID
            End If
        End If

        ' Success must return before the label, or it would fall into the error handler and report
        ' failure.
        returncode = 0
        Return returncode

Error_Renamed:
        m_LastError = "AddToLineupCollection failed. " & Err.Description
        Return returncode
    End Function


    ''' <summary>
    ''' Returns 0 and stores the rights in the session under "UserRights". Any other value means
    ''' failure, with the reason in m_LastError.
    ''' </summary>
    Private Function CheckUserRights() As Integer
        Dim returnCode As Integer = 1
        On Error GoTo Error_Renamed
        'instantiate the user rights class
        Dim UserRights As New clsUserRights
        'Call the CheckUserRights database function in pmadmin
        Dim CustomTypeID = ConfigurationManager.AppSettings("SuspectD_ID")
        'Check user rights
        Dim rc As Integer = modDatabases.CheckUserRights(
           CStr(Session.Item("DSN")),
           CStr(Session.Item("DBUserName")),
           CStr(Session.Item("DBPassword")),
           CStr(Session.Item("Site")),
           CStr(Session.Item("UserName")),
           CustomTypeID,
           UserRights, m_LastError)

        'if the rc indicates an error then quit
        If rc <> PMOKAY Then
            Return returnCode
        Else
            'otherwise, put the user rights object
            Session.Item("UserRights") = UserRights
        End If
        Return 0
Error_Renamed:
        m_LastError = "Error retrieving user rights:  " & CStr(Err.Number) & " " & Err.Description
        Return returnCode
    End Function

End Class
