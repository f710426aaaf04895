' Writes the session's stored report markup straight to the response on first load, or an error
' notice on a black page when the session is new, holds no report data, or the markup is empty;
' postbacks write nothing.
Imports System.XML

Public Class Report
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A fresh session cannot yet hold report data, so the lookup is skipped.
        If Session.IsNewSession Then
            WriteBlankPage()
            Exit Sub
        End If

        If Page.IsPostBack = False Then
            If Session("ReportData") Is Nothing Then
                WriteBlankPage()
                Exit Sub
            End If

            Dim ReportData As clsReportData = Session("ReportData")

            If Len(ReportData.Print_Format) > 0 Then
                Response.Write(ReportData.Print_Format)
            Else
                WriteBlankPage()
            End If

            Exit Sub

        End If

    End Sub

    Private Sub WriteBlankPage()

        ' Chr(34) wraps each attribute value in double quotes.
        Response.Write("<HTML>" & _
                        "<BODY bgcolor=" & Chr(34) & "black" & Chr(34) & ">" & _
                        "<SPAN class=" & Chr(34) & "spanRed" & Chr(34) & ">" & _
                            "Error retrieving Session Information.  Please restart..." & _
                        "</SPAN>" & _
                        "</BODY></HTML>")

    End Sub

End Class
