''' <summary>
''' One row of a probe's results: a result type alone (empty DF_ID) or a data filter applied to it,
''' with the results found.
''' </summary>
Public Class clsDataFilter
    Private m_DF_ID As String = ""
    Private m_Description As String = ""
    Private m_Prefilter As Integer = 0
    Private m_ResultType As String = ""
    Private m_LinkedDisplay As Boolean = False
    Private m_LinkedR_ID As String = ""
    Private m_LinkedD_ID As String = ""
    Private m_LinkedO_ID As String = ""
    Private m_LinkedScore As String = ""
    Private m_ResultList As New clsResultList

    ''' <summary>
    ''' The data filter's id as stored ("{GUID}"); empty for a result type's own row, which has no
    ''' data filter.
    ''' </summary>
    Public Property DF_ID() As String
        Get
            DF_ID = m_DF_ID
        End Get
        Set(ByVal value As String)
            m_DF_ID = value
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

    ''' <summary>
    ''' Non-zero for a prefilter (DataFilter.aspx's Prefilter box); Results offers Edit only at 0.
    ''' </summary>
    Public Property Prefilter() As Integer
        Get
            Prefilter = m_Prefilter
        End Get
        Set(ByVal value As Integer)
            m_Prefilter = value
        End Set
    End Property

    ''' <summary>
    ''' The kind of result the row holds (a number as text, as the session rows give it).
    ''' </summary>
    Public Property ResultType() As String
        Get
            ResultType = m_ResultType
        End Get
        Set(ByVal value As String)
            m_ResultType = value
        End Set
    End Property

    ''' <summary>
    ''' True while the row shows a record's linked images instead of its results.
    ''' </summary>
    Public Property LinkedDisplay() As Boolean
        Get
            LinkedDisplay = m_LinkedDisplay
        End Get
        Set(ByVal value As Boolean)
            m_LinkedDisplay = value
        End Set
    End Property

    Public Property LinkedR_ID() As String
        Get
            LinkedR_ID = m_LinkedR_ID
        End Get
        Set(ByVal value As String)
            m_LinkedR_ID = value
        End Set
    End Property

    Public Property LinkedD_ID() As String
        Get
            LinkedD_ID = m_LinkedD_ID
        End Get
        Set(ByVal value As String)
            m_LinkedD_ID = value
        End Set
    End Property

    Public Property LinkedO_ID() As String
        Get
            LinkedO_ID = m_LinkedO_ID
        End Get
        Set(ByVal value As String)
            m_LinkedO_ID = value
        End Set
    End Property

    Public Property LinkedScore() As String
        Get
            LinkedScore = m_LinkedScore
        End Get
        Set(ByVal value As String)
            m_LinkedScore = value
        End Set
    End Property

    ''' <summary>
    ''' Created with the filter; callers only read it.
    ''' </summary>
    Public ReadOnly Property ResultList() As clsResultList
        Get
            ResultList = m_ResultList
        End Get
    End Property
End Class
