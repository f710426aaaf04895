''' <summary>
''' Returns the 1-based position of the first array entry equal to the given column name, or 0 when
''' no entry matches or the array is empty.
''' </summary>
Module modColumns

    Public Function FindIndex(ByRef Columns() As String, ByRef ColumnValue As String) As Integer
        Dim iIndex As Integer
        Dim Index As Integer

        Index = 0
        iIndex = 0
        While iIndex <= UBound(Columns) And Index = 0
            If Columns(iIndex) = ColumnValue Then
                Index = iIndex + 1
            End If
            iIndex = iIndex + 1
        End While

        FindIndex = Index

    End Function
End Module
