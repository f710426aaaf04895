Option Strict On
Option Explicit On


Partial Public Class CombinedResults

    '''<summary>
    '''StyleSheet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''frmCopmbinedResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmCopmbinedResults As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''tblResult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblResult As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''rowType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowType As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellType As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''lstTypes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstTypes As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rowImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowImages As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellImage1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image4 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image5 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image6 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image7 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image8 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image9 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image10 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image11 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image12 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image13 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image14 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image15 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image16 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image17 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image18 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image19 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cellImage20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellImage20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''Image20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Image20 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''rowScores control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowScores As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellScore1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellScore20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellScore20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowCompare control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowCompare As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellCompare1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellCompare20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellCompare20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowChart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowChart As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellChart1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellChart20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellChart20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowDataImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowDataImage As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellDataImage1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellDataImage20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellDataImage20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowLinkedImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowLinkedImages As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellLinkedImages1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLinkedImages20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLinkedImages20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowMark control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowMark As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellMark1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellMark20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellMark20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowLineup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowLineup As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellLineup1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup1 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup2 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup3 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup4 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup5 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup6 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup7 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup8 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup9 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup10 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup11 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup12 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup13 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup14 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup15 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup15 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup16 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup16 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup17 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup17 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup18 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup18 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup19 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup19 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellLineup20 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellLineup20 As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''rowStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rowStatus As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''cellPrev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellPrev As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''btnFirst control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnFirst As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btnPrev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPrev As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cellStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellStatus As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''cellNext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellNext As Global.System.Web.UI.WebControls.TableCell

    '''<summary>
    '''btnLast control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLast As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btnNext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''txtSS_ID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSS_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
