Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class SideBySideOne
    Inherits clsBasePage
    '--------------------------------------------------------------------------------------------
    Private Const m_BlackImage As String = "graphics/black_blank.jpg"
    ''' <summary>
    ''' Shows a probe image beside one result image for the current session, and lets the user print
    ''' that pair or mark the result. Only the first request reads the query string: it validates
    ''' it, copies the values into hidden fields, then fills both images. Later postbacks from the
    ''' buttons read only those hidden fields. Every handler pulls the clsSession stored under
    ''' "SessionState" and does nothing unless its SS_ID matches the page's SS_ID, after
    ''' StripBrackets on both sides. Database settings come from the same five session keys each
    ''' time.
    ''' </summary>
    Private m_LastError As String

    ''' <summary>
    ''' Work happens only on the first request; postbacks skip all of it and rely on the hidden
    ''' fields set below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSS_ID As String
        Dim strDF_ID As String
        Dim strFP_ID As String
        Dim strO_ID As String
        Dim strResultType As String
        Dim strCombinedType As String

        ' A session without the "Started" key is sent to FacialRecognition.aspx before any query
        ' value is read.
        If Me.Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        If Not Me.Page.IsPostBack Then
            strSS_ID = Request.QueryString("SS_ID")
            ' Len of Nothing is 0, so a missing SS_ID key and an empty value both redirect back to
            ' Session.aspx.
            If Len(strSS_ID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If

            strFP_ID = Request.QueryString("FP_ID")
            strDF_ID = Request.QueryString("DF_ID")
            strResultType = Request.QueryString("ResultType")
            strCombinedType = Request.QueryString("CombinedType")

            strO_ID = Request.QueryString("O_ID")
            If Len(strO_ID) <= 0 Then
                Response.Redirect("Session.aspx", True)
                Exit Sub
            End If

            ' The disabled button is only the visible side; btnMark_Click checks the same flag
            ' again on the server.
            If Me.Session("ReadOnly") = True Then
                Me.btnMark.Enabled = False
            End If

            ' These hidden fields carry the query values across postbacks, because the button
            ' handlers never read Request.QueryString.
            Me.txtSS_ID.Value = strSS_ID
            Me.txtFP_ID.Value = strFP_ID
            Me.txtDF_ID.Value = strDF_ID
            Me.txtO_ID.Value = strO_ID
            Me.txtResultType.Value = strResultType
            Me.txtCombinedType.Value = strCombinedType

            DisplayProbe()
            DisplayCurrent()
        End If
    End Sub
    '======================================================================
    Private Sub DisplayCurrent()
        Dim theImageDisplay As clsImageDisplay
        Dim strEmpty As String

        ' The image source is built from the session's connection settings and user name, set the
        ' same way as in DisplayProbe and btnMark_Click.
        theImageDisplay = New clsImageDisplay
        With theImageDisplay
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With

        strEmpty = "0"
        ' Only the result's O_ID varies; every other ImageSource argument is passed as "0".
        ResultImage.ImageUrl = theImageDisplay.ImageSource(Me.txtO_ID.Value, strEmpty, "0", "0", "0", "0", "0", "0", "0", "0")
    End Sub
    Private Sub DisplayProbe()
        Dim theImageDisplay As clsImageDisplay
        Dim strImageSource As String
        Dim thisProbe As clsProbe
        Dim thisSession As clsSession
        Dim strEmpty As String
        Dim strO_ID As String

        If Me.Session("SessionState") Is Nothing Then
            thisSession = New clsSession
            Me.Session("SessionState") = thisSession
        End If
        thisSession = CType(Me.Session("SessionState"), clsSession)

        ' If the stored session differs from the one the page was opened for, the probe side shows
        ' the black placeholder image.
        If StripBrackets(thisSession.SS_ID) <> StripBrackets(Me.txtSS_ID.Value) Then
            Me.ProbeImage.ImageUrl = m_BlackImage
            Exit Sub
        End If

        ' A given FP_ID is wrapped in braces for the lookup, so "ABC" is searched as "{ABC}".
        ' Without one, the probe currently marked as selected is used.
        If Len(Me.txtFP_ID.Value) > 0 Then thisProbe = thisSession.Probes.ItemByFP_ID("{" & Me.txtFP_ID.Value & "}") Else thisProbe = thisSession.Probes.ItemBySelected()
        If thisProbe Is Nothing Then
            Me.ProbeImage.ImageUrl = m_BlackImage
            Exit Sub
        End If

        ' The probe's image is identified by its own O_ID, not by the result O_ID held in txtO_ID.
        strO_ID = thisProbe.O_ID

        theImageDisplay = New clsImageDisplay
        With theImageDisplay
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With

        strEmpty = "0"
        strImageSource = theImageDisplay.ImageSource(strO_ID, strEmpty, "0", "0", "0", "0", "0", "0", "0", "0")

        Me.ProbeImage.ImageUrl = strImageSource
    End Sub
    '======================================================================
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closing is done in the browser by writing a script into the response that closes the top
        ' window.
        Response.Write("<script>window.top.close();</script>")
    End Sub
    '======================================================================
    Private Sub btnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReturn.Click
        Response.Redirect("Session.aspx", True)
    End Sub
    '======================================================================
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim thisSession As clsSession
        Dim thisProbe As clsProbe

        If Me.Session("SessionState") Is Nothing Then
            thisSession = New clsSession
            Me.Session("SessionState") = thisSession
        End If
        thisSession = CType(Me.Session("SessionState"), clsSession)

        If StripBrackets(thisSession.SS_ID) <> StripBrackets(Me.txtSS_ID.Value) Then
            Exit Sub
        End If

        ' Unlike DisplayProbe, there is no fallback to the selected probe. An empty FP_ID looks up
        ' "{}".
        thisProbe = thisSession.Probes.ItemByFP_ID("{" & Me.txtFP_ID.Value & "}")
        If thisProbe Is Nothing Then
            Exit Sub
        End If

        ' Print.aspx receives the probe's O_ID as O_ID1 and the shown result as O_ID2. A numeric
        ' CombinedType sends CombinedType; otherwise DF_ID and ResultType identify the result list
        ' instead.
        If IsNumeric(Me.txtCombinedType.Value) Then
            Response.Redirect("Print.aspx?PrintReturnPage=SideBySideOne&PrintType=ComparisonPrint&O_ID1=" & thisProbe.O_ID _
                              & "&O_ID2=" & Me.txtO_ID.Value _
                              & "&SS_ID=" & Me.txtSS_ID.Value _
                              & "&FP_ID=" & Me.txtFP_ID.Value _
                              & "&CombinedType=" & Me.txtCombinedType.Value, True)
        Else
            Response.Redirect("Print.aspx?PrintReturnPage=SideBySideOne&PrintType=ComparisonPrint&O_ID1=" & thisProbe.O_ID _
                              & "&O_ID2=" & Me.txtO_ID.Value _
                              & "&SS_ID=" & Me.txtSS_ID.Value _
                              & "&FP_ID=" & Me.txtFP_ID.Value _
                              & "&DF_ID=" & Me.txtDF_ID.Value _
                              & "&ResultType=" & Me.txtResultType.Value, True)
        End If

    End Sub
    '======================================================================
    Private Sub btnMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMark.Click
        Dim objPMFRDB As PMFRDB.clsPMFRDB
        Dim thisSession As clsSession
        Dim thisProbe As clsProbe
        Dim thisDataFilter As clsDataFilter
        Dim thisResult As clsResult
        Dim thisResultList As clsResultList
        Dim strError As String
        Dim lngRetVal As Integer

        ' Repeats the read-only check from Page_Load, so a postback that still reaches this
        ' handler writes nothing.
        If Me.Session("ReadOnly") = True Then
            Exit Sub
        End If

        If Me.Session("SessionState") Is Nothing Then
            thisSession = New clsSession
            Me.Session("SessionState") = thisSession
        End If
        thisSession = CType(Me.Session("SessionState"), clsSession)

        If StripBrackets(thisSession.SS_ID) <> StripBrackets(Me.txtSS_ID.Value) Then
            Exit Sub
        End If

        ' A numeric CombinedType, such as "3", takes the result list from GetCombinedResults(3).
        ' Otherwise the list is found through the probe and one of its data filters.
        If IsNumeric(Me.txtCombinedType.Value) Then
            thisResultList = thisSession.GetCombinedResults(CInt(Me.txtCombinedType.Value))
        Else

            thisProbe = thisSession.Probes.ItemByFP_ID("{" & Me.txtFP_ID.Value & "}")
            If thisProbe Is Nothing Then
                Exit Sub
            End If

            ' An empty DF_ID is passed as an empty string, not as "{}". ResultType is passed along
            ' in both cases.
            If Len(Me.txtDF_ID.Value) > 0 Then
                thisDataFilter = thisProbe.DataFilterList.ItemByDF_ID("{" + Me.txtDF_ID.Value + "}", Me.txtResultType.Value)
            Else
                thisDataFilter = thisProbe.DataFilterList.ItemByDF_ID("", Me.txtResultType.Value)
            End If
            If thisDataFilter Is Nothing Then
                Exit Sub
            End If
            thisResultList = thisDataFilter.ResultList
        End If

        If thisResultList Is Nothing Then
            Exit Sub
        End If

        ' The result to mark is the one whose O_ID matches the page's O_ID in braces; any lookup
        ' miss above simply leaves without a message.
        thisResult = thisResultList.ItemByO_ID("{" & Me.txtO_ID.Value & "}")
        If thisResult Is Nothing Then
            Exit Sub
        End If

        objPMFRDB = New PMFRDB.clsPMFRDB
        With objPMFRDB
            .DSN = Me.Session("DSN")
            .DBUserName = Me.Session("DBUserName")
            .DBPassword = Me.Session("DBPassword")
            .Site = Me.Session("Site")
            .UserName = Me.Session("UserName")
        End With
        ' MarkedInsert stores the session, result O_ID, score, R_ID and D_ID. A non-zero return is
        ' treated as failure, and the text placed in strError is shown in lblError.
        lngRetVal = objPMFRDB.MarkedInsert(thisSession.SS_ID, _
                                        thisResult.O_ID, _
                                        thisResult.Score, thisResult.R_ID, thisResult.D_ID, strError)
        If lngRetVal <> 0 Then
            lblError.Text = strError
            lblError.Visible = True
            Exit Sub
        End If
        ' The list the mark came from is flagged for requery, so it reloads when next used instead
        ' of staying cached.
        thisResultList.ReQueryNeeded = True

        ' The combined list for type 5 is also flagged. A mark made from any list therefore
        ' refreshes that combined view too.
        thisResultList = thisSession.GetCombinedResults(5)
        If thisResultList Is Nothing Then
            Exit Sub
        End If
        thisResultList.ReQueryNeeded = True

    End Sub
    '======================================================================

End Class
