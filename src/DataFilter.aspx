<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataFilter.aspx.vb" Inherits="FacialRecognition.DataFilter" %>
<!DOCTYPE html>
<html>
<head>
    <title>Data Filter</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmDataFilter" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempD_ID" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <input type="hidden" id="txtTabCur" runat="server" />
        <asp:LinkButton ID="RelationalClick" runat="server" CssClass="hidden" Text="Related criteria" OnClick="Relational_Click" />
        <table id="tblControl" runat="server" class="tblPage">
            <tr>
                <td><img id="Logo" runat="server" alt="" class="logo" /></td>
                <td class="title">Data Filter</td>
                <td class="buttons">
                    <asp:Button ID="btnSave" runat="server" Text="Save" CssClass="button" />
                    <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                    <asp:Button ID="btnSession" runat="server" Text="Session" CssClass="button" />
                    <asp:Button ID="btnLogon" runat="server" Text="Logon" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td colspan="3">
                    <asp:Label ID="lblDatabase" runat="server" Text="Database:" AssociatedControlID="lstDatabases" />
                    <asp:DropDownList ID="lstDatabases" runat="server" AutoPostBack="true" />
                    <asp:CheckBox ID="chbPrefilter" runat="server" Text="Prefilter" Visible="false" />
                </td>
            </tr>
            <tr>
                <td colspan="3">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" />
                </td>
            </tr>
        </table>
        <iframe id="frameForm" runat="server" class="formFrame" frameborder="0"></iframe>
    </form>
</body>
</html>
