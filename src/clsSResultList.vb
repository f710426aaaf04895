' Keeps clsSResult objects in a 1-based array that grows in steps of five and never shrinks.
' Callers can look items up by position or by O_ID, delete one while keeping order, or clear the
' list. Count, not the array length, marks where valid items end. DisplayPosition and
' ReQueryNeeded travel with the list, but no list method reads or changes them.
Imports System

Public Class clsSResultList
    Private m_Results() As clsSResult
    Private m_Count As Integer
    Private m_ArraySize As Integer
    Private m_ArrayIncrement As Integer = 5
    Private m_ReQueryNeeded As Boolean = True
    Private m_DisplayPosition As Integer = 1

    Public Property DisplayPosition() As Integer
        Get
            DisplayPosition = m_DisplayPosition
        End Get
        Set(ByVal value As Integer)
            m_DisplayPosition = value
        End Set
    End Property

    Public Property ReQueryNeeded() As Boolean
        Get
            ReQueryNeeded = m_ReQueryNeeded
        End Get
        Set(ByVal value As Boolean)
            m_ReQueryNeeded = value
        End Set
    End Property


    Public Sub Add(ByRef Result As clsSResult)
        ' The array is full when Count equals capacity: with items in slots 1 to 5, capacity
        ' becomes 10 and ReDim Preserve keeps them while adding slots 6 to 10.
        If (m_Count = m_ArraySize) Then
            m_ArraySize = m_ArraySize + m_ArrayIncrement
            ReDim Preserve m_Results(m_ArraySize)
        End If
        m_Results(m_Count + 1) = Result
        m_Count = m_Count + 1
    End Sub

    Public Function Item(ByVal Index As Integer) As clsSResult
        If Index < 1 Then
            Item = Nothing
            Exit Function
        End If

        If Index > m_Count Then
            Item = Nothing
            Exit Function
        End If

        Item = m_Results(Index)
    End Function

    Public Function ItemByO_ID(ByVal O_ID As String) As clsSResult
        Dim Index As Integer
        Dim Result As clsSResult

        For Index = 1 To m_Count
            Result = m_Results(Index)
            ' Every stored item must be non-Nothing because its O_ID is read here; the first match
            ' wins.
            If Result.O_ID = O_ID Then
                ItemByO_ID = Result
                Exit Function
            End If
        Next Index

        'Not found
        ItemByO_ID = Nothing
    End Function

    Public Sub Delete(ByVal Index As Integer)
        Dim ThisIndex As Integer

        If Index < 1 Then
            Exit Sub
        End If

        If Index > m_Count Then
            Exit Sub
        End If

        If Index = m_Count Then
            m_Count = m_Count - 1
            Exit Sub
        End If

        ' Shifts later items down to keep order: deleting 2 of 4 moves items 3 and 4 into slots 2
        ' and 3, and the old slot 4 falls outside Count.
        For ThisIndex = Index To m_Count - 1
            m_Results(ThisIndex) = m_Results(ThisIndex + 1)
        Next ThisIndex
        m_Count = m_Count - 1
    End Sub

    Public Sub Clear()
        ' Capacity and old references stay in place, and Add overwrites slots starting from 1
        ' again.
        m_Count = 0
    End Sub


    Public ReadOnly Property Count() As Integer
        Get
            Count = m_Count
        End Get
    End Property

    Sub New()
        m_ArrayIncrement = 5
        m_ArraySize = 5
        ' Bounds are 0 to 5, and slot 0 is never used because items live at 1 to Count.
        ReDim m_Results(m_ArraySize)
        m_Count = 0

    End Sub


End Class
