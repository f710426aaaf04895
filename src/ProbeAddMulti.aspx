<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ProbeAddMulti.aspx.vb" Inherits="FacialRecognition.ProbeAddMulti" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Add Probes</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmProbeAddMulti" runat="server">
        <input type="hidden" id="lblUploading" runat="server" />
        <input type="hidden" id="lblURL" runat="server" />
        <input type="hidden" id="txtOKCancel" runat="server" />
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtSite" runat="server" />
        <input type="hidden" id="txtUserName" runat="server" />
        <input type="hidden" id="txtResultType" runat="server" />
        <input type="hidden" id="txtRedirect" runat="server" />
        <table id="tblProbeUpload" runat="server" class="tblControl">
            <tr>
                <td class="title">Add probes from image files</td>
            </tr>
            <tr>
                <td><asp:Label ID="lblLoadingControl" runat="server" Text="Choose the image files; each becomes a probe of the case." /></td>
            </tr>
            <tr>
                <td>
                    <input type="file" id="fileProbes" multiple="multiple" accept="image/*" />
                    <input type="button" id="btnUpload" value="Add" class="button" onclick="fnUploadProbes();" />
                </td>
            </tr>
            <tr>
                <td><span id="spnUploadStatus"></span></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblErrorCtl" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td><asp:Button ID="btnCtlReturn" runat="server" Text="Return" CssClass="button" /></td>
            </tr>
        </table>
    </form>
</body>
</html>
