<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Crop.aspx.vb" Inherits="FacialRecognition.Crop" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Crop Image</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmCrop" runat="server">
        <input type="hidden" id="txtRotateVal" runat="server" />
        <input type="hidden" id="txtCropVal" runat="server" />
        <input type="hidden" id="txtUseImgManipulateCtl" runat="server" />
        <input type="hidden" id="txtDisplayImgManipulateCtl" runat="server" />
        <table id="tblControl" runat="server" class="tblCrop">
            <tr>
                <td class="title">Crop Image</td>
            </tr>
            <tr>
                <td>Drag on the image to mark the part to keep, then OK.</td>
            </tr>
            <tr>
                <td>
                    <div class="cropArea">
                        <img id="fullimg" runat="server" alt="" src="graphics/black_blank.jpg" />
                        <div id="divCropBox"></div>
                    </div>
                </td>
            </tr>
            <tr>
                <td>
                    <table id="tblEditDropLists" runat="server">
                        <tr>
                            <td><asp:Label ID="lblBright" runat="server" Text="Brightness:" /></td>
                            <td><asp:DropDownList ID="lstBrightness" runat="server" AutoPostBack="true" /></td>
                            <td><asp:Label ID="lblContrast" runat="server" Text="Contrast:" /></td>
                            <td><asp:DropDownList ID="lstContrast" runat="server" AutoPostBack="true" /></td>
                        </tr>
                    </table>
                    <table id="tblEditButtons" runat="server">
                        <tr>
                            <td>
                                <asp:Button ID="btnRotate" runat="server" Text="Rotate" CssClass="button" />
                                <asp:Button ID="btnMirror" runat="server" Text="Mirror" CssClass="button" />
                                <asp:Button ID="btnInvert" runat="server" Text="Invert" CssClass="button" />
                                <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                            </td>
                        </tr>
                    </table>
                </td>
            </tr>
            <tr>
                <td>
                    <table id="tblButtons" runat="server">
                        <tr>
                            <td>
                                <asp:Button ID="btnOk" runat="server" Text="OK" CssClass="button" />
                                <asp:Button ID="btnClose" runat="server" Text="Cancel" CssClass="button" />
                            </td>
                        </tr>
                    </table>
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
        </table>
        <table id="tblImgManipulate" runat="server" class="tblControl">
            <tr>
                <td>
                    <input type="hidden" id="txtImageData" runat="server" />
                    <input type="hidden" id="txtOriginalImageData" runat="server" />
                    <input type="hidden" id="txtImgManipulateOKCancel" runat="server" />
                    <input type="hidden" id="txtHatBeardAnnEnable" runat="server" />
                    <input type="hidden" id="txtHatAnnDirectory" runat="server" />
                    <input type="hidden" id="txtBeardAnnDirectory" runat="server" />
                    <input type="hidden" id="txtMiscAnnDirectory" runat="server" />
                    <input type="hidden" id="txtAnnDirectory" runat="server" />
                    <input type="hidden" id="txtBMPEnabled" value="FALSE" />
                    <input type="hidden" id="txtLeftEyeX" /><input type="hidden" id="txtLeftEyeY" />
                    <input type="hidden" id="txtRightEyeX" /><input type="hidden" id="txtRightEyeY" />
                    <asp:Label ID="lblLoadingControl" runat="server" Text="Drag on the image to select an area to crop." />
                </td>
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
                    <input type="button" value="Original" onclick="fnImageEdit('original');" />
                </td>
            </tr>
            <tr>
                <td><canvas id="cnvImageEdit" class="imageEdit"></canvas></td>
            </tr>
            <tr>
                <td>
                    <input type="button" value="OK" class="button" onclick="fnImageEdit('save');" />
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
