<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ImageDisplayFrame.aspx.vb" Inherits="FacialRecognition.ImageDisplayFrame" %>
<%@ Register TagPrefix="fr" TagName="ImageDisplay" Src="ImageDisplay.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>Images</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyFrame">
    <form id="frmImageDisplayFrame" runat="server">
        <fr:ImageDisplay ID="ctlImageDisplay" runat="server" />
    </form>
</body>
</html>
