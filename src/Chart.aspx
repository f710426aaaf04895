<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Chart.aspx.vb" Inherits="FacialRecognition.Chart" %>
<!DOCTYPE html>
<html>
<head>
    <title>Chart Compare</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmChart" runat="server">
        <table id="tblChart" runat="server" class="tblControl tblSideBySide">
            <tr>
                <td colspan="2" class="title">Chart Compare</td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblLoadingControl" runat="server" Text="Loading the chart..." /></td>
            </tr>
            <tr id="rowChart" class="hidden">
                <td class="compareImage">
                    Probe<br />
                    <img id="imgChartProbe" alt="Probe" onclick="fnChartEye(event, 'Probe');" /><br />
                    <span id="lblChartProbeEyes"></span><br />
                    <textarea id="txtChartProbeNotes" rows="4" cols="30"></textarea>
                </td>
                <td class="compareImage">
                    Result<br />
                    <img id="imgChartGallery" alt="Result" onclick="fnChartEye(event, 'Gallery');" /><br />
                    <span id="lblChartGalleryEyes"></span><br />
                    <textarea id="txtChartGalleryNotes" rows="4" cols="30"></textarea>
                </td>
            </tr>
            <tr id="rowChartButtons" class="hidden">
                <td colspan="2">
                    Click an eye on a face to place it (left half of the picture: right eye).<br />
                    <input type="button" value="OK" class="button" onclick="fnChartDone(true);" />
                    <input type="button" value="Cancel" class="button" onclick="fnChartDone(false);" />
                </td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblErrorCtl" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:Button ID="btnCtlReturn" runat="server" Text="Return" CssClass="button" Enabled="false" /></td>
            </tr>
        </table>
        <input type="hidden" id="lblCharting" runat="server" />
        <input type="hidden" id="txtProbeImageData" runat="server" />
        <input type="hidden" id="txtGalleryImageData" runat="server" />
        <input type="hidden" id="txtChartOKCancel" runat="server" />
        <input type="hidden" id="txtProbeAnnotations" runat="server" />
        <input type="hidden" id="txtGalleryAnnotations" runat="server" />
        <input type="hidden" id="txtProbeLeftEyeX" runat="server" />
        <input type="hidden" id="txtProbeLeftEyeY" runat="server" />
        <input type="hidden" id="txtProbeRightEyeX" runat="server" />
        <input type="hidden" id="txtProbeRightEyeY" runat="server" />
        <input type="hidden" id="txtGalleryLeftEyeX" runat="server" />
        <input type="hidden" id="txtGalleryLeftEyeY" runat="server" />
        <input type="hidden" id="txtGalleryRightEyeX" runat="server" />
        <input type="hidden" id="txtGalleryRightEyeY" runat="server" />
    </form>
</body>
</html>
