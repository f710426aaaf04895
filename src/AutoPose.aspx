<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="AutoPose.aspx.vb" Inherits="FacialRecognition.AutoPose" %>
<!DOCTYPE html>
<html>
<head>
    <title>Pose Correction</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault">
    <form id="frmAutoPose" runat="server">
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td class="title">Pose Correction</td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td><asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" OnClientClick="window.top.close(); return false;" /></td>
            </tr>
        </table>
    </form>
</body>
</html>
