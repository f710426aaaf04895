<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataRelational.aspx.vb" Inherits="FacialRecognition.DataRelational" %>
<!DOCTYPE html>
<html>
<head>
    <title>Related Record</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmDataRelational" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempD_ID" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <h1 class="title"><asp:Label ID="lblDBDesc" runat="server" /></h1>
        <iframe id="frameForm" runat="server" class="formFrame" frameborder="0"></iframe>
        <p><asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" /></p>
        <p><asp:Label ID="lblError" runat="server" CssClass="lblError" /></p>
    </form>
</body>
</html>
