<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Print.aspx.vb" Inherits="FacialRecognition.Print" %>
<!DOCTYPE html>
<html>
<head>
    <title>Print</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault">
    <form id="frmPrint" runat="server">
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td class="title">Print</td>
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
