Option Strict On
Option Explicit On

Partial Public Class DataDisplayFrame

    '''<summary>
    '''StyleSheet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''frmDataDisplayFrame control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmDataDisplayFrame As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ctlDataDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlDataDisplay As Global.FacialRecognition.DataDisplay

    '''<summary>
    '''txtD_ID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtD_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtR_ID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtR_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txttempRelational control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txttempRelational As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''RelationalClick control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RelationalClick As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txttempAddressProc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txttempAddressProc As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''AddressClick control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddressClick As Global.System.Web.UI.WebControls.LinkButton
End Class
