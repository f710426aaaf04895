<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ErrorDisplay.aspx.vb" Inherits="FacialRecognition.ErrorDisplay" %>
<!DOCTYPE html>
<html>
<head>
    <title>Error</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmError" runat="server">
        <h1 class="title">An error occurred</h1>
        <p><asp:Label ID="lblError" runat="server" CssClass="lblError" /></p>
        <p><asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" /></p>
    </form>
</body>
</html>
