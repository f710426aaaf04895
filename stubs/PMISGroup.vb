' Stand-in for the outside library PMISGroup (see README): written from its callers in src/.
' clsPMISGroup stands in for the index server: it serves a criteria search (PMSearchDB's tables and
' SQL functions) as a cursor kept in the session. Calculate* fixes the result list and counts it;
' Last gives the first (best) entry, Prev each following one, "" at the end.

Namespace PMISGroup

    Public Class clsPMISGroup
        Inherits Global.DB.PMTable

        Public D_ID As String = ""

        Private m_Ids As New List(Of String)
        Private m_Categories As New List(Of String)
        Private m_Position As Integer = -1

        ''' <summary>Checks that database D_ID exists.</summary>
        Public Function Init() As Integer
            Try
                If PMRecordDB.Uid(D_ID) Is Nothing Then Return Fail("Database id '" & D_ID & "' is not valid.")
                If CLng(Value("SELECT count(*) FROM databases WHERE [D_ID] = ?::uuid", PMRecordDB.Uid(D_ID))) = 0 Then
                    Return Fail("Database '" & D_ID & "' does not exist.")
                End If
                m_Ids.Clear()
                m_Categories.Clear()
                m_Position = -1
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function Count(ByVal Sql As String, ByVal ParamArray Args() As Object) As Integer
            Return CInt(Value(Sql, Args))
        End Function

        ''' <summary>Loads the search's matching objects (category: a code or C_ID; both "" = all) as the cursor.</summary>
        Private Function LoadObjects(ByVal SearchID As Integer, ByVal CategoryCode As String, ByVal C_ID As String, ByRef Universe As Integer, ByRef Matches As Integer) As Integer
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim n As Integer
            Dim Category As String = ""
            Try
                If PMRecordDB.Uid(C_ID) IsNot Nothing Then
                    Category = PMRecordDB.Uid(C_ID)
                ElseIf PMRecordDB.Uid(CategoryCode) IsNot Nothing Then
                    Category = PMRecordDB.Uid(CategoryCode)
                ElseIf Len(Trim(If(CategoryCode, ""))) > 0 Then
                    Dim c As Object = Value("SELECT [C_ID] FROM object_categories WHERE upper([Code]) = upper(?) ORDER BY [SI_ID] NULLS LAST LIMIT 1", Trim(CategoryCode))
                    If c Is Nothing Then Return Fail("Image category '" & CategoryCode & "' does not exist.")
                    Category = PMRecordDB.Uid(Text(c))
                End If
                If Query("SELECT [O_ID], [ObjectCategoryCode] FROM search_objects(?::int, ?::text)", Columns, Data, n, SearchID, Category) <> 0 Then Return 1
                m_Ids.Clear()
                m_Categories.Clear()
                For i As Integer = 0 To n - 1
                    m_Ids.Add(Data(i * 2))
                    m_Categories.Add(Data(i * 2 + 1))
                Next
                m_Position = -1
                Matches = n
                Universe = Count("SELECT count(*) FROM objects WHERE [D_ID] = ?::uuid AND (? = '' OR [C_ID]::text = ?)",
                                 PMRecordDB.Uid(D_ID), Category, Category)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Matching objects of one image category: Universe = the database's objects of that category.</summary>
        Public Function CalculateCategory(ByVal SearchID As Integer, ByVal CategoryCode As String, ByVal C_ID As String, ByRef Universe As Integer, ByRef Matches As Integer) As Integer
            Return LoadObjects(SearchID, CategoryCode, C_ID, Universe, Matches)
        End Function

        ''' <summary>Matching objects of every category: Universe = the database's objects.</summary>
        Public Function CalculateImage(ByVal SearchID As Integer, ByRef Universe As Integer, ByRef Matches As Integer) As Integer
            Return LoadObjects(SearchID, "", "", Universe, Matches)
        End Function

        ''' <summary>Matching records (walked with LastRecord/PrevRecord): Universe = the database's records.</summary>
        Public Function Calculate(ByVal SearchID As Integer, ByRef Universe As Integer, ByRef Matches As Integer) As Integer
            Dim Columns() As String = Nothing
            Dim Data() As String = Nothing
            Dim n As Integer
            Try
                If Query("SELECT r.[RecNo] FROM search_records(?::int) m JOIN records r ON r.[R_ID] = m.[R_ID] ORDER BY r.[DT_Created], r.[RecNo]",
                         Columns, Data, n, SearchID) <> 0 Then Return 1
                m_Ids.Clear()
                m_Categories.Clear()
                For i As Integer = 0 To n - 1
                    m_Ids.Add(Data(i))
                    m_Categories.Add("")
                Next
                m_Position = -1
                Matches = n
                Universe = Count("SELECT count(*) FROM records WHERE [D_ID] = ?::uuid", PMRecordDB.Uid(D_ID))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function Move(ByVal Position As Integer, ByRef Id As String, ByRef Category As String) As Integer
            m_Position = Math.Min(Position, m_Ids.Count)
            If m_Position < m_Ids.Count Then
                Id = m_Ids(m_Position)
                Category = m_Categories(m_Position)
            Else
                Id = ""
                Category = ""
            End If
            Return 0
        End Function

        ''' <summary>The first entry (O_ID and its category code); "" when there is none.</summary>
        Public Function Last(ByRef O_ID As String, ByRef ImageCategory As String) As Integer
            Return Move(0, O_ID, ImageCategory)
        End Function

        ''' <summary>The entry after the one given last; "" at the end.</summary>
        Public Function Prev(ByRef O_ID As String, ByRef ImageCategory As String) As Integer
            Return Move(m_Position + 1, O_ID, ImageCategory)
        End Function

        ''' <summary>The first matching record's number (RecNo) after Calculate; 0 when there is none.</summary>
        Public Function LastRecord(ByRef RecordNumber As Integer) As Integer
            Dim Id As String = ""
            Move(0, Id, "")
            RecordNumber = If(Id = "", 0, CInt(Id))
            Return 0
        End Function

        ''' <summary>The next matching record's number; 0 at the end.</summary>
        Public Function PrevRecord(ByRef RecordNumber As Integer) As Integer
            Dim Id As String = ""
            Move(m_Position + 1, Id, "")
            RecordNumber = If(Id = "", 0, CInt(Id))
            Return 0
        End Function
    End Class

End Namespace
