Imports System.Configuration

''' <summary>
''' Loads one stored session into a clsSession kept in session state, then hands off to
''' Session.aspx; the object holds its probes, data filters, results and messages.
''' </summary>
Public Class SessionDisplay
	Inherits clsBasePage

#Region " Web Form Designer Generated Code "

	Protected WithEvents StyleSheet As System.Web.UI.WebControls.Literal
	Protected WithEvents theBody As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents frmSessionDisplay As System.Web.UI.HtmlControls.HtmlForm
	Protected WithEvents tblControl As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents btnClose As System.Web.UI.WebControls.Button

#End Region

	''' <summary>
	''' Error text from the last failing step, which Page_Load displays whenever a retrieval returns
	''' nonzero.
	''' </summary>
	Private m_LastError As String
	''' <summary>
	''' The session object being built: RetrieveSession creates it and RetrieveMessages reads its
	''' Probes, so messages can only be attached after a successful RetrieveSession.
	''' </summary>
	Private m_Session As clsSession

	''' <summary>
	''' Runs in a fixed order: require the Started flag, require an SS_ID, build the session, and
	''' only when it was found attach messages and move on to Session.aspx. A lookup that succeeds
	''' but finds no rows leaves Found False and sends the user back to Sessions.aspx.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		If (Session("Started") Is Nothing) Then

			Response.Redirect("FacialRecognition.aspx", True)
			Exit Sub

		End If

		Dim lRetVal As Integer
		Dim sSS_ID As String
		Dim bFound As Boolean

		sSS_ID = Request.QueryString("SS_ID")
		' An empty or missing SS_ID returns to the sessions list without touching the database.
		If (Len(sSS_ID) <= 0) Then

			ReturnToCaller()
			Exit Sub

		End If

		lRetVal = RetrieveSession(sSS_ID, bFound)
		If (lRetVal <> 0) Then

			SetErrorMessage(m_LastError, True)
			Exit Sub

		End If

		If (bFound = False) Then

			ReturnToCaller()
			Exit Sub

		End If

		lRetVal = RetrieveMessages(sSS_ID)

		Response.Redirect("Session.aspx")

	End Sub
	
	''' <summary>
	''' Returns 0 on success and 1 on failure, with the text in m_LastError or shown through
	''' SetErrorMessage; Found turns True only after every step succeeds. Column positions are found
	''' by name first, so the column order from SessionRetrieve does not matter.
	''' </summary>
	Private Function RetrieveSession(ByRef SS_ID As String, _
					ByRef Found As Boolean) As Integer

		Const THIS_PROC As Integer = 1

		Dim lRetVal As Integer
		Dim foRet As PMFRDB.clsPMFRDB
		Dim asColumns() As String
		Dim vaData() As String
		Dim lCount As Integer
		Dim lSessionIdx As Integer
		Dim lProbeIdx As Integer
		Dim lO_IDIdx As Integer
		Dim lFP_IDIdx As Integer
		Dim lSEARCH_IDIdx As Integer
		Dim lRow_IDIdx As Integer
		Dim lDFIdx As Integer
		Dim lLinkIdx As Integer
		Dim lDescIdx As Integer
		Dim lPrefilterIdx As Integer
		Dim lResultTypeIdx As Integer
		Dim lCommentIdx As Integer
		Dim lRowCountIdx As Integer
		Dim lStatusIdx As Integer
		Dim lR_IDIdx(5) As Integer
		Dim lRR_IDIdx(5) As Integer
		Dim lRD_IDIdx(5) As Integer
		Dim lRS_IDIdx(5) As Integer
		Dim lHide(5) As Integer
		Dim lColumns As Integer
		Dim lColumn As Integer
		Dim lRowIdx As Integer
		Dim lDataIdx As Integer
		Dim oProbe As clsProbe
		Dim oProbeList As clsProbeList
		Dim oDF As clsDataFilter
		Dim oDFList As clsDataFilterList
		Dim oRL As clsResultList
		Dim oRes As clsResult
		Dim lCurrentPrefilter As Integer
		Dim iLoopR As Integer
		Dim lHaveResults As Boolean
		Dim sLastFP_ID As String
		Dim lSessionIPS As Integer
		Dim sSecondaryDesc As String
		Dim lInvestigativeLead As Integer
		Dim sRequestAgency As String
		Dim sRequester As String
		Dim lUserIDIdx As Integer

		' Set before error trapping, so every early exit, including the empty result, reports not
		' found.
		Found = False

		On Error GoTo LocalError

		foRet = New PMFRDB.clsPMFRDB

		With foRet

			.DSN = Session("DSN")
			.DBUserName = Session("DBUserName")
			.DBPassword = Session("DBPassword")

			.Site = Session("Site")
			.UserName = Session("UserName")

		End With

		lRetVal = foRet.SessionRetrieve(SS_ID, asColumns, vaData, lCount)
		If (lRetVal <> 0) Then

			m_LastError = foRet.LastError
			RetrieveSession = THIS_PROC
			Exit Function

		End If

		' No rows is not an error: 0 is returned with Found still False.
		If (lCount <= 0) Then

			RetrieveSession = 0
			Exit Function

		End If

		' -1 marks a column absent from the result set; the check after the scan covers
		' SESSION_ID.
		lSessionIdx = -1
		lProbeIdx = -1
		lFP_IDIdx = -1
		lLinkIdx = -1
		lSEARCH_IDIdx = -1
		lDFIdx = -1
		lO_IDIdx = -1
		lDescIdx = -1
		lRow_IDIdx = -1
		lRowCountIdx = -1
		lCommentIdx = -1
		lStatusIdx = -1
		lResultTypeIdx = -1
		lPrefilterIdx = -1
		lUserIDIdx = -1

		' Only slots 0 to 4 are used, matching the numeric suffixes 1 to 5 accepted below.
		For lDataIdx = 0 To 4

			lR_IDIdx(lDataIdx) = -1
			lRR_IDIdx(lDataIdx) = -1
			lRD_IDIdx(lDataIdx) = -1
			lRS_IDIdx(lDataIdx) = -1
			lHide(lDataIdx) = -1

		Next lDataIdx
		
		' UBound gives the last column index, so N columns are scanned as 0 to N-1.
		lColumns = UBound(asColumns)
		For lColumn = 0 To lColumns

			If (asColumns(lColumn) = "SESSION_ID") Then

				lSessionIdx = lColumn

			ElseIf (asColumns(lColumn) = "SESSION_DESC") Then

				lProbeIdx = lColumn

			ElseIf (asColumns(lColumn) = "PROBE_O_ID") Then

				lO_IDIdx = lColumn

			ElseIf (asColumns(lColumn) = "PROBE_FP_ID") Then

				lFP_IDIdx = lColumn

			ElseIf (asColumns(lColumn) = "PROBE_SEARCH_ID") Then

				lSEARCH_IDIdx = lColumn

			ElseIf (asColumns(lColumn) = "PROBE_PROBE_ROW") Then

				lRow_IDIdx = lColumn

			ElseIf (asColumns(lColumn) = "PROBE_ROW_COUNT") Then

				lRowCountIdx = lColumn

			ElseIf (asColumns(lColumn) = "PROBE_STATUS") Then

				lStatusIdx = lColumn

			ElseIf (asColumns(lColumn) = "DATAFILTER_DF_ID") Then

				lDFIdx = lColumn

			ElseIf (asColumns(lColumn) = "DATAFILTER_LINKED_DF_ID") Then

				lLinkIdx = lColumn

			ElseIf (asColumns(lColumn) = "DATAFILTER_DESC") Then

				lDescIdx = lColumn

			ElseIf (asColumns(lColumn) = "DATAFILTER_Prefilter") Then

				lPrefilterIdx = lColumn

			ElseIf (asColumns(lColumn) = "ResultType") Then

				lResultTypeIdx = lColumn

			ElseIf (asColumns(lColumn) = "COMMENT") Then

				lCommentIdx = lColumn

			ElseIf (asColumns(lColumn) = "SESSION_U_ID") Then

				lUserIDIdx = lColumn

			ElseIf (InStr(asColumns(lColumn), "RESULTO_ID") > 0) Then

				' Result columns carry a slot number after a fixed prefix: for RESULTO_ID3, Mid
				' starts at position 11 and yields 3, which fills slot 2. Suffixes outside 1 to 5
				' are ignored, and a suffix that does not convert to a number raises an error
				' handled at LocalError. Exact names are tested before these prefix checks, and
				' InStr matches the prefix anywhere in the name.
				lDataIdx = Mid(asColumns(lColumn), (Len("RESULTO_ID") + 1))
				If (lDataIdx >= 1 And lDataIdx <= 5) Then

					lR_IDIdx(lDataIdx - 1) = lColumn

				End If

			ElseIf (InStr(asColumns(lColumn), "RESULTR_ID") > 0) Then

				lDataIdx = Mid(asColumns(lColumn), (Len("RESULTR_ID") + 1))
				If (lDataIdx >= 1 And lDataIdx <= 5) Then

					lRR_IDIdx(lDataIdx - 1) = lColumn

				End If

			ElseIf (InStr(asColumns(lColumn), "RESULTD_ID") > 0) Then

				lDataIdx = Mid(asColumns(lColumn), (Len("RESULTD_ID") + 1))
				If (lDataIdx >= 1 And lDataIdx <= 5) Then

					lRD_IDIdx(lDataIdx - 1) = lColumn

				End If

			ElseIf (InStr(asColumns(lColumn), "RESULTScore") > 0) Then

				lDataIdx = Mid(asColumns(lColumn), (Len("RESULTScore") + 1))
				If (lDataIdx >= 1 And lDataIdx <= 5) Then

					lRS_IDIdx(lDataIdx - 1) = lColumn

				End If

			ElseIf (InStr(asColumns(lColumn), "Hide") > 0) Then

				' Tested last, so any remaining column containing Hide is read as a hide flag; for
				' example, Hide4 fills slot 3.
				lDataIdx = Mid(asColumns(lColumn), (Len("Hide") + 1))
				If (lDataIdx >= 1 And lDataIdx <= 5) Then

					lHide(lDataIdx - 1) = lColumn

				End If

			End If

		Next lColumn

		If (lSessionIdx = -1) Then

			m_LastError = "Unable to find SESSION_ID in result set."
			RetrieveSession = THIS_PROC
			Exit Function

		End If

		' GetSessionState loads or creates the stored object, but it is replaced next, so each
		' display starts from an empty clsSession.
		GetSessionState()

		m_Session = Nothing
		m_Session = New clsSession
		' The new object is stored under SessionState before it is filled in.
		Session("SessionState") = m_Session

		m_Session.SS_ID = SS_ID
		m_Session.Description = vaData(lProbeIdx)
		m_Session.ID = vaData(lSessionIdx)

		' The owner's user id is read from the first row; a viewer whose U_ID differs gets
		' ReadOnly set to True.
		If (Session("U_ID") <> vaData(lUserIDIdx)) Then Session("ReadOnly") = True Else Session("ReadOnly") = False

		' A data-filter selection saved for this same SS_ID is carried over; one saved for any
		' other session is cleared.
		If (Session("Session_Filter_SS_ID") = m_Session.SS_ID) Then

			m_Session.Filter_D_ID = Session("Filter_D_ID")

		Else

			m_Session.Filter_D_ID = ""

		End If

		oProbeList = m_Session.Probes

		lHaveResults = False
		sLastFP_ID = ""

		For lRowIdx = 0 To (lCount - 1)

			' A new probe starts only when the row has a non-empty FP_ID that differs from the
			' last probe's; following rows with the same or an empty FP_ID add data filters to
			' that probe. For FP_IDs A, A, B this yields two probes: A with two filters and B with
			' one.
			If ((Len(vaData(lCurrentPrefilter + lFP_IDIdx)) > 0) AndAlso _
					(vaData(lCurrentPrefilter + lFP_IDIdx) <> sLastFP_ID)) Then

				oProbe = New clsProbe

				If (lHaveResults = False) Then

					' First result of first filter is automatically selected
					oProbe.Selected = True
					lHaveResults = True

				End If

				oProbe.FP_ID = vaData(lCurrentPrefilter + lFP_IDIdx)
				sLastFP_ID = oProbe.FP_ID
				oProbe.O_ID = vaData(lCurrentPrefilter + lO_IDIdx)
				oProbe.Status = vaData(lCurrentPrefilter + lStatusIdx)
				oProbe.Comment = vaData(lCurrentPrefilter + lCommentIdx)

				oProbeList.Add(oProbe)

			End If

			' Rows before the first probe exists add nothing; later rows attach to the most
			' recently created probe.
			If (oProbeList.Count > 0) Then
				
				oDFList = oProbe.DataFilterList

				oDF = New clsDataFilter

				oDF.DF_ID = vaData(lCurrentPrefilter + lDFIdx)

				oDF.Description = vaData(lCurrentPrefilter + lDescIdx)

				' Long descriptions are cut to MaxDataFilterDesc characters plus an ellipsis: with
				' a limit of 10, a 14-character text becomes its first 10 characters and "...", 13
				' in all.
				If (Len(oDF.Description) > Session("MaxDataFilterDesc")) Then

					oDF.Description = Mid(oDF.Description, 1, Session("MaxDataFilterDesc")) & "..."

				End If

				' Prefilter is set only when the column exists and its value is numeric; otherwise
				' the filter keeps its default.
				If ((lPrefilterIdx >= 0) AndAlso (IsNumeric(vaData(lCurrentPrefilter + lPrefilterIdx)))) Then oDF.Prefilter = vaData(lCurrentPrefilter + lPrefilterIdx)
      
				oDF.ResultType = vaData(lCurrentPrefilter + lResultTypeIdx)

				oRL = oDF.ResultList

				' Up to five results per row, one per slot; a slot is used only when its
				' RESULTO_ID column exists and holds a non-empty value.
				For iLoopR = 0 To 4

					If ((lR_IDIdx(iLoopR) >= 0) AndAlso (Len(vaData(lCurrentPrefilter + lR_IDIdx(iLoopR))) > 0)) Then

						oRes = New clsResult

						With oRes

							.O_ID = vaData(lCurrentPrefilter + lR_IDIdx(iLoopR))
							.D_ID = vaData(lCurrentPrefilter + lRD_IDIdx(iLoopR))
							.R_ID = vaData(lCurrentPrefilter + lRR_IDIdx(iLoopR))
							.Score = vaData(lCurrentPrefilter + lRS_IDIdx(iLoopR))

							.Hide = vaData(lCurrentPrefilter + lHide(iLoopR))
							' One hidden result is enough to mark the whole list as containing
							' hidden entries.
							If (.Hide = 1) Then

								oRL.ContainsHidden = True

							End If

						End With

						oRL.Add(oRes)

					End If

				Next iLoopR

				oDFList.Add(oDF)

			End If
	 
			lCurrentPrefilter = lCurrentPrefilter + lColumns

		Next lRowIdx

		' The IPS lookup runs only when the IPSTurnOffAndOn app setting is exactly ON; any nonzero
		' value from GetIPS sets IPS True.
		If System.Configuration.ConfigurationManager.AppSettings.Item("IPSTurnOffAndOn") = "ON" Then
			lRetVal = foRet.GetIPS(SS_ID, lSessionIPS)
			If (lRetVal <> 0) Then
				SetErrorMessage(foRet.LastError, False)
				RetrieveSession = THIS_PROC
				Exit Function
			End If

			If lSessionIPS = 0 Then
				m_Session.IPS = False
			Else
				m_Session.IPS = True
			End If
		End If

		' Each optional field below is fetched only when its matching session key is non-empty; a
		' failing fetch is shown through SetErrorMessage, returns 1 and leaves Found False.
		If (Len(Session("SessionSecondaryDescription")) > 0) Then

			lRetVal = foRet.GetSecondaryDesc(SS_ID, sSecondaryDesc)
			If (lRetVal <> 0) Then

				SetErrorMessage(foRet.LastError, False)
				RetrieveSession = THIS_PROC
				Exit Function

			End If

			m_Session.SecondaryDesc = sSecondaryDesc

		End If

		If (Len(Session("SessionInvestigativeLeadReport")) > 0) Then

			lRetVal = foRet.GetInvestigativeLead(SS_ID, lInvestigativeLead)
			If (lRetVal <> 0) Then

				SetErrorMessage(foRet.LastError, False)
				RetrieveSession = THIS_PROC
				Exit Function

			End If

			m_Session.InvestigativeLead = lInvestigativeLead

		End If

		If (Len(Session("SessionRequestAgency")) > 0) Then

			lRetVal = foRet.GetRequestAgency(SS_ID, sRequestAgency)
			If (lRetVal <> 0) Then

				SetErrorMessage(foRet.LastError, False)
				RetrieveSession = THIS_PROC
				Exit Function

			End If

			m_Session.RequestAgency = sRequestAgency

		End If

		If (Len(Session("SessionRequester")) > 0) Then

			lRetVal = foRet.GetRequester(SS_ID, sRequester)
			If (lRetVal <> 0) Then

				SetErrorMessage(foRet.LastError, False)
				RetrieveSession = THIS_PROC
				Exit Function

			End If

			m_Session.Requester = sRequester

		End If

		' Reached only when every step succeeded, which is what lets Page_Load continue to
		' Session.aspx.
		Found = True

		Exit Function

' Any runtime error in the method, such as a failed conversion or index lookup, lands here and
' returns 1 with Found still False.
LocalError:

		m_LastError = "SessionDisplay.aspx (RetrieveSession) failed. " & Err.Description
		RetrieveSession = THIS_PROC
		Exit Function

	End Function

	''' <summary>
	''' Attaches message text to the probes of m_Session by FP_ID. It returns 0 on success or when
	''' there are no messages, and 1 with m_LastError set otherwise.
	''' </summary>
	Private Function RetrieveMessages(ByRef SS_ID As String) As Integer

		'	Retrieve all the messages associated with the session IPA results.  If a message is
		'	an error or warning state that the message is an error or warning.

		Const THIS_PROC As Integer = 1

		On Error GoTo LocalError

		Dim lRetVal As Integer
		Dim foRet As PMFRDB.clsPMFRDB
		Dim asColumns() As String
		Dim vaData() As String
		Dim lCount As Integer
		Dim lDataIdx As Integer
		Dim lRowIdx As Integer
		Dim lRowCount As Integer
		Dim sFP_ID As String
		Dim sMessage As String
		Dim lMessageIdx As Integer
		Dim oProbe As clsProbe
		Dim lFP_IDIdx As Integer
		Dim oProbeList As clsProbeList
		Dim sRTDesc As String
		Dim lRTDescIdx As Integer
		Dim lCurRow As Integer

		foRet = New PMFRDB.clsPMFRDB
		lMessageIdx = -1
		lRTDescIdx = -1
		lFP_IDIdx = -1

		With foRet

			.DSN = Session("DSN")
			.DBUserName = Session("DBUserName")
			.DBPassword = Session("DBPassword")

			.Site = Session("Site")
			.UserName = Session("UserName")

		End With

		'Execute the retrieval command
		lRetVal = foRet.MessageRetrieve(SS_ID, asColumns, vaData, lCount)

		If (lRetVal <> 0) Then

			m_LastError = foRet.LastError
			RetrieveMessages = THIS_PROC
			Exit Function

		End If

		If (lCount <= 0) Then

			RetrieveMessages = 0
			Exit Function

		End If

		lRowCount = UBound(asColumns)
		'Find columns / rows in results
		For lDataIdx = 0 To lRowCount

			If (asColumns(lDataIdx) = "Message") Then

				lMessageIdx = lDataIdx

			ElseIf (asColumns(lDataIdx) = "ResultTypeDesc") Then

				lRTDescIdx = lDataIdx

			ElseIf (asColumns(lDataIdx) = "FP_ID") Then

				lFP_IDIdx = lDataIdx

			End If

		Next lDataIdx

		' All three columns are required; the first missing one is reported and no message is
		' attached.
		If lMessageIdx = -1 Then

			m_LastError = "Unable to find Message in result set."
			RetrieveMessages = THIS_PROC
			Exit Function

		End If

		If lFP_IDIdx = -1 Then

			m_LastError = "Unable to find FP_ID in result set."
			RetrieveMessages = THIS_PROC
			Exit Function

		End If

		If lRTDescIdx = -1 Then

			m_LastError = "Unable to find ResultTypeDesc in result set."
			RetrieveMessages = THIS_PROC
			Exit Function

		End If

		oProbeList = m_Session.Probes

		For lRowIdx = 0 To (lCount - 1)

			lCurRow = lRowIdx * lRowCount
			sFP_ID = vaData(lCurRow + lFP_IDIdx)
			sMessage = vaData(lCurRow + lMessageIdx)
			sRTDesc = vaData(lCurRow + lRTDescIdx)
      
			oProbe = Nothing
			' Messages whose FP_ID has no matching probe are dropped.
			oProbe = oProbeList.ItemByFP_ID(sFP_ID)
			If (oProbe Is Nothing = False) Then
      
				' Messages accumulate: each later one follows a space and a new line, and a
				' non-empty result type description is prefixed with a dash. With existing text A,
				' description Warn and message low, the probe ends up with A, a space, a new line,
				' then Warn - low.
				If (Len(oProbe.Message) > 0) Then oProbe.Message = oProbe.Message & " " & vbNewLine
				If (Len(sRTDesc) > 0) Then oProbe.Message = oProbe.Message & sRTDesc & " - "
				oProbe.Message = oProbe.Message & sMessage

			End If

		Next lRowIdx

		RetrieveMessages = 0

		Exit Function

LocalError:

		m_LastError = "SessionDisplay.aspx (RetrieveMessages) failed. " & Err.Description
		RetrieveMessages = THIS_PROC
		Exit Function

	End Function

	''' <summary>
	''' Ensures SessionState holds a clsSession, creating and storing one if it is absent, then
	''' points m_Session at the stored object.
	''' </summary>
	Private Sub GetSessionState()

		If (Session("SessionState") Is Nothing) Then

			m_Session = New clsSession

			Session("SessionState") = m_Session

		End If

		m_Session = Session("SessionState")

	End Sub

	''' <summary>
	''' Writes a script that closes the top-level browser window instead of navigating.
	''' </summary>
	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Response.Write("<script>window.top.close();</script>")
	End Sub

	''' <summary>
	''' Redirect with True ends the current response, so nothing after the call runs.
	''' </summary>
	Private Sub ReturnToCaller()

		Response.Redirect("Sessions.aspx", True)

	End Sub

End Class
