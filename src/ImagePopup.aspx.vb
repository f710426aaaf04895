''' <summary>
''' Page that shows the image URL held in session under FacePath, or hides the image and shows an
''' error label when that value is absent.
''' </summary>
Public Class ImagePopup
    Inherits clsBasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            If Session("FacePath") IsNot Nothing Then
                imgFace.ImageUrl = Session("FacePath")
            Else
                imgFace.ImageUrl = ""
                imgFace.Visible = False
                lblError.Text = "No Image to display."
                lblError.Visible = True
            End If


        End If
    End Sub

End Class
