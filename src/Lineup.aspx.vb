' Declares the server-side fields of the lineup page, one per control that the page markup
' declares with a matching ID, plus a private error string and an empty constructor. Each field is
' Protected and typed to the exact control class, so ASP.NET can assign the control instance with
' that ID when it builds the page, and code in the class can then read and change it. WithEvents
' lets any method of this partial class attach to a control's events with a Handles clause instead
' of wiring handlers by hand. Buttons and link buttons raise server events on postback, while the
' hidden inputs carry string values between server and browser script on each round trip.
Partial Public Class Lineup
    Inherits clsBasePage

    ''' <summary>
    ''' HtmlHead is only created when the head tag is marked runat server, and Page.Header returns
    ''' this same instance.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents HEADTITLE As Global.System.Web.UI.HtmlControls.HtmlTitle
    ''' <summary>
    ''' A Literal renders its Text with no wrapping element, so whatever is assigned here appears
    ''' verbatim in the output.
    ''' </summary>
    Protected WithEvents StyleSheet As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' ASP.NET allows one server form per page, and every posting control must sit inside it for
    ''' its value or event to reach the server.
    ''' </summary>
    Protected WithEvents frmLineup As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents tblControl As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' HtmlGenericControl stands in for any server tag without a dedicated class, so its element
    ''' name comes from the markup and its settings are reached through Attributes and Style.
    ''' </summary>
    Protected WithEvents frameForm As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' A Button posts the form and raises Click on the server after the posted values have been
    ''' loaded into the controls.
    ''' </summary>
    Protected WithEvents btnHideFace As Global.System.Web.UI.WebControls.Button
    Protected WithEvents imgcontainer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgFace As Global.System.Web.UI.WebControls.Image
    Protected WithEvents faceeditcontainer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnEditFace As Global.System.Web.UI.WebControls.Button
    Protected WithEvents facesavecontainer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnSaveFace As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblFaceId As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The Text of each TextBox is posted back with the form and kept across round trips.
    ''' </summary>
    Protected WithEvents txtFaceId As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFaceDescription As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFaceDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFaceError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tblImages As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblImageText As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblOptionsText As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An ImageButton raises Click with ImageClickEventArgs, whose X and Y give the pixel clicked
    ''' inside the image.
    ''' </summary>
    Protected WithEvents btnDataImages As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnDataOnly As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnZoom As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnOtherViews As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnLinkedImages As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSimilarImages As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnFaceCompare As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnInsertRandom As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnInsertPosition As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnInsertCandidate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnInsertCandidateSimilar As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnCrop As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnRemoveImage As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnMarkCandidate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents frameReview As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameLineup As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblDatabase As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A DropDownList raises SelectedIndexChanged when the posted selection differs from the one
    ''' saved in view state, at once if AutoPostBack is set, otherwise on the next postback.
    ''' </summary>
    Protected WithEvents lstDatabases As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblImageCategories As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstCategories As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCustomSearch As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstCustomSearch As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnFace As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnOptions As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnReset As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Unlike the Button fields, this is an HtmlInputButton, so a server handler attaches to
    ''' ServerClick, not Click.
    ''' </summary>
    Protected WithEvents btnFind As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnHelpButton As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Setting Visible to False on an HtmlTableRow leaves the row out of the rendered HTML entirely
    ''' rather than hiding it with styles.
    ''' </summary>
    Protected WithEvents trSearchReason As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lblSearchReason As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSearchReason As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An HtmlInputHidden renders its Value into the page and receives the browser's current value
    ''' on postback, so script can change it between requests.
    ''' </summary>
    Protected WithEvents txttempXMLData As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txttempD_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtTabCur As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txttempRelational As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtSelectedO_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtLineupImagesInfo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtImageDragInfo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A LinkButton renders an anchor that posts back through generated script, so it raises Click
    ''' only when script runs in the browser.
    ''' </summary>
    Protected WithEvents RelationalClick As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents PrintLineup As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents SelectAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents FullView As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents InsertFace As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents AddToLineup As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' ScriptMsg1 to ScriptMsg31 are 31 hidden inputs of identical type; each is reached by its own
    ''' field, so adding one needs both a markup element and a matching field here.
    ''' </summary>
    Protected WithEvents ScriptMsg1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg2 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg3 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg4 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg5 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg6 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg7 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg8 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg9 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg10 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg11 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg12 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg13 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg14 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg15 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg16 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg17 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg18 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg19 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg20 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg21 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg22 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg23 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg24 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg25 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg26 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg27 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg28 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg29 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg30 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ScriptMsg31 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtLineupUpdate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Declared as HtmlGenericControl like the frame fields, so its tag and attributes come from
    ''' the markup.
    ''' </summary>
    Protected WithEvents Logoff As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Private, so unlike the Protected control fields it is never assigned by the page builder and
    ''' stays Nothing until class code sets it.
    ''' </summary>
    Private m_LastError As String

    ''' <summary>
    ''' ASP.NET creates the page through a parameterless constructor, and this one implicitly runs
    ''' the parameterless constructor of clsBasePage first.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
