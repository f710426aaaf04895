<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" CodeBehind="LineupImages.aspx.vb" Inherits="FacialRecognition.LineupImages" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Lineup Images</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyPanel" data-panel="Lineup">
    <form id="frmLineup" runat="server">
        <input type="hidden" id="txtLineupImagesInfo" runat="server" />
        <input type="hidden" id="txtLineupUpdate" runat="server" />
        <input type="hidden" id="txtOC_IDVal" runat="server" />
        <input type="hidden" id="txtIdentifier" runat="server" />
        <input type="hidden" id="txtLineupDragVal" runat="server" />
        <input type="hidden" id="txtLineupDataImgVal" runat="server" />
        <input type="hidden" id="txtLineupDataVal" runat="server" />
        <input type="hidden" id="txtLineupZoomVal" runat="server" />
        <input type="hidden" id="txtLineupOtherVal" runat="server" />
        <input type="hidden" id="txtLineupLinkedVal" runat="server" />
        <input type="hidden" id="txtLineupSimilarVal" runat="server" />
        <input type="hidden" id="txtLineupCropVal" runat="server" />
        <input type="hidden" id="txtLineupRemoveVal" runat="server" />
        <input type="hidden" id="txtLineupMarkVal" runat="server" />
        <input type="hidden" id="txtLineupPrintVal" runat="server" />
        <input type="hidden" id="txtLineupAllowDupsVal" runat="server" />
        <input type="hidden" id="txtLineupPreventDupsVal" runat="server" />
        <input type="hidden" id="txtLineupRandomDragVal" runat="server" />
        <input type="hidden" id="txtLineupUpdateVal" runat="server" />
        <input type="hidden" id="txtLineupRequireFullVal" runat="server" />
        <input type="hidden" id="txtLineupRandomizeFinalVal" runat="server" />
        <input type="hidden" id="txtLeftClickVal" runat="server" />
        <input type="hidden" id="txtRightClickVal" runat="server" />
        <input type="hidden" id="txtSaveAsVal" runat="server" />
        <input type="hidden" id="txtSaveVal" runat="server" />
        <input type="hidden" id="txtLineupFaceCompareVal" runat="server" />
        <input type="hidden" id="txtAllowOnlyOneCandidate" runat="server" />
        <table id="tblLineup" runat="server" class="tblPanel">
            <tr>
                <td><asp:Label ID="lblModeDesc" runat="server" CssClass="modeDesc" /></td>
                <td class="right">
                    <asp:ImageButton ID="btnSave" runat="server" ImageUrl="graphics/lineup/save.svg" AlternateText="Save Lineup" ToolTip="Save Lineup" CssClass="toolButton" />
                    <asp:ImageButton ID="btnSaveAs" runat="server" ImageUrl="graphics/lineup/saveas.svg" AlternateText="Save Lineup As New" ToolTip="Save Lineup As New" CssClass="toolButton" />
                    <asp:ImageButton ID="btnDelete" runat="server" ImageUrl="graphics/lineup/delete.svg" AlternateText="Delete Lineup" ToolTip="Delete Lineup" CssClass="toolButton" />
                    <asp:ImageButton ID="btnNarrative" runat="server" ImageUrl="graphics/lineup/narrative.svg" AlternateText="Narrative" ToolTip="Narrative" CssClass="toolButton" />
                    <asp:ImageButton ID="btnPrint" runat="server" ImageUrl="graphics/lineup/print.svg" AlternateText="Print Lineup" ToolTip="Print Lineup" CssClass="toolButton" />
                    <asp:ImageButton ID="btnAdd" runat="server" ImageUrl="graphics/lineup/add.svg" AlternateText="Add Image" ToolTip="Add an image from a file" CssClass="toolButton" />
                    <asp:ImageButton ID="btnExport" runat="server" ImageUrl="graphics/lineup/export.svg" AlternateText="Export" CssClass="toolButton" Visible="false" />
                    <asp:ImageButton ID="btnManualLineup" runat="server" ImageUrl="graphics/lineup/manual.svg" AlternateText="Manual Lineup" CssClass="toolButton" Visible="false" />
                    <asp:ImageButton ID="btnFullView" runat="server" ImageUrl="graphics/lineup/fullview.svg" AlternateText="Full View" ToolTip="Full View" CssClass="toolButton" />
                </td>
            </tr>
            <tr>
                <td colspan="2">
                    <table id="tblLineupInfo" runat="server" class="tblLineupInfo">
                        <tr>
                            <td><asp:Label ID="lblIdentifier" runat="server" Text="Identifier:" /></td>
                            <td><asp:Label ID="lblIdentifierVal" runat="server" /></td>
                            <td><asp:Label ID="lblDescription" runat="server" Text="Description:" /></td>
                            <td><asp:TextBox ID="txtDescription" runat="server" MaxLength="255" /></td>
                        </tr>
                    </table>
                </td>
            </tr>
            <tr>
                <td colspan="2">
                    <table id="tblImages" runat="server" class="tblImages"><tr><td></td></tr></table>
                </td>
            </tr>
            <tr>
                <td colspan="2" class="panelStatus">
                    <asp:ImageButton ID="btnPrevious" runat="server" ImageUrl="graphics/prev.svg" AlternateText="Previous" ToolTip="Previous page" CssClass="pageButton" />
                    <asp:Label ID="lblPage" runat="server" />
                    <asp:Label ID="lblStatus" runat="server" />
                    <asp:ImageButton ID="btnNext" runat="server" ImageUrl="graphics/next.svg" AlternateText="Next" ToolTip="Next page" CssClass="pageButton" />
                </td>
            </tr>
        </table>
        <table id="tblNarrative" runat="server" class="tblPanel">
            <tr><td><asp:Label ID="lblNarrative" runat="server" Text="Narrative:" /></td></tr>
            <tr><td><textarea id="txtNarrative" runat="server" rows="10" cols="50"></textarea></td></tr>
            <tr>
                <td>
                    <asp:Button ID="btnOK" runat="server" Text="OK" CssClass="button" />
                    <asp:Button ID="btnCancel" runat="server" Text="Cancel" CssClass="button" />
                </td>
            </tr>
        </table>
        <table id="tblError" runat="server" class="tblPanel">
            <tr><td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td></tr>
            <tr><td><asp:Button ID="btnOKError" runat="server" Text="OK" CssClass="button" /></td></tr>
        </table>
        <div class="contextMenu hidden">
            <table>
                <tr><td data-action="DataandImages"><asp:Label ID="lblDataImages" runat="server" Text="Data and Images" /></td></tr>
                <tr><td data-action="Data"><asp:Label ID="lblDataOnly" runat="server" Text="Data Only" /></td></tr>
                <tr><td data-action="Zoom"><asp:Label ID="lblZoom" runat="server" Text="Zoom" /></td></tr>
                <tr><td data-action="Crop"><asp:Label ID="lblCrop" runat="server" Text="Crop Image" /></td></tr>
                <tr><td data-action="Other"><asp:Label ID="lblOther" runat="server" Text="Other Images" /></td></tr>
                <tr><td data-action="Linked"><asp:Label ID="lblLinked" runat="server" Text="Linked Images" /></td></tr>
                <tr><td data-action="Similar"><asp:Label ID="lblSimilar" runat="server" Text="Similar Images" /></td></tr>
                <tr><td data-action="Remove"><asp:Label ID="lblRemove" runat="server" Text="Remove from Lineup" /></td></tr>
                <tr><td data-action="Mark"><asp:Label ID="lblMark" runat="server" Text="Mark/Unmark Candidate" /></td></tr>
                <tr><td data-action="Print"><asp:Label ID="lblPrint" runat="server" Text="Print" /></td></tr>
                <tr><td id="tdFace" runat="server" data-action="Face"><asp:Label ID="lblFace" runat="server" Text="Use as Face" /></td></tr>
                <tr><td id="tdFaceCompare" runat="server" data-action="FaceCompare"><asp:Label ID="lblFaceCompare" runat="server" Text="Face Compare" /></td></tr>
            </table>
        </div>
        <div class="contextMenuNoRecord hidden">
            <table>
                <tr><td data-action="Zoom"><asp:Label ID="lblZoomNoRecord" runat="server" Text="Zoom" /></td></tr>
                <tr><td data-action="Crop"><asp:Label ID="lblCropNoRecord" runat="server" Text="Crop Image" /></td></tr>
                <tr><td data-action="Remove"><asp:Label ID="lblRemoveImageNoRecord" runat="server" Text="Remove from Lineup" /></td></tr>
                <tr><td data-action="Mark"><asp:Label ID="lblCandidateMarkNoRecord" runat="server" Text="Mark/Unmark Candidate" /></td></tr>
                <tr><td id="tdFaceCompareNoRecord" runat="server" data-action="FaceCompare"><asp:Label ID="lblFaceCompareNoRecord" runat="server" Text="Face Compare" /></td></tr>
            </table>
        </div>
    </form>
</body>
</html>
