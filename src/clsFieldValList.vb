''' <summary>
''' A 1-based list of clsFieldVal, in the order they were added.
''' </summary>
Public Class clsFieldValList
    Private m_FieldVals As New Collection

    Public Sub Add(ByVal FieldVal As clsFieldVal)
        m_FieldVals.Add(FieldVal)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Count = m_FieldVals.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Integer) As clsFieldVal
        ' Any index outside 1 to Count returns Nothing.
        If Index < 1 Or Index > m_FieldVals.Count Then
            Item = Nothing
            Exit Function
        End If
        Item = m_FieldVals.Item(Index)
    End Function
End Class
