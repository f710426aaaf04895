' Stand-in for the outside library PMFRDB (see README): written from its callers in src/.
' The facial-recognition case store: cases (FR sessions), sharing, case fields, probes, queued face
' searches and their results, data filters, combined and marked results, messages, watch list,
' lineups made from a case and the hand-off rows of the desktop enhancement tool.
' The face matching itself is PMFaceFind.FaceMatcher.
Imports System.Data.Odbc
Imports System.Globalization
Imports PMFaceFind

Namespace PMFRDB

    Public Class clsPMFRDB
        Inherits Global.DB.PMTable

        Private Const StatusNew As String = "NEW"
        Private Const StatusRequested As String = "SEARCH REQUESTED"
        Private Const StatusStarted As String = "SEARCH STARTED"
        Private Const StatusCompleted As String = "SEARCH COMPLETED"
        Private Const StatusFailed As String = "SEARCH FAILED"
        ' a search left "started" longer than this is taken up again
        Private Const StaleStart As String = "interval '5 minutes'"

        Private Const NotRemoved As String = "NOT EXISTS (SELECT 1 FROM fr_removed_images x WHERE x.[SS_ID] = {0}.[SS_ID] AND x.[O_ID] = {1}.[O_ID])"

        ' ---------------------------------------------------------------- cases

        ''' <summary>Creates a case owned by UserName; returns its number and its SS_ID.</summary>
        Public Function SessionCreate(ByRef Id As Integer, ByRef SS_ID As String) As Integer
            Try
                Dim sU_ID As String = UserId(UserName)
                If sU_ID Is Nothing Then Return Fail("The user '" & UserName & "' is not known.")
                Dim oRow As DataRow = FRCommon.Table(Me, "INSERT INTO fr_sessions ([U_ID], [Site]) VALUES (CAST(? AS uuid), ?) RETURNING [SS_ID], [Id]",
                                                    sU_ID, FRCommon.Nz(Site)).Rows(0)
                SS_ID = Text(oRow("SS_ID"))
                Id = CInt(oRow("Id"))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function SessionUpdate(ByVal SS_ID As String, ByVal Description As String) As Integer
            Return SetSessionField(SS_ID, "Description", FRCommon.Nz(Description))
        End Function

        Public Function SessionHide(ByVal SS_ID As String) As Integer
            Return SetSessionField(SS_ID, "Hidden", 1)
        End Function

        Public Function SessionUnHide(ByVal SS_ID As String) As Integer
            Return SetSessionField(SS_ID, "Hidden", 0)
        End Function

        ''' <summary>Deletes a case with its probes, filters, results and shares.</summary>
        Public Function SessionDelete(ByVal SS_ID As String) As Integer
            Try
                If FRCommon.Affected(Me, "DELETE FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", Sid(SS_ID)) = 0 Then
                    Return Fail("The session was not found.")
                End If
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function SetIPS(ByVal SS_ID As String, ByVal IPS As Integer) As Integer
            Return SetSessionField(SS_ID, "IPS", If(IPS <> 0, 1, 0))
        End Function

        Public Function GetIPS(ByVal SS_ID As String, ByRef IPS As Integer) As Integer
            Dim oValue As Object = Nothing
            Dim rc As Integer = GetSessionField(SS_ID, "IPS", oValue)
            If rc = 0 Then IPS = CInt(oValue)
            Return rc
        End Function

        Public Function SetSecondaryDesc(ByVal SS_ID As String, ByVal SecondaryDesc As String) As Integer
            Return SetSessionField(SS_ID, "SecondaryDesc", FRCommon.Nz(SecondaryDesc))
        End Function

        Public Function GetSecondaryDesc(ByVal SS_ID As String, ByRef SecondaryDesc As String) As Integer
            Dim oValue As Object = Nothing
            Dim rc As Integer = GetSessionField(SS_ID, "SecondaryDesc", oValue)
            If rc = 0 Then SecondaryDesc = CStr(oValue)
            Return rc
        End Function

        Public Function SetInvestigativeLead(ByVal SS_ID As String, ByVal InvestigativeLead As Integer) As Integer
            Return SetSessionField(SS_ID, "InvestigativeLead", InvestigativeLead)
        End Function

        Public Function GetInvestigativeLead(ByVal SS_ID As String, ByRef InvestigativeLead As Integer) As Integer
            Dim oValue As Object = Nothing
            Dim rc As Integer = GetSessionField(SS_ID, "InvestigativeLead", oValue)
            If rc = 0 Then InvestigativeLead = CInt(oValue)
            Return rc
        End Function

        Public Function SetRequestAgency(ByVal SS_ID As String, ByVal RequestAgency As String) As Integer
            Return SetSessionField(SS_ID, "RequestAgency", FRCommon.Nz(RequestAgency))
        End Function

        Public Function GetRequestAgency(ByVal SS_ID As String, ByRef RequestAgency As String) As Integer
            Dim oValue As Object = Nothing
            Dim rc As Integer = GetSessionField(SS_ID, "RequestAgency", oValue)
            If rc = 0 Then RequestAgency = CStr(oValue)
            Return rc
        End Function

        Public Function SetRequester(ByVal SS_ID As String, ByVal Requester As String) As Integer
            Return SetSessionField(SS_ID, "Requester", FRCommon.Nz(Requester))
        End Function

        Public Function GetRequester(ByVal SS_ID As String, ByRef Requester As String) As Integer
            Dim oValue As Object = Nothing
            Dim rc As Integer = GetSessionField(SS_ID, "Requester", oValue)
            If rc = 0 Then Requester = CStr(oValue)
            Return rc
        End Function

        ''' <summary>
        ''' The cases list: visible (not hidden) cases. UserName given: the cases of that user, and with
        ''' IncludeShared = 1 also those shared with that user. Id, Description (part of it), and the
        ''' creation dates narrow it further. Columns SS_ID, Id, ProbeO_ID (first probe), Description,
        ''' DateTimeCreated, UserName (owner), ReadOnly ("1" = not owned by the signed-on user).
        ''' </summary>
        Public Function SessionRetrieveAdvExEx(ByVal UserName As String, ByVal Id As String, ByVal Description As String, ByVal DTStart As String, ByVal DTEnd As String, ByVal IncludeShared As Integer,
                                               ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return ListSessions(UserName, Id, Description, DTStart, DTEnd, IncludeShared, 0, "", "", "", "", Columns, Data, Count)
        End Function

        ''' <summary>As SessionRetrieveAdvExEx, for the hidden (deleted) cases.</summary>
        Public Function SessionRetrieveAdvExExD(ByVal UserName As String, ByVal Id As String, ByVal Description As String, ByVal DTStart As String, ByVal DTEnd As String, ByVal IncludeShared As Integer,
                                                ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return ListSessions(UserName, Id, Description, DTStart, DTEnd, IncludeShared, 1, "", "", "", "", Columns, Data, Count)
        End Function

        ''' <summary>As SessionRetrieveAdvExEx, also narrowed by the case fields given (empty = any).</summary>
        Public Function SessionRetrieveAdvExExExEx(ByVal UserName As String, ByVal Id As String, ByVal Description As String, ByVal DTStart As String, ByVal DTEnd As String, ByVal IncludeShared As Integer,
                                                   ByVal SecondaryDesc As String, ByVal InvestigativeLead As String, ByVal RequestAgency As String, ByVal Requester As String,
                                                   ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return ListSessions(UserName, Id, Description, DTStart, DTEnd, IncludeShared, 0, SecondaryDesc, InvestigativeLead, RequestAgency, Requester, Columns, Data, Count)
        End Function

        ''' <summary>As SessionRetrieveAdvExExExEx, for the hidden (deleted) cases.</summary>
        Public Function SessionRetrieveAdvExExExExD(ByVal UserName As String, ByVal Id As String, ByVal Description As String, ByVal DTStart As String, ByVal DTEnd As String, ByVal IncludeShared As Integer,
                                                    ByVal SecondaryDesc As String, ByVal InvestigativeLead As String, ByVal RequestAgency As String, ByVal Requester As String,
                                                    ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Return ListSessions(UserName, Id, Description, DTStart, DTEnd, IncludeShared, 1, SecondaryDesc, InvestigativeLead, RequestAgency, Requester, Columns, Data, Count)
        End Function

        Private Function ListSessions(ByVal ForUser As String, ByVal Id As String, ByVal Description As String, ByVal DTStart As String, ByVal DTEnd As String, ByVal IncludeShared As Integer, ByVal Hidden As Integer,
                                      ByVal SecondaryDesc As String, ByVal InvestigativeLead As String, ByVal RequestAgency As String, ByVal Requester As String,
                                      ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Dim sSql As String = "SELECT s.[SS_ID], s.[Id], " &
                    "(SELECT p.[O_ID] FROM fr_probes p WHERE p.[SS_ID] = s.[SS_ID] ORDER BY p.[Position], p.[DT_Created] LIMIT 1) AS [ProbeO_ID], " &
                    "s.[Description], s.[DT_Created] AS [DateTimeCreated], u.[UserName], " &
                    "CASE WHEN upper(u.[UserName]) = upper(?) THEN 0 ELSE 1 END AS [ReadOnly] " &
                    "FROM fr_sessions s JOIN users u ON u.[U_ID] = s.[U_ID] WHERE s.[Hidden] = ?"
                Dim oArgs As New List(Of Object) From {FRCommon.Nz(UserName), Hidden}
                If Len(Trim(ForUser)) > 0 Then
                    sSql &= " AND (upper(u.[UserName]) = upper(?) OR (? = 1 AND EXISTS (SELECT 1 FROM fr_shared_users su JOIN users su_u ON su_u.[U_ID] = su.[U_ID] " &
                            "WHERE su.[SS_ID] = s.[SS_ID] AND upper(su_u.[UserName]) = upper(?))))"
                    oArgs.AddRange(New Object() {Trim(ForUser), IncludeShared, Trim(ForUser)})
                End If
                If Len(Trim(Id)) > 0 Then
                    If Not IsNumeric(Id) Then Return Fail("The identifier must be a number.")
                    sSql &= " AND s.[Id] = ?"
                    oArgs.Add(CInt(Id))
                End If
                If Len(Trim(Description)) > 0 Then
                    sSql &= " AND s.[Description] ILIKE ?"
                    oArgs.Add(FRCommon.Contains(Trim(Description)))
                End If
                If Len(Trim(DTStart)) > 0 Then
                    sSql &= " AND s.[DT_Created] >= ?"
                    oArgs.Add(CDate(DTStart))
                End If
                If Len(Trim(DTEnd)) > 0 Then
                    sSql &= " AND s.[DT_Created] <= ?"
                    oArgs.Add(CDate(DTEnd))
                End If
                If Len(Trim(SecondaryDesc)) > 0 Then
                    sSql &= " AND s.[SecondaryDesc] ILIKE ?"
                    oArgs.Add(FRCommon.Contains(Trim(SecondaryDesc)))
                End If
                If IsNumeric(InvestigativeLead) Then
                    sSql &= " AND s.[InvestigativeLead] = ?"
                    oArgs.Add(CInt(InvestigativeLead))
                End If
                If Len(Trim(RequestAgency)) > 0 Then
                    sSql &= " AND s.[RequestAgency] ILIKE ?"
                    oArgs.Add(FRCommon.Contains(Trim(RequestAgency)))
                End If
                If Len(Trim(Requester)) > 0 Then
                    sSql &= " AND s.[Requester] ILIKE ?"
                    oArgs.Add(FRCommon.Contains(Trim(Requester)))
                End If
                Return Query(sSql & " ORDER BY s.[DT_Created] DESC, s.[Id] DESC", Columns, Data, Count, oArgs.ToArray())
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' One case for SessionDisplay and Searching, after carrying out its queued searches. One row a
        ''' probe and result set: first the face match of the probe, then each data filter of the case;
        ''' a case without probes gives one row with the case columns only. Each row carries the first 5
        ''' results not removed from review (RESULTO_ID1..5 with R_ID, D_ID, Score, Hide).
        ''' </summary>
        Public Function SessionRetrieve(ByVal SS_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Dim oNames As New List(Of String) From {"SESSION_ID", "SESSION_DESC", "SESSION_U_ID", "PROBE_O_ID", "PROBE_FP_ID", "PROBE_SEARCH_ID",
                    "PROBE_PROBE_ROW", "PROBE_ROW_COUNT", "PROBE_STATUS", "COMMENT", "DATAFILTER_DF_ID", "DATAFILTER_LINKED_DF_ID", "DATAFILTER_DESC",
                    "DATAFILTER_Prefilter", "ResultType"}
                For i As Integer = 1 To 5
                    oNames.AddRange({"RESULTO_ID" & i, "RESULTR_ID" & i, "RESULTD_ID" & i, "RESULTScore" & i, "Hide" & i})
                Next
                Columns = FRCommon.ColumnArray(oNames)
                Data = New String() {}
                Count = 0
                Dim sSS_ID As String = Sid(SS_ID)

                RunQueuedSearches(sSS_ID)

                Dim oCase As DataTable = FRCommon.Table(Me, "SELECT [Id], [Description], [U_ID] FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID)
                If oCase.Rows.Count = 0 Then Return 0
                Dim oProbes As DataTable = FRCommon.Table(Me, "SELECT p.[FP_ID], p.[O_ID], p.[Comment], " &
                    "(SELECT [SEARCH_ID] FROM fr_searches s WHERE s.[FP_ID] = p.[FP_ID] ORDER BY [SEARCH_ID] DESC LIMIT 1) AS [SEARCH_ID], " &
                    "(SELECT [Status] FROM fr_searches s WHERE s.[FP_ID] = p.[FP_ID] ORDER BY [SEARCH_ID] DESC LIMIT 1) AS [Status] " &
                    "FROM fr_probes p WHERE p.[SS_ID] = CAST(? AS uuid) ORDER BY p.[Position], p.[DT_Created]", sSS_ID)
                Dim oFilters As DataTable = FRCommon.Table(Me, "SELECT [DF_ID], [Description], [Prefilter] FROM fr_data_filters WHERE [SS_ID] = CAST(? AS uuid) ORDER BY [DT_Created], [DF_ID]", sSS_ID)
                Dim oTop As DataTable = FRCommon.Table(Me, "SELECT * FROM (SELECT r.[FP_ID], r.[DF_ID], r.[O_ID], r.[R_ID], r.[D_ID], r.[Score], " &
                    "row_number() OVER (PARTITION BY r.[FP_ID], r.[DF_ID] ORDER BY r.[Pos]) AS [N] " &
                    "FROM fr_results r JOIN fr_probes p ON p.[FP_ID] = r.[FP_ID] WHERE p.[SS_ID] = CAST(? AS uuid) AND r.[ResultType] = ? AND " &
                    String.Format(NotRemoved, "p", "r") & ") t WHERE [N] <= 5 ORDER BY [N]", sSS_ID, FaceMatcher.ResultType)

                Dim oRows As New List(Of String)
                Dim oHead As String() = {Text(oCase.Rows(0)("Id")), Text(oCase.Rows(0)("Description")), Text(oCase.Rows(0)("U_ID"))}
                If oProbes.Rows.Count = 0 Then
                    oRows.AddRange(oHead)
                    For i As Integer = oHead.Length To oNames.Count - 1
                        oRows.Add(If(oNames(i) = "ResultType" OrElse oNames(i) = "DATAFILTER_Prefilter", "0", ""))
                    Next
                    Count = 1
                End If
                For Each oProbe As DataRow In oProbes.Rows
                    Dim sFP_ID As String = Text(oProbe("FP_ID"))
                    Dim sStatus As String = If(IsDBNull(oProbe("Status")), StatusNew, CStr(oProbe("Status")))
                    ' the face match of the probe, then one row a data filter
                    Dim oSets As New List(Of String()) From {New String() {"", FaceMatcher.ResultTypeDesc, "0"}}
                    For Each oFilter As DataRow In oFilters.Rows
                        oSets.Add(New String() {Text(oFilter("DF_ID")), Text(oFilter("Description")), Text(oFilter("Prefilter"))})
                    Next
                    For iSet As Integer = 0 To oSets.Count - 1
                        oRows.AddRange(oHead)
                        oRows.AddRange({Text(oProbe("O_ID")), sFP_ID, Text(oProbe("SEARCH_ID")), CStr(iSet + 1), CStr(oSets.Count), sStatus, Text(oProbe("Comment")),
                                        oSets(iSet)(0), "", oSets(iSet)(1), oSets(iSet)(2), CStr(FaceMatcher.ResultType)})
                        Dim sDF_ID As String = oSets(iSet)(0)
                        Dim oTopRows() As DataRow = Array.FindAll(oTop.Select(), Function(r) Text(r("FP_ID")) = sFP_ID AndAlso Text(r("DF_ID")) = sDF_ID)
                        For i As Integer = 0 To 4
                            If i < oTopRows.Length Then
                                oRows.AddRange({Text(oTopRows(i)("O_ID")), Text(oTopRows(i)("R_ID")), Text(oTopRows(i)("D_ID")), Text(oTopRows(i)("Score")), "0"})
                            Else
                                oRows.AddRange({"", "", "", "", ""})
                            End If
                        Next
                        Count += 1
                    Next
                Next
                Data = oRows.ToArray()
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Messages of the searches of a case: Message, ResultTypeDesc, FP_ID.</summary>
        Public Function MessageRetrieve(ByVal SS_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT m.[Message], CASE m.[ResultType] WHEN " & FaceMatcher.ResultType & " THEN '" & FaceMatcher.ResultTypeDesc & "' ELSE '' END AS [ResultTypeDesc], " &
                             "m.[FP_ID] FROM fr_messages m WHERE m.[SS_ID] = CAST(? AS uuid) ORDER BY m.[MSG_ID]", Columns, Data, Count, Sid(SS_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- sharing

        ''' <summary>Lets the user U_ID view the case.</summary>
        Public Function SharedUser(ByVal SS_ID As String, ByVal U_ID As String) As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                If Not SessionExists(sSS_ID) Then Return Fail("The session was not found.")
                Dim sU_ID As String = FRCommon.IdText(U_ID, "U_ID")
                If FRCommon.Scalar(Me, "SELECT 1 FROM users WHERE [U_ID] = CAST(? AS uuid)", sU_ID) Is Nothing Then Return Fail("The user was not found.")
                Return Exec("INSERT INTO fr_shared_users ([SS_ID], [U_ID]) VALUES (CAST(? AS uuid), CAST(? AS uuid)) ON CONFLICT DO NOTHING", sSS_ID, sU_ID)
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function UnSharedUser(ByVal SS_ID As String, ByVal U_ID As String) As Integer
            Try
                Return Exec("DELETE FROM fr_shared_users WHERE [SS_ID] = CAST(? AS uuid) AND [U_ID] = CAST(? AS uuid)", Sid(SS_ID), FRCommon.IdText(U_ID, "U_ID"))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Users the case is shared with: UserName, FirstName, LastName, U_ID.</summary>
        Public Function SharedRetrieve(ByVal SS_ID As String, ByRef Columns() As String, ByRef Values() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT u.[UserName], u.[FirstName], u.[LastName], su.[U_ID] FROM fr_shared_users su JOIN users u ON u.[U_ID] = su.[U_ID] " &
                             "WHERE su.[SS_ID] = CAST(? AS uuid) ORDER BY u.[UserName]", Columns, Values, Count, Sid(SS_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- probes

        ''' <summary>Adds the image O_ID as the last probe of the case; FP_ID gets the new probe's id.</summary>
        Public Function ProbeAdd(ByVal SS_ID As String, ByVal O_ID As String, ByRef Message As String, ByRef FP_ID As String) As Integer
            Return AddProbe(SS_ID, O_ID, "", Message, FP_ID)
        End Function

        ''' <summary>As ProbeAdd, with a BMP copy BMP_O_ID of the image.</summary>
        Public Function ProbeAddBMP(ByVal SS_ID As String, ByVal O_ID As String, ByVal BMP_O_ID As String, ByRef Message As String, ByRef FP_ID As String) As Integer
            Return AddProbe(SS_ID, O_ID, BMP_O_ID, Message, FP_ID)
        End Function

        ''' <summary>Replaces the image of a probe (the original stays); its old results are dropped.</summary>
        Public Function ProbeEdit(ByVal FP_ID As String, ByVal O_ID As String) As Integer
            Return EditProbe(FP_ID, O_ID, Nothing)
        End Function

        Public Function ProbeEditBMP(ByVal FP_ID As String, ByVal O_ID As String, ByVal BMP_O_ID As String) As Integer
            Return EditProbe(FP_ID, O_ID, BMP_O_ID)
        End Function

        ''' <summary>Sets the eye positions of the probe's image.</summary>
        Public Function ProbeEyePositions(ByVal FP_ID As String, ByVal LeftEyeX As Integer, ByVal LeftEyeY As Integer, ByVal RightEyeX As Integer, ByVal RightEyeY As Integer) As Integer
            Try
                If FRCommon.Affected(Me, "UPDATE objects SET [LeftEyeX] = ?, [LeftEyeY] = ?, [RightEyeX] = ?, [RightEyeY] = ? " &
                                     "WHERE [O_ID] = (SELECT [O_ID] FROM fr_probes WHERE [FP_ID] = CAST(? AS uuid))",
                                     LeftEyeX, LeftEyeY, RightEyeX, RightEyeY, Fid(FP_ID)) = 0 Then Return Fail("The probe was not found.")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>One probe: FP_ID, SS_ID, the four image ids, the eye positions, Comment, Position.</summary>
        Public Function ProbeRetrieve(ByVal FP_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT p.[FP_ID], p.[SS_ID], p.[O_ID], p.[Original_O_ID], p.[BMP_O_ID], p.[Original_BMP_O_ID], " &
                             "o.[LeftEyeX], o.[LeftEyeY], o.[RightEyeX], o.[RightEyeY], p.[Comment], p.[Position] " &
                             "FROM fr_probes p JOIN objects o ON o.[O_ID] = p.[O_ID] WHERE p.[FP_ID] = CAST(? AS uuid)", Columns, Data, Count, Fid(FP_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Deletes a probe with its searches, results and messages.</summary>
        Public Function ProbeDelete(ByVal FP_ID As String) As Integer
            Try
                If FRCommon.Affected(Me, "DELETE FROM fr_probes WHERE [FP_ID] = CAST(? AS uuid)", Fid(FP_ID)) = 0 Then Return Fail("The probe was not found.")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Makes the probe the first of its case.</summary>
        Public Function SearchTopFP_ID(ByVal FP_ID As String) As Integer
            Try
                If FRCommon.Affected(Me, "UPDATE fr_probes SET [Position] = (SELECT min(q.[Position]) - 1 FROM fr_probes q WHERE q.[SS_ID] = fr_probes.[SS_ID]) " &
                                     "WHERE [FP_ID] = CAST(? AS uuid)", Fid(FP_ID)) = 0 Then Return Fail("The probe was not found.")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function SearchCommentFP_ID(ByVal FP_ID As String, ByVal Comment As String) As Integer
            Try
                If FRCommon.Affected(Me, "UPDATE fr_probes SET [Comment] = ? WHERE [FP_ID] = CAST(? AS uuid)", FRCommon.Nz(Comment), Fid(FP_ID)) = 0 Then
                    Return Fail("The probe was not found.")
                End If
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- searches

        ''' <summary>Queues a face search for each probe of the case not searched yet, and runs it.</summary>
        Public Function SearchTriggerAdd(ByVal SS_ID As String) As Integer
            Return QueueSearches(SS_ID, "'" & StatusRequested & "', '" & StatusStarted & "', '" & StatusCompleted & "'")
        End Function

        ''' <summary>Queues a face search for every probe of the case, and runs it.</summary>
        Public Function SearchTriggerAll(ByVal SS_ID As String) As Integer
            Return QueueSearches(SS_ID, "'" & StatusRequested & "', '" & StatusStarted & "'")
        End Function

        ' ---------------------------------------------------------------- results

        ''' <summary>
        ''' Results of a probe, best first, without the images removed from review: the face match
        ''' (DF_ID empty) or a data filter's. ResultType 0 = any type. Columns O_ID, Pos, Score, R_ID, D_ID.
        ''' </summary>
        Public Function ResultsRetrieveEx(ByVal FP_ID As String, ByVal DF_ID As String, ByVal ResultType As Integer, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                ' a page whose case went away asks with no probe: nothing to show
                Dim sFP_ID As String = If(FRCommon.IsId(FP_ID), FRCommon.IdText(FP_ID, "FP_ID"), Guid.Empty.ToString())
                Dim sSql As String = "SELECT r.[O_ID], r.[Pos], r.[Score], r.[R_ID], r.[D_ID] FROM fr_results r JOIN fr_probes p ON p.[FP_ID] = r.[FP_ID] " &
                    "WHERE r.[FP_ID] = CAST(? AS uuid) AND " & String.Format(NotRemoved, "p", "r")
                Dim oArgs As New List(Of Object) From {sFP_ID}
                If Len(Trim(FRCommon.Nz(DF_ID))) > 0 Then
                    sSql &= " AND r.[DF_ID] = CAST(? AS uuid)"
                    oArgs.Add(FRCommon.IdText(DF_ID, "DF_ID"))
                Else
                    sSql &= " AND r.[DF_ID] IS NULL"
                End If
                If ResultType > 0 Then
                    sSql &= " AND r.[ResultType] = ?"
                    oArgs.Add(ResultType)
                End If
                Return Query(sSql & " ORDER BY r.[Pos]", Columns, Data, Count, oArgs.ToArray())
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' Combines the results of the probes of a case at the minimum score Threshold (kept for later
        ''' searches of the case). The results combined are the data filters' when the case has filters,
        ''' else the face matches. Type 1: every image at or above the threshold; 2, 3, 4: the records
        ''' found (at or above it) for all probes, all but one, all but two.
        ''' </summary>
        Public Function CombineResultsCalculate(ByVal SS_ID As String, ByVal Threshold As Object) As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                Dim iThreshold As Integer = 0
                If Threshold IsNot Nothing AndAlso Not IsDBNull(Threshold) AndAlso Len(Trim(CStr(Threshold))) > 0 Then
                    If Not IsNumeric(Threshold) Then Return Fail("The threshold '" & CStr(Threshold) & "' is not a number.")
                    iThreshold = CInt(Threshold)
                End If
                If FRCommon.Affected(Me, "UPDATE fr_sessions SET [Threshold] = ? WHERE [SS_ID] = CAST(? AS uuid)", iThreshold, sSS_ID) = 0 Then
                    Return Fail("The session was not found.")
                End If
                Combine(sSS_ID, iThreshold)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Combined results of a case, type 1..4 (see CombineResultsCalculate): O_ID, Pos, Score, R_ID, D_ID.</summary>
        Public Function CombineResultsRetrieve(ByVal SS_ID As String, ByVal CombinedType As Integer, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT c.[O_ID], c.[Pos], c.[Score], c.[R_ID], c.[D_ID] FROM fr_combined_results c " &
                             "WHERE c.[SS_ID] = CAST(? AS uuid) AND c.[CombinedType] = ? AND " & String.Format(NotRemoved, "c", "c") & " ORDER BY c.[Pos]",
                             Columns, Data, Count, Sid(SS_ID), CombinedType)
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Images marked for review in a case, in the order marked: O_ID, Pos, Score, R_ID, D_ID.</summary>
        Public Function MarkedRetrieve(ByVal SS_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT m.[O_ID], row_number() OVER (ORDER BY m.[DT_Created], m.[O_ID]) AS [Pos], m.[Score], m.[R_ID], m.[D_ID] " &
                             "FROM fr_marked_images m WHERE m.[SS_ID] = CAST(? AS uuid) AND " & String.Format(NotRemoved, "m", "m") &
                             " ORDER BY m.[DT_Created], m.[O_ID]", Columns, Data, Count, Sid(SS_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Marks a result image for review; ErrorText gets the failure text ("" when done).</summary>
        Public Function MarkedInsert(ByVal SS_ID As String, ByVal O_ID As String, ByVal Score As String, ByVal R_ID As String, ByVal D_ID As String, ByRef ErrorText As String) As Integer
            Dim rc As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                If Not SessionExists(sSS_ID) Then
                    rc = Fail("The session was not found.")
                Else
                    rc = Exec("INSERT INTO fr_marked_images ([SS_ID], [O_ID], [R_ID], [D_ID], [Score], [UserName]) " &
                              "VALUES (CAST(? AS uuid), CAST(? AS uuid), CAST(NULLIF(?, '') AS uuid), CAST(NULLIF(?, '') AS uuid), ?, ?) " &
                              "ON CONFLICT ([SS_ID], [O_ID]) DO UPDATE SET [Score] = EXCLUDED.[Score], [R_ID] = EXCLUDED.[R_ID], [D_ID] = EXCLUDED.[D_ID]",
                              sSS_ID, FRCommon.IdText(O_ID, "O_ID"), FRCommon.OptionalId(R_ID, "R_ID"), FRCommon.OptionalId(D_ID, "D_ID"),
                              If(IsNumeric(Score), CInt(Score), 0), FRCommon.Nz(UserName))
                End If
            Catch ex As Exception
                rc = Fail(ex)
            End Try
            ErrorText = If(rc = 0, "", LastError)
            Return rc
        End Function

        Public Function MarkedDelete(ByVal SS_ID As String, ByVal O_ID As String) As Integer
            Try
                Return Exec("DELETE FROM fr_marked_images WHERE [SS_ID] = CAST(? AS uuid) AND [O_ID] = CAST(? AS uuid)", Sid(SS_ID), FRCommon.IdText(O_ID, "O_ID"))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Removes a result image from review in the whole case (every probe, filter and combination).</summary>
        Public Function RemoveImage(ByVal SS_ID As String, ByVal O_ID As String) As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                If Not SessionExists(sSS_ID) Then Return Fail("The session was not found.")
                Return Exec("INSERT INTO fr_removed_images ([SS_ID], [O_ID]) VALUES (CAST(? AS uuid), CAST(? AS uuid)) ON CONFLICT DO NOTHING",
                            sSS_ID, FRCommon.IdText(O_ID, "O_ID"))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function UnRemoveImage(ByVal SS_ID As String, ByVal O_ID As String) As Integer
            Try
                Return Exec("DELETE FROM fr_removed_images WHERE [SS_ID] = CAST(? AS uuid) AND [O_ID] = CAST(? AS uuid)", Sid(SS_ID), FRCommon.IdText(O_ID, "O_ID"))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function UnRemoveImageAll(ByVal SS_ID As String) As Integer
            Try
                Return Exec("DELETE FROM fr_removed_images WHERE [SS_ID] = CAST(? AS uuid)", Sid(SS_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- data filters

        ''' <summary>
        ''' Makes a data filter of the case from the criteria of search SearchID (PMSearchDB): keeps the
        ''' criteria and the records the search finds. DF_ID gets the new filter's id, or "" when the
        ''' case has no probe yet (nothing is made then).
        ''' </summary>
        Public Function DataFilterAddBySearchId(ByVal SS_ID As String, ByVal SearchID As Integer, ByRef DF_ID As String) As Integer
            Try
                DF_ID = ""
                Dim sSS_ID As String = Sid(SS_ID)
                If Not SessionExists(sSS_ID) Then Return Fail("The session was not found.")
                If CInt(FRCommon.Scalar(Me, "SELECT count(*) FROM fr_probes WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID)) = 0 Then Return 0

                ' the criteria, level by level (the search may reach related databases)
                Dim oSearch As Object = FRCommon.SearchDB(Me)
                Dim oDatabases As DataTable = FRCommon.Table(Me, "SELECT d.[D_ID], d.[Parent_D_ID] FROM databases d JOIN sites s ON s.[SI_ID] = d.[SI_ID] " &
                                                             "WHERE ? = '' OR upper(s.[Code]) = upper(?) ORDER BY d.[Position], d.[D_ID]", FRCommon.Nz(Site), FRCommon.Nz(Site))
                Dim oParents As New Dictionary(Of String, String)
                Dim oCriteria As New List(Of String())
                For Each oDb As DataRow In oDatabases.Rows
                    Dim sD_ID As String = Text(oDb("D_ID"))
                    oParents(sD_ID) = Text(oDb("Parent_D_ID"))
                    Dim asNames() As String = Nothing, asValues() As String = Nothing
                    Dim nRows As Integer = 0
                    If CInt(oSearch.RetrieveVal(SearchID, sD_ID, asNames, asValues, nRows)) <> 0 Then Return Fail(CStr(oSearch.LastError))
                    If nRows <= 0 Then Continue For
                    Dim nStride As Integer = UBound(asNames)
                    Dim iTag As Integer = Array.IndexOf(asNames, "Tag"), iType As Integer = Array.IndexOf(asNames, "FieldTypeCode")
                    Dim iValue1 As Integer = Array.IndexOf(asNames, "Value1"), iValue2 As Integer = Array.IndexOf(asNames, "Value2")
                    If iTag < 0 OrElse iType < 0 OrElse iValue1 < 0 OrElse iValue2 < 0 Then Return Fail("The search values lack Tag, FieldTypeCode, Value1 or Value2.")
                    For iRow As Integer = 0 To nRows - 1
                        Dim n As Integer = iRow * nStride
                        oCriteria.Add(New String() {sD_ID, asValues(n + iTag), asValues(n + iType), FRCommon.Nz(asValues(n + iValue1)), FRCommon.Nz(asValues(n + iValue2))})
                    Next
                Next
                ' the filter belongs to the top database of its criteria (or to the first top database)
                Dim sFilterD_ID As String = ""
                If oCriteria.Count > 0 Then
                    sFilterD_ID = oCriteria(0)(0)
                    While oParents.ContainsKey(sFilterD_ID) AndAlso Len(oParents(sFilterD_ID)) > 0
                        sFilterD_ID = oParents(sFilterD_ID)
                    End While
                Else
                    For Each oDb As DataRow In oDatabases.Rows
                        If IsDBNull(oDb("Parent_D_ID")) Then
                            sFilterD_ID = Text(oDb("D_ID"))
                            Exit For
                        End If
                    Next
                End If
                Dim oRecords As HashSet(Of String) = FRCommon.SearchRecords(Me, SearchID)

                Dim sNewDF_ID As String = Guid.NewGuid().ToString()
                Dim oStatements As New List(Of Object())
                oStatements.Add({"INSERT INTO fr_data_filters ([DF_ID], [SS_ID], [D_ID], [Description]) VALUES (CAST(? AS uuid), CAST(? AS uuid), CAST(NULLIF(?, '') AS uuid), ?)",
                                 sNewDF_ID, sSS_ID, FRCommon.OptionalId(sFilterD_ID, "D_ID"), CriteriaText(oCriteria)})
                For Each asCriterion As String() In oCriteria
                    oStatements.Add({"INSERT INTO fr_data_filter_values ([DF_ID], [D_ID], [Tag], [FieldTypeCode], [Value1], [Value2]) VALUES (CAST(? AS uuid), CAST(? AS uuid), ?, ?, ?, ?)",
                                     sNewDF_ID, FRCommon.IdText(asCriterion(0), "D_ID"), asCriterion(1), asCriterion(2), asCriterion(3), asCriterion(4)})
                Next
                For Each sR_ID As String In oRecords
                    oStatements.Add({"INSERT INTO fr_data_filter_records ([DF_ID], [R_ID]) VALUES (CAST(? AS uuid), CAST(? AS uuid))", sNewDF_ID, FRCommon.IdText(sR_ID, "R_ID")})
                Next
                FRCommon.Run(Me, oStatements)
                DF_ID = FRCommon.Braced(sNewDF_ID)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' Makes the filter a prefilter: each searched probe of the case is matched again against the
        ''' filter's records only, and that ranking becomes the filter's results.
        ''' </summary>
        Public Function DataFilterPre(ByVal DF_ID As String) As Integer
            Try
                Dim sDF_ID As String = FRCommon.IdText(DF_ID, "DF_ID")
                Dim oFilter As DataTable = FRCommon.Table(Me, "UPDATE fr_data_filters SET [Prefilter] = 1 WHERE [DF_ID] = CAST(? AS uuid) RETURNING CAST([SS_ID] AS text) AS [SS_ID]", sDF_ID)
                If oFilter.Rows.Count = 0 Then Return Fail("The data filter was not found.")
                For Each sFP_ID As String In SearchedProbes(CStr(oFilter.Rows(0)("SS_ID")))
                    FillFilter(sDF_ID, sFP_ID, True, Nothing)
                Next
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' Fills the results of a (post-)filter: for each searched probe of the case, the face-match
        ''' results whose record, or a record linked below it, meets the filter's criteria. A prefilter
        ''' keeps the results of its own matching (DataFilterPre).
        ''' </summary>
        Public Function ResultLinkedFill(ByVal DF_ID As String) As Integer
            Try
                Dim sDF_ID As String = FRCommon.IdText(DF_ID, "DF_ID")
                Dim oFilter As DataTable = FRCommon.Table(Me, "SELECT CAST([SS_ID] AS text) AS [SS_ID], [Prefilter] FROM fr_data_filters WHERE [DF_ID] = CAST(? AS uuid)", sDF_ID)
                If oFilter.Rows.Count = 0 Then Return Fail("The data filter was not found.")
                If CInt(oFilter.Rows(0)("Prefilter")) <> 0 Then Return 0
                For Each sFP_ID As String In SearchedProbes(CStr(oFilter.Rows(0)("SS_ID")))
                    FillFilter(sDF_ID, sFP_ID, False, Nothing)
                Next
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Deletes a data filter with its results (an unknown filter is already gone).</summary>
        Public Function DataFilterDelete(ByVal DF_ID As String) As Integer
            Try
                Return Exec("DELETE FROM fr_data_filters WHERE [DF_ID] = CAST(? AS uuid)", FRCommon.IdText(DF_ID, "DF_ID"))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' Puts the filter's criteria into a new search (PMSearchDB) so they can be edited: SearchID
        ''' gets the search (0 when the filter has no criteria), D_ID the filter's database.
        ''' </summary>
        Public Function DataFilterFillSearch(ByVal DF_ID As String, ByRef SearchID As Integer, ByRef D_ID As String) As Integer
            Try
                SearchID = 0
                Dim sDF_ID As String = FRCommon.IdText(DF_ID, "DF_ID")
                Dim oFilter As DataTable = FRCommon.Table(Me, "SELECT [D_ID] FROM fr_data_filters WHERE [DF_ID] = CAST(? AS uuid)", sDF_ID)
                If oFilter.Rows.Count = 0 Then Return Fail("The data filter was not found.")
                D_ID = Text(oFilter.Rows(0)("D_ID"))
                Dim oValues As DataTable = FRCommon.Table(Me, "SELECT v.[D_ID], v.[Tag], v.[FieldTypeCode], v.[Value1], v.[Value2], CAST(f.[F_ID] AS text) AS [F_ID] " &
                                                          "FROM fr_data_filter_values v LEFT JOIN fields f ON f.[D_ID] = v.[D_ID] AND f.[Tag] = v.[Tag] WHERE v.[DF_ID] = CAST(? AS uuid)", sDF_ID)
                If oValues.Rows.Count = 0 Then Return 0
                Dim oSearch As Object = FRCommon.SearchDB(Me)
                Dim iSearchID As Integer = 0
                If CInt(oSearch.Create(D_ID, iSearchID)) <> 0 Then Return Fail(CStr(oSearch.LastError))
                For Each oValue As DataRow In oValues.Rows
                    If IsDBNull(oValue("F_ID")) Then Continue For
                    Dim asField() As String = {CStr(oValue("F_ID"))}
                    Dim rc As Integer
                    Select Case CStr(oValue("FieldTypeCode"))
                        Case "Date", "DateTime", "Numeric"
                            rc = CInt(oSearch.InsertRange(iSearchID, 1, asField, New String() {CStr(oValue("Value1"))}, New String() {CStr(oValue("Value2"))}))
                        Case Else
                            rc = CInt(oSearch.Insert(iSearchID, 1, asField, New String() {CStr(oValue("Value1"))}))
                    End Select
                    If rc <> 0 Then Return Fail(CStr(oSearch.LastError))
                Next
                SearchID = iSearchID
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- watch list

        ''' <summary>The watch-list entry of a probe: SendToList, Reason, UserName, DT_Updated.</summary>
        Public Function WatchListRetrieve(ByVal FP_ID As String, ByRef Columns() As String, ByRef Data() As String, ByRef Count As Integer) As Integer
            Try
                Return Query("SELECT [SendToList], [Reason], [UserName], [DT_Updated] FROM fr_watch_list WHERE [FP_ID] = CAST(? AS uuid)", Columns, Data, Count, Fid(FP_ID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Puts a probe on the watch list or changes its entry; Message says what was done.</summary>
        Public Function WatchListInsUpd(ByVal FP_ID As String, ByVal SendToList As String, ByVal Reason As String, ByRef Message As String) As Integer
            Try
                Dim sFP_ID As String = Fid(FP_ID)
                If FRCommon.Scalar(Me, "SELECT 1 FROM fr_probes WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID) Is Nothing Then Return Fail("The probe was not found.")
                Dim bNew As Boolean = FRCommon.Scalar(Me, "SELECT 1 FROM fr_watch_list WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID) Is Nothing
                If Exec("INSERT INTO fr_watch_list ([FP_ID], [SendToList], [Reason], [UserName]) VALUES (CAST(? AS uuid), ?, ?, ?) " &
                        "ON CONFLICT ([FP_ID]) DO UPDATE SET [SendToList] = EXCLUDED.[SendToList], [Reason] = EXCLUDED.[Reason], [UserName] = EXCLUDED.[UserName], [DT_Updated] = now()",
                        sFP_ID, FRCommon.Nz(SendToList), FRCommon.Nz(Reason), FRCommon.Nz(UserName)) <> 0 Then Return 1
                Message = If(bNew, "The probe was added to the watch list.", "The watch-list entry of the probe was updated.")
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- lineups of a case

        ''' <summary>Records that the lineup OC_ID was made from the case (with the case's first probe).</summary>
        Public Function SessionObjectCollection(ByVal OC_ID As String, ByVal SS_ID As String, ByRef RecID As String) As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                If Not SessionExists(sSS_ID) Then Return Fail("The session was not found.")
                RecID = Text(FRCommon.Scalar(Me, "INSERT INTO fr_session_collections ([SS_ID], [OC_ID], [Probe_O_ID]) VALUES (CAST(? AS uuid), CAST(? AS uuid), " &
                    "(SELECT p.[O_ID] FROM fr_probes p WHERE p.[SS_ID] = CAST(? AS uuid) ORDER BY p.[Position], p.[DT_Created] LIMIT 1)) " &
                    "ON CONFLICT ([SS_ID], [OC_ID]) DO UPDATE SET [DT_Created] = fr_session_collections.[DT_Created] RETURNING [SC_ID]",
                    sSS_ID, FRCommon.IdText(OC_ID, "OC_ID"), sSS_ID))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' The lineups made from a case, as the lineup list shows them: OC_ID, Identifier, Description,
        ''' Narrative, Rows, Columns, SM_ID, SearchModeDesc, Search, ImageCategoryID, SearchType,
        ''' CustomSearchID, LastD_ID, Review ("1" = saved review), ProbeO_ID. The lineups themselves
        ''' are read through PMObjCollDB; links to deleted lineups are dropped.
        ''' </summary>
        Public Function ObjectCollectionsRetrieve(ByVal SS_ID As String, ByRef Names() As String, ByRef Values() As String, ByRef MaxCount As Long) As Integer
            Try
                Dim asOut As String() = {"OC_ID", "Identifier", "Description", "Narrative", "Rows", "Columns", "SM_ID", "SearchModeDesc", "Search",
                                         "ImageCategoryID", "SearchType", "CustomSearchID", "LastD_ID", "Review", "ProbeO_ID"}
                Names = FRCommon.ColumnArray(New List(Of String)(asOut))
                Values = New String() {}
                MaxCount = 0
                Dim sSS_ID As String = Sid(SS_ID)
                Dim oLinks As DataTable = FRCommon.Table(Me, "SELECT [SC_ID], CAST([OC_ID] AS text) AS [OC_ID], [Probe_O_ID] FROM fr_session_collections " &
                                                         "WHERE [SS_ID] = CAST(? AS uuid) ORDER BY [DT_Created], [SC_ID]", sSS_ID)
                Dim oColl As Object = FRCommon.Attach(Me, New Global.PMObjCollDB.clsPMObjCollDB())
                Dim oRows As New List(Of String)
                For Each oLink As DataRow In oLinks.Rows
                    Dim asCols() As String = Nothing, asData() As String = Nothing
                    Dim nRows As Integer = 0
                    If CInt(oColl.RetrieveByOC_ID(FRCommon.Braced(oLink("OC_ID")), asCols, asData, nRows)) <> 0 Then Return Fail(CStr(oColl.LastError))
                    If nRows <= 0 Then
                        Exec("DELETE FROM fr_session_collections WHERE [SC_ID] = ?", oLink("SC_ID"))
                        Continue For
                    End If
                    For Each sName As String In asOut
                        Dim iCol As Integer = Array.IndexOf(asCols, sName)
                        Select Case sName
                            Case "Review"
                                Dim iType As Integer = Array.IndexOf(asCols, "SearchType")
                                oRows.Add(If(iType >= 0 AndAlso asData(iType) = "ImageReview", "1", "0"))
                            Case "ProbeO_ID"
                                oRows.Add(Text(oLink("Probe_O_ID")))
                            Case Else
                                oRows.Add(If(iCol >= 0, FRCommon.Nz(asData(iCol)), ""))
                        End Select
                    Next
                    MaxCount += 1
                Next
                Values = oRows.ToArray()
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ---------------------------------------------------------------- desktop enhancement tool

        ''' <summary>Notes that the enhancement tool was started for SessionID; pending until EnchanceRemove.</summary>
        Public Function EnchanceInsert(ByVal SessionID As String) As Integer
            Try
                If Len(Trim(FRCommon.Nz(SessionID))) = 0 Then Return Fail("There is no session id.")
                Return Exec("INSERT INTO fr_enhancements ([SessionID]) VALUES (?) ON CONFLICT ([SessionID]) DO UPDATE SET [DT_Created] = now()", Trim(SessionID))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Done = True once the enhancement tool started for SessionID has reported back.</summary>
        Public Function EnchanceCheck(ByVal SessionID As String, ByRef Done As Boolean) As Integer
            Try
                Done = FRCommon.Scalar(Me, "SELECT 1 FROM fr_enhancements WHERE [SessionID] = ?", Trim(FRCommon.Nz(SessionID))) Is Nothing
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>The enhancement tool reported back for SessionID.</summary>
        Public Function EnchanceRemove(ByVal SessionID As String) As Integer
            Try
                Return Exec("DELETE FROM fr_enhancements WHERE [SessionID] = ?", Trim(FRCommon.Nz(SessionID)))
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ' ================================================================ inside

        Private Function Sid(ByVal SS_ID As Object) As String
            Return FRCommon.IdText(SS_ID, "session id")
        End Function

        Private Function Fid(ByVal FP_ID As Object) As String
            Return FRCommon.IdText(FP_ID, "probe id")
        End Function

        Private Function SessionExists(ByVal sSS_ID As String) As Boolean
            Return FRCommon.Scalar(Me, "SELECT 1 FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID) IsNot Nothing
        End Function

        Private Function UserId(ByVal Name As String) As String
            Dim oValue As Object = FRCommon.Scalar(Me, "SELECT CAST([U_ID] AS text) FROM users WHERE upper([UserName]) = upper(?)", FRCommon.Nz(Name))
            Return If(oValue Is Nothing, Nothing, CStr(oValue))
        End Function

        Private Function SetSessionField(ByVal SS_ID As String, ByVal Field As String, ByVal NewValue As Object) As Integer
            Try
                If FRCommon.Affected(Me, "UPDATE fr_sessions SET [" & Field & "] = ? WHERE [SS_ID] = CAST(? AS uuid)", NewValue, Sid(SS_ID)) = 0 Then
                    Return Fail("The session was not found.")
                End If
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function GetSessionField(ByVal SS_ID As String, ByVal Field As String, ByRef FieldValue As Object) As Integer
            Try
                Dim oRows As DataTable = FRCommon.Table(Me, "SELECT [" & Field & "] FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", Sid(SS_ID))
                If oRows.Rows.Count = 0 Then Return Fail("The session was not found.")
                FieldValue = oRows.Rows(0)(0)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function AddProbe(ByVal SS_ID As String, ByVal O_ID As String, ByVal BMP_O_ID As String, ByRef Message As String, ByRef FP_ID As String) As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                Dim sO_ID As String = FRCommon.IdText(O_ID, "image id")
                Dim sBMP As String = FRCommon.OptionalId(BMP_O_ID, "BMP image id")
                Dim oCase As Object = FRCommon.Scalar(Me, "SELECT [Id] FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID)
                If oCase Is Nothing Then Return Fail("The session was not found.")
                If FRCommon.Scalar(Me, "SELECT 1 FROM objects WHERE [O_ID] = CAST(? AS uuid)", sO_ID) Is Nothing Then Return Fail("The probe image was not found.")
                Dim oNew As Object = FRCommon.Scalar(Me, "INSERT INTO fr_probes ([SS_ID], [O_ID], [Original_O_ID], [BMP_O_ID], [Original_BMP_O_ID], [Position], [UserName]) " &
                    "VALUES (CAST(? AS uuid), CAST(? AS uuid), CAST(? AS uuid), CAST(NULLIF(?, '') AS uuid), CAST(NULLIF(?, '') AS uuid), " &
                    "(SELECT coalesce(max([Position]), 0) + 1 FROM fr_probes WHERE [SS_ID] = CAST(? AS uuid)), ?) RETURNING [FP_ID]",
                    sSS_ID, sO_ID, sO_ID, sBMP, sBMP, sSS_ID, FRCommon.Nz(UserName))
                FP_ID = Text(oNew)
                Message = "The probe was added to case " & Text(oCase) & "."
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function EditProbe(ByVal FP_ID As String, ByVal O_ID As String, ByVal BMP_O_ID As String) As Integer
            Try
                Dim sFP_ID As String = Fid(FP_ID)
                Dim sO_ID As String = FRCommon.IdText(O_ID, "image id")
                If FRCommon.Scalar(Me, "SELECT 1 FROM objects WHERE [O_ID] = CAST(? AS uuid)", sO_ID) Is Nothing Then Return Fail("The probe image was not found.")
                Dim sSS_ID As Object = FRCommon.Scalar(Me, "SELECT CAST([SS_ID] AS text) FROM fr_probes WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID)
                If sSS_ID Is Nothing Then Return Fail("The probe was not found.")
                Dim oStatements As New List(Of Object())
                If BMP_O_ID Is Nothing Then
                    oStatements.Add({"UPDATE fr_probes SET [O_ID] = CAST(? AS uuid) WHERE [FP_ID] = CAST(? AS uuid)", sO_ID, sFP_ID})
                Else
                    oStatements.Add({"UPDATE fr_probes SET [O_ID] = CAST(? AS uuid), [BMP_O_ID] = CAST(NULLIF(?, '') AS uuid) WHERE [FP_ID] = CAST(? AS uuid)",
                                     sO_ID, FRCommon.OptionalId(BMP_O_ID, "BMP image id"), sFP_ID})
                End If
                ' a new face: the old searches, results and messages no longer hold
                oStatements.Add({"DELETE FROM fr_results WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID})
                oStatements.Add({"DELETE FROM fr_searches WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID})
                oStatements.Add({"DELETE FROM fr_messages WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID})
                FRCommon.Run(Me, oStatements)
                Combine(CStr(sSS_ID), CurrentThreshold(CStr(sSS_ID)))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Function QueueSearches(ByVal SS_ID As String, ByVal SkipStatuses As String) As Integer
            Try
                Dim sSS_ID As String = Sid(SS_ID)
                If Not SessionExists(sSS_ID) Then Return Fail("The session was not found.")
                ' a probe is left out when its newest search has one of SkipStatuses
                Dim rc As Integer = Exec("INSERT INTO fr_searches ([SS_ID], [FP_ID], [Status], [UserName]) SELECT p.[SS_ID], p.[FP_ID], '" & StatusRequested & "', ? " &
                     "FROM fr_probes p WHERE p.[SS_ID] = CAST(? AS uuid) AND coalesce((SELECT s.[Status] FROM fr_searches s WHERE s.[FP_ID] = p.[FP_ID] " &
                     "ORDER BY s.[SEARCH_ID] DESC LIMIT 1), '') NOT IN (" & SkipStatuses & ") ORDER BY p.[Position]", FRCommon.Nz(UserName), sSS_ID)
                If rc <> 0 Then Return rc
                RunQueuedSearches(sSS_ID)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Carries out the requested searches of a case, then combines its results again.</summary>
        Private Sub RunQueuedSearches(ByVal sSS_ID As String)
            Const Waiting As String = "([Status] = '" & StatusRequested & "' OR ([Status] = '" & StatusStarted & "' AND [DT_Started] < now() - " & StaleStart & "))"
            Dim oQueue As DataTable = FRCommon.Table(Me, "SELECT [SEARCH_ID], CAST([FP_ID] AS text) AS [FP_ID] FROM fr_searches WHERE [SS_ID] = CAST(? AS uuid) AND " & Waiting &
                                                     " ORDER BY [SEARCH_ID]", sSS_ID)
            Dim bRan As Boolean = False
            For Each oSearch As DataRow In oQueue.Rows
                ' taken by this call only if no other request took it meanwhile
                If FRCommon.Affected(Me, "UPDATE fr_searches SET [Status] = '" & StatusStarted & "', [DT_Started] = now() WHERE [SEARCH_ID] = ? AND " & Waiting,
                                     oSearch("SEARCH_ID")) = 0 Then Continue For
                RunSearch(CInt(oSearch("SEARCH_ID")), CStr(oSearch("FP_ID")), sSS_ID)
                bRan = True
            Next
            If bRan Then Combine(sSS_ID, CurrentThreshold(sSS_ID))
        End Sub

        ''' <summary>One face search: ranks the gallery of the case's site against the probe, stores the results.</summary>
        Private Sub RunSearch(ByVal SearchID As Integer, ByVal sFP_ID As String, ByVal sSS_ID As String)
            Dim oStatements As New List(Of Object())
            oStatements.Add({"DELETE FROM fr_messages WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID})
            Dim oGallery As DataTable = Nothing
            Try
                Dim oProbe As FaceMatcher.Face = ProbeFace(sFP_ID)
                oGallery = FaceMatcher.Gallery(Me, CStr(FRCommon.Scalar(Me, "SELECT [Site] FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID)))
                Dim oFound As List(Of FaceMatcher.Candidate) = FaceMatcher.Rank(oProbe, oGallery)
                oStatements.Add({"DELETE FROM fr_results WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID})
                AddResults(oStatements, sFP_ID, "", oFound)
                If oFound.Count = 0 Then
                    oStatements.Add({"INSERT INTO fr_messages ([SS_ID], [FP_ID], [ResultType], [Message]) VALUES (CAST(? AS uuid), CAST(? AS uuid), ?, ?)",
                                     sSS_ID, sFP_ID, FaceMatcher.ResultType, "Warning: there are no front faces to compare the probe with."})
                End If
                oStatements.Add({"UPDATE fr_searches SET [Status] = '" & StatusCompleted & "', [DT_Completed] = now() WHERE [SEARCH_ID] = ?", SearchID})
                FRCommon.Run(Me, oStatements)
            Catch ex As Exception
                oStatements = New List(Of Object())
                oStatements.Add({"DELETE FROM fr_messages WHERE [FP_ID] = CAST(? AS uuid)", sFP_ID})
                oStatements.Add({"INSERT INTO fr_messages ([SS_ID], [FP_ID], [ResultType], [Message]) VALUES (CAST(? AS uuid), CAST(? AS uuid), ?, ?)",
                                 sSS_ID, sFP_ID, FaceMatcher.ResultType, "Error: the search failed. " & ex.Message})
                oStatements.Add({"UPDATE fr_searches SET [Status] = '" & StatusFailed & "', [DT_Completed] = now() WHERE [SEARCH_ID] = ?", SearchID})
                FRCommon.Run(Me, oStatements)
                Return
            End Try
            ' the data filters of the case, for this probe
            For Each oFilter As DataRow In FRCommon.Table(Me, "SELECT CAST([DF_ID] AS text) AS [DF_ID], [Prefilter] FROM fr_data_filters WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID).Rows
                FillFilter(CStr(oFilter("DF_ID")), sFP_ID, CInt(oFilter("Prefilter")) <> 0, oGallery)
            Next
        End Sub

        ''' <summary>The current image of a probe with its eye positions.</summary>
        Private Function ProbeFace(ByVal sFP_ID As String) As FaceMatcher.Face
            Dim oImage As DataTable = FRCommon.Table(Me, "SELECT o.[Data], o.[LeftEyeX], o.[LeftEyeY], o.[RightEyeX], o.[RightEyeY] FROM fr_probes p " &
                                                     "JOIN objects o ON o.[O_ID] = p.[O_ID] WHERE p.[FP_ID] = CAST(? AS uuid)", sFP_ID)
            If oImage.Rows.Count = 0 OrElse IsDBNull(oImage.Rows(0)("Data")) Then Throw New ApplicationException("The probe has no image.")
            Dim r As DataRow = oImage.Rows(0)
            Return New FaceMatcher.Face(CType(r("Data"), Byte()), CInt(r("LeftEyeX")), CInt(r("LeftEyeY")), CInt(r("RightEyeX")), CInt(r("RightEyeY")))
        End Function

        Private Shared Sub AddResults(ByVal Statements As List(Of Object()), ByVal sFP_ID As String, ByVal sDF_ID As String, ByVal Found As List(Of FaceMatcher.Candidate))
            For i As Integer = 0 To Found.Count - 1
                Statements.Add({"INSERT INTO fr_results ([FP_ID], [DF_ID], [ResultType], [Pos], [O_ID], [R_ID], [D_ID], [Score]) " &
                                "VALUES (CAST(? AS uuid), CAST(NULLIF(?, '') AS uuid), ?, ?, CAST(? AS uuid), CAST(NULLIF(?, '') AS uuid), CAST(NULLIF(?, '') AS uuid), ?)",
                                sFP_ID, sDF_ID, FaceMatcher.ResultType, i + 1, FRCommon.IdText(Found(i).O_ID, "O_ID"),
                                FRCommon.OptionalId(Found(i).R_ID, "R_ID"), FRCommon.OptionalId(Found(i).D_ID, "D_ID"), Found(i).Score})
            Next
        End Sub

        ''' <summary>
        ''' The results of a filter for one probe: a prefilter matches the probe against the filter's
        ''' records only; a post-filter keeps the probe's face-match results of those records.
        ''' </summary>
        Private Sub FillFilter(ByVal sDF_ID As String, ByVal sFP_ID As String, ByVal Prefilter As Boolean, ByVal Gallery As DataTable)
            Dim oStatements As New List(Of Object())
            oStatements.Add({"DELETE FROM fr_results WHERE [FP_ID] = CAST(? AS uuid) AND [DF_ID] = CAST(? AS uuid)", sFP_ID, sDF_ID})
            If Prefilter Then
                Dim oRecords As New HashSet(Of String)
                For Each oRow As DataRow In FRCommon.Table(Me, "SELECT [R_ID] FROM fr_data_filter_records WHERE [DF_ID] = CAST(? AS uuid)", sDF_ID).Rows
                    oRecords.Add(Text(oRow("R_ID")))
                Next
                If Gallery Is Nothing Then
                    Gallery = FaceMatcher.Gallery(Me, CStr(FRCommon.Scalar(Me, "SELECT s.[Site] FROM fr_sessions s JOIN fr_probes p ON p.[SS_ID] = s.[SS_ID] WHERE p.[FP_ID] = CAST(? AS uuid)", sFP_ID)))
                End If
                AddResults(oStatements, sFP_ID, sDF_ID, FaceMatcher.Rank(ProbeFace(sFP_ID), Gallery, oRecords))
            Else
                oStatements.Add({"INSERT INTO fr_results ([FP_ID], [DF_ID], [ResultType], [Pos], [O_ID], [R_ID], [D_ID], [Score]) " &
                                 "SELECT r.[FP_ID], CAST(? AS uuid), r.[ResultType], row_number() OVER (ORDER BY r.[Pos]), r.[O_ID], r.[R_ID], r.[D_ID], r.[Score] " &
                                 "FROM fr_results r WHERE r.[FP_ID] = CAST(? AS uuid) AND r.[DF_ID] IS NULL " &
                                 "AND r.[R_ID] IN (SELECT f.[R_ID] FROM fr_data_filter_records f WHERE f.[DF_ID] = CAST(? AS uuid))", sDF_ID, sFP_ID, sDF_ID})
            End If
            FRCommon.Run(Me, oStatements)
        End Sub

        ''' <summary>Probes of a case whose newest search is completed.</summary>
        Private Function SearchedProbes(ByVal sSS_ID As String) As List(Of String)
            Dim oList As New List(Of String)
            For Each oRow As DataRow In FRCommon.Table(Me, "SELECT CAST(p.[FP_ID] AS text) AS [FP_ID] FROM fr_probes p WHERE p.[SS_ID] = CAST(? AS uuid) AND " &
                    "(SELECT s.[Status] FROM fr_searches s WHERE s.[FP_ID] = p.[FP_ID] ORDER BY s.[SEARCH_ID] DESC LIMIT 1) = '" & StatusCompleted & "'", sSS_ID).Rows
                oList.Add(CStr(oRow("FP_ID")))
            Next
            Return oList
        End Function

        ''' <summary>The case's threshold, else the application's Threshold setting, else 0.</summary>
        Private Function CurrentThreshold(ByVal sSS_ID As String) As Integer
            Dim oValue As Object = FRCommon.Scalar(Me, "SELECT [Threshold] FROM fr_sessions WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID)
            If oValue IsNot Nothing Then Return CInt(oValue)
            Dim sSetting As String = System.Configuration.ConfigurationManager.AppSettings("Threshold")
            If IsNumeric(sSetting) Then Return CInt(sSetting)
            Return 0
        End Function

        ''' <summary>Rebuilds the combined results of a case (see CombineResultsCalculate).</summary>
        Private Sub Combine(ByVal sSS_ID As String, ByVal Threshold As Integer)
            Dim bFilters As Boolean = FRCommon.Scalar(Me, "SELECT 1 FROM fr_data_filters WHERE [SS_ID] = CAST(? AS uuid) LIMIT 1", sSS_ID) IsNot Nothing
            Dim iProbes As Integer = SearchedProbes(sSS_ID).Count
            Dim sSource As String = "WITH src AS (SELECT r.[FP_ID], r.[O_ID], r.[R_ID], r.[D_ID], r.[Score] FROM fr_results r JOIN fr_probes p ON p.[FP_ID] = r.[FP_ID] " &
                "WHERE p.[SS_ID] = CAST(? AS uuid) AND r.[DF_ID] IS " & If(bFilters, "NOT NULL", "NULL") & " AND r.[Score] >= ?) "
            Dim oStatements As New List(Of Object())
            oStatements.Add({"DELETE FROM fr_combined_results WHERE [SS_ID] = CAST(? AS uuid)", sSS_ID})
            oStatements.Add({sSource & "INSERT INTO fr_combined_results ([SS_ID], [CombinedType], [Pos], [O_ID], [R_ID], [D_ID], [Score]) " &
                             "SELECT CAST(? AS uuid), 1, row_number() OVER (ORDER BY b.[Score] DESC, b.[O_ID]), b.[O_ID], b.[R_ID], b.[D_ID], b.[Score] " &
                             "FROM (SELECT DISTINCT ON ([O_ID]) [O_ID], [R_ID], [D_ID], [Score] FROM src ORDER BY [O_ID], [Score] DESC) b",
                             sSS_ID, Threshold, sSS_ID})
            For iType As Integer = 2 To 4
                Dim iNeeded As Integer = iProbes - (iType - 2)
                If iNeeded < 1 Then Continue For
                oStatements.Add({sSource & "INSERT INTO fr_combined_results ([SS_ID], [CombinedType], [Pos], [O_ID], [R_ID], [D_ID], [Score]) " &
                                 "SELECT CAST(? AS uuid), ?, row_number() OVER (ORDER BY b.[Score] DESC, b.[O_ID]), b.[O_ID], b.[R_ID], b.[D_ID], b.[Score] " &
                                 "FROM (SELECT DISTINCT ON ([R_ID]) [O_ID], [R_ID], [D_ID], [Score] FROM src ORDER BY [R_ID], [Score] DESC) b " &
                                 "WHERE (SELECT count(DISTINCT s2.[FP_ID]) FROM src s2 WHERE s2.[R_ID] = b.[R_ID]) = ?",
                                 sSS_ID, Threshold, sSS_ID, iType, iNeeded})
            Next
            FRCommon.Run(Me, oStatements)
        End Sub

        ''' <summary>"Prompt: value; ..." of the criteria of a filter.</summary>
        Private Function CriteriaText(ByVal Criteria As List(Of String())) As String
            Dim oParts As New List(Of String)
            For Each asCriterion As String() In Criteria
                Dim sPrompt As Object = FRCommon.Scalar(Me, "SELECT [Prompt] FROM fields WHERE [D_ID] = CAST(? AS uuid) AND [Tag] = ?", FRCommon.IdText(asCriterion(0), "D_ID"), asCriterion(1))
                Dim sValue As String = asCriterion(3)
                Select Case asCriterion(2)
                    Case "SingleSelectList", "MultiSelectList"
                        If FRCommon.IsId(sValue) Then
                            Dim oDesc As Object = FRCommon.Scalar(Me, "SELECT [Description] FROM codes WHERE [CD_ID] = CAST(? AS uuid)", FRCommon.IdText(sValue, "code id"))
                            If oDesc IsNot Nothing Then sValue = CStr(oDesc)
                        End If
                    Case "Date", "DateTime", "Numeric"
                        If Len(asCriterion(4)) > 0 AndAlso asCriterion(4) <> sValue Then sValue &= " - " & asCriterion(4)
                End Select
                oParts.Add(If(sPrompt Is Nothing OrElse Len(CStr(sPrompt)) = 0, asCriterion(1), CStr(sPrompt)) & ": " & sValue)
            Next
            If oParts.Count = 0 Then Return "All records"
            Return String.Join("; ", oParts)
        End Function
    End Class

    ''' <summary>Helpers the FR stand-ins share: ids, data tables, batches, the search engine's records.</summary>
    Friend Module FRCommon

        ''' <summary>An id in the form PostgreSQL takes (braces or not on input); throws when it is none.</summary>
        Public Function IdText(ByVal Id As Object, ByVal What As String) As String
            Dim sId As String = If(Id Is Nothing OrElse IsDBNull(Id), "", Convert.ToString(Id, CultureInfo.InvariantCulture).Trim())
            Dim gId As Guid
            If Not Guid.TryParse(sId, gId) Then Throw New ArgumentException("'" & sId & "' is not a valid " & What & ".")
            Return gId.ToString("D")
        End Function

        Public Function IsId(ByVal Id As Object) As Boolean
            Dim gId As Guid
            Return Id IsNot Nothing AndAlso Not IsDBNull(Id) AndAlso Guid.TryParse(Convert.ToString(Id, CultureInfo.InvariantCulture).Trim(), gId)
        End Function

        ''' <summary>"" for an empty id, else the id as IdText gives it.</summary>
        Public Function OptionalId(ByVal Id As Object, ByVal What As String) As String
            If Id Is Nothing OrElse IsDBNull(Id) OrElse Len(Trim(CStr(Id))) = 0 Then Return ""
            Return IdText(Id, What)
        End Function

        ''' <summary>An id as the callers read ids: {UPPERCASE}.</summary>
        Public Function Braced(ByVal Id As Object) As String
            Return Global.DB.PMTable.Text(New Guid(IdText(Id, "id")))
        End Function

        Public Function Nz(ByVal Value As String) As String
            Return If(Value, "")
        End Function

        ''' <summary>An ILIKE pattern for "contains Value".</summary>
        Public Function Contains(ByVal Value As String) As String
            Return "%" & Value.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_") & "%"
        End Function

        ''' <summary>Column names dimensioned VB6-style: UBound = number of names, last slot spare.</summary>
        Public Function ColumnArray(ByVal Names As List(Of String)) As String()
            Dim asColumns(Names.Count) As String
            Names.CopyTo(asColumns)
            Return asColumns
        End Function

        Private Function Connect(ByVal Owner As Global.DB.PMTable) As OdbcConnection
            Dim oConn As New OdbcConnection("DSN=" & Owner.DSN & ";UID=" & Owner.DBUserName & ";PWD=" & Owner.DBPassword)
            oConn.Open()
            Return oConn
        End Function

        Private Function Command(ByVal Conn As OdbcConnection, ByVal Tx As OdbcTransaction, ByVal Sql As String, ByVal Args() As Object) As OdbcCommand
            Dim oCmd As New OdbcCommand(Sql.Replace("[", """").Replace("]", """"), Conn, Tx)
            For Each oArg As Object In Args
                oCmd.Parameters.Add(New OdbcParameter("", If(oArg, DBNull.Value)))
            Next
            Return oCmd
        End Function

        ''' <summary>The rows of a query with their raw values (uuid as Guid, bytea as Byte(), NULL as DBNull).</summary>
        Public Function Table(ByVal Owner As Global.DB.PMTable, ByVal Sql As String, ByVal ParamArray Args() As Object) As DataTable
            Using oConn As OdbcConnection = Connect(Owner)
                Using oReader As OdbcDataReader = Command(oConn, Nothing, Sql, Args).ExecuteReader()
                    Dim oTable As New DataTable()
                    For i As Integer = 0 To oReader.FieldCount - 1
                        oTable.Columns.Add(oReader.GetName(i), GetType(Object))
                    Next
                    While oReader.Read()
                        Dim aoValues(oReader.FieldCount - 1) As Object
                        oReader.GetValues(aoValues)
                        oTable.Rows.Add(aoValues)
                    End While
                    Return oTable
                End Using
            End Using
        End Function

        ''' <summary>First cell of the first row, or Nothing (also for NULL).</summary>
        Public Function Scalar(ByVal Owner As Global.DB.PMTable, ByVal Sql As String, ByVal ParamArray Args() As Object) As Object
            Dim oRows As DataTable = Table(Owner, Sql, Args)
            If oRows.Rows.Count = 0 OrElse IsDBNull(oRows.Rows(0)(0)) Then Return Nothing
            Return oRows.Rows(0)(0)
        End Function

        ''' <summary>Runs a statement; returns the number of rows it changed.</summary>
        Public Function Affected(ByVal Owner As Global.DB.PMTable, ByVal Sql As String, ByVal ParamArray Args() As Object) As Integer
            Using oConn As OdbcConnection = Connect(Owner)
                Return Command(oConn, Nothing, Sql, Args).ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Runs statements ({sql, args...} each) in one transaction.</summary>
        Public Sub Run(ByVal Owner As Global.DB.PMTable, ByVal Statements As List(Of Object()))
            Using oConn As OdbcConnection = Connect(Owner)
                Using oTx As OdbcTransaction = oConn.BeginTransaction()
                    For Each aoStatement As Object() In Statements
                        Dim aoArgs(aoStatement.Length - 2) As Object
                        Array.Copy(aoStatement, 1, aoArgs, 0, aoArgs.Length)
                        Command(oConn, oTx, CStr(aoStatement(0)), aoArgs).ExecuteNonQuery()
                    Next
                    oTx.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>Another stand-in object with the caller's connection settings.</summary>
        Public Function Attach(ByVal Owner As Global.DB.PMTable, ByVal Other As Global.DB.PMTable) As Global.DB.PMTable
            Other.DSN = Owner.DSN
            Other.DBUserName = Owner.DBUserName
            Other.DBPassword = Owner.DBPassword
            Other.Site = Owner.Site
            Other.UserName = Owner.UserName
            Other.Password = Owner.Password
            Return Other
        End Function

        ''' <summary>The search store (PMSearchDB), used late-bound: the data filters keep and restore its criteria.</summary>
        Public Function SearchDB(ByVal Owner As Global.DB.PMTable) As Object
            Return Attach(Owner, New Global.PMSearchDB.clsPMSearchDB())
        End Function

        ''' <summary>
        ''' Records the search SearchID finds (PMSearchDB.RetrieveObj, by their objects or R_ID), with
        ''' the records above them, as {UPPERCASE} ids.
        ''' </summary>
        Public Function SearchRecords(ByVal Owner As Global.DB.PMTable, ByVal SearchID As Integer) As HashSet(Of String)
            Dim oSearch As Object = SearchDB(Owner)
            Dim asCols() As String = Nothing, asData() As String = Nothing
            Dim nRows As Integer = 0
            If CInt(oSearch.RetrieveObj(SearchID, asCols, asData, nRows)) <> 0 Then Throw New ApplicationException(CStr(oSearch.LastError))
            Dim oObjects As New List(Of String), oRecords As New List(Of String)
            If nRows > 0 Then
                Dim nStride As Integer = UBound(asCols)
                Dim iO_ID As Integer = Array.IndexOf(asCols, "O_ID"), iR_ID As Integer = Array.IndexOf(asCols, "R_ID")
                If iO_ID < 0 AndAlso iR_ID < 0 Then Throw New ApplicationException("The search results have neither O_ID nor R_ID.")
                For iRow As Integer = 0 To nRows - 1
                    If iO_ID >= 0 AndAlso IsId(asData(iRow * nStride + iO_ID)) Then oObjects.Add(IdText(asData(iRow * nStride + iO_ID), "O_ID"))
                    If iR_ID >= 0 AndAlso IsId(asData(iRow * nStride + iR_ID)) Then oRecords.Add(IdText(asData(iRow * nStride + iR_ID), "R_ID"))
                Next
            End If
            Dim oFound As New HashSet(Of String)
            If oObjects.Count = 0 AndAlso oRecords.Count = 0 Then Return oFound
            For Each oRow As DataRow In Table(Owner, "WITH RECURSIVE r AS (SELECT [R_ID], [Parent_R_ID] FROM records WHERE [R_ID] IN " &
                    "(SELECT [R_ID] FROM objects WHERE [O_ID] = ANY (CAST(? AS _uuid))) OR [R_ID] = ANY (CAST(? AS _uuid)) " &
                    "UNION SELECT p.[R_ID], p.[Parent_R_ID] FROM records p JOIN r ON p.[R_ID] = r.[Parent_R_ID]) SELECT [R_ID] FROM r",
                    "{" & String.Join(",", oObjects) & "}", "{" & String.Join(",", oRecords) & "}").Rows
                oFound.Add(Global.DB.PMTable.Text(oRow("R_ID")))
            Next
            Return oFound
        End Function
    End Module

End Namespace
