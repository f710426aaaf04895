Partial Public Class DataFilterRelational

    '''<summary>
    '''frmDataFilterRelational control.
    '''</summary>
    Protected WithEvents frmDataFilterRelational As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lblDBDesc control.
    '''</summary>
    Protected WithEvents lblDBDesc As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''frameForm control.
    '''</summary>
    Protected WithEvents frameForm As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnReset control.
    '''</summary>
    Protected WithEvents btnReset As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnFind control.
    '''</summary>
    Protected WithEvents btnFind As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnClose control.
    '''</summary>
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txttempXMLData control.
    '''</summary>
    Protected WithEvents txttempXMLData As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txttempD_ID control.
    '''</summary>
    Protected WithEvents txttempD_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txttempRelational control.
    '''</summary>
    Protected WithEvents txttempRelational As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''RelationalClick control.
    '''</summary>
    Protected WithEvents RelationalClick As Global.System.Web.UI.WebControls.LinkButton
End Class
