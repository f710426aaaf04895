' Stand-in for the outside library PMSearchModesDB (see README): search/lineup modes (table
' search_modes), written from its callers in src/ (Logon, Lineup, modLineupFunctions). SM_ID is a
' number; the pages use "0" for "no mode".

Namespace PMSearchModesDB

    Public Class clsPMSearchModesDB
        Inherits Global.DB.PMTable

        Private Const MODE_COLUMNS As String = "SELECT [SM_ID], [ModeDesc], [Disabled], [ReviewDrag], [ReviewDataImg], [ReviewData], [ReviewZoom], " &
            "[ReviewOther], [ReviewLinked], [ReviewInsertRandom], [ReviewInsertPosition], [ReviewInsertCandRandom], [ReviewInsertCandSimilar], " &
            "[ReviewSimilar], [ReviewPrint], [LineupDrag], [LineupDataImg], [LineupData], [LineupZoom], [LineupOther], [LineupLinked], " &
            "[LineupCrop], [LineupRemove], [LineupMark], [LineupSimilar], [LineupPrint], [AllowDups], [RandomDrag], [Update], [LineupSize], " &
            "[Rows], [Cols], [RequireFull], [RandomizeFinal], [BGColor], [Identifier], [Description], [Delete], [Narrative], [Save], [SaveAs], " &
            "[WitnessRow], [WitnessCol], [SearchProc], [SaveSearch], [AllowOnlyOneCandidate], [SI_ID], [Position] FROM search_modes "

        ''' <summary>The modes of site SI_ID and those of every site, in their order (disabled ones too, flagged).</summary>
        Public Function RetrieveTopUser(ByVal SI_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return Query(MODE_COLUMNS & "WHERE [SI_ID] IS NULL OR [SI_ID] = ? ORDER BY [Position], [SM_ID]", Columns, Data, Count, SI_ID)
        End Function

        Public Function RetrieveById(ByVal SM_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            If Not IsNumeric(SM_ID) Then Return Fail("Invalid search mode id: " & SM_ID & ".")
            Return Query(MODE_COLUMNS & "WHERE [SM_ID] = ?", Columns, Data, Count, CInt(SM_ID))
        End Function
    End Class

End Namespace
