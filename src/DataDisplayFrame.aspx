<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataImageFrame.aspx.vb" Inherits="FacialRecognition.DataDisplayFrame" %>
<%@ Register TagPrefix="fr" TagName="DataDisplay" Src="DataDisplay.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>Record</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyFrame">
    <form id="frmDataDisplayFrame" runat="server" target="_top">
        <input type="hidden" id="txtD_ID" runat="server" />
        <input type="hidden" id="txtR_ID" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <input type="hidden" id="txttempAddressProc" runat="server" />
        <asp:LinkButton ID="RelationalClick" runat="server" CssClass="hidden" Text="Related records" OnClick="Relational_Click" />
        <asp:LinkButton ID="AddressClick" runat="server" CssClass="hidden" Text="Map" OnClick="Address_Click" />
        <fr:DataDisplay ID="ctlDataDisplay" runat="server" />
    </form>
</body>
</html>
