' Stand-in for the outside library PMSearchCDB (see README): written from its callers in src/.
' clsPMSearchCDB runs a custom search: SearchProc names a SQL function (search_id int, c_id text)
' returning rows with at least O_ID and ObjectCategoryCode (see custom_searches, search_newest_first).
' RetrieveObjFirst runs it and gives the first row; RetrieveObjNext gives the following rows. The
' object keeps its rows, so it can live in the session between pages.

Namespace PMSearchCDB

    Public Class clsPMSearchCDB
        Inherits Global.DB.PMTable

        Private m_Data() As String
        Private m_Width As Integer
        Private m_Count As Integer
        Private m_Row As Integer

        Private Function Run(ByVal SearchID As Integer, ByVal C_ID As String, ByVal SearchProc As String, ByRef Columns() As String) As Integer
            m_Count = 0
            m_Row = 0
            If Not PMRecordDB.IsProcName(Trim(If(SearchProc, ""))) Then Return Fail("'" & SearchProc & "' is not a custom search function.")
            Dim Category As String = If(PMRecordDB.Uid(C_ID), "")
            If Query("SELECT * FROM " & Trim(SearchProc) & "(?::int, ?::text)", Columns, m_Data, m_Count, SearchID, Category) <> 0 Then Return 1
            m_Width = UBound(Columns)
            Return 0
        End Function

        Private Sub NextRow(ByRef Data() As String, ByRef Found As Boolean)
            Found = m_Row < m_Count
            If Found Then
                ReDim Data(m_Width)
                Array.Copy(m_Data, m_Row * m_Width, Data, 0, m_Width)
                m_Row += 1
            End If
        End Sub

        ''' <summary>Runs the custom search; Data gets its first row (Found False when there is none).</summary>
        Public Function RetrieveObjFirst(ByVal SearchID As Integer, ByVal C_ID As String, ByVal CustomSearchID As String, ByVal SearchProc As String, ByRef Columns() As String, ByRef Data() As String, ByRef Found As Boolean) As Integer
            Found = False
            If Run(SearchID, C_ID, SearchProc, Columns) <> 0 Then Return 1
            NextRow(Data, Found)
            Return 0
        End Function

        ''' <summary>RetrieveObjFirst that also gives each column's longest value in ColSizes.</summary>
        Public Function RetrieveObjFirstCols(ByVal SearchID As Integer, ByVal C_ID As String, ByVal CustomSearchID As String, ByVal SearchProc As String, ByRef Columns() As String, ByRef Data() As String, ByRef ColSizes() As Integer, ByRef Found As Boolean) As Integer
            Found = False
            If Run(SearchID, C_ID, SearchProc, Columns) <> 0 Then Return 1
            ReDim ColSizes(m_Width)
            For i As Integer = 0 To m_Count * m_Width - 1
                ColSizes(i Mod m_Width) = Math.Max(ColSizes(i Mod m_Width), Len(m_Data(i)))
            Next
            NextRow(Data, Found)
            Return 0
        End Function

        ''' <summary>The next row of the custom search (Found False at the end).</summary>
        Public Function RetrieveObjNext(ByRef Data() As String, ByRef Found As Boolean) As Integer
            Found = False
            If m_Data Is Nothing Then Return Fail("The custom search has not been run.")
            NextRow(Data, Found)
            Return 0
        End Function
    End Class

End Namespace
