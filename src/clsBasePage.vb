''' <summary>
''' Base of the pages: shows messages in the page's lblError.
''' </summary>
Public Class clsBasePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows Message in the page's lblError label, red when IsError is True; False is a notice and
    ''' keeps the label's own colour. Detail (a field, column or context) follows in brackets. A
    ''' page that declares no lblError shows nothing.
    ''' </summary>
    Public Sub SetErrorMessage(ByVal Message As String, Optional ByVal IsError As Boolean = True, Optional ByVal Detail As String = Nothing)
        Dim lblError As Label

        lblError = TryCast(FindControl("lblError"), Label)
        If lblError Is Nothing Then
            Exit Sub
        End If

        If Len(Detail) > 0 Then
            Message = Message & " (" & Detail & ")"
        End If
        lblError.Text = Server.HtmlEncode(Message)
        If IsError Then
            lblError.ForeColor = System.Drawing.Color.Red
        Else
            lblError.ForeColor = System.Drawing.Color.Empty
        End If
        lblError.Visible = True
    End Sub

    ''' <summary>
    ''' Writes a mark to the ASP.NET page trace (seen only where tracing is turned on).
    ''' </summary>
    Public Sub DebugMark(ByVal Message As String)
        Trace.Write(Message)
    End Sub
End Class
