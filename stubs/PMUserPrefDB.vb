' Stand-in for the outside library PMUserPrefDB (see README): user preferences (table
' user_preferences), written from its callers in src/ (Lineup, Options). A user without a row of his
' own gets the default row (U_ID NULL). PMUserPrefDB.clsUserPref is the project's clsUserPref.

Namespace PMUserPrefDB

    Public Class clsPMUserPrefDB
        Inherits Global.DB.PMTable

        Private m_UP_ID As String = ""

        Private Const PREF_COLUMNS As String = "SELECT [UP_ID], [U_ID], [Review_Left_Click], [Review_Right_Click], [Lineup_Left_Click], [Lineup_Right_Click], " &
            "[Review_Rows], [Review_Columns], [Lineup_Rows], [Lineup_Columns], [TopReturn], [ObjectCategoryCode], [CheckLink], [ImageType], [Language] " &
            "FROM user_preferences "

        ''' <summary>Finds the preferences of UserName: his own row, else the default row.</summary>
        Public Function Fill() As Integer
            Try
                Dim oUser As Object = Value("SELECT [U_ID] FROM users WHERE upper([UserName]) = upper(?)", UserName)
                If oUser Is Nothing Then Return Fail("User " & UserName & " is not registered.")
                Dim oPref As Object = Value("SELECT [UP_ID] FROM user_preferences WHERE [U_ID] = ? OR [U_ID] IS NULL ORDER BY [U_ID] NULLS LAST LIMIT 1", Text(oUser))
                If oPref Is Nothing Then Return Fail("No user preferences are defined.")
                m_UP_ID = Text(oPref)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>The preferences found by Fill (one row).</summary>
        Public Function Retrieve(ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            If Len(m_UP_ID) = 0 Then Return Fail("Fill must find the preferences first.")
            Return Query(PREF_COLUMNS & "WHERE [UP_ID] = ?", Columns, Data, Count, m_UP_ID)
        End Function

        ''' <summary>Saves the preferences of UserName (his own row, created or replaced); UP_ID returns its id.</summary>
        Public Function InsertEx2(ByVal ReviewLeftClick As String, ByVal ReviewRightClick As String, ByVal LineupLeftClick As String, ByVal LineupRightClick As String,
                                  ByVal ReviewRows As Integer, ByVal ReviewCols As Integer, ByVal LineupRows As Integer, ByVal LineupCols As Integer,
                                  ByVal SearchType As Integer, ByVal ImgCategory As String, ByVal ImageType As Integer, ByVal Language As String,
                                  ByRef UP_ID As String) As Integer
            Try
                Dim oUser As Object = Value("SELECT [U_ID] FROM users WHERE upper([UserName]) = upper(?)", UserName)
                If oUser Is Nothing Then Return Fail("User " & UserName & " is not registered.")
                UP_ID = Text(Value("INSERT INTO user_preferences ([U_ID], [Review_Left_Click], [Review_Right_Click], [Lineup_Left_Click], [Lineup_Right_Click], " &
                    "[Review_Rows], [Review_Columns], [Lineup_Rows], [Lineup_Columns], [TopReturn], [ObjectCategoryCode], [ImageType], [Language]) " &
                    "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?) ON CONFLICT ([U_ID]) DO UPDATE SET " &
                    "[Review_Left_Click] = EXCLUDED.[Review_Left_Click], [Review_Right_Click] = EXCLUDED.[Review_Right_Click], " &
                    "[Lineup_Left_Click] = EXCLUDED.[Lineup_Left_Click], [Lineup_Right_Click] = EXCLUDED.[Lineup_Right_Click], " &
                    "[Review_Rows] = EXCLUDED.[Review_Rows], [Review_Columns] = EXCLUDED.[Review_Columns], [Lineup_Rows] = EXCLUDED.[Lineup_Rows], " &
                    "[Lineup_Columns] = EXCLUDED.[Lineup_Columns], [TopReturn] = EXCLUDED.[TopReturn], " &
                    "[ObjectCategoryCode] = EXCLUDED.[ObjectCategoryCode], [ImageType] = EXCLUDED.[ImageType], [Language] = EXCLUDED.[Language] " &
                    "RETURNING [UP_ID]", Text(oUser), If(ReviewLeftClick, ""), If(ReviewRightClick, ""), If(LineupLeftClick, ""), If(LineupRightClick, ""),
                    ReviewRows, ReviewCols, LineupRows, LineupCols, SearchType, If(ImgCategory, ""), ImageType, If(Language, "English")))
                m_UP_ID = UP_ID
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function UpdateCheckLink(ByVal UP_ID As String, ByVal CheckLink As Integer) As Integer
            Return Exec("UPDATE user_preferences SET [CheckLink] = ? WHERE [UP_ID] = ?", CheckLink, UP_ID)
        End Function
    End Class

End Namespace
