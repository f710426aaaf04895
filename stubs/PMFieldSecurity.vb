' Stand-in for the outside library PMFieldSecurity (see README): written from its callers in src/.
' clsPMFieldSecurity holds a user's field flags (from PMFieldSecurityDB) for one form: "Hidden" leaves
' a field out of the form, "ReadOnly" shows it without editing (a search form ignores ReadOnly).

Namespace PMFieldSecurity

    Public Class clsPMFieldSecurity
        Inherits Global.DB.PMTable

        Private m_Flags As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private m_Search As Boolean

        Private Function Load(ByVal Tags() As String, ByVal Flags() As String, ByVal Count As Integer) As Integer
            m_Flags.Clear()
            For i As Integer = 0 To Count - 1
                If Tags Is Nothing OrElse Flags Is Nothing OrElse i > UBound(Tags) OrElse i > UBound(Flags) Then
                    Return Fail("Field security lists are shorter than their count.")
                End If
                m_Flags(If(Tags(i), "")) = If(Flags(i), "")
            Next
            Return 0
        End Function

        Public Function InitForSearch(ByVal Tags() As String, ByVal Flags() As String, ByVal Count As Integer) As Integer
            m_Search = True
            Return Load(Tags, Flags, Count)
        End Function

        Public Function InitForDataDisplay(ByVal Tags() As String, ByVal Flags() As String, ByVal Count As Integer) As Integer
            m_Search = False
            Return Load(Tags, Flags, Count)
        End Function

        Private Function Has(ByVal Tag As String, ByVal Flag As String) As Boolean
            Dim f As String = Nothing
            If Tag Is Nothing OrElse Not m_Flags.TryGetValue(Tag, f) Then Return False
            Return InStr(1, f, Flag, CompareMethod.Text) > 0
        End Function

        Friend Function IsHidden(ByVal Tag As String) As Boolean
            Return Has(Tag, "Hidden")
        End Function

        Friend Function IsReadOnly(ByVal Tag As String) As Boolean
            Return Not m_Search AndAlso Has(Tag, "ReadOnly")
        End Function
    End Class

End Namespace
