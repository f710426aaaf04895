<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Remove.aspx.vb" Inherits="FacialRecognition.Remove" %>
<!DOCTYPE html>
<html>
<head>
    <title>Remove</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmRemove" runat="server">
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td><asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" /></td>
            </tr>
        </table>
    </form>
</body>
</html>
