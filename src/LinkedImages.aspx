<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="LinkedImages.aspx.vb" Inherits="FacialRecognition.LinkedImages" %>
<!DOCTYPE html>
<html>
<head>
    <title>Linked Images</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault bodyFrame">
    <form id="frmLinkedImages" runat="server">
        <asp:Table ID="tblResult" runat="server" CssClass="tblLinked">
            <asp:TableRow ID="rowDescription" runat="server">
                <asp:TableCell ID="cellDescription" runat="server" CssClass="title">Linked Images</asp:TableCell>
                <asp:TableCell ID="cellReturn" runat="server" ColumnSpan="3" CssClass="linkedReturn" />
            </asp:TableRow>
            <asp:TableRow ID="rowImages" runat="server">
                <asp:TableCell ID="cellImage1" runat="server" CssClass="linkedCell"><asp:Image ID="Image1" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage2" runat="server" CssClass="linkedCell"><asp:Image ID="Image2" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage3" runat="server" CssClass="linkedCell"><asp:Image ID="Image3" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage4" runat="server" CssClass="linkedCell"><asp:Image ID="Image4" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage5" runat="server" CssClass="linkedCell"><asp:Image ID="Image5" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage6" runat="server" CssClass="linkedCell"><asp:Image ID="Image6" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage7" runat="server" CssClass="linkedCell"><asp:Image ID="Image7" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage8" runat="server" CssClass="linkedCell"><asp:Image ID="Image8" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage9" runat="server" CssClass="linkedCell"><asp:Image ID="Image9" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage10" runat="server" CssClass="linkedCell"><asp:Image ID="Image10" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage11" runat="server" CssClass="linkedCell"><asp:Image ID="Image11" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage12" runat="server" CssClass="linkedCell"><asp:Image ID="Image12" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage13" runat="server" CssClass="linkedCell"><asp:Image ID="Image13" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage14" runat="server" CssClass="linkedCell"><asp:Image ID="Image14" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
                <asp:TableCell ID="cellImage15" runat="server" CssClass="linkedCell"><asp:Image ID="Image15" runat="server" CssClass="linkedImage" AlternateText="" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow ID="rowCompare" runat="server">
                <asp:TableCell ID="cellCompare1" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare2" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare3" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare4" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare5" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare6" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare7" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare8" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare9" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare10" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare11" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare12" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare13" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare14" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellCompare15" runat="server" CssClass="linkedCell" />
            </asp:TableRow>
            <asp:TableRow ID="rowChart" runat="server">
                <asp:TableCell ID="cellChart1" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart2" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart3" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart4" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart5" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart6" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart7" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart8" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart9" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart10" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart11" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart12" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart13" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart14" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellChart15" runat="server" CssClass="linkedCell" />
            </asp:TableRow>
            <asp:TableRow ID="rowDataImage" runat="server">
                <asp:TableCell ID="cellDataImage1" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage2" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage3" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage4" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage5" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage6" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage7" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage8" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage9" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage10" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage11" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage12" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage13" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage14" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellDataImage15" runat="server" CssClass="linkedCell" />
            </asp:TableRow>
            <asp:TableRow ID="rowMark" runat="server">
                <asp:TableCell ID="cellMark1" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark2" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark3" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark4" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark5" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark6" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark7" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark8" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark9" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark10" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark11" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark12" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark13" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark14" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellMark15" runat="server" CssClass="linkedCell" />
            </asp:TableRow>
            <asp:TableRow ID="rowAddProbe" runat="server">
                <asp:TableCell ID="cellAddProbe1" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe2" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe3" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe4" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe5" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe6" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe7" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe8" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe9" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe10" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe11" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe12" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe13" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe14" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellAddProbe15" runat="server" CssClass="linkedCell" />
            </asp:TableRow>
            <asp:TableRow ID="rowLineup" runat="server">
                <asp:TableCell ID="cellLineup1" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup2" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup3" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup4" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup5" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup6" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup7" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup8" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup9" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup10" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup11" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup12" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup13" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup14" runat="server" CssClass="linkedCell" />
                <asp:TableCell ID="cellLineup15" runat="server" CssClass="linkedCell" />
            </asp:TableRow>
            <asp:TableRow ID="rowStatus" runat="server">
                <asp:TableCell ID="cellPrev" runat="server">
                    <asp:ImageButton ID="btnFirst" runat="server" ImageUrl="graphics/first.png" AlternateText="First" ToolTip="First" />
                    <asp:ImageButton ID="btnPrev" runat="server" ImageUrl="graphics/prev.png" AlternateText="Previous" ToolTip="Previous" />
                </asp:TableCell>
                <asp:TableCell ID="cellStatus" runat="server" CssClass="status" />
                <asp:TableCell ID="cellNext" runat="server">
                    <asp:ImageButton ID="btnNext" runat="server" ImageUrl="graphics/next.png" AlternateText="Next" ToolTip="Next" />
                    <asp:ImageButton ID="btnLast" runat="server" ImageUrl="graphics/last.png" AlternateText="Last" ToolTip="Last" />
                </asp:TableCell>
            </asp:TableRow>
        </asp:Table>
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <input type="hidden" id="txtDF_ID" runat="server" />
        <input type="hidden" id="txtResultType" runat="server" />
        <input type="hidden" id="txtD_ID" runat="server" />
        <input type="hidden" id="txtR_ID" runat="server" />
        <input type="hidden" id="txtO_ID" runat="server" />
        <input type="hidden" id="txtType" runat="server" />
        <input type="hidden" id="txtScore" runat="server" />
    </form>
</body>
</html>
