Partial Public Class ProbeEdit

    '''<summary>
    '''StyleSheet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''frmProbeEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmProbeEdit As Global.System.Web.UI.HtmlControls.HtmlForm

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
    '''lblImageEditing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblImageEditing As Global.System.Web.UI.HtmlControls.HtmlInputHidden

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

    '''<summary>
    '''txtBMPImageData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBMPImageData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtOriginalBMPImageData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOriginalBMPImageData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtBMPEnabled control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBMPEnabled As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtBMPMaxSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBMPMaxSize As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtSS_ID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSS_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtFP_ID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFP_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRedirect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRedirect As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtPoseEnabled control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPoseEnabled As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
