<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ImagePopup.aspx.vb" Inherits="FacialRecognition.ImagePopup" %>
<!DOCTYPE html>
<html>
<head>
    <title>Image</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault">
    <form id="frmImagePopup" runat="server">
        <p><asp:Image ID="imgFace" runat="server" AlternateText="Face" CssClass="popupImage" /></p>
        <p><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></p>
        <p><input type="button" value="Close" class="button" onclick="window.close();" /></p>
    </form>
</body>
</html>
