<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SideBySideOne.aspx.vb" Inherits="FacialRecognition.SideBySideOne" %>
<!DOCTYPE html>
<html>
<head>
    <title>Compare</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSideBySideOne" runat="server">
        <table id="tblControl" runat="server" class="tblControl tblSideBySide">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
                <td class="title">Compare</td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" />
                    <asp:Label ID="lblDescription" runat="server" />
                </td>
            </tr>
            <tr>
                <td class="compareImage">Probe<br /><asp:Image ID="ProbeImage" runat="server" AlternateText="Probe" /></td>
                <td class="compareImage">Result<br /><asp:Image ID="ResultImage" runat="server" AlternateText="Result" /></td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Button ID="btnMark" runat="server" Text="Mark for Review" CssClass="button" />
                    <asp:Button ID="btnPrint" runat="server" Text="Print" CssClass="button" />
                    <asp:Button ID="btnReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <input type="hidden" id="txtDF_ID" runat="server" />
        <input type="hidden" id="txtO_ID" runat="server" />
        <input type="hidden" id="txtResultType" runat="server" />
        <input type="hidden" id="txtCombinedType" runat="server" />
    </form>
</body>
</html>
