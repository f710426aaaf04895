<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="PrintList.aspx.vb" Inherits="FacialRecognition.PrintList" %>
<!DOCTYPE html>
<html>
<head>
    <title>Prints</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmPrintList" runat="server">
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td class="title"><asp:Label ID="lblStatus" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Table ID="tblState" runat="server" CssClass="tblPrints" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
