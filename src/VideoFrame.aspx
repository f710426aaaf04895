<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="VideoFrame.aspx.vb" Inherits="FacialRecognition.VideoFrame" %>
<!DOCTYPE html>
<html>
<head>
    <title>Video Frame</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="Literal1" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmVideoFrame" runat="server">
        <input type="hidden" id="lblSubmitting" runat="server" />
        <input type="hidden" id="lblVideoFrame" runat="server" />
        <input type="hidden" id="lblResult" runat="server" />
        <input type="hidden" id="lblErrorMsg" runat="server" />
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td class="title">Probe from a video frame</td>
            </tr>
            <tr>
                <td>
                    <div id="divCapture" class="hidden">
                        <video id="vidCapture" class="videoCapture" autoplay="autoplay" muted="muted" playsinline="playsinline"></video><br />
                        <input type="button" id="btnTakeFrame" value="Take Frame" class="button" />
                    </div>
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblMessage" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnCapture" runat="server" Text="Capture" CssClass="button" Visible="false" />
                    <asp:Button ID="btnCtlReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
