' Stand-in for the outside library PMSearchDB (see README): written from its callers in src/.
' clsPMSearchDB keeps criteria searches (tables searches and search_values) and runs them: a search
' belongs to one records database; its records are those meeting every criterion (SQL function
' search_records: text = case-insensitive prefix, codes = any of those chosen, dates and numbers =
' ranges; criteria on a database below it need a matching descendant record), and its objects are
' those records' objects (search_objects).
Imports System.Globalization

Namespace PMSearchDB

    Public Class clsPMSearchDB
        Inherits Global.DB.PMTable

        Private Function FieldType(ByVal F_ID As String) As String
            If PMRecordDB.Uid(F_ID) Is Nothing Then Return Nothing
            Dim t As Object = Value("SELECT [FieldTypeCode] FROM fields WHERE [F_ID] = ?::uuid", PMRecordDB.Uid(F_ID))
            If t Is Nothing Then Return Nothing
            Return CStr(t)
        End Function

        Private Function SearchD_ID(ByVal SearchID As Integer) As String
            Dim d As Object = Value("SELECT [D_ID] FROM searches WHERE [SearchID] = ?", SearchID)
            If d Is Nothing Then Return Nothing
            Return Text(d)
        End Function

        ''' <summary>Creates an empty search over database D_ID; its number comes back in SearchID.</summary>
        Public Function Create(ByVal D_ID As String, ByRef SearchID As Integer) As Integer
            Try
                If PMRecordDB.Uid(D_ID) Is Nothing Then Return Fail("Database id '" & D_ID & "' is not valid.")
                SearchID = CInt(Value("INSERT INTO searches ([D_ID], [Site], [UserName]) VALUES (?::uuid, ?, ?) RETURNING [SearchID]",
                                      PMRecordDB.Uid(D_ID), If(Site, ""), If(UserName, "")))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Deletes a search and its criteria (none to delete is no error).</summary>
        Public Function Delete(ByVal SearchID As Integer) As Integer
            Return Exec("DELETE FROM searches WHERE [SearchID] = ?", SearchID)
        End Function

        ''' <summary>Deletes a search's criteria on the fields of database D_ID.</summary>
        Public Function DeleteByD_ID(ByVal SearchID As Integer, ByVal D_ID As String) As Integer
            Return Exec("DELETE FROM search_values WHERE [SearchID] = ? AND [F_ID] IN (SELECT [F_ID] FROM fields WHERE [D_ID] = ?::uuid)",
                        SearchID, PMRecordDB.Uid(D_ID))
        End Function

        ''' <summary>
        ''' Adds criteria: entries 0..Count-1 of FieldID (F_ID) and FieldCode (a code id for coded fields,
        ''' else the text or 0/1). A coded field may take several codes; another field keeps its last value.
        ''' </summary>
        Public Function Insert(ByVal SearchID As Integer, ByVal Count As Integer, ByVal FieldID() As String, ByVal FieldCode() As String) As Integer
            Try
                For i As Integer = 0 To Count - 1
                    Dim t As String = FieldType(FieldID(i))
                    Dim v As String = If(FieldCode(i), "")
                    If t Is Nothing Then Return Fail("Field id '" & FieldID(i) & "' is not valid.")
                    If t = "SingleSelectList" Or t = "MultiSelectList" Then
                        If PMRecordDB.Uid(v) IsNot Nothing Then v = PMRecordDB.Uid(v)
                        If Exec("DELETE FROM search_values WHERE [SearchID] = ? AND [F_ID] = ?::uuid AND [Value1] = ?", SearchID, PMRecordDB.Uid(FieldID(i)), v) <> 0 Then Return 1
                    Else
                        If Exec("DELETE FROM search_values WHERE [SearchID] = ? AND [F_ID] = ?::uuid", SearchID, PMRecordDB.Uid(FieldID(i))) <> 0 Then Return 1
                    End If
                    If Exec("INSERT INTO search_values ([SearchID], [F_ID], [Value1], [Value2]) VALUES (?, ?::uuid, ?, '')",
                            SearchID, PMRecordDB.Uid(FieldID(i)), v) <> 0 Then Return 1
                Next
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Adds range criteria: entries 0..Count-1 of FieldID (F_ID), Value1 (from) and Value2 (to).</summary>
        Public Function InsertRange(ByVal SearchID As Integer, ByVal Count As Integer, ByVal FieldID() As String, ByVal Value1() As String, ByVal Value2() As String) As Integer
            Try
                For i As Integer = 0 To Count - 1
                    Dim t As String = FieldType(FieldID(i))
                    Dim v1 As String = Trim(If(Value1(i), ""))
                    Dim v2 As String = Trim(If(Value2(i), ""))
                    If t Is Nothing Then Return Fail("Field id '" & FieldID(i) & "' is not valid.")
                    If v2 = "" Then v2 = v1
                    If t = "Date" Or t = "DateTime" Then
                        If Not IsDate(v1) Or Not IsDate(v2) Then Return Fail("'" & v1 & "' to '" & v2 & "' is not a range of dates.")
                        v1 = CDate(v1).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                        v2 = CDate(v2).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                    ElseIf t = "Numeric" Then
                        If Not IsNumeric(v1) Or Not IsNumeric(v2) Then Return Fail("'" & v1 & "' to '" & v2 & "' is not a range of numbers.")
                        v1 = CDbl(v1).ToString("R", CultureInfo.InvariantCulture)
                        v2 = CDbl(v2).ToString("R", CultureInfo.InvariantCulture)
                    End If
                    If Exec("DELETE FROM search_values WHERE [SearchID] = ? AND [F_ID] = ?::uuid", SearchID, PMRecordDB.Uid(FieldID(i))) <> 0 Then Return 1
                    If Exec("INSERT INTO search_values ([SearchID], [F_ID], [Value1], [Value2]) VALUES (?, ?::uuid, ?, ?)",
                            SearchID, PMRecordDB.Uid(FieldID(i)), v1, v2) <> 0 Then Return 1
                Next
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' A search's criteria on the fields of D_ID: Tag, FieldTypeCode, Value1, Value2, F_ID. A coded
        ''' criterion gives its code id in Value1; dates come as yyyy-MM-dd (date-times yyyy-MM-dd HH:mm).
        ''' </summary>
        Public Function RetrieveVal(ByVal SearchID As Integer, ByVal D_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            If Query("SELECT f.[Tag], f.[FieldTypeCode], sv.[Value1], sv.[Value2], f.[F_ID] FROM search_values sv " &
                     "JOIN fields f ON f.[F_ID] = sv.[F_ID] WHERE sv.[SearchID] = ? AND f.[D_ID] = ?::uuid ORDER BY f.[Position], sv.[SV_ID]",
                     Columns, Data, Count, SearchID, PMRecordDB.Uid(D_ID)) <> 0 Then Return 1
            For i As Integer = 0 To Count - 1
                Dim t As String = Data(i * 5 + 1)
                For j As Integer = 2 To 3
                    If t = "SingleSelectList" Or t = "MultiSelectList" Then
                        If j = 2 AndAlso PMRecordDB.Uid(Data(i * 5 + j)) IsNot Nothing Then Data(i * 5 + j) = PMRecordDB.Braced(Data(i * 5 + j))
                    ElseIf (t = "Date" Or t = "DateTime") AndAlso IsDate(Data(i * 5 + j)) Then
                        Data(i * 5 + j) = CDate(Data(i * 5 + j)).ToString(If(t = "Date", "yyyy-MM-dd", "yyyy-MM-dd HH:mm"), CultureInfo.InvariantCulture)
                    End If
                Next
            Next
            Return 0
        End Function

        ''' <summary>1 in Empty when the search holds no criteria (it then matches every record), else 0.</summary>
        Public Function IsEmpty(ByVal SearchID As Integer, ByRef Empty As Integer) As Integer
            Try
                Empty = If(CLng(Value("SELECT count(*) FROM search_values WHERE [SearchID] = ?", SearchID)) = 0, 1, 0)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>The objects of the matching records: O_ID, R_ID, D_ID, ObjectCategoryCode, C_ID.</summary>
        Public Function RetrieveObj(ByVal SearchID As Integer, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return RetrieveObjByCat(SearchID, "", Columns, Data, Count)
        End Function

        ''' <summary>The objects of one category (C_ID; "" = all) of the matching records.</summary>
        Public Function RetrieveObjByCat(ByVal SearchID As Integer, ByVal C_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query("SELECT [O_ID], [R_ID], [D_ID], [ObjectCategoryCode], [C_ID] FROM search_objects(?::int, ?::text)",
                         Columns, Data, Count, SearchID, If(C_ID, ""))
        End Function

        ''' <summary>Of the objects in List (O_IDs joined by ";"), those of matching records: O_ID, R_ID.</summary>
        Public Function RetrieveOIDs(ByVal SearchID As Integer, ByVal List As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Dim Ids As New List(Of String)
            For Each s As String In Split(If(List, ""), ";")
                If PMRecordDB.Uid(s) IsNot Nothing Then Ids.Add(PMRecordDB.Uid(s))
            Next
            Return Query("SELECT [O_ID], [R_ID] FROM search_objects(?::int, '') WHERE [O_ID]::text = ANY (string_to_array(?, ','))",
                         Columns, Data, Count, SearchID, Join(Ids.ToArray(), ","))
        End Function

        ''' <summary>The matching records: R_ID and one column per field; ColSizes holds each column's longest value.</summary>
        Public Function RetrieveCols(ByVal SearchID As Integer, ByRef Columns() As String, ByRef Data() As String, ByRef ColSizes() As Integer, ByRef Count As Integer) As Integer
            Try
                Dim D_ID As String = SearchD_ID(SearchID)
                If D_ID Is Nothing Then Return Fail("Search " & SearchID & " does not exist.")
                If Records(D_ID, "r.[R_ID] IN (SELECT [R_ID] FROM search_records(?::int))", SearchID, Columns, Data, Count) <> 0 Then Return 1
                ReDim ColSizes(UBound(Columns))
                For i As Integer = 0 To Count * UBound(Columns) - 1
                    Dim c As Integer = i Mod UBound(Columns)
                    ColSizes(c) = Math.Max(ColSizes(c), Len(Data(i)))
                Next
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Records of D_ID by their numbers (RecNo, joined by ","): R_ID and one column per field.</summary>
        Public Function RetrieveByRecordIdList(ByVal D_ID As String, ByVal List As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Dim Numbers As New List(Of String)
            For Each s As String In Split(If(List, ""), ",")
                If IsNumeric(s) Then Numbers.Add(CStr(CLng(s)))
            Next
            Return Records(D_ID, "r.[RecNo]::text = ANY (string_to_array(?, ','))", Join(Numbers.ToArray(), ","), Columns, Data, Count)
        End Function

        Private Function Records(ByVal D_ID As String, ByVal Where As String, ByVal Arg As Object, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Dim RecordDB As New PMRecordDB.clsPMRecordDB
            PMRecordDB.Connect(RecordDB, Me)
            RecordDB.D_ID = D_ID
            If RecordDB.Init() <> 0 Then Return Fail(RecordDB.LastError)
            If RecordDB.RetrieveRows(Where, New Object() {Arg}, True, Columns, Data, Count) <> 0 Then Return Fail(RecordDB.LastError)
            Return 0
        End Function

        ''' <summary>Sets the search to look for records like R_ID: its codes in every coded field become criteria.</summary>
        Public Function LookLike(ByVal SearchID As Integer, ByVal R_ID As String) As Integer
            Const CodedFields As String = "SELECT f.[F_ID] FROM records r JOIN fields f ON f.[D_ID] = r.[D_ID] " &
                                          "WHERE r.[R_ID] = ?::uuid AND f.[CT_ID] IS NOT NULL AND f.[FieldTypeCode] IN ('SingleSelectList', 'MultiSelectList')"
            Try
                If PMRecordDB.Uid(R_ID) Is Nothing OrElse CLng(Value("SELECT count(*) FROM records WHERE [R_ID] = ?::uuid", PMRecordDB.Uid(R_ID))) = 0 Then
                    Return Fail("Record '" & R_ID & "' does not exist.")
                End If
                If SearchD_ID(SearchID) Is Nothing Then Return Fail("Search " & SearchID & " does not exist.")
                If Exec("DELETE FROM search_values WHERE [SearchID] = ? AND [F_ID] IN (" & CodedFields & ")", SearchID, PMRecordDB.Uid(R_ID)) <> 0 Then Return 1
                Return Exec("INSERT INTO search_values ([SearchID], [F_ID], [Value1], [Value2]) " &
                            "SELECT ?, f.[F_ID], cd.[CD_ID]::text, '' FROM fields f " &
                            "JOIN record_values rv ON rv.[R_ID] = ?::uuid AND rv.[Tag] = f.[Tag] " &
                            "JOIN codes cd ON cd.[CT_ID] = f.[CT_ID] AND upper(cd.[Code]) = ANY (string_to_array(upper(rv.[Value]), ';')) " &
                            "WHERE f.[F_ID] IN (" & CodedFields & ")",
                            SearchID, PMRecordDB.Uid(R_ID), PMRecordDB.Uid(R_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Runs a database's default-search function ProcName(search_id) on the search; no name, nothing to do.</summary>
        Public Function SetDefaultSearch(ByVal ProcName As String, ByVal SearchID As Integer) As Integer
            If Len(Trim(If(ProcName, ""))) = 0 Then Return 0
            If Not PMRecordDB.IsProcName(Trim(ProcName)) Then Return Fail("'" & ProcName & "' is not a function name.")
            Return Exec("SELECT " & Trim(ProcName) & "(?::int)", SearchID)
        End Function

        ''' <summary>Runs a search mode's default-search function ProcName(search_id, d_id) on the search.</summary>
        Public Function SetDefaultSearchMode(ByVal ProcName As String, ByVal SearchID As Integer, ByVal D_ID As String) As Integer
            If Len(Trim(If(ProcName, ""))) = 0 Then Return 0
            If Not PMRecordDB.IsProcName(Trim(ProcName)) Then Return Fail("'" & ProcName & "' is not a function name.")
            Return Exec("SELECT " & Trim(ProcName) & "(?::int, ?::uuid)", SearchID, PMRecordDB.Uid(D_ID))
        End Function

        ''' <summary>Logs that the search ran (table log, action "Search", its criteria as the reason).</summary>
        Public Function LogInsert(ByVal SearchID As Integer) As Integer
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim Count As Integer
            Dim Parts As New List(Of String)
            Try
                If SearchD_ID(SearchID) Is Nothing Then Return Fail("Search " & SearchID & " does not exist.")
                If Query("SELECT f.[Tag], coalesce(cd.[Code], sv.[Value1]), sv.[Value2] FROM search_values sv JOIN fields f ON f.[F_ID] = sv.[F_ID] " &
                         "LEFT JOIN codes cd ON cd.[CD_ID]::text = sv.[Value1] WHERE sv.[SearchID] = ? ORDER BY f.[D_ID], f.[Position], sv.[SV_ID]",
                         Columns, Data, Count, SearchID) <> 0 Then Return 1
                For i As Integer = 0 To Count - 1
                    Parts.Add(Data(i * 3) & "=" & Data(i * 3 + 1) & If(Data(i * 3 + 2) <> "", ".." & Data(i * 3 + 2), ""))
                Next
                Return Exec("INSERT INTO log ([Site], [UserName], [Action], [O_ID], [Reason]) VALUES (?, ?, 'Search', ?, ?)",
                            If(Site, ""), If(UserName, ""), CStr(SearchID), Join(Parts.ToArray(), "; "))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function
    End Class

End Namespace
