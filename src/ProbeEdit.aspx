<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ProbeEdit.aspx.vb" Inherits="FacialRecognition.ProbeEdit" %>
<!DOCTYPE html>
<html>
<head>
    <title>Edit Probe</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmProbeEdit" runat="server">
        <input type="hidden" id="lblImageEditing" runat="server" />
        <input type="hidden" id="txtImageData" runat="server" />
        <input type="hidden" id="txtOriginalImageData" runat="server" />
        <input type="hidden" id="txtImgManipulateOKCancel" runat="server" />
        <input type="hidden" id="txtHatBeardAnnEnable" runat="server" />
        <input type="hidden" id="txtHatAnnDirectory" runat="server" />
        <input type="hidden" id="txtBeardAnnDirectory" runat="server" />
        <input type="hidden" id="txtMiscAnnDirectory" runat="server" />
        <input type="hidden" id="txtAnnDirectory" runat="server" />
        <input type="hidden" id="txtLeftEyeX" runat="server" />
        <input type="hidden" id="txtLeftEyeY" runat="server" />
        <input type="hidden" id="txtRightEyeX" runat="server" />
        <input type="hidden" id="txtRightEyeY" runat="server" />
        <input type="hidden" id="txtBMPImageData" runat="server" />
        <input type="hidden" id="txtOriginalBMPImageData" runat="server" />
        <input type="hidden" id="txtBMPEnabled" runat="server" />
        <input type="hidden" id="txtBMPMaxSize" runat="server" />
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <input type="hidden" id="txtMode" runat="server" />
        <input type="hidden" id="txtRedirect" runat="server" />
        <input type="hidden" id="txtPoseEnabled" runat="server" />
        <table id="tblImgManipulate" runat="server" class="tblControl">
            <tr>
                <td class="title">Edit probe image</td>
            </tr>
            <tr>
                <td><asp:Label ID="lblLoadingControl" runat="server" Text="Drag on the image to select an area to crop; click an eye button, then the eye." /></td>
            </tr>
            <tr>
                <td class="imageEditTools">
                    <input type="button" value="Rotate Left" onclick="fnImageEdit('rotate', -90);" />
                    <input type="button" value="Rotate Right" onclick="fnImageEdit('rotate', 90);" />
                    <input type="button" value="Mirror" onclick="fnImageEdit('mirror');" />
                    <input type="button" value="Crop" onclick="fnImageEdit('crop');" />
                    Brightness <input type="range" id="rngBrightness" min="-100" max="100" value="0" />
                    Contrast <input type="range" id="rngContrast" min="-100" max="100" value="0" />
                    <input type="button" value="Apply" onclick="fnImageEdit('filter');" />
                    <input type="button" value="Left Eye" onclick="fnImageEdit('eye', 'Left');" />
                    <input type="button" value="Right Eye" onclick="fnImageEdit('eye', 'Right');" />
                    <input type="button" value="Original" onclick="fnImageEdit('original');" />
                </td>
            </tr>
            <tr>
                <td><canvas id="cnvImageEdit" class="imageEdit"></canvas></td>
            </tr>
            <tr>
                <td>
                    <input type="button" value="Save" class="button" onclick="fnImageEdit('save');" />
                    <asp:Button ID="btnCtlReturn" runat="server" Text="Cancel" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblErrorCtl" runat="server" CssClass="lblError" /></td>
            </tr>
        </table>
    </form>
</body>
</html>
