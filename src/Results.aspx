<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Results.aspx.vb" Inherits="FacialRecognition.Results" %>
<!DOCTYPE html>
<html>
<head>
    <title>Results</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyResults">
    <form id="frmResults" runat="server">
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <input type="hidden" id="txtDF_ID" runat="server" />
        <input type="hidden" id="txtResultType" runat="server" />
        <asp:Table ID="tblResult" runat="server" CssClass="tblResult" CellSpacing="0">
            <asp:TableRow ID="rowDescription" runat="server" CssClass="rowDescription">
                <asp:TableCell ID="cellDescription" runat="server" />
                <asp:TableCell ID="cellDeleteFilter" runat="server" />
                <asp:TableCell ID="cellEditFilter" runat="server" />
                <asp:TableCell ID="cellSideBySide" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowImages" runat="server">
                <asp:TableCell ID="cellImage1" runat="server" CssClass="cellImage"><asp:Image ID="Image1" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage2" runat="server" CssClass="cellImage"><asp:Image ID="Image2" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage3" runat="server" CssClass="cellImage"><asp:Image ID="Image3" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage4" runat="server" CssClass="cellImage"><asp:Image ID="Image4" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage5" runat="server" CssClass="cellImage"><asp:Image ID="Image5" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage6" runat="server" CssClass="cellImage"><asp:Image ID="Image6" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage7" runat="server" CssClass="cellImage"><asp:Image ID="Image7" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage8" runat="server" CssClass="cellImage"><asp:Image ID="Image8" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage9" runat="server" CssClass="cellImage"><asp:Image ID="Image9" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage10" runat="server" CssClass="cellImage"><asp:Image ID="Image10" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage11" runat="server" CssClass="cellImage"><asp:Image ID="Image11" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage12" runat="server" CssClass="cellImage"><asp:Image ID="Image12" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage13" runat="server" CssClass="cellImage"><asp:Image ID="Image13" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage14" runat="server" CssClass="cellImage"><asp:Image ID="Image14" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage15" runat="server" CssClass="cellImage"><asp:Image ID="Image15" runat="server" CssClass="resultImage" ImageUrl="graphics/black_blank.jpg" AlternateText="" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow ID="rowScores" runat="server" CssClass="rowScores">
                <asp:TableCell ID="cellScore1" runat="server" />
                <asp:TableCell ID="cellScore2" runat="server" />
                <asp:TableCell ID="cellScore3" runat="server" />
                <asp:TableCell ID="cellScore4" runat="server" />
                <asp:TableCell ID="cellScore5" runat="server" />
                <asp:TableCell ID="cellScore6" runat="server" />
                <asp:TableCell ID="cellScore7" runat="server" />
                <asp:TableCell ID="cellScore8" runat="server" />
                <asp:TableCell ID="cellScore9" runat="server" />
                <asp:TableCell ID="cellScore10" runat="server" />
                <asp:TableCell ID="cellScore11" runat="server" />
                <asp:TableCell ID="cellScore12" runat="server" />
                <asp:TableCell ID="cellScore13" runat="server" />
                <asp:TableCell ID="cellScore14" runat="server" />
                <asp:TableCell ID="cellScore15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowCompare" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellCompare1" runat="server" />
                <asp:TableCell ID="cellCompare2" runat="server" />
                <asp:TableCell ID="cellCompare3" runat="server" />
                <asp:TableCell ID="cellCompare4" runat="server" />
                <asp:TableCell ID="cellCompare5" runat="server" />
                <asp:TableCell ID="cellCompare6" runat="server" />
                <asp:TableCell ID="cellCompare7" runat="server" />
                <asp:TableCell ID="cellCompare8" runat="server" />
                <asp:TableCell ID="cellCompare9" runat="server" />
                <asp:TableCell ID="cellCompare10" runat="server" />
                <asp:TableCell ID="cellCompare11" runat="server" />
                <asp:TableCell ID="cellCompare12" runat="server" />
                <asp:TableCell ID="cellCompare13" runat="server" />
                <asp:TableCell ID="cellCompare14" runat="server" />
                <asp:TableCell ID="cellCompare15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowChart" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellChart1" runat="server" />
                <asp:TableCell ID="cellChart2" runat="server" />
                <asp:TableCell ID="cellChart3" runat="server" />
                <asp:TableCell ID="cellChart4" runat="server" />
                <asp:TableCell ID="cellChart5" runat="server" />
                <asp:TableCell ID="cellChart6" runat="server" />
                <asp:TableCell ID="cellChart7" runat="server" />
                <asp:TableCell ID="cellChart8" runat="server" />
                <asp:TableCell ID="cellChart9" runat="server" />
                <asp:TableCell ID="cellChart10" runat="server" />
                <asp:TableCell ID="cellChart11" runat="server" />
                <asp:TableCell ID="cellChart12" runat="server" />
                <asp:TableCell ID="cellChart13" runat="server" />
                <asp:TableCell ID="cellChart14" runat="server" />
                <asp:TableCell ID="cellChart15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowDataImage" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellDataImage1" runat="server" />
                <asp:TableCell ID="cellDataImage2" runat="server" />
                <asp:TableCell ID="cellDataImage3" runat="server" />
                <asp:TableCell ID="cellDataImage4" runat="server" />
                <asp:TableCell ID="cellDataImage5" runat="server" />
                <asp:TableCell ID="cellDataImage6" runat="server" />
                <asp:TableCell ID="cellDataImage7" runat="server" />
                <asp:TableCell ID="cellDataImage8" runat="server" />
                <asp:TableCell ID="cellDataImage9" runat="server" />
                <asp:TableCell ID="cellDataImage10" runat="server" />
                <asp:TableCell ID="cellDataImage11" runat="server" />
                <asp:TableCell ID="cellDataImage12" runat="server" />
                <asp:TableCell ID="cellDataImage13" runat="server" />
                <asp:TableCell ID="cellDataImage14" runat="server" />
                <asp:TableCell ID="cellDataImage15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowLinkedImages" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellLinkedImages1" runat="server" />
                <asp:TableCell ID="cellLinkedImages2" runat="server" />
                <asp:TableCell ID="cellLinkedImages3" runat="server" />
                <asp:TableCell ID="cellLinkedImages4" runat="server" />
                <asp:TableCell ID="cellLinkedImages5" runat="server" />
                <asp:TableCell ID="cellLinkedImages6" runat="server" />
                <asp:TableCell ID="cellLinkedImages7" runat="server" />
                <asp:TableCell ID="cellLinkedImages8" runat="server" />
                <asp:TableCell ID="cellLinkedImages9" runat="server" />
                <asp:TableCell ID="cellLinkedImages10" runat="server" />
                <asp:TableCell ID="cellLinkedImages11" runat="server" />
                <asp:TableCell ID="cellLinkedImages12" runat="server" />
                <asp:TableCell ID="cellLinkedImages13" runat="server" />
                <asp:TableCell ID="cellLinkedImages14" runat="server" />
                <asp:TableCell ID="cellLinkedImages15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowMark" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellMark1" runat="server" />
                <asp:TableCell ID="cellMark2" runat="server" />
                <asp:TableCell ID="cellMark3" runat="server" />
                <asp:TableCell ID="cellMark4" runat="server" />
                <asp:TableCell ID="cellMark5" runat="server" />
                <asp:TableCell ID="cellMark6" runat="server" />
                <asp:TableCell ID="cellMark7" runat="server" />
                <asp:TableCell ID="cellMark8" runat="server" />
                <asp:TableCell ID="cellMark9" runat="server" />
                <asp:TableCell ID="cellMark10" runat="server" />
                <asp:TableCell ID="cellMark11" runat="server" />
                <asp:TableCell ID="cellMark12" runat="server" />
                <asp:TableCell ID="cellMark13" runat="server" />
                <asp:TableCell ID="cellMark14" runat="server" />
                <asp:TableCell ID="cellMark15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowRemove" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellRemove1" runat="server" />
                <asp:TableCell ID="cellRemove2" runat="server" />
                <asp:TableCell ID="cellRemove3" runat="server" />
                <asp:TableCell ID="cellRemove4" runat="server" />
                <asp:TableCell ID="cellRemove5" runat="server" />
                <asp:TableCell ID="cellRemove6" runat="server" />
                <asp:TableCell ID="cellRemove7" runat="server" />
                <asp:TableCell ID="cellRemove8" runat="server" />
                <asp:TableCell ID="cellRemove9" runat="server" />
                <asp:TableCell ID="cellRemove10" runat="server" />
                <asp:TableCell ID="cellRemove11" runat="server" />
                <asp:TableCell ID="cellRemove12" runat="server" />
                <asp:TableCell ID="cellRemove13" runat="server" />
                <asp:TableCell ID="cellRemove14" runat="server" />
                <asp:TableCell ID="cellRemove15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowAddProbe" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellAddProbe1" runat="server" />
                <asp:TableCell ID="cellAddProbe2" runat="server" />
                <asp:TableCell ID="cellAddProbe3" runat="server" />
                <asp:TableCell ID="cellAddProbe4" runat="server" />
                <asp:TableCell ID="cellAddProbe5" runat="server" />
                <asp:TableCell ID="cellAddProbe6" runat="server" />
                <asp:TableCell ID="cellAddProbe7" runat="server" />
                <asp:TableCell ID="cellAddProbe8" runat="server" />
                <asp:TableCell ID="cellAddProbe9" runat="server" />
                <asp:TableCell ID="cellAddProbe10" runat="server" />
                <asp:TableCell ID="cellAddProbe11" runat="server" />
                <asp:TableCell ID="cellAddProbe12" runat="server" />
                <asp:TableCell ID="cellAddProbe13" runat="server" />
                <asp:TableCell ID="cellAddProbe14" runat="server" />
                <asp:TableCell ID="cellAddProbe15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowLineup" runat="server" CssClass="rowLinks">
                <asp:TableCell ID="cellLineup1" runat="server" />
                <asp:TableCell ID="cellLineup2" runat="server" />
                <asp:TableCell ID="cellLineup3" runat="server" />
                <asp:TableCell ID="cellLineup4" runat="server" />
                <asp:TableCell ID="cellLineup5" runat="server" />
                <asp:TableCell ID="cellLineup6" runat="server" />
                <asp:TableCell ID="cellLineup7" runat="server" />
                <asp:TableCell ID="cellLineup8" runat="server" />
                <asp:TableCell ID="cellLineup9" runat="server" />
                <asp:TableCell ID="cellLineup10" runat="server" />
                <asp:TableCell ID="cellLineup11" runat="server" />
                <asp:TableCell ID="cellLineup12" runat="server" />
                <asp:TableCell ID="cellLineup13" runat="server" />
                <asp:TableCell ID="cellLineup14" runat="server" />
                <asp:TableCell ID="cellLineup15" runat="server" />
            </asp:TableRow>
            <asp:TableRow ID="rowStatus" runat="server" CssClass="rowStatus">
                <asp:TableCell ID="cellPrev" runat="server" HorizontalAlign="Left"><asp:ImageButton ID="btnFirst" runat="server" ImageUrl="graphics/first.svg" AlternateText="First" ToolTip="First" /><asp:ImageButton ID="btnPrev" runat="server" ImageUrl="graphics/prev.svg" AlternateText="Previous" ToolTip="Previous" /></asp:TableCell>
                <asp:TableCell ID="cellStatus" runat="server" HorizontalAlign="Center" />
                <asp:TableCell ID="cellNext" runat="server" HorizontalAlign="Right"><asp:ImageButton ID="btnNext" runat="server" ImageUrl="graphics/next.svg" AlternateText="Next" ToolTip="Next" /><asp:ImageButton ID="btnLast" runat="server" ImageUrl="graphics/last.svg" AlternateText="Last" ToolTip="Last" /></asp:TableCell>
            </asp:TableRow>
        </asp:Table>
    </form>
</body>
</html>
