' Stand-in for the outside library PMRequestDB (see README): written from its callers in src/.
' The request queue of the auto pose-correction server. The stand-in server answers a request as
' soon as it is queued (or when it is asked about): the corrected face is the probe's own image,
' with the eyes at the engine's fixed proportions, and it is added to the case as a new probe.

Namespace PMRequestDB

    Public Class clsPMRequestDB
        Inherits Global.DB.PMTable

        ''' <summary>
        ''' Queues Message ("FP_ID=..;SS_ID=..;Angle=L45|F|R45") for server ServerId from client
        ''' ClientId and has it processed; MessageNum gets the request's number.
        ''' </summary>
        Public Function AddMessage(ByVal ServerId As Object, ByVal ClientId As Object, ByVal Message As String, ByRef MessageNum As Integer) As Integer
            Try
                MessageNum = CInt(PMFRDB.FRCommon.Scalar(Me, "INSERT INTO fr_requests ([ServerId], [ClientId], [Message]) VALUES (?, ?, ?) RETURNING [MessageNum]",
                                                         Number(ServerId), Number(ClientId), PMFRDB.FRCommon.Nz(Message)))
                Process(MessageNum)
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>Processed = 1 once the request has been answered, else 0.</summary>
        Public Function IsMessageProcessed(ByVal ServerId As Integer, ByVal ClientId As Integer, ByVal MessageNum As Integer, ByRef Processed As Integer) As Integer
            Try
                Dim oRow As Object = PMFRDB.FRCommon.Scalar(Me, "SELECT [Processed] FROM fr_requests WHERE [MessageNum] = ? AND [ServerId] = ? AND [ClientId] = ?", MessageNum, ServerId, ClientId)
                If oRow Is Nothing Then Return Fail("Request " & MessageNum & " was not found.")
                If CInt(oRow) = 0 Then Process(MessageNum)
                Processed = CInt(PMFRDB.FRCommon.Scalar(Me, "SELECT [Processed] FROM fr_requests WHERE [MessageNum] = ?", MessageNum))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>The server's answer: Status 0 = done, else failed with the reason in Message; Xml describes the result.</summary>
        Public Function GetMessageProcessed(ByVal ServerId As Integer, ByVal ClientId As Integer, ByVal MessageNum As Integer, ByRef Status As Integer, ByRef Message As String, ByRef Xml As String) As Integer
            Try
                Dim oRows As DataTable = PMFRDB.FRCommon.Table(Me, "SELECT [Processed], [Status], [Response], [ResponseXml] FROM fr_requests WHERE [MessageNum] = ? AND [ServerId] = ? AND [ClientId] = ?",
                                                               MessageNum, ServerId, ClientId)
                If oRows.Rows.Count = 0 Then Return Fail("Request " & MessageNum & " was not found.")
                If CInt(oRows.Rows(0)("Processed")) = 0 Then Return Fail("Request " & MessageNum & " has not been processed yet.")
                Status = CInt(oRows.Rows(0)("Status"))
                Message = CStr(oRows.Rows(0)("Response"))
                Xml = CStr(oRows.Rows(0)("ResponseXml"))
                Return 0
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function Remove(ByVal ServerId As Integer, ByVal ClientId As Integer, ByVal MessageNum As Integer) As Integer
            Try
                Return Exec("DELETE FROM fr_requests WHERE [MessageNum] = ? AND [ServerId] = ? AND [ClientId] = ?", MessageNum, ServerId, ClientId)
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Private Shared Function Number(ByVal Value As Object) As Integer
            If Value IsNot Nothing AndAlso IsNumeric(Value) Then Return CInt(Value)
            Return 0
        End Function

        ''' <summary>The stand-in pose-correction server: answers one queued request.</summary>
        Private Sub Process(ByVal MessageNum As Integer)
            ' taken by this call only if nobody answered it meanwhile
            Dim oRequest As Object = PMFRDB.FRCommon.Scalar(Me, "UPDATE fr_requests SET [Processed] = 2 WHERE [MessageNum] = ? AND [Processed] = 0 RETURNING [Message]", MessageNum)
            If oRequest Is Nothing Then Return
            Dim iStatus As Integer = 0
            Dim sResponse As String, sXml As String = ""
            Try
                Dim oFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each sPart As String In CStr(oRequest).Split(";"c)
                    Dim iEq As Integer = sPart.IndexOf("="c)
                    If iEq > 0 Then oFields(sPart.Substring(0, iEq).Trim()) = sPart.Substring(iEq + 1).Trim()
                Next
                If Not oFields.ContainsKey("FP_ID") Then Throw New ApplicationException("The request names no probe (FP_ID).")
                Dim sAngle As String = If(oFields.ContainsKey("Angle"), oFields("Angle"), "F")
                Dim oProbe As DataTable = PMFRDB.FRCommon.Table(Me, "SELECT p.[SS_ID], p.[O_ID], p.[UserName], o.[Data] FROM fr_probes p JOIN objects o ON o.[O_ID] = p.[O_ID] " &
                                                                "WHERE p.[FP_ID] = CAST(? AS uuid)", PMFRDB.FRCommon.IdText(oFields("FP_ID"), "probe id"))
                If oProbe.Rows.Count = 0 OrElse IsDBNull(oProbe.Rows(0)("Data")) Then Throw New ApplicationException("The probe to correct was not found.")
                Dim oRow As DataRow = oProbe.Rows(0)
                ' the corrected face is the input image; its eyes sit at the fixed proportions
                Dim iLeftX, iLeftY, iRightX, iRightY As Integer
                Using oStream As New IO.MemoryStream(CType(oRow("Data"), Byte())), oImage As Drawing.Image = Drawing.Image.FromStream(oStream)
                    PMFaceFind.FaceMatcher.FixedEyes(oImage.Width, oImage.Height, iLeftX, iLeftY, iRightX, iRightY)
                End Using
                Dim sNewO_ID As String = Text(PMFRDB.FRCommon.Scalar(Me, "INSERT INTO objects ([ObjectType], [Format], [Data], [LeftEyeX], [LeftEyeY], [RightEyeX], [RightEyeY], [UserName]) " &
                    "SELECT [ObjectType], [Format], [Data], ?, ?, ?, ?, ? FROM objects WHERE [O_ID] = CAST(? AS uuid) RETURNING [O_ID]",
                    iLeftX, iLeftY, iRightX, iRightY, Text(oRow("UserName")), PMFRDB.FRCommon.IdText(oRow("O_ID"), "image id")))
                Dim oFR As New PMFRDB.clsPMFRDB
                PMFRDB.FRCommon.Attach(Me, oFR)
                oFR.UserName = Text(oRow("UserName"))
                Dim sMessage As String = "", sNewFP_ID As String = ""
                If oFR.ProbeAdd(Text(oRow("SS_ID")), sNewO_ID, sMessage, sNewFP_ID) <> 0 Then Throw New ApplicationException(oFR.LastError)
                sResponse = "The pose was corrected (" & sAngle & ") and added as a new probe."
                sXml = "<PoseCorrection FP_ID=""" & Esc(oFields("FP_ID")) & """ Angle=""" & Esc(sAngle) & """ NewFP_ID=""" & Esc(sNewFP_ID) & """ O_ID=""" & Esc(sNewO_ID) &
                       """ LeftEyeX=""" & iLeftX & """ LeftEyeY=""" & iLeftY & """ RightEyeX=""" & iRightX & """ RightEyeY=""" & iRightY & """ />"
            Catch ex As Exception
                iStatus = 1
                sResponse = ex.Message
            End Try
            PMFRDB.FRCommon.Affected(Me, "UPDATE fr_requests SET [Processed] = 1, [Status] = ?, [Response] = ?, [ResponseXml] = ?, [DT_Processed] = now() WHERE [MessageNum] = ?",
                                     iStatus, sResponse, sXml, MessageNum)
        End Sub

        Private Shared Function Esc(ByVal Value As String) As String
            Return System.Security.SecurityElement.Escape(Value)
        End Function
    End Class

End Namespace
