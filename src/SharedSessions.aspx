<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SharedSessions.aspx.vb" Inherits="FacialRecognition.SharedSessions" %>
<!DOCTYPE html>
<html>
<head>
    <title>Shared Session</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSharedSessions" runat="server">
        <input type="hidden" id="txtSS_ID" runat="server" />
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td colspan="3"><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblUser" runat="server" Text="Share with user:" /></td>
                <td><asp:TextBox ID="txtUser" runat="server" MaxLength="128" /></td>
                <td><asp:Button ID="btnSave" runat="server" Text="Share" CssClass="button" /></td>
            </tr>
            <tr>
                <td colspan="3">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" CssClass="lblMessage" />
                </td>
            </tr>
            <tr>
                <td colspan="3"><asp:Label ID="lblStatus" runat="server" CssClass="title" /></td>
            </tr>
            <tr>
                <td colspan="3"><asp:Table ID="tblSessions" runat="server" CssClass="tblList" /></td>
            </tr>
            <tr>
                <td colspan="3">
                    <asp:Button ID="btnSession" runat="server" Text="Session" CssClass="button" />
                    <asp:Button ID="btnLogon" runat="server" Text="Log Off" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
