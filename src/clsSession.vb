' Holds the working state of one session: descriptive text, a list of probes, five combined result
' lists, and the ids of a linked record. The constructor builds all five combined lists and reads
' an app setting to choose the starting IPS flag. RemoveByOID takes one O_ID out of every combined
' list and out of the result list of every data filter on every probe. ShowHideProbe toggles the
' Hide flag of matching probes, and GetCombinedResults gives 1-based access to the combined lists.
Imports System.Configuration

Public Class clsSession
    Private m_ID As Integer
    Private m_SS_ID As String
    Private m_Description As String
    Private m_SecondaryDesc As String
    Private m_InvestigativeLead As Integer = 0
    Private m_RequestAgency As String
    Private m_Requester As String
    Private m_Probes As New clsProbeList
    ''' <summary>
    ''' Declared with upper bound 4, so it holds five lists at indexes 0 to 4; GetCombinedResults
    ''' shifts a 1-based index down by one.
    ''' </summary>
    Private m_CombinedResults(4) As clsResultList
    Private m_CombinedCurrentType As Integer = 1 'Default to FACE Type
    Private m_DisplayResultType As Integer = -1  'By default display based on the explicit field requested.  If non-zero this value will attempt to FORCE display from backup tables.
    ''' <summary>
    ''' m_LinkedDisplay starts False, and the four Linked values are plain strings, LinkedScore
    ''' included, so no numeric check is made on a score.
    ''' </summary>
    Private m_LinkedDisplay As Boolean = False
    Private m_LinkedR_ID As String
    Private m_LinkedD_ID As String
    Private m_LinkedO_ID As String
    Private m_LinkedScore As String
    ''' <summary>
    ''' Starts as an empty string, not Nothing, and only RemoveByOID or the setter overwrites it.
    ''' </summary>
    Private m_LastRemovedO_ID As String = ""
    Private m_DisplayOnlyFilters As Integer = 0
    Private m_CombinedHide As Boolean = False
    ''' <summary>
    ''' Starts True; the constructor may turn it False before any caller sees the object.
    ''' </summary>
    Private m_IPS As Boolean = True
    ''' <summary>
    ''' m_D_ID and m_Filter_D_ID start as empty strings while the Linked ids start as Nothing. On a
    ''' new session, an Is Nothing test is True for the Linked ids but False for these two.
    ''' </summary>
    Private m_D_ID As String = ""
    Private m_Filter_D_ID As String = ""

    Public Property IPS() As Boolean
        Get
            IPS = m_IPS
        End Get
        Set(value As Boolean)
            m_IPS = value
        End Set
    End Property

    Public Property CombinedHide() As Boolean
        Get
            CombinedHide = m_CombinedHide
        End Get
        Set(value As Boolean)
            m_CombinedHide = value
        End Set
    End Property

    Public Property DisplayOnlyFilters() As Integer
        Get
            DisplayOnlyFilters = m_DisplayOnlyFilters
        End Get
        Set(ByVal value As Integer)
            m_DisplayOnlyFilters = value
        End Set
    End Property

    Public Property LastRemovedO_ID() As String
        Get
            LastRemovedO_ID = m_LastRemovedO_ID
        End Get
        Set(value As String)
            m_LastRemovedO_ID = value
        End Set
    End Property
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

    Public Property DisplayResultType() As Integer
        Get
            Dim Temp As Integer
            Temp = m_DisplayResultType
            DisplayResultType = Temp
        End Get
        Set(ByVal value As Integer)
            m_DisplayResultType = value
        End Set
    End Property

    Public Property CombinedCurrentType() As Integer
        Get
            Dim Temp As Integer
            Temp = m_CombinedCurrentType
            CombinedCurrentType = Temp
        End Get
        Set(ByVal value As Integer)
            m_CombinedCurrentType = value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            ID = m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property SS_ID() As String
        Get
            SS_ID = m_SS_ID
        End Get
        Set(ByVal value As String)
            m_SS_ID = value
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

    Public Property Probes() As clsProbeList
        Get
            Probes = m_Probes
        End Get
        Set(ByVal value As clsProbeList)
            m_Probes = value
        End Set
    End Property

    'Combined Results By Object Type
    Public Function GetCombinedResults(ByVal Index As Integer) As clsResultList
        If Index < 1 Then
            GetCombinedResults = Nothing
            Exit Function
        End If

        ' Valid indexes are 1 to UBound+1, which is 1 to 5. Index 5 returns the list at slot 4,
        ' and 0 or 6 return Nothing instead of throwing.
        If Index > UBound(m_CombinedResults) + 1 Then
            GetCombinedResults = Nothing
            Exit Function
        End If

        GetCombinedResults = m_CombinedResults(Index - 1)
    End Function

    Sub New()
        Dim Index As Integer

        'Instantiate each clsResultList object in the array
        For Index = LBound(m_CombinedResults) To UBound(m_CombinedResults)
            m_CombinedResults(Index) = New clsResultList
        Next Index

        'If set to ON in the web.config, hide IPS records.  Default is to show IPS results.
        If System.Configuration.ConfigurationManager.AppSettings("IPSTurnOffAndOn") = "ON" Then
            ' Reached only when the setting reads exactly ON. A missing key yields Nothing, which
            ' VB's = compares as an empty string, so m_IPS stays True.
            m_IPS = False
        End If
    End Sub

    Public Sub RemoveByOID(ByVal O_ID As String)
        'Used when deleting a face
        Dim Index As Integer
        Dim Probe As clsProbe
        Dim Filter As clsDataFilter
        Dim Index2 As Integer
        ' Stored first, so LastRemovedO_ID holds the id even when no list contains it.
        m_LastRemovedO_ID = O_ID
        ' Walks every combined list, not only the one for CombinedCurrentType, so the id is gone
        ' from all five.
        For Index = LBound(m_CombinedResults) To UBound(m_CombinedResults)
            m_CombinedResults(Index).RemoveByOID(O_ID)
        Next Index
        'In probes/filters
        For Index = 1 To m_Probes.Count
            Probe = m_Probes.Item(Index)
            ' Each data filter of each probe has its own result list, and each must exist because
            ' RemoveByOID is called on it directly.
            For Index2 = 1 To Probe.DataFilterList.Count
                Filter = Probe.DataFilterList.Item(Index2)
                Filter.ResultList.RemoveByOID(O_ID)
            Next Index2
        Next Index
    End Sub

    Public Sub ShowHideProbe(ByVal FP_ID As String)
        Dim Probe As clsProbe
        Dim Index As Integer
        For Index = 1 To m_Probes.Count
            Probe = m_Probes.Item(Index)
            ' Does not stop at the first match: every probe with this FP_ID is toggled, so two
            ' probes sharing an id both flip, and an unknown FP_ID changes nothing.
            If Probe.FP_ID = FP_ID Then
                If Probe.Hide = True Then
                    Probe.Hide = False
                Else
                    Probe.Hide = True
                End If
            End If
        Next Index
    End Sub

    Public Property SecondaryDesc() As String
        Get
            SecondaryDesc = m_SecondaryDesc
        End Get
        Set(ByVal value As String)
            m_SecondaryDesc = value
        End Set
    End Property

    ''' <summary>
    ''' Integer here, starting at 0, while clsSessionsSearchData holds the same-named value as a
    ''' String.
    ''' </summary>
    Public Property InvestigativeLead() As Integer
        Get
            InvestigativeLead = m_InvestigativeLead
        End Get
        Set(ByVal value As Integer)
            m_InvestigativeLead = value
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
    Public Property Filter_D_ID() As String
        Get
            Filter_D_ID = m_Filter_D_ID
        End Get
        Set(ByVal value As String)
            m_Filter_D_ID = value
        End Set
    End Property

    Public Property RequestAgency() As String
        Get
            RequestAgency = m_RequestAgency
        End Get
        Set(ByVal value As String)
            m_RequestAgency = value
        End Set
    End Property

    Public Property Requester() As String
        Get
            Requester = m_Requester
        End Get
        Set(ByVal value As String)
            m_Requester = value
        End Set
    End Property

End Class
