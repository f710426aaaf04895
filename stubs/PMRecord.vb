' Stand-in for the outside library PMRecord (see README): written from its callers in src/.
' clsPMRecord is an in-memory record or set of search criteria: per field tag a type code and a
' value, a range (two values), the codes switched on, a related database or an address function.
' PMXML.GetXMLEx writes it out and PMXML.GetRecord fills it from the form's XML.

Namespace PMRecord

    ''' <summary>What the record holds for one field.</summary>
    Friend Class FieldState
        Public Tag As String = ""
        Public TypeCode As String = ""
        Public Kind As String = ""          ' "Value", "Range", "Coded", "Database" or "" (type only)
        Public Value As String = ""
        Public Value2 As String = ""
        Public Codes As New List(Of String)
        Public Database As String = ""
        Public AddressProc As String = ""
    End Class

    Public Class clsPMRecord
        Inherits Global.DB.PMTable

        Public SI_ID As String = ""
        Public D_ID As String = ""
        Public R_ID As String = ""
        Public Parent_D_ID As String = ""
        Public Parent_R_ID As String = ""
        Public Top_D_ID As String = ""
        Public Top_R_ID As String = ""

        Private m_Fields As New List(Of FieldState)
        Private m_ByTag As New Dictionary(Of String, FieldState)(StringComparer.OrdinalIgnoreCase)

        Friend ReadOnly Property Fields() As List(Of FieldState)
            Get
                Return m_Fields
            End Get
        End Property

        ''' <summary>The state of a field, added when it is new.</summary>
        Friend Function Item(ByVal Tag As String) As FieldState
            Dim f As FieldState = Nothing
            If Tag Is Nothing Then Tag = ""
            If Not m_ByTag.TryGetValue(Tag, f) Then
                f = New FieldState
                f.Tag = Tag
                m_Fields.Add(f)
                m_ByTag(Tag) = f
            End If
            Return f
        End Function

        Private Function Known(ByVal Tag As String) As FieldState
            Dim f As FieldState = Nothing
            If Tag IsNot Nothing AndAlso m_ByTag.TryGetValue(Tag, f) Then Return f
            Fail("Field '" & Tag & "' is not set in the record.")
            Return Nothing
        End Function

        Public Function SetFieldTypeCode(ByVal Tag As String, ByVal TypeCode As String) As Integer
            Item(Tag).TypeCode = If(TypeCode, "")
            Return 0
        End Function

        ''' <summary>Makes the field a coded one (codes are switched on with SetFieldCodeOn).</summary>
        Public Function SetFieldCoded(ByVal Tag As String) As Integer
            Item(Tag).Kind = "Coded"
            Return 0
        End Function

        ''' <summary>Switches a code on in a coded field.</summary>
        Public Function SetFieldCodeOn(ByVal Tag As String, ByVal Code As String) As Integer
            Dim f As FieldState = Item(Tag)
            f.Kind = "Coded"
            If Len(Trim(If(Code, ""))) = 0 Then Return 0
            For Each c As String In f.Codes
                If String.Equals(c, Trim(Code), StringComparison.OrdinalIgnoreCase) Then Return 0
            Next
            f.Codes.Add(Trim(Code))
            Return 0
        End Function

        Public Function SetFieldRange(ByVal Tag As String, ByVal Value1 As String, ByVal Value2 As String) As Integer
            Dim f As FieldState = Item(Tag)
            f.Kind = "Range"
            f.Value = If(Value1, "")
            f.Value2 = If(Value2, "")
            Return 0
        End Function

        Public Function SetFieldVal(ByVal Tag As String, ByVal Value As String) As Integer
            Dim f As FieldState = Item(Tag)
            f.Kind = "Value"
            f.Value = If(Value, "")
            Return 0
        End Function

        ''' <summary>Makes the field a link to a related database (D_ID).</summary>
        Public Function SetFieldDatabase(ByVal Tag As String, ByVal Database As String) As Integer
            Dim f As FieldState = Item(Tag)
            f.Kind = "Database"
            f.Database = If(Database, "")
            Return 0
        End Function

        Public Function SetFieldAddressProc(ByVal Tag As String, ByVal Proc As String) As Integer
            Item(Tag).AddressProc = If(Proc, "")
            Return 0
        End Function

        Public Function GetNumCodesOn(ByVal Tag As String) As Integer
            Dim f As FieldState = Known(Tag)
            If f Is Nothing Then Return 0
            Return f.Codes.Count
        End Function

        ''' <summary>Code number Index (1-based) switched on in a coded field, or "".</summary>
        Public Function GetCodeOn(ByVal Tag As String, ByVal Index As Integer) As String
            Dim f As FieldState = Known(Tag)
            If f Is Nothing OrElse Index < 1 OrElse Index > f.Codes.Count Then Return ""
            Return f.Codes(Index - 1)
        End Function

        Public Function GetFieldRange(ByVal Tag As String, ByRef Value1 As String, ByRef Value2 As String) As Integer
            Dim f As FieldState = Known(Tag)
            Value1 = ""
            Value2 = ""
            If f Is Nothing Then Return 1
            Value1 = f.Value
            Value2 = f.Value2
            Return 0
        End Function

        Public Function GetFieldVal(ByVal Tag As String, ByRef Value As String) As Integer
            Dim f As FieldState = Known(Tag)
            Value = ""
            If f Is Nothing Then Return 1
            Value = f.Value
            Return 0
        End Function
    End Class

End Namespace
