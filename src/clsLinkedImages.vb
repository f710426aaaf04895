''' <summary>
''' Links an image ID to R_ID and D_ID with a Score and a clsResultList. Score is a string that
''' starts as "0". A new clsResultList is created with each instance, so ResultList is not Nothing
''' unless a caller sets it so. No Option lines appear here, so the project defaults apply.
''' </summary>
Public Class clsLinkedImages
    Private m_R_ID As String
    Private m_D_ID As String
    Private m_O_ID As String
    Private m_Score As String = "0"
    Private m_ResultList As New clsResultList

    Public Property Score() As String
        Get
            Return m_Score
        End Get
        Set(ByVal value As String)
            m_Score = value
        End Set
    End Property

    Public Property O_ID() As String
        Get
            Return m_O_ID
        End Get
        Set(ByVal value As String)
            m_O_ID = value
        End Set
    End Property

    Public Property R_ID() As String
        Get
            Return m_R_ID
        End Get
        Set(ByVal value As String)
            m_R_ID = value
        End Set
    End Property

    Public Property D_ID() As String
        Get
            Return m_D_ID
        End Get
        Set(ByVal value As String)
            m_D_ID = value
        End Set
    End Property

    Public Property ResultList() As clsResultList
        Get
            Return m_ResultList
        End Get
        Set(ByVal value As clsResultList)
            m_ResultList = value
        End Set
    End Property
End Class
