<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="PrintDisplay.aspx.vb" Inherits="FacialRecognition.PrintDisplay" %>
<!DOCTYPE html>
<html>
<head>
    <title>Print preview</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault printDisplay">
    <form id="frmPrintDisplay" runat="server">
        <table id="tblControl" runat="server" class="tblPrintControl">
            <tr>
                <td>
                    <asp:Button ID="btnPrint" runat="server" Text="Print" CssClass="button" Visible="false" />
                    <asp:Button ID="btnPrevious" runat="server" Text="Previous" CssClass="button" Enabled="false" />
                    <asp:Button ID="btnNext" runat="server" Text="Next" CssClass="button" Enabled="false" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
        </table>
        <iframe id="framePrint" name="framePrint" runat="server" class="framePrint" frameborder="0"></iframe>
        <input type="hidden" id="Input1" runat="server" />
        <input type="hidden" id="Input2" runat="server" />
        <input type="hidden" id="Input3" runat="server" />
        <input type="hidden" id="Input4" runat="server" />
        <input type="hidden" id="Input5" runat="server" />
        <input type="hidden" id="Input6" runat="server" />
        <input type="hidden" id="Input7" runat="server" />
        <input type="hidden" id="Input8" runat="server" />
        <input type="hidden" id="Input9" runat="server" />
        <input type="hidden" id="Input10" runat="server" />
        <input type="hidden" id="Input11" runat="server" />
        <input type="hidden" id="Input12" runat="server" />
        <input type="hidden" id="Input13" runat="server" />
        <input type="hidden" id="Input14" runat="server" />
        <input type="hidden" id="Input15" runat="server" />
        <input type="hidden" id="Input16" runat="server" />
        <input type="hidden" id="Input17" runat="server" />
        <input type="hidden" id="Input18" runat="server" />
        <input type="hidden" id="Input19" runat="server" />
        <input type="hidden" id="Input20" runat="server" />
        <input type="hidden" id="Input21" runat="server" />
        <input type="hidden" id="Input22" runat="server" />
        <input type="hidden" id="Input23" runat="server" />
        <input type="hidden" id="Input24" runat="server" />
        <input type="hidden" id="Input25" runat="server" />
        <input type="hidden" id="Input26" runat="server" />
        <input type="hidden" id="Input27" runat="server" />
        <input type="hidden" id="Input28" runat="server" />
        <input type="hidden" id="Input29" runat="server" />
        <input type="hidden" id="Input30" runat="server" />
        <input type="hidden" id="Input31" runat="server" />
        <input type="hidden" id="Input32" runat="server" />
        <input type="hidden" id="Input33" runat="server" />
        <input type="hidden" id="Input34" runat="server" />
        <input type="hidden" id="Input35" runat="server" />
        <input type="hidden" id="Input36" runat="server" />
        <input type="hidden" id="Input37" runat="server" />
        <input type="hidden" id="Input38" runat="server" />
        <input type="hidden" id="Input39" runat="server" />
        <input type="hidden" id="Input40" runat="server" />
        <input type="hidden" id="Input41" runat="server" />
        <input type="hidden" id="Input42" runat="server" />
        <input type="hidden" id="Input43" runat="server" />
        <input type="hidden" id="Input44" runat="server" />
        <input type="hidden" id="Input45" runat="server" />
        <input type="hidden" id="Input46" runat="server" />
        <input type="hidden" id="Input47" runat="server" />
        <input type="hidden" id="Input48" runat="server" />
        <input type="hidden" id="Input49" runat="server" />
        <input type="hidden" id="Input50" runat="server" />
    </form>
</body>
</html>
