<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FaceCompare.aspx.vb" Inherits="FacialRecognition.Compare" %>
<!DOCTYPE html>
<html>
<head>
    <title>Face Compare</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmFaceCompare" runat="server">
        <table id="tblFaceCompare" runat="server" class="tblControl tblSideBySide">
            <tr>
                <td colspan="2" class="title">Face Compare</td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblLoadingControl" runat="server" Text="Loading the face compare..." /></td>
            </tr>
            <tr id="rowFaceCompare" class="hidden">
                <td class="compareImage">Probe<br /><img id="imgCompareLeft" alt="Probe" /></td>
                <td class="compareImage">Result<br /><img id="imgCompareRight" alt="Result" /></td>
            </tr>
            <tr id="rowFaceCompareButtons" class="hidden">
                <td colspan="2">
                    <input type="button" value="OK" class="button" onclick="fnFaceCompareDone(true);" />
                    <input type="button" value="Side By Side" class="button" onclick="fnFaceCompareDone(false);" />
                </td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblErrorCtl" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:Button ID="btnCtlReturn" runat="server" Text="Return" CssClass="button" Enabled="false" /></td>
            </tr>
        </table>
        <input type="hidden" id="lblComparing" runat="server" />
        <input type="hidden" id="txtImageLeftData" runat="server" />
        <input type="hidden" id="txtImageRightData" runat="server" />
        <input type="hidden" id="txtFaceCompareOKCancel" runat="server" />
        <input type="hidden" id="txtRedirect" runat="server" />
        <input type="hidden" id="txtPoseEnabled" runat="server" />
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <input type="hidden" id="txtDF_ID" runat="server" />
        <input type="hidden" id="txtO_ID" runat="server" />
        <input type="hidden" id="txtResultType" runat="server" />
        <input type="hidden" id="txtCombinedType" runat="server" />
    </form>
</body>
</html>
