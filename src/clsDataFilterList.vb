''' <summary>
''' A probe's result rows (clsDataFilter), 1-based, in the order the session gave them. A row with a
''' DF_ID is a real data filter ("ByFilter"); a row without one is the plain result of its type.
''' "ByType" keeps the rows of one ResultType. The GetFirst*/GetNext* calls share one cursor, so a
''' GetNext* call must follow the GetFirst* of the same selection.
''' </summary>
Public Class clsDataFilterList
    Private m_Filters As New Collection
    ''' <summary>
    ''' Index of the row the last GetFirst*/GetNext* returned; past the end once one returned Nothing.
    ''' </summary>
    Private m_Position As Integer = 0

    Public Sub Add(ByVal Filter As clsDataFilter)
        m_Filters.Add(Filter)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Count = m_Filters.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Integer) As clsDataFilter
        ' Any index outside 1 to Count returns Nothing.
        If Index < 1 Or Index > m_Filters.Count Then
            Item = Nothing
            Exit Function
        End If
        Item = m_Filters.Item(Index)
    End Function

    ''' <summary>
    ''' The row of this DF_ID (braces and case aside; "" finds the type's own row) and ResultType,
    ''' or Nothing.
    ''' </summary>
    Public Function ItemByDF_ID(ByVal DF_ID As String, ByVal ResultType As String) As clsDataFilter
        Dim Filter As clsDataFilter

        For Each Filter In m_Filters
            If UCase(StripBrackets(Filter.DF_ID)) = UCase(StripBrackets(DF_ID)) And SameType(Filter.ResultType, ResultType) Then
                ItemByDF_ID = Filter
                Exit Function
            End If
        Next Filter
        ItemByDF_ID = Nothing
    End Function

    Public Function GetFirst() As clsDataFilter
        GetFirst = Seek(1, False, "", False)
    End Function

    Public Function GetNext() As clsDataFilter
        GetNext = Seek(m_Position + 1, False, "", False)
    End Function

    Public Function GetFirstByType(ByVal ResultType As String) As clsDataFilter
        GetFirstByType = Seek(1, True, ResultType, False)
    End Function

    Public Function GetNextByType(ByVal ResultType As String) As clsDataFilter
        GetNextByType = Seek(m_Position + 1, True, ResultType, False)
    End Function

    Public Function GetFirstByFilter() As clsDataFilter
        GetFirstByFilter = Seek(1, False, "", True)
    End Function

    Public Function GetNextByFilter() As clsDataFilter
        GetNextByFilter = Seek(m_Position + 1, False, "", True)
    End Function

    Public Function GetFirstByTypeAndFilter(ByVal ResultType As String) As clsDataFilter
        GetFirstByTypeAndFilter = Seek(1, True, ResultType, True)
    End Function

    Public Function GetNextByTypeAndFilter(ByVal ResultType As String) As clsDataFilter
        GetNextByTypeAndFilter = Seek(m_Position + 1, True, ResultType, True)
    End Function

    Public Function CountByType(ByVal ResultType As String) As Integer
        CountByType = CountOf(True, ResultType, False)
    End Function

    Public Function CountByFilter() As Integer
        CountByFilter = CountOf(False, "", True)
    End Function

    Public Function CountByFilterAndType(ByVal ResultType As String) As Integer
        CountByFilterAndType = CountOf(True, ResultType, True)
    End Function

    ''' <summary>
    ''' Moves the cursor to the first selected row at or after Start and returns it, or Nothing.
    ''' </summary>
    Private Function Seek(ByVal Start As Integer, ByVal ByType As Boolean, ByVal ResultType As String, ByVal ByFilter As Boolean) As clsDataFilter
        Dim Index As Integer

        For Index = Start To m_Filters.Count
            If IsSelected(m_Filters.Item(Index), ByType, ResultType, ByFilter) Then
                m_Position = Index
                Seek = m_Filters.Item(Index)
                Exit Function
            End If
        Next Index
        m_Position = m_Filters.Count + 1
        Seek = Nothing
    End Function

    Private Function CountOf(ByVal ByType As Boolean, ByVal ResultType As String, ByVal ByFilter As Boolean) As Integer
        Dim Filter As clsDataFilter

        CountOf = 0
        For Each Filter In m_Filters
            If IsSelected(Filter, ByType, ResultType, ByFilter) Then
                CountOf = CountOf + 1
            End If
        Next Filter
    End Function

    Private Function IsSelected(ByVal Filter As clsDataFilter, ByVal ByType As Boolean, ByVal ResultType As String, ByVal ByFilter As Boolean) As Boolean
        IsSelected = True
        If ByType And Not SameType(Filter.ResultType, ResultType) Then IsSelected = False
        If ByFilter And Len(Filter.DF_ID) <= 0 Then IsSelected = False
    End Function

    ''' <summary>
    ''' Result types match as numbers where both are numeric (the page passes an Integer, the
    ''' session rows give text), otherwise as text.
    ''' </summary>
    Private Function SameType(ByVal Type1 As String, ByVal Type2 As String) As Boolean
        If IsNumeric(Type1) And IsNumeric(Type2) Then
            SameType = (Val(Type1) = Val(Type2))
        Else
            SameType = (Type1 = Type2)
        End If
    End Function
End Class
