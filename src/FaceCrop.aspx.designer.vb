Option Strict On
Option Explicit On


Partial Public Class FaceCrop

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''StyleSheet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''frmFaceCrop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmFaceCrop As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tblImgManipulate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblImgManipulate As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''lblLoadingControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLoadingControl As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCtlReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCtlReturn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblErrorCtl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblErrorCtl As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCropping control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCropping As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtImageData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtImageData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtOriginalImageData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOriginalImageData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtImgManipulateOKCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtImgManipulateOKCancel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtHatBeardAnnEnable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHatBeardAnnEnable As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtPoseCorrectionEnable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPoseCorrectionEnable As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtHatAnnDirectory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHatAnnDirectory As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtBeardAnnDirectory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBeardAnnDirectory As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtMiscAnnDirectory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMiscAnnDirectory As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtAnnDirectory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAnnDirectory As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtLeftEyeX control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLeftEyeX As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtLeftEyeY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLeftEyeY As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRightEyeX control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRightEyeX As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRightEyeY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRightEyeY As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
