<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="RegistrationCheck.aspx.vb" Inherits="FacialRecognition.RegistrationCheck" %>
<!DOCTYPE html>
<html>
<head>
    <title>Registration Check</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmRegistrationCheck" runat="server">
        <input type="hidden" id="lblHostName" runat="server" />
        <input type="hidden" id="lblLocalUserName" runat="server" />
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td class="title">Registration Check</td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnRegistrationCheck" runat="server" Text="Check Registration" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
