''' <summary>
''' One records database the user may search, as Logon lists them in Session("DBList").
''' </summary>
Public Class clsDB
    ''' <summary>
    ''' Every field starts as an empty string, so a property never assigned reads back as "" rather
    ''' than Nothing.
    ''' </summary>
    Private m_D_ID As String = ""
    Private m_Description As String = ""
    Private m_SearchDefaultProc As String = ""
    Private m_AlertProc As String = ""

    ''' <summary>
    ''' clsDBList.ItemByD_ID matches this value with braces stripped and case ignored, so it may be
    ''' kept in the braced form the records use or in the bare form web.config gives.
    ''' </summary>
    Public Property D_ID() As String
        Get
            D_ID = m_D_ID
        End Get
        Set(ByVal value As String)
            m_D_ID = value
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

    Public Property SearchDefaultProc() As String
        Get
            SearchDefaultProc = m_SearchDefaultProc
        End Get
        Set(ByVal value As String)
            m_SearchDefaultProc = value
        End Set
    End Property

    Public Property AlertProc() As String
        Get
            AlertProc = m_AlertProc
        End Get
        Set(ByVal value As String)
            m_AlertProc = value
        End Set
    End Property
End Class
