<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataFilterRelational.aspx.vb" Inherits="FacialRecognition.DataFilterRelational" %>
<!DOCTYPE html>
<html>
<head>
    <title>Data Filter: Related Criteria</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmDataFilterRelational" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempD_ID" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <asp:LinkButton ID="RelationalClick" runat="server" CssClass="hidden" Text="Related criteria" OnClick="Relational_Click" />
        <h1 class="title"><asp:Label ID="lblDBDesc" runat="server" /></h1>
        <iframe id="frameForm" runat="server" class="formFrame" frameborder="0"></iframe>
        <p>
            <asp:Button ID="btnFind" runat="server" Text="Find" CssClass="button" />
            <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
            <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
        </p>
        <p><asp:Label ID="lblError" runat="server" CssClass="lblError" /></p>
    </form>
</body>
</html>
