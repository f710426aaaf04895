''' <summary>
''' Holds one user's display preferences: what right and left clicks do in review and lineup views,
''' the row and column counts for each view, and a search type, image category, link-check flag,
''' image type and language. Every property only stores or returns its field. A new object therefore
''' reports the values from the field initializer until a setter runs.
''' </summary>
Public Class clsUserPref

    ''' <summary>
    ''' Click actions are free text, defaulting to Drag for right click and DataandImages for left
    ''' click in both views. The review and lineup grids both default to 2 rows and 3 columns.
    ''' SearchType starts at 0, CheckLink and ImageType at 1, and UP_ID, U_ID, ImgCategory and
    ''' Language at Nothing.
    ''' </summary>
    Private g_UP_ID As String = Nothing, g_U_ID As String = Nothing, g_Review_Right_Click As String = "Drag", g_Review_Left_Click As String = "DataandImages", g_Lineup_Right_Click As String = "Drag", g_Lineup_Left_Click As String = "DataandImages", g_Review_Rows As Integer = 2, g_Review_Cols As Integer = 3, g_Lineup_Rows As Integer = 2, g_Lineup_Cols As Integer = 3, g_SearchType As Integer = 0, g_ImgCategory As String = Nothing, g_CheckLink As Integer = 1, g_ImageType As Integer = 1, g_Language As String = Nothing

    Public Property UP_ID() As String
        Get
            UP_ID = g_UP_ID
        End Get
        Set(ByVal value As String)
            g_UP_ID = value
        End Set
    End Property

    Public Property U_ID() As String
        Get
            U_ID = g_U_ID
        End Get
        Set(ByVal value As String)
            g_U_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any string; nothing here checks it against Drag or DataandImages.
    ''' </summary>
    Public Property Review_Right_Click() As String
        Get
            Review_Right_Click = g_Review_Right_Click
        End Get
        Set(ByVal value As String)
            g_Review_Right_Click = value
        End Set
    End Property

    Public Property Review_Left_Click() As String
        Get
            Review_Left_Click = g_Review_Left_Click
        End Get
        Set(ByVal value As String)
            g_Review_Left_Click = value
        End Set
    End Property

    Public Property Lineup_Right_Click() As String
        Get
            Lineup_Right_Click = g_Lineup_Right_Click
        End Get
        Set(ByVal value As String)
            g_Lineup_Right_Click = value
        End Set
    End Property

    Public Property Lineup_Left_Click() As String
        Get
            Lineup_Left_Click = g_Lineup_Left_Click
        End Get
        Set(ByVal value As String)
            g_Lineup_Left_Click = value
        End Set
    End Property
    ''' <summary>
    ''' Review and lineup counts are separate fields, so changing Review_Rows leaves Lineup_Rows at
    ''' its own value.
    ''' </summary>
    Public Property Review_Rows() As Integer
        Get
            Review_Rows = g_Review_Rows
        End Get
        Set(ByVal value As Integer)
            g_Review_Rows = value
        End Set
    End Property
    Public Property Review_Cols() As Integer
        Get
            Review_Cols = g_Review_Cols
        End Get
        Set(ByVal value As Integer)
            g_Review_Cols = value
        End Set
    End Property
    Public Property Lineup_Rows() As Integer
        Get
            Lineup_Rows = g_Lineup_Rows
        End Get
        Set(ByVal value As Integer)
            g_Lineup_Rows = value
        End Set
    End Property
    Public Property Lineup_Cols() As Integer
        Get
            Lineup_Cols = g_Lineup_Cols
        End Get
        Set(ByVal value As Integer)
            g_Lineup_Cols = value
        End Set
    End Property

    Public Property SearchType() As Integer
        Get
            SearchType = g_SearchType
        End Get
        Set(ByVal value As Integer)
            g_SearchType = value
        End Set
    End Property

    Public Property ImgCategory() As String
        Get
            ImgCategory = g_ImgCategory
        End Get
        Set(ByVal value As String)
            g_ImgCategory = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer flag rather than a Boolean, so values other than 0 and 1 are stored as given.
    ''' </summary>
    Public Property CheckLink() As Integer
        Get
            CheckLink = g_CheckLink
        End Get
        Set(ByVal value As Integer)
            g_CheckLink = value
        End Set
    End Property

    Public Property ImageType() As Integer
        Get
            ImageType = g_ImageType
        End Get
        Set(ByVal value As Integer)
            g_ImageType = value
        End Set
    End Property


    ''' <summary>
    ''' Nothing on a new object, so String instance methods called on it throw a
    ''' NullReferenceException until a value is set.
    ''' </summary>
    Public Property Language() As String
        Get
            Language = g_Language
        End Get
        Set(ByVal value As String)
            g_Language = value
        End Set
    End Property

End Class
