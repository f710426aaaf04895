<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataFilterDelete.aspx.vb" Inherits="FacialRecognition.DataFilterDelete" %>
<!DOCTYPE html>
<html>
<head>
    <title>Delete Data Filter</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault">
    <form id="frmDataFilterDelete" runat="server">
        <table id="tblControl" runat="server" class="tblControl">
            <tr><td><img id="Logo" runat="server" alt="" class="logo" /></td><td class="title">Delete Data Filter</td></tr>
            <tr><td colspan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" /></td></tr>
        </table>
    </form>
</body>
</html>
