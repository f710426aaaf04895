' Works out which printable reports apply to a record and sends the browser on to view them.
' Page_Load copies the querystring identifiers into a clsPrintState kept in Session("PrintState").
' RetrievePrints then loads report rows through clsPMReportsDB and rebuilds the state's Prints
' collection. The page redirects to PrintList.aspx when there are several prints and to
' PrintDisplay.aspx when there is one. GetPrintState must run before m_PrintState is used, and
' ReturnToCaller rebuilds the calling page's URL from the identifiers saved in that state.
Imports PMReportsDB.clsPMReportsDB
Imports System.Configuration.ConfigurationSettings

Public Class Print
    Inherits clsBasePage

    ''' <summary>
    ''' Text of the last failure in RetrievePrints, which Page_Load shows through SetErrorMessage.
    ''' </summary>
    Private m_LastError As String
    Private m_PrintState As clsPrintState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim iReturn As Integer
        Dim sPrintReturnPage As String
        Dim sPrintType As String
        Dim bFound As Boolean

        ' Any request without the session's Started marker goes to the start page before the
        ' querystring is read.
        If Session("Started") Is Nothing Then Response.Redirect("FacialRecognition.aspx", True)

        GetPrintState()

        'Extract the parameters from the querystring
        sPrintReturnPage = Request.QueryString("PrintReturnPage")
        ' Without a return page there is nowhere to send the user back to, so the start page is
        ' used instead of ReturnToCaller.
        If Len(sPrintReturnPage) <= 0 Then
            Response.Redirect("FacialRecognition.aspx", True)
        End If
        m_PrintState.PrintReturnPage = sPrintReturnPage

        sPrintType = Request.QueryString("PrintType")
        ' The return page is already saved at this point, so a missing print type sends the user
        ' straight back to it.
        If Len(sPrintType) <= 0 Then
            ReturnToCaller()
            Return
        End If
        m_PrintState.PrintType = sPrintType

        ' The remaining identifiers are stored as given, even when empty. RetrievePrints uses D_ID
        ' to pick its query, and ReturnToCaller uses the rest to rebuild the caller's URL.
        Dim sSS_ID As String = Request.QueryString("SS_ID")
        m_PrintState.SS_ID = sSS_ID

        Dim sR_ID As String = Request.QueryString("R_ID")
        m_PrintState.R_ID = sR_ID

        Dim sD_ID As String = Request.QueryString("D_ID")
        m_PrintState.D_ID = sD_ID

        Dim sO_ID1 As String = Request.QueryString("O_ID1")
        m_PrintState.O_ID1 = sO_ID1

        Dim sO_ID2 As String = Request.QueryString("O_ID2")
        m_PrintState.O_ID2 = sO_ID2

        Dim sOC_ID As String = Request.QueryString("OC_ID")
        m_PrintState.OC_ID = sOC_ID

        Dim sFP_ID As String = Request.QueryString("FP_ID")
        m_PrintState.FP_ID = sFP_ID

        Dim sCombinedType As String = Request.QueryString("CombinedType")
        m_PrintState.CombinedType = sCombinedType

        Dim sDF_ID As String = Request.QueryString("DF_ID")
        m_PrintState.DF_ID = sDF_ID

        Dim sResultType As String = Request.QueryString("ResultType")
        m_PrintState.ResultType = sResultType

        Dim sReturnPageReturn As String = Request.QueryString("ReturnPageReturn")
        m_PrintState.ReturnPageReturn = sReturnPageReturn

        ' A nonzero return carries its reason in m_LastError, which is shown instead of
        ' redirecting.
        iReturn = RetrievePrints(bFound)
        If iReturn <> 0 Then
            SetErrorMessage(m_LastError)
            Exit Sub
        End If

        If Not bFound Then
            ReturnToCaller()
            Exit Sub
        End If

        ' Several matching prints show the chooser list. A single print opens directly at index 1,
        ' which matches the 1-based PrintIndex set in RetrievePrints.
        If m_PrintState.PrintCount > 1 Then
            Response.Redirect("PrintList.aspx")
            Exit Sub
        Else
            Response.Redirect("PrintDisplay.aspx?PrintIndex=1")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Looks up the report definitions for the current print type and record, keeps the rows whose
    ''' format can be shown, and stores them in m_PrintState. It returns 0 with Found set to True
    ''' only when at least one print was kept. Every other exit leaves the initial return value of 1
    ''' with a message in m_LastError, including runtime errors trapped at SubError.
    ''' </summary>
    Private Function RetrievePrints(ByRef Found As Boolean) As Integer
        Dim iReturn As Integer

        Dim sMsg As String

        Dim saFields() As String
        Dim saValues() As String

        Dim lPRrCodeCol As Integer
        Dim lIdentifierCol As Integer
        Dim lDescriptionCol As Integer
        Dim lFilenameCol As Integer
        Dim lTypeCodeCol As Integer
        Dim lGrowthCol As Integer
        Dim lWidthHeightRatioCol As Integer
        Dim lTmpCol As Integer
        Dim lNumObjPerPageCol As Integer
        Dim lPrinterCol As Integer
        Dim lReportFormatCodeIDCol As Integer
        Dim lReportFormatCodeCol As Integer
        Dim lSearchModeCol As Integer
        Dim lNumRecs As Integer
        Dim lNumCols As Integer
        Dim lIndex As Integer
        Dim i As Integer
        Dim objPMReportsDB As PMReportsDB.clsPMReportsDB

        RetrievePrints = 1

        Found = False
        On Error GoTo SubError
        'Get ALL Print Types for the current Data Record

        objPMReportsDB = New PMReportsDB.clsPMReportsDB

        With objPMReportsDB
            .DSN = CStr(Session("DSN"))
            .DBUserName = CStr(Session("DBUserName"))
            .DBPassword = CStr(Session("DBPassword"))
            .Site = CStr(Session("Site"))
            .UserName = CStr(Session("UserName"))
        End With

        Dim oSearchMode As clsSearchMode

        ' The session's search mode applies only to WebLineup prints; any other print type gets a
        ' fresh clsSearchMode.
        If (Not Session("SearchMode") Is Nothing) And (m_PrintState.PrintType = "WebLineup") Then
            oSearchMode = CType(Session("SearchMode"), clsSearchMode)
        Else
            oSearchMode = New clsSearchMode
        End If
        ' With a record ID the reports are limited to that record, and further narrowed by search
        ' mode when SM_ID is set. Without a record ID, every report of the print type is read.
        If Len(m_PrintState.D_ID) > 0 Then
            If Not oSearchMode.SM_ID Is Nothing Then
                iReturn = objPMReportsDB.RetrieveTypeByD_IDMode(m_PrintState.PrintType, m_PrintState.D_ID, oSearchMode.SM_ID, saFields, saValues, lNumRecs)
            Else
                iReturn = objPMReportsDB.RetrieveTypeByD_ID(m_PrintState.PrintType, m_PrintState.D_ID, saFields, saValues, lNumRecs)
            End If
        Else
            iReturn = objPMReportsDB.RetrieveByType(m_PrintState.PrintType, saFields, saValues, lNumRecs)
        End If
        If iReturn <> 0 Then
            m_LastError = objPMReportsDB.LastError
            Exit Function
        End If
        objPMReportsDB = Nothing

        If lNumRecs <= 0 Then
            m_LastError = "No prints defined for this record."
            Exit Function
        End If
        ' saValues is one flat array holding the rows one after another, and each row is lNumCols
        ' values long.
        lNumCols = UBound(saFields)

        lPRrCodeCol = -1
        lIdentifierCol = -1
        lDescriptionCol = -1
        lFilenameCol = -1
        lTypeCodeCol = -1
        lGrowthCol = -1
        lWidthHeightRatioCol = -1
        lTmpCol = -1
        lNumObjPerPageCol = -1
        lPrinterCol = -1
        lReportFormatCodeIDCol = -1
        lReportFormatCodeCol = -1
        lSearchModeCol = -1

        ' Each known field name records its 1-based position, so a field at index 0 stores 1 and
        ' is later read as saValues(lIndex + 0).
        For i = 0 To lNumCols - 1
            Select Case saFields(i)
                Case "R_ID"
                    lPRrCodeCol = i + 1
                Case "Identifier"
                    lIdentifierCol = i + 1
                Case "Description"
                    lDescriptionCol = i + 1
                Case "FileName"
                    lFilenameCol = i + 1
                Case "CodeType"
                    lTypeCodeCol = i + 1
                Case "Growth"
                    lGrowthCol = i + 1
                Case "Width_Heighth_Ratio"
                    lWidthHeightRatioCol = i + 1
                Case "T_ID"
                    lTmpCol = i + 1
                Case "NumObjectsPerPage"
                    lNumObjPerPageCol = i + 1
                Case "Printer"
                    lPrinterCol = i + 1
                Case "ReportFormatCode_ID"
                    lReportFormatCodeIDCol = i + 1
                Case "ReportFormatCode"
                    lReportFormatCodeCol = i + 1
                Case "SM_ID"
                    lSearchModeCol = i + 1
            End Select
        Next i
        ' Each required column is checked in turn, and the first missing one ends the lookup with
        ' its name in the message.
        If lPRrCodeCol = 0 Then
            m_LastError = "Column not found in result set: C_ID"
            Exit Function
        End If

        If lIdentifierCol = 0 Then
            m_LastError = "Column not found in result set: Identifier"
            Exit Function
        End If

        If lDescriptionCol = 0 Then
            m_LastError = "Column not found in result set: Report Description"
            Exit Function
        End If

        If lFilenameCol = 0 Then
            m_LastError = "Column not found in result set: Filename"
            Exit Function
        End If

        If lTypeCodeCol = 0 Then
            m_LastError = "Column not found in result set: CodeType"
            Exit Function
        End If

        If lGrowthCol = 0 Then
            m_LastError = "Column not found in result set: Growth"
            Exit Function
        End If

        If lWidthHeightRatioCol = 0 Then
            m_LastError = "Column not found in result set: Width/Height Ratio"
            Exit Function
        End If

        If lTmpCol = 0 Then
            m_LastError = "Column not found in result set: T_ID"
            Exit Function
        End If

        If lNumObjPerPageCol = 0 Then
            m_LastError = "Column not found in result set: NumObjectsPerPage"
            Exit Function
        End If

        If lPrinterCol = 0 Then
            m_LastError = "Column not found in result set: Printer"
            Exit Function
        End If
        If lReportFormatCodeIDCol = 0 Then
            m_LastError = "Column not found in result set: ReportFormatCodeID"
            Exit Function
        End If

        If lReportFormatCodeCol = 0 Then
            m_LastError = "Column not found in result set: ReportFormatCode"
            Exit Function
        End If

        If lSearchModeCol = 0 Then
            m_LastError = "Column not found in result set: SM_ID"
            Exit Function
        End If


        ' Build up the module scope collection of prints
        GetPrintState()
        ' The state is re-read and its collection replaced, so prints left from an earlier request
        ' never mix with this record's list.
        m_PrintState.PrintCount = 0
        m_PrintState.PrintIndex = 1
        m_PrintState.Prints = New Collection

        Dim oPrintRec As clsPrintRec
        i = 0
        lIndex = 0
        ' Only the length of the configured Reporting Services URL is used here: an empty setting
        ' hides every ReportingServices report.
        sMsg = AppSettings("ReportingServicesURL")
        Dim iLengthReportingServicesURL As Integer
        iLengthReportingServicesURL = Len(sMsg)
        Do While i < lNumRecs
            ' A row is kept when its format code is HTML. It is also kept when the code is
            ' ReportingServices, a Reporting Services URL is configured and the session's
            ' CheckViewSSRS flag is True. Rows with any other format are skipped without an error.
            If saValues(lIndex + (lReportFormatCodeCol - 1)) = "HTML" Or (saValues(lIndex + (lReportFormatCodeCol - 1)) = "ReportingServices" And iLengthReportingServicesURL > 0 And Session("CheckViewSSRS") = True) Then
                oPrintRec = New clsPrintRec
                ' Example: with 13 columns, the third row (i = 2) starts at lIndex 26, so a field
                ' at stored position 2 is read from saValues(27).
                oPrintRec.R_ID = saValues(lIndex + (lPRrCodeCol - 1))
                oPrintRec.Identifier = saValues(lIndex + (lIdentifierCol - 1))
                oPrintRec.Description = saValues(lIndex + (lDescriptionCol - 1))
                oPrintRec.FileName = saValues(lIndex + (lFilenameCol - 1))
                oPrintRec.CodeType = saValues(lIndex + (lTypeCodeCol - 1))
                oPrintRec.Growth = saValues(lIndex + (lGrowthCol - 1))
                oPrintRec.Width_Heighth_Ratio = saValues(lIndex + (lWidthHeightRatioCol - 1))
                oPrintRec.NumObjPerPage = saValues(lIndex + (lNumObjPerPageCol - 1))
                oPrintRec.Printer = saValues(lIndex + (lPrinterCol - 1))
                oPrintRec.FormatCode_ID = saValues(lIndex + (lReportFormatCodeIDCol - 1))
                oPrintRec.FormatCode = saValues(lIndex + (lReportFormatCodeCol - 1))
                oPrintRec.SM_ID = saValues(lIndex + (lSearchModeCol - 1))
                'Add to our collection
                m_PrintState.Prints.Add(oPrintRec)
                m_PrintState.PrintCount += 1
            End If
            i += 1
            ' lIndex moves forward one whole row on each pass, so it stays equal to i times
            ' lNumCols.
            lIndex += lNumCols
        Loop
        ' Every row may be filtered out, and that case is reported the same way as an empty
        ' result.
        If m_PrintState.PrintCount = 0 Then
            m_LastError = "No prints defined for this record."
            Exit Function
        End If
        Found = True
        Return 0
SubError:
        ' Any runtime error in the lookup lands here; the function returns 1 with the error text
        ' in m_LastError.
        m_LastError = "Print.aspx(RetrievePrints) failed. " & Err.Description
        Exit Function
    End Function
    ''' <summary>
    ''' Binds m_PrintState to the session's print state, creating and storing one on first use.
    ''' Later calls in this request and in later requests then share the same object.
    ''' </summary>
    Private Sub GetPrintState()
        If Session("PrintState") Is Nothing Then
            m_PrintState = New clsPrintState
            Session("PrintState") = m_PrintState
        End If
        m_PrintState = CType(Session("PrintState"), clsPrintState)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closes the browser's top window with script instead of a server redirect.
        Response.Write("<script>window.top.close();</script>")
    End Sub

    ''' <summary>
    ''' Treats a return page as local only when it has no colon and no control characters, and,
    ''' after trimming and turning backslashes into slashes, does not start with two slashes. For
    ''' example, "Sessions" passes, while "http:x" and "//host" are rejected.
    ''' </summary>
    Private Function IsLocalPage(ByVal sPage As String) As Boolean
        If sPage.IndexOf(":"c) >= 0 Then Return False
        For Each c As Char In sPage
            If Char.IsControl(c) Then Return False
        Next
        Dim sPath As String = sPage.Trim().Replace("\"c, "/"c)
        Return Not sPath.StartsWith("//")
    End Function

    Private Sub ReturnToCaller()
        ' The return page is used only as a bare name with .aspx appended. A missing or non-local
        ' name goes to the start page instead.
        If Len(m_PrintState.PrintReturnPage) > 0 AndAlso IsLocalPage(m_PrintState.PrintReturnPage) Then
            ' Each known caller gets back the identifiers it needs to rebuild its view. The values
            ' are joined into the URL exactly as they are stored in the print state.
            If m_PrintState.PrintReturnPage = "DataImage" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?R_ID=" & m_PrintState.R_ID & "&D_ID=" & m_PrintState.D_ID & "&ReturnPage=" + m_PrintState.ReturnPageReturn, True)

            ElseIf m_PrintState.PrintReturnPage = "SideBySide" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?SS_ID=" & m_PrintState.SS_ID & "&FP_ID=" & m_PrintState.FP_ID & "&Type=" & m_PrintState.CombinedType, True)

            ElseIf m_PrintState.PrintReturnPage = "SideBySideRow" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?SS_ID=" & m_PrintState.SS_ID & "&FP_ID=" & m_PrintState.FP_ID & "&DF_ID=" & m_PrintState.DF_ID & "&ResultType=" & m_PrintState.ResultType, True)

            ElseIf m_PrintState.PrintReturnPage = "SideBySideOne" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?SS_ID=" & m_PrintState.SS_ID & "&FP_ID=" & m_PrintState.FP_ID & "&DF_ID=" & m_PrintState.DF_ID & "&O_ID=" & m_PrintState.O_ID2 & "&ResultType=" & m_PrintState.ResultType & "&CombinedType=" & m_PrintState.CombinedType, True)

            Else    'Sessions, Groups

                ' Pages that take no parameters get the bare name.
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx", True)
            End If
        Else
            Response.Redirect("FacialRecognition.aspx", True)
        End If
    End Sub

    Private Sub btnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReturn.Click
        ' GetPrintState runs first so that m_PrintState is bound before ReturnToCaller reads it.
        GetPrintState()
        ReturnToCaller()
    End Sub
End Class
