' Lists the print records held in a session-wide print state as links to PrintDisplay.aspx, and
' sends the user back to the page that started printing. GetPrintState creates the state object on
' first use and stores it in Session("PrintState"), so later requests share one instance.
' Page_Load builds the table only on the first request and shows any FillPrints failure through
' m_LastError. The return button must reload the state before ReturnToCaller, because the
' m_PrintState field starts empty on each request.
Imports System.Web.UI.WebControls
Imports PMUsersDB
Imports PMSessionDB
Partial Public Class PrintList
    Inherits clsBasePage

    ''' <summary>
    ''' Set only by the FillPrints error handler, and read by Page_Load when FillPrints returns a
    ''' nonzero value.
    ''' </summary>
    Private m_LastError As String
    Private m_PrintState As clsPrintState

    Private Sub GetPrintState()
        If Session("PrintState") Is Nothing Then
            m_PrintState = New clsPrintState
            Session("PrintState") = m_PrintState
        End If
        ' Reading the value back from Session after the optional create means m_PrintState always
        ' points at the session-held object, whether it was new or already there.
        m_PrintState = CType(Session("PrintState"), clsPrintState)
    End Sub 'GetPrintState


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '----.----.----.----.----.----.----.----.----.----.----.----.----.----.----.----
        On Error GoTo PageLoadError

        ' Without the Started flag the session was never set up, so the user is sent to the start
        ' page.
        If Session("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        ' Cleared on every request so that a message from an earlier request is not shown again.
        lblError.Text = ""
        lblError.Visible = False

        If Not IsPostBack Then
            Logo.Src = CStr(Session("Logo"))

            If Session("CloseDisable") = "ON" Then
                btnClose.Enabled = False
            End If

            If FillPrints() <> 0 Then
                lblError.Text = m_LastError
                lblError.Visible = True
            End If

            Exit Sub
        End If

        Exit Sub
PageLoadError:

        Throw (New Exception("PrintList.aspx Page_Load error:  " & CStr(Err.Number) & " : " & Err.Description))

    End Sub


    ''' <summary>
    ''' Writes a client script that closes the top-level browser window; nothing is changed on the
    ''' server.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'this handles the client side close menu item
        Response.Write("<script>window.top.close();</script>")

    End Sub

    ''' <summary>
    ''' Needs m_PrintState to be loaded first. PrintReturnPage picks the target: four known page
    ''' names get their own query strings, any other non-empty name is opened as that name plus
    ''' ".aspx", and an empty name goes to the start page. For example, "SideBySide" with SS_ID "7",
    ''' FP_ID "3" and CombinedType "A" gives SideBySide.aspx?SS_ID=7&amp;FP_ID=3&amp;Type=A.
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


    Private Sub btnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReturn.Click

        ' m_PrintState is not kept between requests, so it is reloaded from Session before
        ' ReturnToCaller reads it.
        GetPrintState()
        ReturnToCaller()

    End Sub


    Private Function FillPrints() As Integer

        ' Starts as failure, so any jump to FillPrintsError returns 1; only the full run sets it
        ' to 0.
        FillPrints = 1

        '----.----.----.----.----.----.----.----.----.----.----.----.----.----.----.----
        On Error GoTo FillPrintsError

        tblState.Rows.Clear()
        lblStatus.Text = "Prints"

        GetPrintState()

        Dim htr As TableRow
        Dim htc As TableCell
        Dim htchdr As TableHeaderCell

        '-- fill in the header row
        htr = New TableRow
        '-- add name column
        htchdr = New TableHeaderCell
        htchdr.HorizontalAlign = HorizontalAlign.Left
        htchdr.Text = "Description"

        htr.Cells.Add(htchdr)

        tblState.Rows.Add(htr)
        Dim i As Integer
        ' When the count is zero or negative, a single "None" row follows the header, and the loop
        ' below adds nothing.
        If m_PrintState.PrintCount <= 0 Then
            htr = New TableRow
            htc = New TableCell
            htc.Text = "None"
            htr.Cells.Add(htc)
            tblState.Rows.Add(htr)
        End If

        ' Prints is read from index 1 through PrintCount, and the same 1-based index is passed to
        ' PrintDisplay.aspx as PrintIndex.
        For i = 1 To m_PrintState.PrintCount
            Dim oPrintRec As clsPrintRec
            oPrintRec = CType(m_PrintState.Prints(i), clsPrintRec)
            htr = New TableRow
            htr.VerticalAlign = VerticalAlign.Top
            htc = New TableCell
            htc.Text = "<a href=""PrintDisplay.aspx?PrintIndex=" & CStr(i) & """>" & oPrintRec.Description & "</a>"
            htr.Cells.Add(htc)

            tblState.Rows.Add(htr)
        Next i

        FillPrints = 0
        Exit Function

FillPrintsError:
        m_LastError = "FillPrints failed. " & Err.Description

    End Function

End Class
