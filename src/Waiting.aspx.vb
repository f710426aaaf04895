' Polls a request database until an auto-correction message has been processed, reloading itself
' every five seconds, then sends the user to the session display page. Page_Load checks that the
' session was started and, on the first request, copies SS_ID and MessageId from the query string
' into hidden fields. It then calls ProcessMessage, which looks up the message using those fields
' and the server and client ids held in session. When ProcessMessage fails, its m_LastError text
' is shown and session "Waiting" is set to "NO", which stops all later polling.
Imports System.Web.UI.WebControls
Imports PMXML.Generic
Imports PMRequestDB
Public Class Waiting
    Inherits clsBasePage

    Private m_LastError As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intError As Integer
        Dim Cont As Boolean
        Dim sMsg As String
        Dim sSS_ID As String

        ' Response.Redirect with True ends the response by raising ThreadAbortException, so the
        ' handler below ignores that exception and rethrows any other error with its number and
        ' description.
        On Error GoTo LocalError

        ' Be sure the session has been started.
        If Me.Session.Item("Started") Is Nothing Then
            Response.Redirect("FacialRecognition.aspx", True)
            Exit Sub
        End If

        If Not Page.IsPostBack Then
            Me.theBody.Style.Add("BACKGROUND-IMAGE", CStr(Me.Session("LogonBackground")))
            If Me.Session.Item("CloseDisable") = "ON" Then btnClose.Enabled = False
            ' Get SS_ID
            sSS_ID = Request.QueryString("SS_ID")
            ' A missing SS_ID or MessageId sends the user back to the start page, because
            ' ProcessMessage cannot look up the message without them.
            If Len(sSS_ID) <= 0 Then
                Response.Redirect("FacialRecognition.aspx", True)
                Exit Sub
            End If
            Me.txtSS_ID.Value = sSS_ID

            ' Get MessageId
            sMsg = Request.QueryString("MessageId")
            If Len(sMsg) <= 0 Then
                Response.Redirect("FacialRecognition.aspx", True)
                Exit Sub
            End If
            Me.txtMessageId.Value = sMsg
        End If

        ' Removes strange META character.
        Me.mtaRefresh.Text = ""

        ' Busy waiting.
        If Session.Item("Waiting") = "NO" Then Exit Sub

        ' Process request.
        Me.lblError.Text = ""
        Me.lblError.Visible = False
        ' Each load adds one to the counter, so a count of 3 becomes 4 and the message shows
        ' "(4)".
        Session("WaitCount") += 1
        Me.lblMessage.Text = "Auto Correcting Image ... (" & Session("WaitCount") & ")"
        intError = ProcessMessage(Cont)
        If intError <> 0 Then
            Me.lblError.Text = m_LastError
            Me.lblError.Visible = True
            Me.lblMessage.Text = "Auto Correcting Image has aborted."
            Session("Waiting") = "NO"
            Exit Sub
        End If

        ' Refresh page.
        If Cont Then
            ' Each value is URL-encoded, and the whole address is then HTML-encoded because it
            ' sits inside an attribute. A content of 5 makes the browser reload after five
            ' seconds.
            Me.mtaRefresh.Text = "<META http-equiv=""Refresh"" content=""5;url=" & Server.HtmlEncode("Waiting.aspx?SS_ID=" & Server.UrlEncode(Me.txtSS_ID.Value) & "&MessageId=" & Server.UrlEncode(Me.txtMessageId.Value)) & """>"
            Exit Sub
        End If

        ' Otherwise we are finished with the AutoPose command. Go to session page.
        Response.Redirect("SessionDisplay.aspx?SS_ID=" & Me.txtSS_ID.Value, True)
        Exit Sub

LocalError:
        If TypeOf Err.GetException() Is System.Threading.ThreadAbortException Then Exit Sub
        Throw New Exception("Waiting.aspx Page_Load error:  " & Err.Number & " : " & Err.Description)
    End Sub

    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Protected Sub btnCtlReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCtlReturn.Click
        Response.Redirect("Session.aspx")
    End Sub

    ''' <summary>
    ''' Sets Waiting to True and the result to 1 at the start, so every early Exit Function reports
    ''' a failure and leaves m_LastError set. When the message is not yet processed, it returns 0
    ''' with Waiting still True.
    ''' </summary>
    Private Function ProcessMessage(ByRef Waiting As Boolean) As Integer
        Dim objPMRequestDB As clsPMRequestDB
        Dim intError As Integer
        Dim intStatus As Integer
        Dim intProcessed As Integer
        Dim strMessage As String
        Dim strXml As String

        Waiting = True
        ProcessMessage = 1

        ' Determine if the message has been processed.
        objPMRequestDB = New clsPMRequestDB
        With objPMRequestDB
            .DSN = CStr(Session.Item("DSN"))
            .DBUserName = CStr(Session.Item("DBUserName"))
            .DBPassword = CStr(Session.Item("DBPassword"))
        End With
        ' CInt raises an error on non-numeric values, and that error is handled by Page_Load's
        ' LocalError.
        intError = objPMRequestDB.IsMessageProcessed(CInt(Session.Item("AutoPoseCorrectionServerId")), CInt(Session.Item("AutoPoseCorrectionClient")), CInt(Me.txtMessageId.Value), intProcessed)
        If intError <> 0 Then
            m_LastError = objPMRequestDB.LastError
            Exit Function
        End If

        ' Process what needs be processed.
        If intProcessed = 1 Then
            intError = objPMRequestDB.GetMessageProcessed(CInt(Session.Item("AutoPoseCorrectionServerId")), CInt(Session.Item("AutoPoseCorrectionClient")), CInt(Me.txtMessageId.Value), intStatus, strMessage, strXml)
            If intError <> 0 Then
                m_LastError = objPMRequestDB.LastError
                Exit Function
            End If
            ' A nonzero status is reported with the server's trimmed text if there is any;
            ' otherwise, for example, status 7 gives "Communication server returned error 7".
            If intStatus <> 0 Then
                strMessage = Trim(strMessage)
                If Len(strMessage) > 0 Then
                    m_LastError = strMessage
                Else
                    m_LastError = "Communication server returned error " & intStatus
                End If
                Exit Function
            End If

            ' Remove the message.
            intError = objPMRequestDB.Remove(CInt(Session.Item("AutoPoseCorrectionServerId")), CInt(Session.Item("AutoPoseCorrectionClient")), CInt(Me.txtMessageId.Value))
            If intError <> 0 Then
                m_LastError = objPMRequestDB.LastError
                Exit Function
            End If

            ' If we get here everything is OK.
            Waiting = False
            ProcessMessage = 0

            ' Show results.
            Response.Redirect("SessionDisplay.aspx?SS_ID=" & Me.txtSS_ID.Value, True)
            Exit Function
        End If
        ProcessMessage = 0
    End Function

End Class
