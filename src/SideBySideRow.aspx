<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SideBySideRow.aspx.vb" Inherits="FacialRecognition.SideBySideRow" %>
<!DOCTYPE html>
<html>
<head>
    <title>Side By Side Comparison</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSideBySideRow" runat="server">
        <table id="tblControl" runat="server" class="tblControl tblSideBySide">
            <tr>
                <td><img id="Logo" runat="server" alt="" /></td>
                <td class="title">Side By Side Comparison</td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" />
                </td>
            </tr>
            <tr>
                <td colspan="2" class="description"><asp:Label ID="lblDescription" runat="server" /></td>
            </tr>
            <tr>
                <td class="compareImage">Probe<br /><asp:Image ID="ProbeImage" runat="server" AlternateText="Probe" /></td>
                <td class="compareImage">Result<br /><asp:Image ID="ResultImage" runat="server" AlternateText="Result" /></td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Table ID="Table1" runat="server" CssClass="tblPaging">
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
                        <asp:TableRow ID="rowMark" runat="server">
                            <asp:TableCell ID="cellMark" runat="server" ColumnSpan="3">
                                <asp:Button ID="btnMark" runat="server" Text="Mark for Review" CssClass="button" />
                            </asp:TableCell>
                        </asp:TableRow>
                        <asp:TableRow ID="rowRemove" runat="server">
                            <asp:TableCell ID="cellRemove" runat="server" ColumnSpan="3">
                                <asp:Button ID="btnRemove" runat="server" Text="Remove" CssClass="button" />
                            </asp:TableCell>
                        </asp:TableRow>
                    </asp:Table>
                </td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Button ID="btnReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnPrint" runat="server" Text="Print" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <input type="hidden" id="txtDF_ID" runat="server" />
        <input type="hidden" id="txtResultType" runat="server" />
    </form>
</body>
</html>
