<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="InsertFace.aspx.vb" Inherits="FacialRecognition.InsertFace" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Insert Face</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmUploadFace" runat="server" enctype="multipart/form-data">
        <table class="tblControl">
            <tr>
                <td><asp:Label ID="lblImageUpload" runat="server" Text="Image to insert into the lineup:" /></td>
            </tr>
            <tr>
                <td><input type="file" id="txtFilename" runat="server" accept="image/*" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td class="right">
                    <asp:Button ID="btnOk" runat="server" Text="OK" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
