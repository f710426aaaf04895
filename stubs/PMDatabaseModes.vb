' Stand-in for the outside library PMDatabaseModes (see README): the database modes held in memory
' (Session "DatabaseModes"), written from its callers in src/ (Logon fills it from
' PMDatabaseModesDB.RetrieveAll, Lineup asks it). Not a table class.

Namespace PMDatabaseModes

    Public Class clsPMDatabaseMode
        Public LastError As String = ""

        ' SM_ID -> the D_IDs (normalised) that mode may search; a mode not listed may search every database
        Private ReadOnly m_Modes As New Dictionary(Of String, HashSet(Of String))

        ''' <summary>Takes the rows of PMDatabaseModesDB.RetrieveAll (columns SM_ID, D_ID, Disabled).</summary>
        Public Function Init(ByVal Columns() As String, ByVal Data() As String, ByVal Count As Integer) As Integer
            m_Modes.Clear()
            If Count <= 0 Then Return 0
            Dim nStride As Integer = UBound(Columns)
            Dim iSM As Integer = Array.IndexOf(Columns, "SM_ID"), iD As Integer = Array.IndexOf(Columns, "D_ID")
            Dim iDisabled As Integer = Array.IndexOf(Columns, "Disabled")
            If iSM < 0 OrElse iD < 0 Then
                LastError = "Column SM_ID or D_ID not found in the database modes."
                Return 1
            End If
            For nRow As Integer = 0 To Count - 1
                Dim nBase As Integer = nRow * nStride
                Dim sSM As String = Key(Data(nBase + iSM))
                If Not m_Modes.ContainsKey(sSM) Then m_Modes(sSM) = New HashSet(Of String)
                If iDisabled < 0 OrElse Data(nBase + iDisabled) <> "1" Then m_Modes(sSM).Add(Key(Data(nBase + iD)))
            Next
            Return 0
        End Function

        ''' <summary>True when mode SM_ID may search database D_ID ("0", no mode, may search all).</summary>
        Public Function IsAllowed(ByVal D_ID As String, ByVal SM_ID As String) As Boolean
            Dim oAllowed As HashSet(Of String) = Nothing
            If Not m_Modes.TryGetValue(Key(SM_ID), oAllowed) Then Return True
            Return oAllowed.Contains(Key(D_ID))
        End Function

        Private Shared Function Key(ByVal Id As String) As String
            Return UCase(Trim(If(Id, ""))).Trim("{"c, "}"c)
        End Function
    End Class

End Namespace
