''' <summary>
''' Page that, on first load only, fills ctlImageDisplay with D_ID and R_ID from the query string
''' and with DSN, UserName and Site from session, then calls its Display.
''' </summary>
Public Class ImageDisplayFrame
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Call Display()

        End If
    End Sub

    Private Sub Display()
        With ctlImageDisplay
            .D_ID = Request.QueryString.Item("D_ID")
            .R_ID = Request.QueryString.Item("R_ID")
            .DSN = Session("DSN")
            .UserName = Session("UserName")
            .PMSite = Session("Site")
        End With
        Call ctlImageDisplay.Display()
    End Sub


End Class
