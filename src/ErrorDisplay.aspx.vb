' Shows an error message handed to the page, then ends the user's session; a button closes the
' browser window. The message is HTML-encoded before display.
Imports WELTETIX.Database
Imports PMSessionDB.clsPMSessionDB
Imports PMSessionDB.clsSM_ID_Parameters
Imports PMSearchModesDB.clsSearchMode
Imports PMEventsDB.clsPMEventsDB
Imports PMSearchDB.clsPMSearchDB

Partial Public Class ErrorDisplay
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Event: Page_Load
    ''' Extends: N/A
    ''' Accepts: Sender as object, e - event arguments
    ''' Returns: N/A
    ''' 
    ''' Purpose: Initial load page functions
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Dim result As String = String.Empty
            ' The query string wins over Context.Items when both carry an Error value; with
            ' neither, an empty label is shown.
            If Request.QueryString("Error") IsNot Nothing Then
                result = Request.QueryString("Error").ToString()
            ElseIf Context.Items("Error") IsNot Nothing Then
                result = Context.Items("Error").ToString()
            End If

            lblError.Text = Server.HtmlEncode(result)
            Session.Abandon()
        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Writes a client script that closes the window once the response reaches the browser.
        Response.Write("<script>window.close();</script>")
        Exit Sub
    End Sub

End Class
