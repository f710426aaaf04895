<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Zoom.aspx.vb" Inherits="FacialRecognition.Zoom" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Zoom</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmZoom" runat="server">
        <input type="hidden" id="ScriptMsg1" runat="server" value="The increment must be a number." />
        <table id="tblControl" runat="server" class="tblCrop">
            <tr>
                <td>
                    <table id="tblButtons" runat="server">
                        <tr>
                            <td>
                                <asp:Button ID="btnZoomIn" runat="server" Text="Zoom In" CssClass="button" />
                                <asp:Button ID="btnZoomOut" runat="server" Text="Zoom Out" CssClass="button" />
                                <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                                <asp:Label ID="lblIncrement" runat="server" Text="Increment (%):" />
                                <asp:TextBox ID="txtIncrement" runat="server" CssClass="txtPage" />
                                <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                            </td>
                        </tr>
                    </table>
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td>
                    <div id="imgcontainer" runat="server">
                        <img id="fullimg" runat="server" alt="" src="graphics/black_blank.jpg" />
                    </div>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
