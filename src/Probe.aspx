<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Probe.aspx.vb" Inherits="FacialRecognition.Probe" %>
<!DOCTYPE html>
<html>
<head>
    <title>Add Probe</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmProbe" runat="server" enctype="multipart/form-data">
        <table class="tblControl">
            <tr>
                <td class="title">Add a probe image</td>
            </tr>
            <tr>
                <td><asp:Label ID="lblImageUpload" runat="server" Text="Image file (JPEG, GIF or BMP):" /></td>
            </tr>
            <tr>
                <td><input type="file" id="txtFilename" runat="server" accept="image/*" size="50" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnOk" runat="server" Text="OK" CssClass="button" />
                    <asp:Button ID="btnVideo" runat="server" Text="Video Frame" CssClass="button" />
                    <asp:Button ID="btnSearch" runat="server" Text="From Search" CssClass="button" Visible="false" />
                    <asp:Button ID="btnAddProbeMulti" runat="server" Text="Several Files" CssClass="button" Visible="false" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
        </table>
    </form>
</body>
</html>
