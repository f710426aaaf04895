' Turns a stored image ID into the relative URL of a JPEG cached under the web application's
' "images" folder, falling back to "graphics/black_blank.jpg". ImageSource wraps ImageSourceLl and
' records an event when it fails or gives back the placeholder. ImageSourceLl parses the view and
' edit values and builds a cache file name from them. It returns an existing file at once;
' otherwise it fetches the bytes through Retrieve_Image, applies Edit_Image when any edit is set,
' and writes the file. Connection properties are forwarded to the m_ObjectDB created in New, and
' failures leave their text in m_LastError.
Option Strict Off
Option Explicit On
imports FacialRecognition.modImage
Public Class clsImageDisplay
	
	''' <summary>
	''' Text of the latest failure, set by ImageSourceLl and Retrieve_Image and written to the event
	''' log by ImageSource.
	''' </summary>
	Private m_LastError As String
	''' <summary>
	''' Created in New, before any setter can run, so every setter below can forward its value to
	''' it.
	''' </summary>
	Private m_ObjectDB As PMObjectDB.clsPMObjectDB
    
	Private m_DSN As String
	Private m_DBUserName As String
	Private m_DBPassword As String
	Private m_Site As String
	Private m_UserName As String
	
	''' <summary>
	''' The DSN, user name and password kept here are also reused for the event objects in
	''' ImageSource; Site and UserName go only to m_ObjectDB.
	''' </summary>
	Public Property DSN() As String
		Get
			DSN = m_DSN
		End Get
		Set(ByVal Value As String)
			m_DSN = Value
			m_ObjectDB.DSN = Value
		End Set
	End Property
	
	Public Property DBUserName() As String
		Get
			DBUserName = m_DBUserName
		End Get
		Set(ByVal Value As String)
			m_DBUserName = Value
			m_ObjectDB.DBUserName = Value
		End Set
	End Property
	
	Public Property DBPassword() As String
		Get
			DBPassword = m_DBPassword
		End Get
		Set(ByVal Value As String)
			m_DBPassword = Value
			m_ObjectDB.DBPassword = Value
		End Set
	End Property
	
	Public Property Site() As String
		Get
			Site = m_Site
		End Get
		Set(ByVal Value As String)
			m_Site = Value
			m_ObjectDB.Site = Value
		End Set
	End Property
	
	Public Property UserName() As String
		Get
			UserName = m_UserName
		End Get
		Set(ByVal Value As String)
			m_UserName = Value
			m_ObjectDB.UserName = Value
		End Set
	End Property
    
    Public Sub New()
        m_ObjectDB = New PMObjectDB.clsPMObjectDB
    End Sub
	
	''' <summary>
	''' Returns whatever ImageSourceLl put in Src. A non-zero result logs m_LastError. A zero result
	''' that still points to the placeholder, as with an empty O_ID, logs "Problem displaying OID"
	''' with the ID.
	''' </summary>
	Public Function ImageSource(ByRef O_ID As String, ByRef View As String, Optional ByVal Rotation As String = "0", Optional ByVal X As String = "0", Optional ByVal Y As String = "0", Optional ByVal Width As String = "0", Optional ByVal Height As String = "0", Optional ByVal Brightness As String = "0", Optional ByVal Contrast As String = "0", Optional ByRef Mirror As String = "0") As String
        'Retrieve the image outside of a class
		
		Dim l_ImageSource As String
		Dim lrc As Integer
		
		lrc = ImageSourceLl(O_ID, View, l_ImageSource, Rotation, X, Y, Width, Height, Brightness, Contrast, Mirror)
		
		ImageSource = l_ImageSource
		
		If lrc <> 0 Then
			If Len(l_ImageSource) <= 0 Then
				l_ImageSource = "graphics/black_blank.jpg"
			End If
			Dim l_Event As New PMEventsDB.clsPMEventsDB
			With l_Event
				.DSN = m_DSN
				.DBUserName = m_DBUserName
				.DBPassword = m_DBPassword
			End With
			lrc = l_Event.Insert(m_LastError)
		ElseIf l_ImageSource = "graphics/black_blank.jpg" Then 
			Dim l_Event As New PMEventsDB.clsPMEventsDB
			With l_Event
				.DSN = m_DSN
				.DBUserName = m_DBUserName
				.DBPassword = m_DBPassword
			End With
			lrc = l_Event.Insert("Problem displaying OID: '" & O_ID & "'")
		End If
		
	End Function

    ''' <summary>
    ''' Returns 0 with a servable path in Src, or 1 with m_LastError set. Src starts as the
    ''' placeholder, so any exit before a file is found or written leaves it there. Numeric strings
    ''' go through CInt, and non-numeric ones count as 0.
    ''' </summary>
    Public Function ImageSourceLl(ByRef O_ID As String, ByRef View As String, ByRef Src As String, Optional ByVal Rotation As String = "0", Optional ByVal X As String = "0", Optional ByVal Y As String = "0", Optional ByVal Width As String = "0", Optional ByVal Height As String = "0", Optional ByVal Brightness As String = "0", Optional ByVal Contrast As String = "0", Optional ByRef Mirror As String = "0") As Integer
        'Retrieve the image
        'Note - if the View is 1 then it is a thumbnail and won't keep its original file name.

        Dim l_Image_Data() As Byte
        Dim l_Alter_Data() As Byte
        Dim l_Error As String

        Dim lrc As Integer
        Const l_Failed_Retrieve As Integer = 1
        Dim l_Brightness, l_Contrast, l_X, l_Y, l_Width, l_Height As Integer
        Dim l_FullO_ID_Loc As String
        Dim l_Rotation As Integer
        Dim l_View As Integer
        Dim l_Mirror As Integer
        Dim l_RetOID As String

        Src = "graphics/black_blank.jpg"

        On Error GoTo ImageSourceErr

        ' An empty ID is not an error: the result is 0 with the placeholder in Src.
        If Len(O_ID) <= 0 Then
            ImageSourceLl = 0
            Exit Function
        End If

        'Retrieve the object into a file
        l_RetOID = O_ID
        ' Retrieve_Image gets the ID in braces, so "abc" becomes "{abc}" and "{abc}" stays as it
        ' is; the cache file name uses O_ID as given.
        If l_RetOID.StartsWith("{") = False Then
            l_RetOID = "{" & l_RetOID
        End If
        If l_RetOID.EndsWith("}") = False Then
            l_RetOID = l_RetOID & "}"
        End If


        l_View = 0
        If IsNumeric(View) Then l_View = CInt(View)

        ' Only values above 1 are rejected, so any other non-zero view, including a negative one,
        ' takes the thumbnail branch of Retrieve_Image.
        If l_View > 1 Then
            m_LastError = "Invalid View defined."
            ImageSourceLl = l_Failed_Retrieve
            Exit Function
        End If

        l_Rotation = 0
        If IsNumeric(Rotation) Then l_Rotation = CInt(Rotation)

        l_X = 0
        If IsNumeric(X) Then l_X = CInt(X)

        l_Y = 0
        If IsNumeric(Y) Then l_Y = CInt(Y)

        l_Width = 0
        If IsNumeric(Width) Then l_Width = CInt(Width)

        l_Height = 0
        If IsNumeric(Height) Then l_Height = CInt(Height)

        l_Brightness = 0
        If IsNumeric(Brightness) Then l_Brightness = CInt(Brightness)

        l_Contrast = 0
        If IsNumeric(Contrast) Then l_Contrast = CInt(Contrast)

        l_Mirror = 0
        If IsNumeric(Mirror) Then l_Mirror = CInt(Mirror)

        ' Rotation, X, Y, Width, Height and Mirror count as edits only when positive, Brightness
        ' and Contrast whenever non-zero. This test must match the one before Edit_Image, or a
        ' file's name would not match its content.
        If l_Rotation > 0 Or _
        l_X > 0 Or _
        l_Y > 0 Or _
        l_Width > 0 Or _
        l_Height > 0 Or _
        l_Brightness <> 0 Or _
        l_Contrast <> 0 Or _
        l_Mirror > 0 Then

            ' Chr(47) is "/". The edit values are joined with "_" separators. Example: O_ID "abc",
            ' view 0, rotation 90, X 10, others 0 gives "images/abc.0.90_10_0_0_0_0_0_0.JPG".
            l_FullO_ID_Loc = "images" & Chr(47) & O_ID & "." & l_View & "." & l_Rotation & "_" & l_X & "_" & l_Y & "_" & l_Width & "_" & l_Height & "_" & l_Brightness & "_" & l_Contrast & "_" & l_Mirror & ".JPG"
        Else
            l_FullO_ID_Loc = "images" & Chr(47) & O_ID & "." & l_View & ".JPG"
        End If

        Dim l_Context As System.Web.HttpContext
        Dim l_FullPath As String


        l_Context = System.Web.HttpContext.Current
        l_FullPath = System.IO.Path.GetFullPath(l_Context.Server.MapPath(l_FullO_ID_Loc))

        Dim l_BasePath As String
        l_BasePath = System.IO.Path.GetFullPath(l_Context.Server.MapPath("images"))
        ' GetFullPath resolves any ".." first, and the trailing separator stops a sibling folder
        ' whose name begins with "images" from passing the prefix test.
        If Not l_BasePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            l_BasePath = l_BasePath & System.IO.Path.DirectorySeparatorChar
        End If

        If Not l_FullPath.StartsWith(l_BasePath, StringComparison.OrdinalIgnoreCase) Then
            m_LastError = "Invalid O_ID defined."
            ImageSourceLl = l_Failed_Retrieve
            Exit Function
        End If

        ' A file written by an earlier call with the same ID, view and edit values is reused
        ' without a database read.
        If System.IO.File.Exists(l_FullPath) Then
            Src = l_FullO_ID_Loc
            ImageSourceLl = 0
            Exit Function
        End If

        lrc = Retrieve_Image(l_RetOID, l_View, l_Image_Data)

        If lrc <> 0 Then
            'Error occurred - don't display image.
            ImageSourceLl = 1
            Exit Function
        End If

        'Check if alterations need to be made
        If l_Rotation > 0 Or _
        l_X > 0 Or _
        l_Y > 0 Or _
        l_Width > 0 Or _
        l_Height > 0 Or _
        l_Brightness <> 0 Or _
        l_Contrast <> 0 Or _
        l_Mirror > 0 Then

            lrc = Edit_Image(l_Image_Data, l_Rotation, l_X, l_Y, l_Width, l_Height, l_Brightness, l_Contrast, l_Mirror, l_Alter_Data, l_Error)
            If lrc <> 0 Then
                'Error occurred - don't display image.
                m_LastError = l_Error
                ImageSourceLl = 1
                Exit Function
            End If

            l_Image_Data = l_Alter_Data
        End If

        ' The length is the byte count, UBound plus one, and the file goes to the checked path, so
        ' the next call with the same values finds it.
        lrc = modFileFunctions.WriteFile(l_FullPath, l_Image_Data, UBound(l_Image_Data) + 1, l_Error)
        If lrc <> 0 Then
            'Error occurred - don't display image.
            m_LastError = l_Error
            ImageSourceLl = 1
            Exit Function
        End If

        Src = l_FullO_ID_Loc
        ImageSourceLl = 0
        Exit Function
' Runtime errors above, such as a CInt overflow or a missing HttpContext, land here and give 1.
ImageSourceErr:
        m_LastError = "ImageSource failed. " & Err.Description
        ImageSourceLl = 1
    End Function

	''' <summary>
	''' Loads the bytes for a braced ID: view 0 uses Retrieve, and any other view uses
	''' ThumbnailRetrieveFullOID. Returns 0 with ImageData filled, or 1 with the database's error,
	''' "Image not found." when no row comes back, or the runtime error text.
	''' </summary>
	Private Function Retrieve_Image(ByVal O_ID As String, ByVal View As Integer, ByRef ImageData() As Byte) As Integer
        'Retrieves image from database

		Dim l_Columns() As String
		Dim l_Types() As String
		Dim l_Data() As Object
        Dim l_Count As Integer
		
		Dim lrc As Integer
		Dim l_Len As Integer
		
		Const l_Failed As Integer = 1
		
		On Error GoTo errHandler
		
		'Retrieve the object
		If View = 0 Then
            lrc = m_ObjectDB.Retrieve(O_ID, l_Columns, l_Types, l_Data, l_Count)
		Else
            lrc = m_ObjectDB.ThumbnailRetrieveFullOID(O_ID, l_Columns, l_Types, l_Data, l_Count)
		End If
		
		If lrc <> 0 Then
			m_LastError = m_ObjectDB.LastError
			Retrieve_Image = l_Failed
			Exit Function
		End If
		
		If l_Count < 1 Then
			m_LastError = "Image not found."
			Retrieve_Image = l_Failed
			Exit Function
		End If
		
		' The first element of l_Data holds the image bytes, and ImageData ends up with that
		' value.
		l_Len = UBound(l_Data(0)) + 1
		ReDim ImageData(l_Len)
		ImageData = l_Data(0)
		
		Retrieve_Image = 0
		Exit Function
errHandler: 
		m_LastError = "Unable to retrieve image:  " & Err.Number & " " & Err.Description
		Retrieve_Image = l_Failed	'Image not retrieved
	End Function
End Class
