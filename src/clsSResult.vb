''' <summary>
''' Holds one search result as three string ids, O_ID, R_ID and D_ID, plus a clsFieldValList of
''' field values; clsSResultList stores these and ItemByO_ID matches on O_ID. The field list is
''' created with the object, so FieldVals is non-Nothing until a caller assigns otherwise.
''' </summary>
Public Class clsSResult
    Private m_O_ID As String
    Private m_R_ID As String
    Private m_D_ID As String
    Private m_FieldVals As New clsFieldValList
    ''' <summary>
    ''' Starts True on every new result, and only the setter changes it.
    ''' </summary>
    Private m_DataValuesNeeded As Boolean = True

    Public Property DataValuesNeeded() As Boolean
        Get
            DataValuesNeeded = m_DataValuesNeeded
        End Get
        Set(ByVal value As Boolean)
            m_DataValuesNeeded = value
        End Set
    End Property

    Public Property FieldVals() As clsFieldValList
        Get
            FieldVals = m_FieldVals
        End Get
        Set(ByVal value As clsFieldValList)
            m_FieldVals = value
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

    Public Property R_ID() As String
        Get
            R_ID = m_R_ID
        End Get
        Set(ByVal value As String)
            m_R_ID = value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            D_ID = m_D_ID
        End Get
        Set(ByVal value As String)
            m_D_ID = value
        End Set
    End Property
End Class
