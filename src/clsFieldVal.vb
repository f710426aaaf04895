''' <summary>
''' One field of a search result: its prompt and its value.
''' </summary>
Public Class clsFieldVal
    Private m_Prompt As String = ""
    Private m_FieldVal As String = ""

    Public Property Prompt() As String
        Get
            Prompt = m_Prompt
        End Get
        Set(ByVal value As String)
            m_Prompt = value
        End Set
    End Property

    Public Property FieldVal() As String
        Get
            FieldVal = m_FieldVal
        End Get
        Set(ByVal value As String)
            m_FieldVal = value
        End Set
    End Property
End Class
