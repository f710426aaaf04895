' Shows a probe image beside one image from its list of search results, one result at a time, and
' lets the user step through, mark, remove or print that pair. The session, probe and filter ids
' come from the query string on the first load and are kept in hidden fields, so every later
' postback rebuilds its state by passing them to GetResultList before doing anything else.
' GetResultList fills the three shared fields m_Probe, m_DataFilter and m_ResultList, and
' GetCompleteResults reloads the list from the database when it is flagged for re-query.
' DisplayCurrent then clamps the position and shows the result image.
Imports System.Web.UI
''' <summary>
''' Shows the probe beside one search result at a time. The ids in the hidden fields choose
''' which result list is used.
''' </summary>
Public Class SideBySideRow
    Inherits clsBasePage

    ''' <summary>
    ''' Holds the per-user clsSession found or created by GetSessionState; most handlers read SS_ID
    ''' and Probes from it.
    ''' </summary>
    Private m_Session As clsSession
    Private m_Probe As clsProbe
    Private m_DataFilter As clsDataFilter
    ''' <summary>
    ''' Set by GetResultList on every path, to a new empty list when the lookup fails, so callers
    ''' can read Count and DisplayPosition without a Nothing check.
    ''' </summary>
    Private m_ResultList As clsResultList

    Private Const m_BlackImage As String = "graphics/black_blank.jpg"
    ''' <summary>
    ''' Filled only when ResultsRetrieveEx returns a non-zero code; nothing on this page displays
    ''' it.
    ''' </summary>
    Private m_LastError As String

    ''' <summary>
    ''' Creates the clsSession the first time and stores it in ASP.NET session state; it then always
    ''' reads the object back from there, so every later call in the request gets that same
    ''' instance.
    ''' </summary>
    Private Sub GetSessionState()

        If Session("SessionState") Is Nothing Then

            m_Session = New clsSession
            Session("SessionState") = m_Session

        End If

        m_Session = Session("SessionState")
    End Sub

    ''' <summary>
    ''' Finds the result list for one probe and data filter and leaves it in the shared fields. Each
    ''' failure (another search session, an unknown probe, an unknown filter) leaves new empty
    ''' objects in place, so the page shows an empty list instead of failing. The ids come without
    ''' braces and are wrapped in "{...}" before lookup.
    ''' </summary>
    Private Sub GetResultList(ByVal SS_ID As String, ByVal FP_ID As String, ByVal DF_ID As String, _
                              ByVal ResultType As String)

        GetSessionState()

        ' The ids are compared with brackets stripped from both sides, so an id posted without
        ' braces still matches the stored braced value.
        If (StripBrackets(m_Session.SS_ID) <> StripBrackets(SS_ID)) Then

            m_Probe = New clsProbe
            m_ResultList = New clsResultList
            m_DataFilter = New clsDataFilter

            Exit Sub

        Else

            m_Probe = m_Session.Probes.ItemByFP_ID("{" & FP_ID & "}")
            If (m_Probe Is Nothing) Then

                m_Probe = New clsProbe
                m_ResultList = New clsResultList
                m_DataFilter = New clsDataFilter

                Exit Sub

            End If

            ' An empty DF_ID is still passed to ItemByDF_ID, as an empty string and not in braces,
            ' together with ResultType.
            If (Len(DF_ID) > 0) Then

                m_DataFilter = m_Probe.DataFilterList.ItemByDF_ID("{" & DF_ID & "}", ResultType)

            Else

                m_DataFilter = m_Probe.DataFilterList.ItemByDF_ID("", ResultType)

            End If

            If (m_DataFilter Is Nothing) Then

                m_ResultList = New clsResultList
                m_DataFilter = New clsDataFilter

                Exit Sub

            End If

            m_ResultList = m_DataFilter.ResultList

        End If

    End Sub

    ''' <summary>
    ''' Any runtime error after this point is rethrown as a single Exception carrying the page name,
    ''' error number and description.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        On Error GoTo ProcError

        ' Sends the user back to the start page when the session was never started there, for
        ' example after a timeout or a direct link.
        If Session("Started") Is Nothing Then

            Response.Redirect("FacialRecognition.aspx", True)

            Exit Sub

        End If

        'Clear previous error msg if it exists
        lblError.Text = ""
        lblError.Visible = False

        Dim SS_ID As String
        Dim FP_ID As String
        Dim DF_ID As String
        Dim ResultType As String

        ' Only the first request reads the query string; postbacks take the ids from the hidden
        ' fields, which keep their values in the posted form.
        If Not Page.IsPostBack Then

            Logo.Src = Session("Logo")

            If Session("CloseDisable") = "ON" Then

                btnClose.Enabled = False

            End If
            ' Read-only users can still browse and print, but marking and removing are disabled
            ' here and refused again in their handlers.
            If Session("ReadOnly") = True Then
                btnMark.Enabled = False
            End If
            If Session("ReadOnly") = True Then
                btnRemove.Enabled = False
            End If

            SS_ID = Request.QueryString("SS_ID")
            txtSS_ID.Value = SS_ID

            FP_ID = Request.QueryString("FP_ID")
            txtFP_ID.Value = FP_ID

            DF_ID = Request.QueryString("DF_ID")
            txtDF_ID.Value = DF_ID

            ResultType = Request.QueryString("ResultType")
            txtResultType.Value = ResultType

            ' The probe is drawn first; DisplayCurrent then calls GetResultList, which sets the
            ' m_Probe field used by GetCompleteResults.
            DisplayProbe()

            DisplayCurrent()

        End If

        Exit Sub

ProcError:

        Throw New Exception("SideBySideRow.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)

    End Sub

    ''' <summary>
    ''' Shows the result at the list's DisplayPosition and the "n of m" status. The position is
    ''' first clamped into 1..Count: with Count = 3, a position of 0 becomes 1 and a position of 5
    ''' becomes 3. An empty list shows the black placeholder image and a blank status.
    ''' </summary>
    Private Sub DisplayCurrent()

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (Len(m_DataFilter.Description) <= 0) Then

            lblDescription.Text = "Empty Data Filter"

        Else

            lblDescription.Text = m_DataFilter.Description

        End If

        Dim Result As Integer

        ' Loads the rows from the database when the list is flagged; if the query fails, the list
        ' keeps whatever it held before.
        If (m_ResultList.ReQueryNeeded = True) Then

            Result = GetCompleteResults()

        End If

        If m_ResultList.Count = 0 Then

            ResultImage.ImageUrl = m_BlackImage
            cellStatus.Text = ""

        Else

            If (m_ResultList.DisplayPosition <= 0) Then

                m_ResultList.DisplayPosition = 1

            ElseIf (m_ResultList.DisplayPosition > m_ResultList.Count) Then

                m_ResultList.DisplayPosition = m_ResultList.Count

            End If

            If (m_ResultList.Count > 0) Then

                cellStatus.Text = m_ResultList.DisplayPosition & " of " & m_ResultList.Count

            Else

                cellStatus.Text = ""

            End If

            btnMark.Text = "Mark for Review"

            Dim oImageDisplay As New clsImageDisplay
            Dim oResult As clsResult
            Dim ImagePos As String

            With oImageDisplay
                .DSN = Session("DSN")
                .DBUserName = Session("DBUserName")
                .DBPassword = Session("DBPassword")
                .Site = Session("Site")
                .UserName = Session("UserName")
            End With

            ImagePos = "0"

            If m_ResultList.DisplayPosition <= m_ResultList.Count And m_ResultList.Count > 0 Then
                oResult = m_ResultList.Item(m_ResultList.DisplayPosition)

                ResultImage.ImageUrl = oImageDisplay.ImageSource(oResult.O_ID, ImagePos, "0", "0", "0", "0", "0", "0", "0", "0")
            Else
                ResultImage.ImageUrl = m_BlackImage
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws the probe image, using the probe named by the FP_ID hidden field or, when that field
    ''' is empty, the probe marked as selected in the session.
    ''' </summary>
    Private Sub DisplayProbe()
        Dim m_ProbeList As clsProbeList
        Dim m_Probe As clsProbe
        Dim oImageDisplay As clsImageDisplay

        Dim m_ProbeImage As String
        Dim m_ImagePos As String


        GetSessionState()

        m_ProbeList = m_Session.Probes

        If m_ProbeList.Count <= 0 Then
            ProbeImage.ImageUrl = m_BlackImage
        Else
            ' The local m_Probe hides the field, so nothing here changes what GetResultList
            ' found.
            If Len(txtFP_ID.Value) > 0 Then m_Probe = m_Session.Probes.ItemByFP_ID("{" & txtFP_ID.Value & "}") Else m_Probe = m_Session.Probes.ItemBySelected()
            Dim O_ID As String
            O_ID = m_Probe.O_ID
            oImageDisplay = New clsImageDisplay
            With oImageDisplay
                .DSN = Session("DSN")
                .DBUserName = Session("DBUserName")
                .DBPassword = Session("DBPassword")
                .Site = Session("Site")
                .UserName = Session("UserName")
            End With

            m_ImagePos = "0"

            m_ProbeImage = oImageDisplay.ImageSource(O_ID, m_ImagePos, "0", "0", "0", "0", "0", "0", "0", "0")

            ProbeImage.ImageUrl = m_ProbeImage
        End If
    End Sub

    ''' <summary>
    ''' Reloads m_ResultList from the database for the current probe and data filter and returns 0
    ''' on success or 1 on failure. It reads the m_Probe and m_DataFilter fields, so GetResultList
    ''' must run first. The re-query flag is cleared only on success, so a failed load is tried
    ''' again on the next call.
    ''' </summary>
    Private Function GetCompleteResults() As Integer

        Const m_Add As Integer = 1

        Dim Result As Integer
        Dim Results() As String
        Dim Values() As String
        Dim m_Row As Integer
        Dim m_Fields As Integer
        Dim m_Result As clsResult
        Dim oFRDB As New PMFRDB.clsPMFRDB
        Dim Count As Integer
        Dim pos As Integer
        Dim D_ID_Pos As Integer
        Dim O_ID_Pos As Integer
        Dim Pos_Pos As Integer
        Dim R_ID_Pos As Integer
        Dim Score_Pos As Integer
        Dim RowEx As Integer

        GetCompleteResults = 1

        With oFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        pos = 0
        ' A ResultType that is not numeric, including an empty one, is sent to the query as 0.
        If (IsNumeric(m_DataFilter.ResultType) = True) Then

            pos = CInt(m_DataFilter.ResultType)

        End If

        ' Results comes back as column names and Values as one flat array of field values, row
        ' after row; Count is the number of rows.
        Result = oFRDB.ResultsRetrieveEx(m_Probe.FP_ID, m_DataFilter.DF_ID, pos, Results, Values, Count)

        Select Case Result
            Case 0

                ' Maps each column name to its index. A name missing from Results leaves its index
                ' at 0, so that field is read from the first column.
                m_Fields = UBound(Results)

                For m_Row = 0 To m_Fields

                    If Results(m_Row) = "O_ID" Then
                        O_ID_Pos = m_Row
                    ElseIf Results(m_Row) = "Pos" Then
                        Pos_Pos = m_Row
                    ElseIf Results(m_Row) = "Score" Then
                        Score_Pos = m_Row
                    ElseIf Results(m_Row) = "R_ID" Then
                        R_ID_Pos = m_Row
                    ElseIf Results(m_Row) = "D_ID" Then
                        D_ID_Pos = m_Row
                    End If

                Next m_Row

                ' The list is emptied only after a successful query, so the old rows stay when the
                ' call fails.
                m_ResultList.Clear()

                'populate the collection with the returned results
                m_Row = 0

                ' RowEx is the index in Values where the current row starts; each field is read at
                ' that start plus the field's column index.
                RowEx = 0
                Do While m_Row < Count

                    m_Result = New clsResult

                    With m_Result
                        .D_ID = Values(RowEx + D_ID_Pos)
                        .O_ID = Values(RowEx + O_ID_Pos)
                        .R_ID = Values(RowEx + R_ID_Pos)
                        .Score = Values(RowEx + Score_Pos)
                    End With

                    m_ResultList.Add(m_Result)

                    m_Row = m_Row + m_Add

                    RowEx += m_Fields

                Loop

                m_ResultList.ReQueryNeeded = False
                GetCompleteResults = 0

            Case Else

                m_LastError = oFRDB.LastError

        End Select

    End Function

    ''' <summary>
    ''' Moves back one result. At position 1 nothing happens and the page is not redrawn. Unlike
    ''' Next and Last, it does not re-query first.
    ''' </summary>
    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrev.Click

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (m_ResultList.Count <= 0) Then

            Exit Sub

        End If

        If (m_ResultList.DisplayPosition - 1 >= 1) Then

            m_ResultList.DisplayPosition = m_ResultList.DisplayPosition - 1

            DisplayCurrent()

        End If

    End Sub

    ''' <summary>
    ''' Re-queries first if needed so Count is current, then moves forward unless already at the
    ''' last result.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (m_ResultList.ReQueryNeeded = True) Then
            Dim Result As Integer = GetCompleteResults()
        End If

        If (m_ResultList.DisplayPosition + 1 <= m_ResultList.Count) Then

            m_ResultList.DisplayPosition = m_ResultList.DisplayPosition + 1

            DisplayCurrent()

        End If

    End Sub

    ''' <summary>
    ''' Returns to the session page for the current search session, or to the start page when the
    ''' session has no SS_ID.
    ''' </summary>
    Private Sub btnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReturn.Click

        GetSessionState()

        'the page was called directly and has no state
        If Len(m_Session.SS_ID) <= 0 Then

            Response.Redirect("FacialRecognition.aspx", True)

        Else

            Response.Redirect("SessionDisplay.aspx?SS_ID=" & m_Session.SS_ID, True)

        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click

        ' ChrW(47) is "/", so the written text ends with a closing script tag; the script closes
        ' the top browser window.
        Response.Write("<script>window.top.close();<" & ChrW(47) & "script>")

    End Sub

    ''' <summary>
    ''' Records the shown result as marked for the current search session, sending its O_ID, Score,
    ''' R_ID and D_ID. A non-zero return code shows the database error in lblError.
    ''' </summary>
    Private Sub btnMark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMark.Click

        If Session("ReadOnly") = True Then
            Exit Sub
        End If

        Dim Result As Integer

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (m_ResultList.ReQueryNeeded = True) Then

            Result = GetCompleteResults()

        End If

        ' An empty list has nothing to mark; it is redrawn so the placeholder and blank status
        ' appear.
        If (m_ResultList.Count <= 0) Then

            DisplayCurrent()

            Exit Sub

        End If

        Dim oFRDB As New PMFRDB.clsPMFRDB
        Dim m_Result As clsResult

        With oFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        m_Result = m_ResultList.Item(m_ResultList.DisplayPosition)

        If (m_Result Is Nothing) = False Then

            Dim LastError As String
            Dim Position As String
            Dim Score As String

            Position = m_ResultList.DisplayPosition
            Score = m_Result.Score
            Result = oFRDB.MarkedInsert(m_Session.SS_ID, m_Result.O_ID, Score, m_Result.R_ID, m_Result.D_ID, LastError)
            If Result <> 0 Then
                lblError.Text = LastError
                lblError.Visible = True
            End If

        End If
        ' Flags combined result list 5 for re-query whether or not the insert worked, and even
        ' when no result was found at the position.
        m_Session.GetCombinedResults(5).ReQueryNeeded = True

    End Sub

    ''' <summary>
    ''' Opens the print page for the probe and the shown result, passing all ids back so the print
    ''' page can return here with the same list.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Dim m_Result As clsResult

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If m_ResultList.Count <= 0 Then
            Exit Sub
        End If

        'the correct result is being displayed
        m_Result = m_ResultList.Item(m_ResultList.DisplayPosition)

        Dim m_ProbeList As clsProbeList = m_Session.Probes

        If m_ProbeList.Count <= 0 Then
            Exit Sub
        End If

        ' Unlike DisplayProbe, this always looks up the probe by FP_ID and does not fall back to
        ' the selected probe.
        Dim m_Probe As clsProbe = m_ProbeList.ItemByFP_ID("{" & txtFP_ID.Value & "}")

        Dim FP_ID As String = m_Probe.O_ID

        Response.Redirect("Print.aspx?PrintReturnPage=SideBySideRow&PrintType=ComparisonPrint&O_ID1=" & m_Probe.O_ID & "&O_ID2=" & m_Result.O_ID & "&SS_ID=" & txtSS_ID.Value & "&FP_ID=" & txtFP_ID.Value & "&DF_ID=" & txtDF_ID.Value & "&ResultType=" & txtResultType.Value, True)

    End Sub

    ''' <summary>
    ''' Jumps to the first result; nothing is redrawn when already there.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFirst.Click

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (m_ResultList.Count <= 0) Then

            Exit Sub

        End If

        If (m_ResultList.DisplayPosition > 1) Then

            m_ResultList.DisplayPosition = 1

            DisplayCurrent()

        End If

    End Sub

    Private Sub btnLast_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (m_ResultList.Count <= 0) Then

            Exit Sub

        End If

        ' The re-query comes after the empty check, so a list that is empty and flagged for
        ' re-query is not reloaded here.
        If (m_ResultList.ReQueryNeeded = True) Then

            Dim Result As Integer = GetCompleteResults()

        End If

        If (m_ResultList.DisplayPosition < m_ResultList.Count) Then

            m_ResultList.DisplayPosition = m_ResultList.Count

            DisplayCurrent()

        End If

    End Sub

    ''' <summary>
    ''' Removes the shown result's image from the search session, then redraws; DisplayCurrent
    ''' clamps the position again.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        If Session("ReadOnly") = True Then
            Exit Sub
        End If

        Dim Result As Integer

        GetResultList(txtSS_ID.Value, txtFP_ID.Value, txtDF_ID.Value, txtResultType.Value)

        If (m_ResultList.ReQueryNeeded = True) Then

            Result = GetCompleteResults()

        End If

        If (m_ResultList.Count <= 0) Then

            DisplayCurrent()

            Exit Sub

        End If

        Dim oFRDB As New PMFRDB.clsPMFRDB
        Dim m_Result As clsResult

        With oFRDB
            .DSN = Session("DSN")
            .DBUserName = Session("DBUserName")
            .DBPassword = Session("DBPassword")
            .Site = Session("Site")
            .UserName = Session("UserName")
        End With

        m_Result = m_ResultList.Item(m_ResultList.DisplayPosition)

        If (m_Result Is Nothing) = False Then
            ' The image is removed from the database first and then, if that succeeded, from the session
            ' object.
            Result = oFRDB.RemoveImage(m_Session.SS_ID, m_Result.O_ID)
            If Result = 0 Then
                m_Session.RemoveByOID(m_Result.O_ID)
            Else
                lblError.Text = oFRDB.LastError
                lblError.Visible = True
            End If
        End If

        ' Runs after both success and failure, so the image and status always reflect the list as
        ' it is now.
        DisplayCurrent()

    End Sub

End Class
