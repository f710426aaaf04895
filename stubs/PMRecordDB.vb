' Stand-in for the outside library PMRecordDB (see README): written from its callers in src/.
' clsPMRecordDB holds one database's field definitions (table fields) and one record's values (the
' EAV table record_values; a coded field holds its code, several codes joined by ";").
Imports System.Text.RegularExpressions

Namespace PMRecordDB

    ''' <summary>One field definition of a records database.</summary>
    Friend Class FieldDef
        Public F_ID As String = ""
        Public Tag As String = ""
        Public Prompt As String = ""
        Public TypeCode As String = ""
        Public CT_ID As String = ""
        Public InsUpd As Integer
        Public Position As Integer
        Public Rel_D_ID As String = ""
        Public AddressProc As String = ""
        Public WebWidth As String = ""
        Public WebType As String = ""

        Public ReadOnly Property IsCoded() As Boolean
            Get
                Return CT_ID <> "" OrElse TypeCode = "SingleSelectList" OrElse TypeCode = "MultiSelectList"
            End Get
        End Property
    End Class

    ''' <summary>Helpers the search stand-ins share.</summary>
    Friend Module SearchKit
        Private m_DSN As String = ""
        Private m_User As String = ""
        Private m_Password As String = ""

        ''' <summary>A GUID as PostgreSQL reads it (no braces, lower case), or Nothing when it is not one.</summary>
        Public Function Uid(ByVal Value As Object) As String
            Dim g As Guid
            If Value Is Nothing OrElse IsDBNull(Value) Then Return Nothing
            If Guid.TryParse(Trim(CStr(Value)), g) Then Return g.ToString()
            Return Nothing
        End Function

        ''' <summary>A GUID as the callers read it: {UPPER}.</summary>
        Public Function Braced(ByVal Value As String) As String
            Dim s As String = Uid(Value)
            If s Is Nothing Then Return ""
            Return "{" & UCase(s) & "}"
        End Function

        ''' <summary>True when Name can be put into SQL text as a function name.</summary>
        Public Function IsProcName(ByVal Name As String) As Boolean
            Return Regex.IsMatch(If(Name, ""), "^[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?$")
        End Function

        ''' <summary>Keeps the connection settings of an initialised stand-in for objects the callers never connect.</summary>
        Public Sub Remember(ByVal Table As Global.DB.PMTable)
            If Len(Table.DSN) > 0 Then
                m_DSN = Table.DSN
                m_User = Table.DBUserName
                m_Password = Table.DBPassword
            End If
        End Sub

        Public Sub Connect(ByVal Table As Global.DB.PMTable, ByVal Source As Global.DB.PMTable)
            Table.DSN = Source.DSN
            Table.DBUserName = Source.DBUserName
            Table.DBPassword = Source.DBPassword
            Table.Site = Source.Site
            Table.UserName = Source.UserName
            Table.Password = Source.Password
            If Len(Table.DSN) = 0 Then
                Table.DSN = m_DSN
                Table.DBUserName = m_User
                Table.DBPassword = m_Password
            End If
        End Sub

        ''' <summary>Columns VB6-style (one spare slot) from a list of names.</summary>
        Public Function SpareColumns(ByVal Names As List(Of String)) As String()
            Dim Columns(Names.Count) As String
            Names.CopyTo(Columns)
            Return Columns
        End Function
    End Module

    Public Class clsPMRecordDB
        Inherits Global.DB.PMTable

        Public SI_ID As String = ""
        Public D_ID As String = ""
        Public R_ID As String = ""
        Public Parent_D_ID As String = ""
        Public Parent_R_ID As String = ""
        Public Top_D_ID As String = ""
        Public Top_R_ID As String = ""
        ''' <summary>1: lists show a code's description rather than the code.</summary>
        Public CodeDescDisplay As Integer = 1

        Private m_Fields As New List(Of FieldDef)
        Private m_ByTag As New Dictionary(Of String, FieldDef)(StringComparer.OrdinalIgnoreCase)
        Private m_Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend ReadOnly Property Fields() As List(Of FieldDef)
            Get
                Return m_Fields
            End Get
        End Property

        Friend Function Field(ByVal Tag As String) As FieldDef
            Dim f As FieldDef = Nothing
            If Tag IsNot Nothing Then m_ByTag.TryGetValue(Tag, f)
            Return f
        End Function

        ''' <summary>Loads the field definitions of D_ID. The record values are cleared.</summary>
        Public Function Init() As Integer
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim Count As Integer
            Dim w As Integer
            If Uid(D_ID) Is Nothing Then Return Fail("Database id '" & D_ID & "' is not valid.")
            If Query("SELECT [Description] FROM databases WHERE [D_ID] = ?::uuid", Columns, Data, Count, Uid(D_ID)) <> 0 Then Return 1
            If Count = 0 Then Return Fail("Database '" & D_ID & "' does not exist.")
            If Query("SELECT [F_ID], [Tag], [Prompt], [FieldTypeCode], [CT_ID], [InsUpd], [Position], [Rel_D_ID], [AddressProc], [WebWidth], [WebType] " &
                     "FROM fields WHERE [D_ID] = ?::uuid ORDER BY [Position], [Tag]", Columns, Data, Count, Uid(D_ID)) <> 0 Then Return 1
            m_Fields.Clear()
            m_ByTag.Clear()
            m_Values.Clear()
            w = UBound(Columns)
            For i As Integer = 0 To Count - 1
                Dim f As New FieldDef
                f.F_ID = Data(i * w)
                f.Tag = Data(i * w + 1)
                f.Prompt = Data(i * w + 2)
                f.TypeCode = Data(i * w + 3)
                f.CT_ID = Data(i * w + 4)
                f.InsUpd = CInt(Data(i * w + 5))
                f.Position = CInt(Data(i * w + 6))
                f.Rel_D_ID = Data(i * w + 7)
                f.AddressProc = Data(i * w + 8)
                f.WebWidth = Data(i * w + 9)
                f.WebType = Data(i * w + 10)
                m_Fields.Add(f)
                m_ByTag(f.Tag) = f
            Next
            Remember(Me)
            Return 0
        End Function

        ''' <summary>Loads record R_ID: one row, R_ID then one column per field tag.</summary>
        Public Function Retrieve(ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            If Uid(R_ID) Is Nothing Then Return Fail("Record id '" & R_ID & "' is not valid.")
            m_Values.Clear()
            If RetrieveRows("r.[R_ID] = ?::uuid", New Object() {Uid(R_ID)}, True, Columns, Data, Count) <> 0 Then Return 1
            If Count > 0 Then
                For i As Integer = 0 To m_Fields.Count - 1
                    m_Values(m_Fields(i).Tag) = Data(i + 1)
                Next
            End If
            Return 0
        End Function

        ''' <summary>The records of D_ID (below Parent_R_ID when set): R_ID then the field tags, with no spare column slot.</summary>
        Public Function RetrieveAllEx(ByRef Columns() As String, ByRef Data() As String, ByRef Count As Long) As Integer
            Dim n As Integer
            Dim rc As Integer
            If Uid(Parent_R_ID) IsNot Nothing Then
                rc = RetrieveRows("r.[Parent_R_ID] = ?::uuid", New Object() {Uid(Parent_R_ID)}, False, Columns, Data, n)
            Else
                rc = RetrieveRows("TRUE", New Object() {}, False, Columns, Data, n)
            End If
            Count = n
            Return rc
        End Function

        ''' <summary>
        ''' Records of D_ID chosen by a condition on records r, one row each: R_ID then the field values.
        ''' Spare: VB6-style columns (one empty slot at the end) or exactly one name per column.
        ''' </summary>
        Friend Function RetrieveRows(ByVal Where As String, ByVal Args() As Object, ByVal Spare As Boolean, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Dim Cols() As String = Nothing
            Dim Rows() As String = Nothing
            Dim n As Integer
            Dim AllArgs As New List(Of Object)
            Dim Names As New List(Of String)
            Dim Values As New List(Of String)
            Dim Index As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim RowStart As Integer = -1
            Dim Last As String = Nothing
            Dim Width As Integer = m_Fields.Count + 1

            If m_Fields.Count = 0 AndAlso Uid(D_ID) Is Nothing Then Return Fail("The record object is not initialised.")
            AllArgs.Add(Uid(D_ID))
            AllArgs.AddRange(Args)
            If Query("SELECT r.[R_ID], v.[Tag], v.[Value] FROM records r LEFT JOIN record_values v ON v.[R_ID] = r.[R_ID] " &
                     "WHERE r.[D_ID] = ?::uuid AND (" & Where & ") ORDER BY r.[DT_Created], r.[RecNo], v.[Tag]",
                     Cols, Rows, n, AllArgs.ToArray()) <> 0 Then Return 1

            Names.Add("R_ID")
            For i As Integer = 0 To m_Fields.Count - 1
                Names.Add(m_Fields(i).Tag)
                Index(m_Fields(i).Tag) = i + 1
            Next
            Count = 0
            For i As Integer = 0 To n - 1
                If Rows(i * 3) <> Last Then
                    Last = Rows(i * 3)
                    RowStart = Values.Count
                    Values.Add(Braced(Last))
                    For j As Integer = 1 To m_Fields.Count
                        Values.Add("")
                    Next
                    Count += 1
                End If
                Dim k As Integer
                If Index.TryGetValue(If(Rows(i * 3 + 1), ""), k) Then Values(RowStart + k) = Rows(i * 3 + 2)
            Next
            If Spare Then
                Columns = SpareColumns(Names)
            Else
                Columns = Names.ToArray()
            End If
            Data = Values.ToArray()
            Return 0
        End Function

        ''' <summary>Empties the loaded record values.</summary>
        Public Function ClearRecord() As Integer
            m_Values.Clear()
            Return 0
        End Function

        ''' <summary>
        ''' Saves the loaded values: a new record of D_ID (under Parent_R_ID when set) when R_ID is empty,
        ''' which sets R_ID, else record R_ID. Every field of the database is written.
        ''' </summary>
        Public Function InsertAndUpdate() As Integer
            Try
                If Uid(R_ID) Is Nothing Then
                    If Uid(D_ID) Is Nothing Then Return Fail("Database id '" & D_ID & "' is not valid.")
                    R_ID = Braced(Text(Value("INSERT INTO records ([D_ID], [Parent_R_ID]) VALUES (?::uuid, ?::uuid) RETURNING [R_ID]",
                                             Uid(D_ID), Uid(Parent_R_ID))))
                End If
                For Each f As FieldDef In m_Fields
                    Dim v As String = ""
                    m_Values.TryGetValue(f.Tag, v)
                    If Exec("INSERT INTO record_values ([R_ID], [Tag], [Value]) VALUES (?::uuid, ?, ?) " &
                            "ON CONFLICT ([R_ID], [Tag]) DO UPDATE SET [Value] = EXCLUDED.[Value]", Uid(R_ID), f.Tag, If(v, "")) <> 0 Then Return 1
                Next
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function GetNumFields() As Integer
            Return m_Fields.Count
        End Function

        ''' <summary>The tag of field Index (1-based, in field order), or "".</summary>
        Public Function GetFieldTag(ByVal Index As Integer) As String
            If Index < 1 Or Index > m_Fields.Count Then Return ""
            Return m_Fields(Index - 1).Tag
        End Function

        Public Function GetFieldTagById(ByVal F_ID As String) As String
            For Each f As FieldDef In m_Fields
                If Uid(f.F_ID) = Uid(F_ID) AndAlso Uid(F_ID) IsNot Nothing Then Return f.Tag
            Next
            Return ""
        End Function

        Private Function Lookup(ByVal Tag As String, ByRef Out As String) As FieldDef
            Dim f As FieldDef = Field(Tag)
            Out = ""
            If f Is Nothing Then Fail("Field '" & Tag & "' is not defined for this database.")
            Return f
        End Function

        Public Function GetFieldId(ByVal Tag As String, ByRef F_ID As String) As Integer
            Dim f As FieldDef = Lookup(Tag, F_ID)
            If f Is Nothing Then Return 1
            F_ID = f.F_ID
            Return 0
        End Function

        Public Function GetFieldPrompt(ByVal Tag As String, ByRef Prompt As String) As Integer
            Dim f As FieldDef = Lookup(Tag, Prompt)
            If f Is Nothing Then Return 1
            Prompt = f.Prompt
            Return 0
        End Function

        Public Function GetFieldTypeCode(ByVal Tag As String, ByRef TypeCode As String) As Integer
            Dim f As FieldDef = Lookup(Tag, TypeCode)
            If f Is Nothing Then Return 1
            TypeCode = f.TypeCode
            Return 0
        End Function

        Public Function GetFieldCT_ID(ByVal Tag As String, ByRef CT_ID As String) As Integer
            Dim f As FieldDef = Lookup(Tag, CT_ID)
            If f Is Nothing Then Return 1
            CT_ID = f.CT_ID
            Return 0
        End Function

        ''' <summary>The field's display priority (InsUpd): 0 = not shown, lower first.</summary>
        Public Function GetFieldInsUpd(ByVal Tag As String, ByRef InsUpd As Integer) As Integer
            Dim s As String = ""
            Dim f As FieldDef = Lookup(Tag, s)
            InsUpd = 0
            If f Is Nothing Then Return 1
            InsUpd = f.InsUpd
            Return 0
        End Function

        ''' <summary>The related database (D_ID) of a RelationalList field, or "".</summary>
        Public Function GetFieldDatabase(ByVal Tag As String, ByRef Database As String) As Integer
            Dim f As FieldDef = Lookup(Tag, Database)
            If f Is Nothing Then Return 1
            Database = f.Rel_D_ID
            Return 0
        End Function

        Public Function GetFieldAddressProc(ByVal Tag As String, ByRef Proc As String) As Integer
            Dim f As FieldDef = Lookup(Tag, Proc)
            If f Is Nothing Then Return 1
            Proc = f.AddressProc
            Return 0
        End Function

        Public Function GetFieldWebWidth(ByVal Tag As String, ByRef Width As String) As Integer
            Dim f As FieldDef = Lookup(Tag, Width)
            If f Is Nothing Then Return 1
            Width = f.WebWidth
            Return 0
        End Function

        Public Function GetFieldWebType(ByVal Tag As String, ByRef WebType As String) As Integer
            Dim f As FieldDef = Lookup(Tag, WebType)
            If f Is Nothing Then Return 1
            WebType = f.WebType
            Return 0
        End Function

        ''' <summary>The loaded record's value of a field.</summary>
        Public Function GetFieldVal(ByVal Tag As String, ByRef Value As String) As Integer
            Dim f As FieldDef = Lookup(Tag, Value)
            If f Is Nothing Then Return 1
            If Not m_Values.TryGetValue(f.Tag, Value) Then Value = ""
            Return 0
        End Function

        Public Function IsFieldCoded(ByVal Tag As String) As Boolean
            Dim f As FieldDef = Field(Tag)
            Return f IsNot Nothing AndAlso f.IsCoded
        End Function

        Private Function CodesOn(ByVal Tag As String) As String()
            Dim v As String = ""
            Dim Result As New List(Of String)
            If Field(Tag) Is Nothing OrElse Not m_Values.TryGetValue(Field(Tag).Tag, v) Then Return Result.ToArray()
            For Each c As String In Split(If(v, ""), ";")
                If Trim(c) <> "" Then Result.Add(Trim(c))
            Next
            Return Result.ToArray()
        End Function

        ''' <summary>How many codes the loaded record holds in a coded field.</summary>
        Public Function GetNumCodesOn(ByVal Tag As String) As Integer
            Return CodesOn(Tag).Length
        End Function

        ''' <summary>The loaded record's code number Index (1-based) of a coded field, or "".</summary>
        Public Function GetCodeOn(ByVal Tag As String, ByVal Index As Integer) As String
            Dim c() As String = CodesOn(Tag)
            If Index < 1 Or Index > c.Length Then Return ""
            Return c(Index - 1)
        End Function

        ''' <summary>A code of a field's code table, found by its CD_ID or by the code itself: {CD_ID, Code, Description} or Nothing.</summary>
        Friend Function FindCode(ByVal Tag As String, ByVal IdOrCode As String) As String()
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim Count As Integer
            Dim f As FieldDef = Field(Tag)
            If f Is Nothing OrElse f.CT_ID = "" OrElse Len(Trim(If(IdOrCode, ""))) = 0 Then Return Nothing
            If Uid(IdOrCode) IsNot Nothing Then
                If Query("SELECT [CD_ID], [Code], [Description] FROM codes WHERE [CT_ID] = ?::uuid AND [CD_ID] = ?::uuid",
                         Columns, Data, Count, Uid(f.CT_ID), Uid(IdOrCode)) <> 0 Then Return Nothing
            Else
                If Query("SELECT [CD_ID], [Code], [Description] FROM codes WHERE [CT_ID] = ?::uuid AND upper([Code]) = upper(?)",
                         Columns, Data, Count, Uid(f.CT_ID), Trim(IdOrCode)) <> 0 Then Return Nothing
            End If
            If Count = 0 Then Return Nothing
            Return New String() {Data(0), Data(1), Data(2)}
        End Function

        ''' <summary>All codes of a field's code table: pairs {Code, Description}.</summary>
        Friend Function FieldCodes(ByVal Tag As String) As List(Of String())
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim Count As Integer
            Dim Result As New List(Of String())
            Dim f As FieldDef = Field(Tag)
            If f Is Nothing OrElse f.CT_ID = "" Then Return Result
            If Query("SELECT [Code], [Description] FROM codes WHERE [CT_ID] = ?::uuid ORDER BY [Description], [Code]",
                     Columns, Data, Count, Uid(f.CT_ID)) <> 0 Then Return Result
            For i As Integer = 0 To Count - 1
                Result.Add(New String() {Data(i * 2), Data(i * 2 + 1)})
            Next
            Return Result
        End Function

        ''' <summary>The code id (CD_ID) of a code of a coded field; "" with LastError when there is none.</summary>
        Public Function GetCodeId(ByVal Tag As String, ByVal Code As String, ByRef CodeId As String) As Integer
            Dim c() As String = FindCode(Tag, Code)
            CodeId = ""
            If c Is Nothing Then Return Fail("'" & Code & "' is not a code of field " & Tag & ".")
            CodeId = c(0)
            Return 0
        End Function

        ''' <summary>The code of a code id (or of a code) of a coded field; "" when there is none.</summary>
        Public Function GetCodeById(ByVal Tag As String, ByVal CodeId As String, ByRef Code As String) As Integer
            Dim c() As String = FindCode(Tag, CodeId)
            Code = ""
            If c Is Nothing Then Return Fail("'" & CodeId & "' is not a code id of field " & Tag & ".")
            Code = c(1)
            Return 0
        End Function

        ''' <summary>The code and its description for a code id (or a code) of a coded field.</summary>
        Public Function GetCodeDescById(ByVal Tag As String, ByVal CodeId As String, ByRef Code As String, ByRef Description As String) As Integer
            Dim c() As String = FindCode(Tag, CodeId)
            Code = If(CodeId, "")
            Description = ""
            If c Is Nothing Then Return Fail("'" & CodeId & "' is not a code of field " & Tag & ".")
            Code = c(1)
            Description = c(2)
            Return 0
        End Function
    End Class

End Namespace
