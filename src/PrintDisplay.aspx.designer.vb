Option Strict On
Option Explicit On


Partial Public Class PrintDisplay

    '''<summary>
    '''StyleSheet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''frmPrintDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmPrintDisplay As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tblControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblControl As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''btnPrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPrint As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnPrevious control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPrevious As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnNext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''framePrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents framePrint As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Input1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input2 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input3 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input4 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input5 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input6 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input7 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input8 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input9 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input10 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input11 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input12 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input13 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input14 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input15 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input16 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input17 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input18 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input19 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input20 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input21 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input21 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input22 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input22 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input23 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input23 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input24 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input24 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input25 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input25 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input26 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input26 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input27 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input27 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input28 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input28 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input29 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input29 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input30 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input30 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input31 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input31 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input32 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input32 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input33 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input33 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input34 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input34 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input35 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input35 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input36 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input36 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input37 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input37 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input38 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input38 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input39 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input39 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input40 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input40 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input41 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input41 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input42 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input42 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input43 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input43 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input44 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input44 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input45 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input45 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input46 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input46 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input47 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input47 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input48 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input48 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input49 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input49 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Input50 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Input50 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

End Class
