<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" CodeBehind="Lineup.aspx.vb" Inherits="FacialRecognition.Lineup" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title id="HEADTITLE" runat="server">Lineup</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault bodyLineup">
    <form id="frmLineup" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempD_ID" runat="server" />
        <input type="hidden" id="txtTabCur" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <input type="hidden" id="txtSelectedO_ID" runat="server" />
        <input type="hidden" id="txtLineupImagesInfo" runat="server" />
        <input type="hidden" id="txtImageDragInfo" runat="server" />
        <input type="hidden" id="txtLineupUpdate" runat="server" />
        <input type="hidden" id="ScriptMsg1" runat="server" value="Please select an image." />
        <input type="hidden" id="ScriptMsg2" runat="server" value="Please select an image in the review panel." />
        <input type="hidden" id="ScriptMsg3" runat="server" value="Please select an image in the lineup panel." />
        <input type="hidden" id="ScriptMsg4" runat="server" value="The lineup is full." />
        <input type="hidden" id="ScriptMsg5" runat="server" value="This image is already in the lineup." />
        <input type="hidden" id="ScriptMsg6" runat="server" value="This will start a new lineup.  Any images currently display will be removed.  Continue?" />
        <input type="hidden" id="ScriptMsg7" runat="server" value="Insert at which position?" />
        <input type="hidden" id="ScriptMsg8" runat="server" value="That position is not in the lineup." />
        <input type="hidden" id="ScriptMsg9" runat="server" value="Only one candidate is allowed in a lineup." />
        <input type="hidden" id="ScriptMsg10" runat="server" value="This option is not available in this mode." />
        <input type="hidden" id="ScriptMsg11" runat="server" value="Please enter search criteria." />
        <input type="hidden" id="ScriptMsg12" runat="server" value="Please enter a find reason." />
        <input type="hidden" id="ScriptMsg13" runat="server" value="Changing the database starts a new search.  Continue?" />
        <input type="hidden" id="ScriptMsg14" runat="server" value="The lineup has changes that are not saved.  Close anyway?" />
        <input type="hidden" id="ScriptMsg15" runat="server" />
        <input type="hidden" id="ScriptMsg16" runat="server" />
        <input type="hidden" id="ScriptMsg17" runat="server" />
        <input type="hidden" id="ScriptMsg18" runat="server" />
        <input type="hidden" id="ScriptMsg19" runat="server" />
        <input type="hidden" id="ScriptMsg20" runat="server" />
        <input type="hidden" id="ScriptMsg21" runat="server" />
        <input type="hidden" id="ScriptMsg22" runat="server" />
        <input type="hidden" id="ScriptMsg23" runat="server" />
        <input type="hidden" id="ScriptMsg24" runat="server" />
        <input type="hidden" id="ScriptMsg25" runat="server" />
        <input type="hidden" id="ScriptMsg26" runat="server" />
        <input type="hidden" id="ScriptMsg27" runat="server" value="Lineup must be saved before printing." />
        <input type="hidden" id="ScriptMsg28" runat="server" value="Lineup must be saved." />
        <input type="hidden" id="ScriptMsg29" runat="server" />
        <input type="hidden" id="ScriptMsg30" runat="server" />
        <input type="hidden" id="ScriptMsg31" runat="server" />
        <asp:LinkButton ID="RelationalClick" runat="server" CssClass="hidden" OnClick="Relational_Click" />
        <asp:LinkButton ID="PrintLineup" runat="server" CssClass="hidden" OnClick="Print_Lineup" />
        <asp:LinkButton ID="SelectAll" runat="server" CssClass="hidden" OnClick="ReviewSelectAll" />
        <asp:LinkButton ID="FullView" runat="server" CssClass="hidden" OnClick="FullViewSwitch" />
        <asp:LinkButton ID="InsertFace" runat="server" CssClass="hidden" OnClick="Insert_Face" />
        <asp:LinkButton ID="AddToLineup" runat="server" CssClass="hidden" OnClick="AddTo_Lineup" />
        <div id="Logoff" runat="server" class="hidden"></div>

        <table class="tblLineupTools">
            <tr>
                <td>
                    <asp:Label ID="lblDatabase" runat="server" Text="Database:" />
                    <asp:DropDownList ID="lstDatabases" runat="server" AutoPostBack="true" />
                    <asp:Label ID="lblImageCategories" runat="server" Text="Views:" />
                    <asp:DropDownList ID="lstCategories" runat="server" />
                    <asp:Label ID="lblCustomSearch" runat="server" Text="Custom search:" />
                    <asp:DropDownList ID="lstCustomSearch" runat="server" />
                </td>
                <td class="right">
                    <input type="button" id="btnFind" runat="server" value="Find" class="button" />
                    <asp:Button ID="btnReset" runat="server" Text="New Search" CssClass="button" />
                    <asp:Button ID="btnFace" runat="server" Text="Face" CssClass="button" />
                    <asp:Button ID="btnOptions" runat="server" Text="Options" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                    <asp:ImageButton ID="btnHelpButton" runat="server" ImageUrl="graphics/lineup/help.svg" AlternateText="Help" CssClass="toolButton" />
                </td>
            </tr>
            <tr>
                <td colspan="2" class="toolbar">
                    <asp:Label ID="lblImageText" runat="server" Text="Image:" />
                    <asp:ImageButton ID="btnDataImages" runat="server" ImageUrl="graphics/lineup/dataimages.svg" AlternateText="Data and Images" ToolTip="Data and Images" CssClass="toolButton" />
                    <asp:ImageButton ID="btnDataOnly" runat="server" ImageUrl="graphics/lineup/data.svg" AlternateText="Data Only" ToolTip="Data Only" CssClass="toolButton" />
                    <asp:ImageButton ID="btnZoom" runat="server" ImageUrl="graphics/lineup/zoom.svg" AlternateText="Zoom" ToolTip="Zoom" CssClass="toolButton" />
                    <asp:ImageButton ID="btnOtherViews" runat="server" ImageUrl="graphics/lineup/other.svg" AlternateText="Other Images" ToolTip="Other Images" CssClass="toolButton" />
                    <asp:ImageButton ID="btnLinkedImages" runat="server" ImageUrl="graphics/lineup/linked.svg" AlternateText="Linked Images" ToolTip="Linked Images" CssClass="toolButton" />
                    <asp:ImageButton ID="btnSimilarImages" runat="server" ImageUrl="graphics/lineup/similar.svg" AlternateText="Similar Images" ToolTip="Similar Images" CssClass="toolButton" />
                    <asp:ImageButton ID="btnPrint" runat="server" ImageUrl="graphics/lineup/print.svg" AlternateText="Print" ToolTip="Print" CssClass="toolButton" />
                    <asp:ImageButton ID="btnFaceCompare" runat="server" ImageUrl="graphics/lineup/facecompare.svg" AlternateText="Face Compare" ToolTip="Face Compare" CssClass="toolButton" Visible="false" />
                    <asp:Label ID="lblOptionsText" runat="server" Text="Lineup:" />
                    <asp:ImageButton ID="btnInsertRandom" runat="server" ImageUrl="graphics/lineup/insertrandom.svg" AlternateText="Insert at Random" ToolTip="Insert at Random" CssClass="toolButton" />
                    <asp:ImageButton ID="btnInsertPosition" runat="server" ImageUrl="graphics/lineup/insertposition.svg" AlternateText="Insert at Position" ToolTip="Insert at Position" CssClass="toolButton" />
                    <asp:ImageButton ID="btnInsertCandidate" runat="server" ImageUrl="graphics/lineup/insertcandidate.svg" AlternateText="Insert Candidate" ToolTip="Insert Candidate at Random" CssClass="toolButton" />
                    <asp:ImageButton ID="btnInsertCandidateSimilar" runat="server" ImageUrl="graphics/lineup/candidatesimilar.svg" AlternateText="Candidate and Similar" ToolTip="Insert Candidate with Similar Images" CssClass="toolButton" />
                    <asp:ImageButton ID="btnCrop" runat="server" ImageUrl="graphics/lineup/crop.svg" AlternateText="Crop" ToolTip="Crop Image" CssClass="toolButton" />
                    <asp:ImageButton ID="btnRemoveImage" runat="server" ImageUrl="graphics/lineup/remove.svg" AlternateText="Remove" ToolTip="Remove from Lineup" CssClass="toolButton" />
                    <asp:ImageButton ID="btnMarkCandidate" runat="server" ImageUrl="graphics/lineup/mark.svg" AlternateText="Mark Candidate" ToolTip="Mark/Unmark Candidate" CssClass="toolButton" />
                </td>
            </tr>
            <tr id="trSearchReason" runat="server">
                <td colspan="2">
                    <asp:Label ID="lblSearchReason" runat="server" Text="Find reason:" />
                    <asp:TextBox ID="txtSearchReason" runat="server" MaxLength="255" CssClass="txtSearchReason" />
                </td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
        </table>

        <table id="tblControl" runat="server" class="tblLineup">
            <tr>
                <td class="lineupForm">
                    <div id="imgcontainer" runat="server" class="faceContainer">
                        <asp:Image ID="imgFace" runat="server" CssClass="imgFace" AlternateText="Face" onclick="fnShowFace();" />
                    </div>
                    <asp:Button ID="btnHideFace" runat="server" Text="Hide Face" CssClass="button" />
                    <div id="faceeditcontainer" runat="server" class="faceEdit">
                        <asp:Button ID="btnEditFace" runat="server" Text="Edit Face" CssClass="button" />
                    </div>
                    <div id="facesavecontainer" runat="server" class="faceSave">
                        <asp:Label ID="lblFaceDescription" runat="server" Text="Description:" />
                        <asp:TextBox ID="txtFaceDescription" runat="server" MaxLength="255" />
                        <asp:Button ID="btnSaveFace" runat="server" Text="Save Face" CssClass="button" />
                        <asp:Label ID="lblFaceId" runat="server" Text="Face Id:" />
                        <asp:TextBox ID="txtFaceId" runat="server" ReadOnly="true" />
                        <asp:Label ID="lblFaceError" runat="server" CssClass="lblError" />
                    </div>
                    <iframe id="frameForm" runat="server" name="frameForm" class="lineupFrame" frameborder="0"></iframe>
                </td>
                <td class="lineupPanels">
                    <iframe id="frameReview" runat="server" name="frameReview" class="lineupFrame" frameborder="0"></iframe>
                    <iframe id="frameLineup" runat="server" name="frameLineup" class="lineupFrame" frameborder="0"></iframe>
                </td>
            </tr>
        </table>
        <table id="tblImages" runat="server" class="hidden"><tr><td></td></tr></table>
    </form>
</body>
</html>
