' Carries the state of one search run: its id, two counts, Started and Finished flags, an untyped
' search object, and the clsSResultList that holds its results. Each property only stores or
' returns its field, so the flags and counts change only when callers set them.
Imports System

Public Class clsSearchSession
    Private m_SearchId As Integer = 0
    Private m_Universe As Integer = 0
    Private m_Matches As Integer = 0
    ''' <summary>
    ''' Started and Finished are separate flags with no rule between them; both start False, and
    ''' setting Finished does not set Started.
    ''' </summary>
    Private m_Started As Boolean = False
    Private m_Finished As Boolean = False
    ''' <summary>
    ''' Typed Object, so any value can be stored; it is Nothing until set.
    ''' </summary>
    Private m_SearchObject As Object
    ''' <summary>
    ''' Created with the session, so Results is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Private m_Results As New clsSResultList

    Public Property Started() As Boolean
        Get
            Started = m_Started
        End Get
        Set(ByVal value As Boolean)
            m_Started = value
        End Set
    End Property

    Public Property Finished() As Boolean
        Get
            Finished = m_Finished
        End Get
        Set(ByVal value As Boolean)
            m_Finished = value
        End Set
    End Property

    Public Property SearchObject() As Object
        Get
            SearchObject = m_SearchObject
        End Get
        Set(ByVal Value As Object)
            m_SearchObject = Value
        End Set
    End Property

    Public Property SearchId() As Integer
        Get
            SearchId = m_SearchId
        End Get
        Set(ByVal Value As Integer)
            m_SearchId = Value
        End Set
    End Property

    Public Property Universe() As Integer
        Get
            Universe = m_Universe
        End Get
        Set(ByVal Value As Integer)
            m_Universe = Value
        End Set
    End Property

    Public Property Matches() As Integer
        Get
            Matches = m_Matches
        End Get
        Set(ByVal Value As Integer)
            m_Matches = Value
        End Set
    End Property

    Public Property Results() As clsSResultList
        Get
            Results = m_Results
        End Get
        Set(ByVal Value As clsSResultList)
            m_Results = Value
        End Set
    End Property
End Class
