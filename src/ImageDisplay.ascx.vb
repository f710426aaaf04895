''' <summary>
''' User control that shows one image at a time from the image records found for its D_ID and R_ID,
''' with Next and Previous buttons to step through them. Its properties and all navigation read and
''' write one clsImageState object kept in session under the key "ImageState", so the list and the
''' current position survive postbacks and are shared by any code in the session that uses that key.
''' A host sets the properties and then calls Display, which reloads the list through
''' RetrieveImageList and renders the current entry through DisplayCurrentImage. The button handlers
''' only move ImageIndex and render again.
''' </summary>
Public Class ImageDisplay
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Holds the state only after GetImageState has run in the current request, which is why every
    ''' public member and handler calls it first.
    ''' </summary>
    Private m_ImageState As clsImageState

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Creates and stores a new clsImageState when the session has none, then always reads it back
    ''' from session, so later reads and writes go through the object the session holds.
    ''' </summary>
    Private Sub GetImageState()
        If Session.Item("ImageState") Is Nothing Then
            m_ImageState = New clsImageState
            Session.Item("ImageState") = m_ImageState
            'following code shouldn't be needed...
            'but due to a bizarre .net bug, the image state variable gets cleared somewhere in this class.
            'so, to prevent this, each time it gets cleared, I just re-assign it back to where it should be.
        End If
        m_ImageState = Session.Item("ImageState")
    End Sub

    ''' <summary>
    ''' Each property loads the session state before using it, so the properties can be set in any
    ''' order and before or after Display; PMSite maps to the state's Site field.
    ''' </summary>
    Public Property R_ID() As String
        Get
            Call GetImageState()
            Return m_ImageState.R_ID
        End Get
        Set(ByVal Value As String)
            Call GetImageState()
            m_ImageState.R_ID = Value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            Call GetImageState()
            Return m_ImageState.D_ID
        End Get
        Set(ByVal Value As String)
            Call GetImageState()
            m_ImageState.D_ID = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            Call GetImageState()
            Return m_ImageState.DSN
        End Get
        Set(ByVal Value As String)
            Call GetImageState()
            m_ImageState.DSN = Value
        End Set
    End Property

    Public Property PMSite() As String
        Get
            Call GetImageState()
            Return m_ImageState.Site
        End Get
        Set(ByVal Value As String)
            Call GetImageState()
            m_ImageState.Site = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Call GetImageState()
            Return m_ImageState.UserName
        End Get
        Set(ByVal Value As String)
            Call GetImageState()
            m_ImageState.UserName = Value
        End Set
    End Property

    Public Sub Display()
        Call GetImageState()
        Dim i As Integer
        ' The count is cleared before loading, so a failed load leaves it at zero and
        ' DisplayCurrentImage shows the blank image; the load's return code is not acted on.
        m_ImageState.ImageCount = 0
        i = RetrieveImageList()
        Call DisplayCurrentImage()
    End Sub

    Private Sub DisplayCurrentImage()
        Dim ImageWidth As Integer
        Dim sHeight As Integer
        Dim sWidth As Integer

        If Not (Session("ScreenHeight") Is Nothing) Then
            sHeight = CLng(Session("ScreenHeight"))
        Else
            sHeight = 768
        End If
        If Not (Session("ScreenWidth") Is Nothing) Then
            sWidth = CLng(Session("ScreenWidth"))
        Else
            sWidth = 1024
        End If
        ' Width is 53% of the screen width, capped at 400 when the screen is wider than 800, then
        ' replaced by 29% when it is wider than 1100. For example, 800 gives 424 with no cap, 1024
        ' gives 543 capped to 400, and 1280 gives 678, capped to 400, then 371.
        ImageWidth = sWidth * 0.53
        If ImageWidth > 400 And sWidth > 800 Then
            ImageWidth = 400
        End If
        If sWidth > 1100 Then
            ImageWidth = sWidth * 0.29
        End If
        image1.Width = ImageWidth
        lblMessage.Text = ""
        ' With no images the blank placeholder is shown; otherwise ImageIndex, a 1-based position
        ' in Images, picks the record and the message reads like "2 of 5".
        If m_ImageState.ImageCount = 0 Then
            image1.Src = "graphics/blank.gif"
            lblImageCaption.Text = ""
        Else
            Dim ImageDisplay As clsImageDisplay
            Dim Rec As clsObjectRec
            Rec = m_ImageState.Images(m_ImageState.ImageIndex)
            ImageDisplay = New clsImageDisplay
            With ImageDisplay
                .DSN = m_ImageState.DSN
                .DBUserName = Session("DBUserName")
                .DBPassword = Session("DBPassword")
                .Site = m_ImageState.Site
                .UserName = m_ImageState.UserName
            End With

            Dim Source As String
            Dim MaintainRatio As String
            MaintainRatio = "0"
            Source = ImageDisplay.ImageSource(Rec.O_ID,
                                              MaintainRatio, "0", "0", "0", "0", "0", "0", "0", "0")
            image1.Src = Source
            lblImageCaption.Text = Rec.ObjectCategoryDesc
            lblMessage.Text = m_ImageState.ImageIndex & " of " &
                              m_ImageState.ImageCount
        End If
    End Sub

    ''' <summary>
    ''' Loads image records into session state for the current D_ID and R_ID. It returns 0 on
    ''' success, including when nothing is found, and 1 on any failure with m_LastError set; any
    ''' runtime error jumps to Error_Handler.
    ''' </summary>
    Private Function RetrieveImageList() As Integer
        On Error GoTo Error_Handler

        Dim SearchResults() As String
        Dim Record() As String
        Dim nColumns As Long
        Dim ColO_ID As Long
        Dim ColCatCode As Long
        Dim ColCatDesc As Long
        Dim ColPrompt As Long
        Dim i As Long
        Dim j As Long
        Dim Value As String
        Dim ObjectRec As clsObjectRec
        Dim ObjectDB As PMObjectDB.clsPMObjectDB
        Dim nRecords As Long
        Dim ReturnCode As Integer

        RetrieveImageList = 1

        ' The list is reset first, so every failure path leaves an empty list with ImageIndex 1.
        m_ImageState.ImageCount = 0
        m_ImageState.ImageIndex = 1
        m_ImageState.Images = New Collection

        ObjectDB = New PMObjectDB.clsPMObjectDB
        With ObjectDB
            .DSN = m_ImageState.DSN
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = m_ImageState.Site
            .UserName = m_ImageState.UserName
            ReturnCode = .RetrieveRecordViewsSR(m_ImageState.D_ID, m_ImageState.R_ID, SearchResults, Record, nRecords)
            If ReturnCode <> 0 Then
                m_LastError = .LastError
                RetrieveImageList = 1
                Exit Function
            End If
        End With

        If nRecords < 1 Then
            RetrieveImageList = 0
            Exit Function
        End If

        ColO_ID = -1
        ColCatCode = -1
        ColCatDesc = -1
        ColPrompt = -1
        ' Finds each needed column's position by its header name. For example, headers Prompt,
        ' O_ID give ColPrompt 0 and ColO_ID 1; other names are ignored, and a repeated name keeps
        ' its last position.
        nColumns = UBound(SearchResults)
        For i = 0 To UBound(SearchResults)
            Value = SearchResults(i)
            If Value = "O_ID" Then
                ColO_ID = i
            ElseIf Value = "ObjectCategoryCode" Then
                ColCatCode = i
            ElseIf Value = "ObjectCategoryDesc" Then
                ColCatDesc = i
            ElseIf Value = "Prompt" Then
                ColPrompt = i
            End If
        Next i

        ' All four columns must be present; the first missing one ends the load with a message
        ' that names it.
        If ColO_ID = -1 Then
            m_LastError = "O_ID index is not valid."
            RetrieveImageList = 1
            Exit Function
        End If
        If ColCatCode = -1 Then
            m_LastError = "Object Category Code index is not valid."
            RetrieveImageList = 1
            Exit Function
        End If
        If ColCatDesc = -1 Then
            m_LastError = "Object Category Description index is not valid."
            RetrieveImageList = 1
            Exit Function
        End If
        If ColPrompt = -1 Then
            m_LastError = "Prompt index is not valid."
            RetrieveImageList = 1
            Exit Function
        End If

        ' j marks where the current row starts in the flat Record array; each column offset is
        ' added to it, and it then advances by nColumns.
        j = 0
        For i = 0 To nRecords - 1
            ObjectRec = New clsObjectRec
            ObjectRec.O_ID = Record(j + ColO_ID)
            ObjectRec.ObjectCategoryCode = Record(j + ColCatCode)
            ObjectRec.ObjectCategoryDesc = Record(j + ColCatDesc)
            ObjectRec.Prompt = Record(j + ColPrompt)
            j = j + nColumns
            ' Keys are the 1-based position as text, which matches the range 1 to ImageCount that
            ' navigation uses.
            m_ImageState.Images.Add(ObjectRec, CStr(i + 1))
            m_ImageState.ImageCount = (m_ImageState.ImageCount + 1)
        Next i

        RetrieveImageList = 0
        Exit Function
Error_Handler:
        m_LastError = "RetrieveImageList failure. " & Err.Description
        RetrieveImageList = 1
    End Function

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Call GetImageState()
        ' Moves forward only while the index is below the collection size, so Next on the last
        ' image does nothing; Previous likewise stops at 1.
        If m_ImageState.ImageCount > 0 Then
            If m_ImageState.ImageIndex < m_ImageState.Images.Count Then
                m_ImageState.ImageIndex = m_ImageState.ImageIndex + 1

                If (m_ImageState.ImageIndex < 1) Then
                    m_ImageState.ImageIndex = 1
                End If

                Call DisplayCurrentImage()

            End If
        End If
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Call GetImageState()
        If m_ImageState.ImageCount > 0 Then
            If m_ImageState.ImageIndex > 1 Then
                m_ImageState.ImageIndex = m_ImageState.ImageIndex - 1
                Call DisplayCurrentImage()
            End If
        End If
    End Sub

End Class
