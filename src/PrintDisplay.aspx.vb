' Shows a paged print preview of a report in a frame, with Previous, Next, Print and Close
' buttons. On first load, SetReportData takes the session PrintState, picks a print definition by
' the PrintIndex query value, clears earlier report blobs, fills new blob rows for the current
' PrintType and records print activity. The report is then built either by the HTML report class,
' with its layout kept in the session ReportData and the frame pointed at Report.aspx, or through
' a Reporting Services URL built from config and session values. Paging state lives in the session
' ReportData and is moved by the Next and Previous handlers. Close empties the blobs, drops the
' session data and redirects to the page named in PrintState.
Imports PMReportBlobsDB.clsPMReportBlobsDB
Imports PMReportsDB.clsPMReportsDB
Imports PMSelectActDB.clsPMSelectActDB
Imports PMReportHTML.clsPMReportHTML

Partial Public Class PrintDisplay
    Inherits clsBasePage

    ''' <summary>
    ''' Holds the message from the last failed step. Page_Load and the button handlers show it when
    ''' a method returns a nonzero code.
    ''' </summary>
    Private m_LastError As String
    ''' <summary>
    ''' Set by GetReportData. It is True only when a ReportData object already sat in session before
    ''' the call, not when one was just created.
    ''' </summary>
    Private m_ReportDataFound As Boolean = False
    ''' <summary>
    ''' Paging and report state for this print. It is stored under the session key "ReportData" and
    ''' survives postbacks there.
    ''' </summary>
    Private m_ReportData As clsReportData
    ''' <summary>
    ''' Print request state shared with the calling page through the session key "PrintState".
    ''' </summary>
    Private m_PrintState As clsPrintState

    ''' <summary>
    ''' Creates and stores an empty PrintState when the session has none. Either way it then reads
    ''' the object back from session, so m_PrintState always refers to the session entry.
    ''' </summary>
    Private Sub GetPrintState()

        If Me.Session("PrintState") Is Nothing Then
            m_PrintState = New clsPrintState
            Me.Session("PrintState") = m_PrintState
        End If
        m_PrintState = CType(Me.Session("PrintState"), clsPrintState)
    End Sub

    ''' <summary>
    ''' Loads the session ReportData, or creates and stores a new one. The found flag tells callers
    ''' whether paging data from an earlier request exists.
    ''' </summary>
    Private Sub GetReportData()

        If Me.Session("ReportData") Is Nothing Then
            m_ReportData = New clsReportData
            Me.Session("ReportData") = m_ReportData
            m_ReportDataFound = False
        Else
            m_ReportData = CType(Me.Session("ReportData"), clsReportData)
            m_ReportDataFound = True
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when there is nothing to clean or after the blobs for the stored ReportId are
    ''' emptied and the session entry removed. It returns 1 only when BlobsEmpty fails, leaving the
    ''' session data in place.
    ''' </summary>
    Private Function CleanReportData() As Integer

        Dim iRetVal As Integer = 1
        GetReportData()
        ' GetReportData has just stored a fresh object, so it is removed again to leave the
        ' session as it was.
        If Not m_ReportDataFound Then
            m_ReportData = Nothing
            Me.Session.Remove("ReportData")
            Return 0
        End If
        ' An empty ReportId (set after "No images" in SetReportData) means no blob rows exist to
        ' delete.
        If Len(m_ReportData.ReportId) = 0 Then
            m_ReportData = Nothing
            Me.Session.Remove("ReportData")
            Return 0
        End If
        Dim lRetVal As Integer
        Dim oDB As New PMReportBlobsDB.clsPMReportBlobsDB
        With oDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With
        With oDB
            lRetVal = .BlobsEmpty(m_ReportData.ReportId)
        End With
        If lRetVal <> 0 Then
            m_LastError = oDB.LastError
            Return iRetVal
        End If
        m_ReportData = Nothing
        Me.Session.Remove("ReportData")

        Return 0
    End Function
    ''' <summary>
    ''' Returns 0 on success and 1 on any failure, with the reason in m_LastError. Runtime errors,
    ''' such as a PrintIndex outside the Prints collection, jump to the handler and also return 1.
    ''' </summary>
    Private Function SetReportData(ByVal PrintIndex As String) As Integer

        On Error GoTo SetReportData_Error
        Dim PrintCount As Integer
        Dim PrintId As String
        Dim PrintDescription As String = "FR WEB"
        Dim lReportId As String
        Dim lRetVal As Integer
        Dim oDB As PMReportBlobsDB.clsPMReportBlobsDB

        ' The function value starts as failure, so every Exit Function before the success points
        ' reports 1.
        SetReportData = 1
        ' Earlier blobs are removed first. This also drops the session ReportData, so the
        ' GetReportData call below creates a fresh object with new paging state.
        lRetVal = CleanReportData()
        If lRetVal <> 0 Then Exit Function
        If Not IsNumeric(PrintIndex) Then
            m_LastError = "Invalid print index."
            Exit Function
        End If
        If Me.Session("PrintState") Is Nothing Then
            m_LastError = "Print is not defined."
            Exit Function
        End If
        GetPrintState()
        If m_PrintState.PrintCount <= 0 Then
            m_LastError = "No prints are defined."
            Exit Function
        End If
        GetReportData()
        ' IsNumeric has already been checked, so CInt succeeds here. An index with no matching
        ' entry in Prints raises an error that goes to the error handler.
        m_ReportData.PrintRec = CType(m_PrintState.Prints(CInt(PrintIndex)), clsPrintRec)

        oDB = New PMReportBlobsDB.clsPMReportBlobsDB
        With oDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With

        ' A session print needs no blob filling. It uses ReportId "0" and a count of 1, and only
        ' records print activity.
        If m_PrintState.PrintType = "FRSession" Then
            m_ReportData.ReportId = "0"
            m_ReportData.Print_ReportCount = 1
            m_ReportData.PrintRec.FullPathFileName = Server.MapPath("reports/" & m_ReportData.PrintRec.FileName)
            lRetVal = oDB.PrintActivityInsert(m_ReportData.ReportId, _
                                              m_ReportData.PrintRec.Description, _
                                              PrintDescription, "", _
                                              PrintId)
            If lRetVal <> 0 Then
                m_LastError = oDB.LastError
                Exit Function
            End If
            m_ReportData.ActivityPrintId = PrintId
            SetReportData = 0
            Exit Function
        End If

        ' Each known PrintType fills blob rows in its own way and returns the new report id
        ' through lReportId. The comparison type fills two positions, first O_ID1 at position 1
        ' and then O_ID2 at position 2, under the same id.
        If m_PrintState.PrintType = "WebDataImage" Then
            lRetVal = oDB.BlobsFillOne(m_PrintState.O_ID1, lReportId)
            If lRetVal <> 0 Then
                m_LastError = oDB.LastError.ToString
                Exit Function
            End If
        ElseIf m_PrintState.PrintType = "WebLineup" Then
            lRetVal = oDB.BlobsFillGroup(m_PrintState.OC_ID, lReportId)
            If lRetVal <> 0 Then
                m_LastError = oDB.LastError.ToString
                Exit Function
            End If
        ElseIf m_PrintState.PrintType = "WebRecordPrint" Then
            lRetVal = oDB.BlobsFillRecord(m_PrintState.D_ID, m_PrintState.R_ID, lReportId)
            If lRetVal <> 0 Then
                m_LastError = oDB.LastError.ToString
                Exit Function
            End If
        ElseIf m_PrintState.PrintType = "ComparisonPrint" Then
            lRetVal = oDB.BlobsFillOnePos(m_PrintState.O_ID1, 1, lReportId)
            If lRetVal <> 0 Then
                m_LastError = oDB.LastError.ToString
                Exit Function
            End If
            lRetVal = oDB.BlobsFillOnePos(m_PrintState.O_ID2, 2, lReportId)
            If lRetVal <> 0 Then
                m_LastError = oDB.LastError.ToString
                Exit Function
            End If
        Else
            m_LastError = "Unknown PrintType '" & m_PrintState.PrintType & "'"
            Exit Function
        End If
        m_ReportData.ReportId = lReportId
        ' The id is also kept in the session key "Print_ReportID", apart from ReportData.
        Me.Session("Print_ReportID") = lReportId
        ' A report id of 0 means nothing was filled. ReportId is blanked so a later
        ' CleanReportData skips the BlobsEmpty call.
        If CInt(lReportId) = 0 Then
            m_LastError = "No images are available to print."
            m_ReportData.ReportId = ""
            Exit Function
        End If
        ' The order is fill user rows, then data rows for the chosen print definition, then count
        ' the rows. The total count drives paging in SetButtons and the Next handler.
        lRetVal = oDB.BlobsFillUser(lReportId)
        If lRetVal <> 0 Then
            m_LastError = oDB.LastError
            Exit Function
        End If

        lRetVal = oDB.BlobsFillData(m_ReportData.PrintRec.R_ID, lReportId)
        If lRetVal <> 0 Then
            m_LastError = oDB.LastError
            Exit Function
        End If
        lRetVal = oDB.RetrieveCount(CInt(lReportId), PrintCount)
        If lRetVal <> 0 Then
            ' This failure is shown at once through SetErrorMessage instead of only through
            ' m_LastError.
            SetErrorMessage(oDB.LastError.ToString, True)
            Exit Function
        End If
        m_ReportData.Print_ReportCount = PrintCount
        ' The template path is made absolute under the site's reports folder for the HTML report
        ' class.
        m_ReportData.PrintRec.FullPathFileName = Server.MapPath("reports/" & m_ReportData.PrintRec.FileName)

        lRetVal = oDB.ActivityInsert(lReportId)
        If lRetVal <> 0 Then
            m_LastError = oDB.LastError
            Exit Function
        End If
        lRetVal = oDB.PrintActivityInsert(lReportId, _
                                          m_ReportData.PrintRec.Description, _
                                          PrintDescription, "", _
                                          PrintId)
        If lRetVal <> 0 Then
            m_LastError = oDB.LastError
            Exit Function
        End If
        m_ReportData.ActivityPrintId = PrintId
        SetReportData = 0
        Exit Function

SetReportData_Error:

        m_LastError = "SetReportData failed. " & Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' The first GET sets up the report and frame. Postbacks stop early and leave the work to the
    ''' button handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Without the "Started" session flag, the user is sent to the start page. Redirect with
        ' True ends the response, so nothing after it runs.
        If Me.Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        lblError.Text = ""
        lblError.Visible = False

        If Page.IsPostBack Then Exit Sub

        Dim lRetVal As Integer
        Dim PrintIndex As String

        PrintIndex = Request.QueryString("PrintIndex")
        ' Without a PrintIndex there is nothing to print, so the user goes straight back to the
        ' page stored in PrintState.
        If Len(PrintIndex) <= 0 Then
            GetPrintState()
            ReturnToCaller()
            Exit Sub
        End If
        lRetVal = SetReportData(PrintIndex)
        If lRetVal <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If

        ' FormatCode picks the rendering path. Here and in the Next and Previous handlers, the
        ' same check chooses both the builder and the frame source.
        If m_ReportData.PrintRec.FormatCode = "ReportingServices" Then
            lRetVal = PrintReportingServices()
        Else
            lRetVal = PrintReport()
        End If

        If lRetVal <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If
        SetButtons()

        ' The client-side printInline function runs on click. Its return value decides whether the
        ' button also posts back.
        btnPrint.Attributes.Add("onClick", "return printInline();")

        If m_ReportData.PrintRec.FormatCode = "ReportingServices" Then
            framePrint.Attributes.Add("src", ReportingServicesFrame())
        Else
            framePrint.Attributes.Add("src", "./Report.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Next is enabled while a further page exists. With offset 0, 10 per page and 25 rows,
    ''' 0+10&lt;25 enables it. At offset 20, 30&lt;25 is false and disables it. Previous is enabled
    ''' for any offset above 0.
    ''' </summary>
    Private Sub SetButtons()

        ' set previous and next button enabled switch
        If m_ReportData.Print_Offset + m_ReportData.Print_NumPerPage < m_ReportData.Print_ReportCount Then
            btnNext.Enabled = True
        Else
            btnNext.Enabled = False
        End If
        If m_ReportData.Print_Offset > 0 Then
            btnPrevious.Enabled = True
        Else
            btnPrevious.Enabled = False
        End If
        btnPrint.Visible = True
        btnPrint.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the HTML layout for one page of the report through the report class. Returns 0 on
    ''' success or 1 with m_LastError set.
    ''' </summary>
    Private Function PrintReport() As Integer

        On Error GoTo PrintReport_Error
        Dim sLayout As String
        Dim sPath As String
        Dim sSubPath As String
        Dim oHTML As PMReportHTML.clsPMReportHTML
        Dim lPageCount As Integer
        Dim lPageOffset As Integer

        PrintReport = 1

        oHTML = New PMReportHTML.clsPMReportHTML
        With oHTML
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With
        ' Images are written under the site's images folder. Both the physical path and the
        ' relative path go to the builder so it can save files and link to them.
        oHTML.HideImage = True
        sSubPath = "images/"
        sPath = Server.MapPath(sSubPath)
        lPageOffset = m_ReportData.Print_Offset
        lPageCount = m_ReportData.Print_NumPerPage

        'SS-56 print faceprint also with scores
        GetPrintState()
        If m_PrintState.PrintType = "FRSession" Then
            oHTML.Parameter1 = m_PrintState.SS_ID
        End If

        sLayout = oHTML.ProcessReport(CInt(m_ReportData.ReportId), _
                                      lPageOffset, _
                                      m_ReportData.PrintRec.FullPathFileName, _
                                      sPath, _
                                      sSubPath, _
                                      lPageCount)
        oHTML = Nothing
        ' The offset and page size after the call, and the returned layout, go back into the
        ' session ReportData, so the next paging step starts from them.
        m_ReportData.Print_Offset = lPageOffset
        m_ReportData.Print_NumPerPage = lPageCount
        m_ReportData.Print_Format = sLayout
        PrintReport = 0
        Exit Function

PrintReport_Error:

        m_LastError = "PrintReport failed. " & Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' The cleanup result is ignored, so the user is redirected even when emptying the blobs fails.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim lRetVal As Integer
        lRetVal = CleanReportData()
        GetPrintState()
        ReturnToCaller()
    End Sub

    ''' <summary>
    ''' Rebuilds the calling page's URL from PrintState fields. Each known return page gets the
    ''' query values it needs. Any other name gets a bare ".aspx", and an empty name goes to the
    ''' start page.
    ''' </summary>
    Private Sub ReturnToCaller()

        If Len(m_PrintState.PrintReturnPage) > 0 Then
            If m_PrintState.PrintReturnPage = "DataImage" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?R_ID=" & m_PrintState.R_ID & _
                                                                           "&D_ID=" & m_PrintState.D_ID & _
                                                                           "&ReturnPage=" & m_PrintState.ReturnPageReturn, True)
            ElseIf m_PrintState.PrintReturnPage = "SideBySide" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?SS_ID=" & m_PrintState.SS_ID & _
                                                                           "&FP_ID=" & m_PrintState.FP_ID & _
                                                                           "&Type=" & m_PrintState.CombinedType, True)
            ElseIf m_PrintState.PrintReturnPage = "SideBySideRow" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?SS_ID=" & m_PrintState.SS_ID & _
                                                                           "&FP_ID=" & m_PrintState.FP_ID & _
                                                                           "&DF_ID=" & m_PrintState.DF_ID & _
                                                                           "&ResultType=" & m_PrintState.ResultType, True)
            ElseIf m_PrintState.PrintReturnPage = "SideBySideOne" Then
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx?SS_ID=" & m_PrintState.SS_ID & _
                                                                           "&FP_ID=" & m_PrintState.FP_ID & _
                                                                           "&DF_ID=" & m_PrintState.DF_ID & _
                                                                           "&O_ID=" & m_PrintState.O_ID2 & _
                                                                           "&ResultType=" & m_PrintState.ResultType & _
                                                                           "&CombinedType=" & m_PrintState.CombinedType, True)

            Else
                Response.Redirect(m_PrintState.PrintReturnPage & ".aspx", True)
            End If
        Else
            Response.Redirect("FacialRecognition.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Without session ReportData, for example after Close or an expired session, the click does
    ''' nothing.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim lRetVal As Integer

        ' get current print offset
        GetReportData()
        If Not m_ReportDataFound Then Exit Sub
        ' The offset moves forward one page only while rows remain past the current page. At the
        ' last page it stays where it is and the same page is rebuilt.
        If m_ReportData.Print_Offset + m_ReportData.Print_NumPerPage < m_ReportData.Print_ReportCount Then
            m_ReportData.Print_Offset = m_ReportData.Print_Offset + m_ReportData.Print_NumPerPage
        End If

        If m_ReportData.PrintRec.FormatCode = "ReportingServices" Then
            lRetVal = PrintReportingServices()
        Else
            lRetVal = PrintReport()
        End If
        If lRetVal <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If
        SetButtons()
        If m_ReportData.PrintRec.FormatCode = "ReportingServices" Then
            framePrint.Attributes.Add("src", ReportingServicesFrame())
        Else
            framePrint.Attributes.Add("src", "./Report.aspx")
        End If
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Dim lRetVal As Integer

        ' get current print offset
        GetReportData()
        If Not m_ReportDataFound Then Exit Sub
        ' The offset moves back one page and is clamped at 0. With 10 per page, offset 20 becomes
        ' 10, and offset 5 becomes -5 and is then set to 0.
        If m_ReportData.Print_Offset > 0 Then
            m_ReportData.Print_Offset = m_ReportData.Print_Offset - m_ReportData.Print_NumPerPage
            If m_ReportData.Print_Offset < 0 Then
                m_ReportData.Print_Offset = 0
            End If
        End If

        If m_ReportData.PrintRec.FormatCode = "ReportingServices" Then
            lRetVal = PrintReportingServices()
        Else
            lRetVal = PrintReport()
        End If
        If lRetVal <> 0 Then
            SetErrorMessage(m_LastError, False)
            Exit Sub
        End If
        SetButtons()
        If m_ReportData.PrintRec.FormatCode = "ReportingServices" Then
            framePrint.Attributes.Add("src", ReportingServicesFrame())
        Else
            framePrint.Attributes.Add("src", "./Report.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Copies the 50 Input fields into slots 0 to 49 of a 51-slot array, with slot 50 set to empty.
    ''' It stores the array in the session key "PrintInput".
    ''' </summary>
    Private Sub GetInput()
        Dim Input(50) As String
        Input(0) = Input1.Value
        Input(1) = Input2.Value
        Input(2) = Input3.Value
        Input(3) = Input4.Value
        Input(4) = Input5.Value
        Input(5) = Input6.Value
        Input(6) = Input7.Value
        Input(7) = Input8.Value
        Input(8) = Input9.Value
        Input(9) = Input10.Value
        Input(10) = Input11.Value
        Input(11) = Input12.Value
        Input(12) = Input13.Value
        Input(13) = Input14.Value
        Input(14) = Input15.Value
        Input(15) = Input16.Value
        Input(16) = Input17.Value
        Input(17) = Input18.Value
        Input(18) = Input19.Value
        Input(19) = Input20.Value
        Input(20) = Input21.Value
        Input(21) = Input22.Value
        Input(22) = Input23.Value
        Input(23) = Input24.Value
        Input(24) = Input25.Value
        Input(25) = Input26.Value
        Input(26) = Input27.Value
        Input(27) = Input28.Value
        Input(28) = Input29.Value
        Input(29) = Input30.Value
        Input(30) = Input31.Value
        Input(31) = Input32.Value
        Input(32) = Input33.Value
        Input(33) = Input34.Value
        Input(34) = Input35.Value
        Input(35) = Input36.Value
        Input(36) = Input37.Value
        Input(37) = Input38.Value
        Input(38) = Input39.Value
        Input(39) = Input40.Value
        Input(40) = Input41.Value
        Input(41) = Input42.Value
        Input(42) = Input43.Value
        Input(43) = Input44.Value
        Input(44) = Input45.Value
        Input(45) = Input46.Value
        Input(46) = Input47.Value
        Input(47) = Input48.Value
        Input(48) = Input49.Value
        Input(49) = Input50.Value
        Input(50) = ""
        Me.Session("PrintInput") = Input
    End Sub


    ''' <summary>
    ''' Checks only that the ReportingServicesURL app setting exists. It returns 1 with a message
    ''' when the setting is missing and 0 otherwise. The real request is built in
    ''' ReportingServicesFrame.
    ''' </summary>
    Private Function PrintReportingServices() As Integer

        Dim lRetVal As Integer
        Dim sWebserviceURL As String = ""
        Dim sReportingServicesURL As String

        PrintReportingServices = 1
        sReportingServicesURL = ""

        'get web service URL from config.web
        sWebserviceURL = System.Configuration.ConfigurationSettings.AppSettings("ReportingServicesURL")
        If Len(sWebserviceURL) <= 0 Then
            m_LastError = "Please define 'ReportingServicesURL' in the web.config"
            Exit Function
        End If

        lRetVal = 0
        PrintReportingServices = lRetVal

    End Function

    ''' <summary>
    ''' Builds the frame URL for the Reporting Services page from the print definition, paging
    ''' state, PrintState ids and session values.
    ''' </summary>
    Private Function ReportingServicesFrame() As String

        Dim sWebserviceURL As String = ""
        Dim sValueURL As String
        Dim sReport As String = ""
        Dim sParms As String
        Dim iOffset As Integer
        Dim iNumberPerPage As Integer
        Dim sReportType As String = ""
        Dim sO_ID1 As String
        Dim sReportId As String = ""
        Dim sD_ID As String
        Dim sR_ID As String
        Dim sLine As String
        Dim sSubReport As String
        Dim sOC_ID As String

        sO_ID1 = ""
        sOC_ID = ""
        sReportId = ""
        sD_ID = ""
        sR_ID = ""
        sWebserviceURL = ""

        'increment page offset
        If m_ReportData.Print_Offset + m_ReportData.Print_NumPerPage < m_ReportData.Print_ReportCount Then
            m_ReportData.Print_Offset = m_ReportData.Print_Offset + m_ReportData.Print_NumPerPage
        End If

        'get report to print
        sReport = m_ReportData.PrintRec.FileName
        iOffset = m_ReportData.Print_Offset
        iNumberPerPage = m_ReportData.Print_NumPerPage
        sReportId = m_ReportData.ReportId
        GetPrintState()
        sO_ID1 = m_PrintState.O_ID1
        sD_ID = m_PrintState.D_ID
        sR_ID = m_PrintState.R_ID

        'get web service URL from config.web
        sWebserviceURL = System.Configuration.ConfigurationSettings.AppSettings("ReportingServicesURL")

        'get report type
        sReportType = m_PrintState.PrintType

        Dim sSSID As String = ""
        ' SS_ID passes through modGUID.StripBrackets before it goes into the query string.
        sSSID = modGUID.StripBrackets(m_PrintState.SS_ID)

        ' build request string
        sValueURL = sWebserviceURL & "?Report=" & sReport & _
                                     "&ReportType=" & sReportType & _
                                     "&ReportId=" & sReportId & _
                                     "&Offset=" & CStr(iOffset) & _
                                     "&NumberPerPage=" & CStr(iNumberPerPage) & _
                                     "&O_ID=" & sO_ID1 & _
                                     "&D_ID=" & sD_ID & _
                                     "&R_ID=" & sR_ID & _
                                     "&SS_ID=" & sSSID

        Dim sSite As String
        Dim sUserName As String
        ' The site value comes from the session key "RequestSite", not from "Site", which the
        ' database classes use.
        sSite = Me.Session("RequestSite")
        sUserName = Me.Session("UserName")
        sValueURL &= "&Site=" & sSite & _
                     "&UserName=" & sUserName

        'return value
        ReportingServicesFrame = sValueURL

    End Function
End Class
