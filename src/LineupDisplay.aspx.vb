' Entry page that checks the session and query string, then redirects to Lineup.aspx.
' IsLineupSimilar(D_ID) decides whether the Setup mode is CandidateSimilar or Candidate.
Imports PMGlobals.Constants
Imports PMBitmap_Edit.clsBitmap_EditX
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports FaceFind.PGNCC9SDKClass
Imports FaceFind.PGNCC9IMLib
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports PhotoManager

Partial Public Class LineupDisplay
    Inherits clsBasePage
    Private m_LastError As String

    ''' <summary>
    ''' Closes the browser's top-level window through script written into the response.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Response.Write("<script>window.top.close();</script>")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without Session("Started") there is no database to work with, so the user is sent to
        ' FacialRecognition.aspx.
        If Not (Session("Started") Is Nothing) Then
            Dim O_ID As String
            Dim D_ID As String
            Dim R_ID As String

            O_ID = Request.QueryString("O_ID")
            ' O_ID, R_ID and D_ID are each required. An empty or absent value sends the user back
            ' to Session.aspx before any redirect to Lineup.aspx.
            If Len(O_ID) <= 0 Then
                ReturnToCaller()
                Exit Sub
            End If

            R_ID = Request.QueryString("R_ID")
            If Len(R_ID) <= 0 Then
                ReturnToCaller()
                Exit Sub
            End If

            D_ID = Request.QueryString("D_ID")
            If Len(D_ID) <= 0 Then
                ReturnToCaller()
                Exit Sub
            End If

            ' All three IDs are passed through unchanged. Only the Setup value differs between the
            ' two targets.
            If IsLineupSimilar(D_ID) Then
                Response.Redirect("Lineup.aspx?Setup=CandidateSimilar&O_ID=" & O_ID & "&D_ID=" & D_ID & "&R_ID=" & R_ID)
            Else
                Response.Redirect("Lineup.aspx?Setup=Candidate&O_ID=" & O_ID & "&D_ID=" & D_ID & "&R_ID=" & R_ID)
            End If
        Else
            Response.Redirect("FacialRecognition.aspx", True)
            'do this if we have not started - can't do anything with no Database from PhotoManagerX side
        End If

    End Sub

    Private Sub ReturnToCaller()
        Response.Redirect("Session.aspx", True)
    End Sub
End Class
