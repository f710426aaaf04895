<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataImage.aspx.vb" Inherits="FacialRecognition.DataImage" %>
<!DOCTYPE html>
<html>
<head>
    <title>Data and Images</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmDataImage" runat="server">
        <input type="hidden" id="txtReturnPage" runat="server" />
        <table id="tblControl" runat="server" class="tblPage">
            <tr>
                <td><img id="Logo" runat="server" alt="" class="logo" /></td>
                <td class="title">Data and Images</td>
                <td class="buttons">
                    <asp:Button ID="btnReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnPrint" runat="server" Text="Print" CssClass="button" />
                    <asp:Button ID="btnSessions" runat="server" Text="Sessions" CssClass="button" />
                    <asp:Button ID="btnLogon" runat="server" Text="Logon" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td colspan="3">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" />
                </td>
            </tr>
        </table>
        <table class="tblFrames">
            <tr>
                <td id="tdImage" runat="server" valign="top"><iframe id="image1" runat="server" class="recordFrame" frameborder="0"></iframe></td>
                <td id="tdData" runat="server" valign="top"><iframe id="data1" runat="server" class="recordFrame" frameborder="0"></iframe></td>
            </tr>
        </table>
    </form>
</body>
</html>
