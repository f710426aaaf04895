' Holds session search details (id, start and end times, user name, descriptions and investigative
' lead, all as strings) together with a column-name array, a data array, a row count, a position
' and two display flags. Each property only stores or returns its field. Nothing here fills the
' arrays or checks that NumRows matches Data.
Imports System

Public Class clsSessionsSearchData
    Private m_Id As String
    ''' <summary>
    ''' Start and end are kept as strings, so nothing parses them or checks that DTEnd comes after
    ''' DTStart.
    ''' </summary>
    Private m_DTStart As String
    Private m_DTEnd As String
    Private m_UserName As String
    Private m_Description As String
    Private m_SecondaryDesc As String
    ''' <summary>
    ''' String here, unlike the Integer InvestigativeLead in clsSession, so a value moved between
    ''' the two goes through a string-integer conversion.
    ''' </summary>
    Private m_InvestigativeLead As String
    ''' <summary>
    ''' Starts at 1, and only the setter changes it.
    ''' </summary>
    Private m_Position As Integer = 1
    Private m_Columns() As String
    Private m_Data() As String
    Private m_NumRows As Integer
    ''' <summary>
    ''' Starts True and ShowHidden starts False; only their setters change them.
    ''' </summary>
    Private m_Refresh As Boolean = True
    Private m_ShowHidden As Boolean = False

    Public Property Id() As String
        Get
            Id = m_Id
        End Get
        Set(ByVal value As String)
            m_Id = value
        End Set
    End Property

    Public Property ShowHidden() As Boolean
        Get
            ShowHidden = m_ShowHidden
        End Get
        Set(ByVal value As Boolean)
            m_ShowHidden = value
        End Set
    End Property

    Public Property Refresh() As Boolean
        Get
            Refresh = m_Refresh
        End Get
        Set(ByVal value As Boolean)
            m_Refresh = value
        End Set
    End Property

    Public Property Position() As Integer
        Get
            Position = m_Position
        End Get
        Set(ByVal value As Integer)
            m_Position = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored array itself, not a copy, so changes a caller makes to its elements show
    ''' up in this object; it is Nothing until the setter runs.
    ''' </summary>
    Public Property Columns() As String()
        Get
            Columns = m_Columns
        End Get
        Set(ByVal value() As String)
            m_Columns = value
        End Set
    End Property

    ''' <summary>
    ''' Same sharing as Columns: the getter hands out the stored array, which is Nothing until set.
    ''' </summary>
    Public Property Data() As String()
        Get
            Data = m_Data
        End Get
        Set(ByVal value() As String)
            m_Data = value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from Data; no member derives it from Data's length.
    ''' </summary>
    Public Property NumRows() As Integer
        Get
            NumRows = m_NumRows
        End Get
        Set(ByVal value As Integer)
            m_NumRows = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Public Property DTStart() As String
        Get
            DTStart = m_DTStart
        End Get
        Set(ByVal value As String)
            m_DTStart = value
        End Set
    End Property

    Public Property DTEnd() As String
        Get
            DTEnd = m_DTEnd
        End Get
        Set(ByVal value As String)
            m_DTEnd = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_UserName
        End Get
        Set(ByVal value As String)
            m_UserName = value
        End Set
    End Property

    Public Property SecondaryDesc() As String
        Get
            SecondaryDesc = m_SecondaryDesc
        End Get
        Set(ByVal value As String)
            m_SecondaryDesc = value
        End Set
    End Property

    Public Property InvestigativeLead() As String
        Get
            InvestigativeLead = m_InvestigativeLead
        End Get
        Set(ByVal value As String)
            m_InvestigativeLead = value
        End Set
    End Property

End Class
