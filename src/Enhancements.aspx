<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Enhancements.aspx.vb" Inherits="FacialRecognition.Enhancements" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Enhancements</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <asp:Literal ID="mtaRefresh" runat="server" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyLogon">
    <form id="frmEnhancment" runat="server">
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtURL" runat="server" />
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td class="title">Desktop Enhancement</td>
            </tr>
            <tr>
                <td><asp:Label ID="lblMessage" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnCtlReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
        <div id="divEdgeTool" class="edgeTool hidden">
            <div class="title">Desktop enhancement tool</div>
            <div id="divEdgeRequest"></div>
            <div>Image to send (optional): <input type="file" id="fileEdgeImage" accept="image/*" /></div>
            <div><input type="button" id="btnEdgeDone" value="Done" class="button" /> <span id="spnEdgeStatus"></span></div>
        </div>
    </form>
</body>
</html>
