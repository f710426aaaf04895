''' <summary>
''' A 1-based list of clsDB.
''' </summary>
Public Class clsDBList
    Private m_DBs As New Collection

    Public Sub Add(ByVal DB As clsDB)
        m_DBs.Add(DB)
    End Sub

    Public Sub Clear()
        m_DBs.Clear()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Count = m_DBs.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Integer) As clsDB
        ' Any index outside 1 to Count returns Nothing.
        If Index < 1 Or Index > m_DBs.Count Then
            Item = Nothing
            Exit Function
        End If
        Item = m_DBs.Item(Index)
    End Function

    ''' <summary>
    ''' The first database with this D_ID, braces and case aside (ids come braced from the records
    ''' and bare from web.config); Nothing when none has it.
    ''' </summary>
    Public Function ItemByD_ID(ByVal D_ID As String) As clsDB
        Dim DB As clsDB

        For Each DB In m_DBs
            If UCase(StripBrackets(DB.D_ID)) = UCase(StripBrackets(D_ID)) Then
                ItemByD_ID = DB
                Exit Function
            End If
        Next DB
        ItemByD_ID = Nothing
    End Function
End Class
