<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" CodeBehind="Review.aspx.vb" Inherits="FacialRecognition.Review" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Review</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyPanel" data-panel="Review">
    <form id="frmReview" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempCustomSearch" runat="server" />
        <input type="hidden" id="txttempImageCategory" runat="server" />
        <input type="hidden" id="txttempImageTypeSearch" runat="server" />
        <input type="hidden" id="txtSearchDesc" runat="server" />
        <input type="hidden" id="txtSearchReason" runat="server" />
        <input type="hidden" id="txtReviewDragVal" runat="server" />
        <input type="hidden" id="txtReviewDataImgVal" runat="server" />
        <input type="hidden" id="txtReviewDataVal" runat="server" />
        <input type="hidden" id="txtReviewZoomVal" runat="server" />
        <input type="hidden" id="txtReviewOtherVal" runat="server" />
        <input type="hidden" id="txtReviewLinkedVal" runat="server" />
        <input type="hidden" id="txtReviewSimilarVal" runat="server" />
        <input type="hidden" id="txtReviewInsertRandomVal" runat="server" />
        <input type="hidden" id="txtReviewInsertPositionVal" runat="server" />
        <input type="hidden" id="txtReviewInsertCandRandomVal" runat="server" />
        <input type="hidden" id="txtReviewInsertCandSimilarVal" runat="server" />
        <input type="hidden" id="txtReviewPrintVal" runat="server" />
        <input type="hidden" id="txtReviewFaceCompareVal" runat="server" />
        <input type="hidden" id="txtLeftClickVal" runat="server" />
        <input type="hidden" id="txtRightClickVal" runat="server" />
        <asp:LinkButton ID="ImageSearchElement" runat="server" CssClass="hidden" OnClick="ImageSearch_PostBackElement" />
        <div id="divWait" runat="server" class="hidden">Searching...</div>
        <table id="tblReview" runat="server" class="tblPanel">
            <tr>
                <td class="panelTitle">Review</td>
                <td class="right">
                    <asp:ImageButton ID="btnSave" runat="server" ImageUrl="graphics/lineup/save.svg" AlternateText="Save Search" ToolTip="Save Search" CssClass="toolButton" />
                    <asp:ImageButton ID="btnSelectAll" runat="server" ImageUrl="graphics/lineup/selectall.svg" AlternateText="Select All" ToolTip="Add all to the lineup" CssClass="toolButton" />
                    <asp:ImageButton ID="btnFullView" runat="server" ImageUrl="graphics/lineup/fullview.svg" AlternateText="Full View" ToolTip="Full View" CssClass="toolButton" />
                    <asp:ImageButton ID="btnClose" runat="server" ImageUrl="graphics/lineup/back.svg" AlternateText="Back to Results" ToolTip="Back to the search results" CssClass="toolButton" />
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
                    <asp:Label ID="lblCurrentStatus" runat="server" />
                    <asp:ImageButton ID="btnNext" runat="server" ImageUrl="graphics/next.svg" AlternateText="Next" ToolTip="Next page" CssClass="pageButton" />
                    <asp:TextBox ID="txtGotoPage" runat="server" CssClass="txtPage" />
                    <asp:Button ID="btnGoto" runat="server" Text="Goto" CssClass="button" />
                    <asp:CheckBox ID="chkImageData" runat="server" Text="Data" AutoPostBack="true" />
                </td>
            </tr>
        </table>
        <asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" />
        <div id="Span1" runat="server" class="contextMenu hidden">
            <table>
                <tr><td data-action="DataandImages"><asp:Label ID="lblDataImages" runat="server" Text="Data and Images" /></td></tr>
                <tr><td data-action="Data"><asp:Label ID="lblDataOnly" runat="server" Text="Data Only" /></td></tr>
                <tr><td data-action="Zoom"><asp:Label ID="lblZoom" runat="server" Text="Zoom" /></td></tr>
                <tr><td data-action="Other"><asp:Label ID="lblOther" runat="server" Text="Other Images" /></td></tr>
                <tr><td data-action="Linked"><asp:Label ID="lblLinked" runat="server" Text="Linked Images" /></td></tr>
                <tr><td data-action="Similar"><asp:Label ID="lblSimilar" runat="server" Text="Similar Images" /></td></tr>
                <tr><td data-action="InsertRandom"><asp:Label ID="lblInsertRandom" runat="server" Text="Insert into Lineup at Random" /></td></tr>
                <tr><td data-action="InsertPosition"><asp:Label ID="lblInsertPosition" runat="server" Text="Insert into Lineup at Position" /></td></tr>
                <tr><td data-action="InsertCandRandom"><asp:Label ID="lblCandidateRandom" runat="server" Text="Insert Candidate at Random" /></td></tr>
                <tr><td data-action="InsertCandSimilar"><asp:Label ID="lblCandidateSimilar" runat="server" Text="Insert Candidate with Similar Images" /></td></tr>
                <tr><td data-action="Print"><asp:Label ID="lblPrint" runat="server" Text="Print" /></td></tr>
                <tr><td id="tdFace" runat="server" data-action="Face"><asp:Label ID="lblFace" runat="server" Text="Use as Face" /></td></tr>
                <tr><td id="tdFaceCompare" runat="server" data-action="FaceCompare"><asp:Label ID="lblFaceCompare" runat="server" Text="Face Compare" /></td></tr>
            </table>
        </div>
    </form>
</body>
</html>
