''' <summary>
''' One level of the record navigation stack (the VB Collections in Session("DB_Search_Level") and
''' Session("DB_Display_Level")): which record of which database is shown, its parent and top
''' record, and where to go back to.
''' </summary>
Public Class clsDBLevel
    ''' <summary>
    ''' Every string field starts as an empty string, so a property never assigned reads back as ""
    ''' rather than Nothing.
    ''' </summary>
    Private m_D_ID As String = ""
    Private m_Parent_D_ID As String = ""
    Private m_Top_D_ID As String = ""
    Private m_R_ID As String = ""
    Private m_Parent_R_ID As String = ""
    Private m_Top_R_ID As String = ""
    Private m_O_ID As String = ""
    ''' <summary>
    ''' Unlike the strings, this field has no initial value: SearchData reads Nothing until a
    ''' relational list stores its result set there.
    ''' </summary>
    Private m_SearchData As System.Xml.XmlDocument
    ''' <summary>
    ''' A new level starts on result page 0 with no row selected (ResultItem -1) and no image shown
    ''' (ImageOffset 0).
    ''' </summary>
    Private m_ResultPage As Integer = 0
    Private m_ResultItem As Integer = -1
    Private m_DisplayType As String = ""
    Private m_ReturnPage As String = ""
    Private m_PrintReturnPage As String = ""
    Private m_ImageOffset As Integer = 0
    Private m_DeleteAfterPrint As Boolean = False

    ''' <summary>
    ''' The database ids go with the record ids further down: D_ID with R_ID for the shown record,
    ''' and the Parent_ and Top_ pairs for its parent and top record.
    ''' </summary>
    Public Property D_ID() As String
        Get
            D_ID = m_D_ID
        End Get
        Set(ByVal value As String)
            m_D_ID = value
        End Set
    End Property

    Public Property Parent_D_ID() As String
        Get
            Parent_D_ID = m_Parent_D_ID
        End Get
        Set(ByVal value As String)
            m_Parent_D_ID = value
        End Set
    End Property

    Public Property Top_D_ID() As String
        Get
            Top_D_ID = m_Top_D_ID
        End Get
        Set(ByVal value As String)
            m_Top_D_ID = value
        End Set
    End Property

    Public Property R_ID() As String
        Get
            R_ID = m_R_ID
        End Get
        Set(ByVal value As String)
            m_R_ID = value
        End Set
    End Property

    Public Property Parent_R_ID() As String
        Get
            Parent_R_ID = m_Parent_R_ID
        End Get
        Set(ByVal value As String)
            m_Parent_R_ID = value
        End Set
    End Property

    Public Property Top_R_ID() As String
        Get
            Top_R_ID = m_Top_R_ID
        End Get
        Set(ByVal value As String)
            m_Top_R_ID = value
        End Set
    End Property

    Public Property O_ID() As String
        Get
            O_ID = m_O_ID
        End Get
        Set(ByVal value As String)
            m_O_ID = value
        End Set
    End Property

    ''' <summary>
    ''' The result set of the level's relational list, kept for postbacks (DataRelationalList).
    ''' </summary>
    Public Property SearchData() As System.Xml.XmlDocument
        Get
            ' The getter hands back the stored XmlDocument itself, not a copy, so a caller that
            ' edits it changes the level's kept result set.
            SearchData = m_SearchData
        End Get
        Set(ByVal value As System.Xml.XmlDocument)
            m_SearchData = value
        End Set
    End Property

    Public Property ResultPage() As Integer
        Get
            ResultPage = m_ResultPage
        End Get
        Set(ByVal value As Integer)
            ' The setter takes any integer without a range check; keeping it inside the list's
            ' page count is left to the caller.
            m_ResultPage = value
        End Set
    End Property

    ''' <summary>
    ''' The selected row of the level's list; -1, like a DataGrid's SelectedIndex, is none.
    ''' </summary>
    Public Property ResultItem() As Integer
        Get
            ResultItem = m_ResultItem
        End Get
        Set(ByVal value As Integer)
            ' Stored as given, with no check against the list's rows; setting -1 is how a caller
            ' clears the selection.
            m_ResultItem = value
        End Set
    End Property

    Public Property DisplayType() As String
        Get
            DisplayType = m_DisplayType
        End Get
        Set(ByVal value As String)
            m_DisplayType = value
        End Set
    End Property

    Public Property ReturnPage() As String
        Get
            ReturnPage = m_ReturnPage
        End Get
        Set(ByVal value As String)
            m_ReturnPage = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from ReturnPage, so the page to return to after printing can differ from the
    ''' level's ordinary back target.
    ''' </summary>
    Public Property PrintReturnPage() As String
        Get
            PrintReturnPage = m_PrintReturnPage
        End Get
        Set(ByVal value As String)
            m_PrintReturnPage = value
        End Set
    End Property

    ''' <summary>
    ''' 1-based position of the shown image in Session("Record_Images"); 0 is none.
    ''' </summary>
    Public Property ImageOffset() As Integer
        Get
            ImageOffset = m_ImageOffset
        End Get
        Set(ByVal value As Integer)
            ' Not checked against the number of entries in Session("Record_Images"); a caller must
            ' keep it between 0 and that count.
            m_ImageOffset = value
        End Set
    End Property

    Public Property DeleteAfterPrint() As Boolean
        Get
            DeleteAfterPrint = m_DeleteAfterPrint
        End Get
        Set(ByVal value As Boolean)
            m_DeleteAfterPrint = value
        End Set
    End Property
End Class
