<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Logon.aspx.vb" Inherits="FacialRecognition.Logon" %>
<!DOCTYPE html>
<html>
<head>
    <title>Logon</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server">
    <form id="frmLogon" runat="server">
        <input type="hidden" id="lblLocalUserName" runat="server" />
        <input type="hidden" id="lblHostName" runat="server" />
        <input type="hidden" id="txtScreenResolution" runat="server" />
        <input type="hidden" id="txtEdgePresent" runat="server" />
        <input type="hidden" id="lblHitOK" runat="server" />
        <asp:LinkButton ID="HitOKClick" runat="server" CssClass="hidden" Text="OK" />
        <table class="tblLogon">
            <tr>
                <td class="label"><asp:Label ID="lblSiteList" runat="server" Text="Site:" /></td>
                <td><asp:DropDownList ID="lstSites" runat="server" AutoPostBack="true" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblUserName" runat="server" Text="User Name:" /></td>
                <td><asp:TextBox ID="txtUserName" runat="server" MaxLength="128" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblPassword" runat="server" Text="Password:" /></td>
                <td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="128" /></td>
            </tr>
            <tr>
                <td></td>
                <td>
                    <asp:Button ID="btnOK" runat="server" Text="OK" CssClass="button" />
                    <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                    <input type="button" id="btnClose" runat="server" value="Close" class="button" />
                </td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td colspan="2" class="version">
                    <asp:Label ID="lblVersion" runat="server" Text="Version" />
                    <asp:Label ID="lblVersionNum" runat="server" />
                </td>
            </tr>
        </table>
        <iframe id="frmDisclaimer" runat="server" class="disclaimer" frameborder="0"></iframe>
    </form>
</body>
</html>
