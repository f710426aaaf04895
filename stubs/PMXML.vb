' Stand-in for the outside library PMXML (see README): written from its callers in src/.
' clsPMXML turns a PMRecord.clsPMRecord into the record XML the tabbed forms read, reads the form's
' XML back into a record, and scales form layouts. The record XML:
'   <Record D_ID=".." R_ID=".." Top_D_ID=".." Parent_D_ID=".." Top_R_ID=".." Parent_R_ID="..">
'     <Field Tag="LastName" Prompt="Last Name" Type="Alphanumeric" ReadOnly="0"><Value>SMITH</Value></Field>
'     <Field Tag="DOB" Prompt=".." Type="Date" ReadOnly="0"><Value1>1980-01-01</Value1><Value2>..</Value2></Field>
'     <Field Tag="Sex" Prompt=".." Type="MultiSelectList" ReadOnly="0"><Code Value="F" Description="Female" On="1"/>..</Field>
'     <Field Tag=".." Type="RelationalList" Database="{D_ID}" DatabaseDescription=".."/>
'     (a field with an address function also has AddressProc="..")
'   </Record>
' GetRecord reads the same shape (Code elements without On count as on).
Imports System.Globalization
Imports System.Xml

Namespace PMXML

    Public Class clsPMXML
        Inherits Global.DB.PMTable

        ''' <summary>The record XML of Record; fields the security object hides are left out. "" with LastError on failure.</summary>
        Public Function GetXMLEx(ByVal Record As PMRecord.clsPMRecord, ByVal Security As PMFieldSecurity.clsPMFieldSecurity) As String
            Try
                Dim RecordDB As New PMRecordDB.clsPMRecordDB
                Dim Doc As New XmlDocument
                Dim Root As XmlElement
                LastError = ""
                If Record Is Nothing Then
                    Fail("No record to write.")
                    Return ""
                End If
                PMRecordDB.Connect(RecordDB, Me)
                ' the callers set no connection on this object: it reads related databases' names through the record's
                PMRecordDB.Connect(Me, RecordDB)
                RecordDB.D_ID = Record.D_ID
                If RecordDB.Init() <> 0 Then
                    Fail(RecordDB.LastError)
                    Return ""
                End If

                Root = Doc.CreateElement("Record")
                Doc.AppendChild(Root)
                Root.SetAttribute("D_ID", PMRecordDB.Braced(Record.D_ID))
                Root.SetAttribute("R_ID", PMRecordDB.Braced(Record.R_ID))
                Root.SetAttribute("Top_D_ID", PMRecordDB.Braced(Record.Top_D_ID))
                Root.SetAttribute("Parent_D_ID", PMRecordDB.Braced(Record.Parent_D_ID))
                Root.SetAttribute("Top_R_ID", PMRecordDB.Braced(Record.Top_R_ID))
                Root.SetAttribute("Parent_R_ID", PMRecordDB.Braced(Record.Parent_R_ID))

                For Each Def As PMRecordDB.FieldDef In RecordDB.Fields
                    Dim State As PMRecord.FieldState = Nothing
                    For Each s As PMRecord.FieldState In Record.Fields
                        If String.Equals(s.Tag, Def.Tag, StringComparison.OrdinalIgnoreCase) Then State = s
                    Next
                    If State Is Nothing Then Continue For
                    If Security IsNot Nothing AndAlso Security.IsHidden(Def.Tag) Then Continue For

                    Dim Field As XmlElement = Doc.CreateElement("Field")
                    Root.AppendChild(Field)
                    Field.SetAttribute("Tag", Def.Tag)
                    Field.SetAttribute("Prompt", Def.Prompt)
                    Field.SetAttribute("Type", If(State.TypeCode <> "", State.TypeCode, Def.TypeCode))
                    Field.SetAttribute("ReadOnly", If(Security IsNot Nothing AndAlso Security.IsReadOnly(Def.Tag), "1", "0"))
                    If State.AddressProc <> "" Then Field.SetAttribute("AddressProc", State.AddressProc)

                    Select Case State.Kind
                        Case "Value"
                            Add(Field, "Value", State.Value)
                        Case "Range"
                            Add(Field, "Value1", State.Value)
                            Add(Field, "Value2", State.Value2)
                        Case "Coded"
                            Dim Listed As New List(Of String)
                            For Each c As String() In RecordDB.FieldCodes(Def.Tag)
                                AddCode(Field, c(0), c(1), State.Codes)
                                Listed.Add(UCase(c(0)))
                            Next
                            For Each c As String In State.Codes
                                If Not Listed.Contains(UCase(c)) Then AddCode(Field, c, "", State.Codes)
                            Next
                        Case "Database"
                            Field.SetAttribute("Database", PMRecordDB.Braced(State.Database))
                            Field.SetAttribute("DatabaseDescription", DatabaseDescription(State.Database))
                    End Select
                Next
                Return Doc.OuterXml
            Catch ex As Exception
                Fail(ex)
                Return ""
            End Try
        End Function

        Private Shared Sub Add(ByVal Parent As XmlElement, ByVal Name As String, ByVal Text As String)
            Dim e As XmlElement = Parent.OwnerDocument.CreateElement(Name)
            e.InnerText = If(Text, "")
            Parent.AppendChild(e)
        End Sub

        Private Shared Sub AddCode(ByVal Parent As XmlElement, ByVal Code As String, ByVal Description As String, ByVal CodesOn As List(Of String))
            Dim e As XmlElement = Parent.OwnerDocument.CreateElement("Code")
            Dim IsOn As Boolean = False
            For Each c As String In CodesOn
                If String.Equals(c, Code, StringComparison.OrdinalIgnoreCase) Then IsOn = True
            Next
            e.SetAttribute("Value", Code)
            e.SetAttribute("Description", Description)
            e.SetAttribute("On", If(IsOn, "1", "0"))
            Parent.AppendChild(e)
        End Sub

        Private Function DatabaseDescription(ByVal D_ID As String) As String
            If PMRecordDB.Uid(D_ID) Is Nothing Then Return ""
            Dim d As Object = Value("SELECT [Description] FROM databases WHERE [D_ID] = ?::uuid", PMRecordDB.Uid(D_ID))
            If d Is Nothing Then Return ""
            Return CStr(d)
        End Function

        ''' <summary>Fills Record from the form's record XML (values, ranges, codes switched on).</summary>
        Public Function GetRecord(ByVal XML As String, ByRef Record As PMRecord.clsPMRecord) As Integer
            Try
                Dim Doc As New XmlDocument
                If Record Is Nothing Then Return Fail("No record to fill.")
                Doc.LoadXml(XML)
                For Each Field As XmlElement In Doc.SelectNodes("//*")
                    If Not String.Equals(Field.LocalName, "Field", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim Tag As String = Attr(Field, "Tag")
                    If Tag = "" Then Continue For
                    Dim Codes As New List(Of XmlElement)
                    Dim Value1 As XmlElement = Nothing
                    Dim Value2 As XmlElement = Nothing
                    Dim Value As XmlElement = Nothing
                    For Each Child As XmlNode In Field.ChildNodes
                        If Not TypeOf Child Is XmlElement Then Continue For
                        Select Case Child.LocalName.ToLowerInvariant()
                            Case "code" : Codes.Add(CType(Child, XmlElement))
                            Case "value1" : Value1 = CType(Child, XmlElement)
                            Case "value2" : Value2 = CType(Child, XmlElement)
                            Case "value" : Value = CType(Child, XmlElement)
                        End Select
                    Next
                    If Codes.Count > 0 Then
                        Record.Item(Tag).Codes.Clear()
                        Record.SetFieldCoded(Tag)
                        For Each c As XmlElement In Codes
                            Dim IsOn As String = LCase(Attr(c, "On"))
                            If IsOn = "0" Or IsOn = "false" Then Continue For
                            Record.SetFieldCodeOn(Tag, If(Attr(c, "Value") <> "", Attr(c, "Value"), c.InnerText))
                        Next
                    ElseIf Value1 IsNot Nothing Or Value2 IsNot Nothing Then
                        Record.SetFieldRange(Tag, If(Value1 Is Nothing, "", Value1.InnerText), If(Value2 Is Nothing, "", Value2.InnerText))
                    ElseIf Value IsNot Nothing Then
                        Record.SetFieldVal(Tag, Value.InnerText)
                    ElseIf Field.HasAttribute("Value") Then
                        Record.SetFieldVal(Tag, Field.GetAttribute("Value"))
                    End If
                Next
                Return 0
            Catch ex As Exception
                Return Fail("Unable to read the search criteria: " & ex.Message)
            End Try
        End Function

        Private Shared Function Attr(ByVal e As XmlElement, ByVal Name As String) As String
            For Each a As XmlAttribute In e.Attributes
                If String.Equals(a.LocalName, Name, StringComparison.OrdinalIgnoreCase) Then Return a.Value
            Next
            Return ""
        End Function

        ''' <summary>Scales a layout: every numeric Left, Top, Width, Height and FontSize attribute times Factor.</summary>
        Public Function XMLZoom(ByVal XML As String, ByVal Factor As Double, ByRef NewXML As String) As Integer
            Try
                Dim Doc As New XmlDocument
                Dim n As Double
                Doc.LoadXml(XML)
                For Each e As XmlElement In Doc.SelectNodes("//*")
                    For Each a As XmlAttribute In e.Attributes
                        Select Case a.LocalName.ToLowerInvariant()
                            Case "left", "top", "width", "height", "fontsize"
                                If Double.TryParse(a.Value, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then
                                    a.Value = CStr(CLng(Math.Round(n * Factor)))
                                End If
                        End Select
                    Next
                Next
                NewXML = Doc.OuterXml
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
