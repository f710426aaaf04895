<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="MapForm.aspx.vb" Inherits="FacialRecognition.MapForm" %>
<!DOCTYPE html>
<html>
<head>
    <title>Map</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmMapDisplay" runat="server">
        <input type="hidden" id="Latitude" runat="server" />
        <input type="hidden" id="Longitude" runat="server" />
        <input type="hidden" id="MapLabel" runat="server" />
        <input type="hidden" id="MapZoom" runat="server" />
        <input type="hidden" id="txtR_ID" runat="server" />
        <input type="hidden" id="txtD_ID" runat="server" />
        <input type="hidden" id="txtReturnPage" runat="server" />
        <h1 class="title">Map</h1>
        <p>
            <asp:Label ID="lblAddress" runat="server" Text="Address:" AssociatedControlID="txtAddress" />
            <asp:TextBox ID="txtAddress" runat="server" Columns="50" />
            <asp:Button ID="btnFind" runat="server" Text="Find" CssClass="button" />
            <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
        </p>
        <p><asp:Label ID="lblError" runat="server" CssClass="lblError" /></p>
        <!-- the map service cannot be had here: this panel stands in for its map and shows the address it is given -->
        <div id="mapCanvas" class="mapCanvas"></div>
    </form>
</body>
</html>
