<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Searching.aspx.vb" Inherits="FacialRecognition.Searching" %>
<!DOCTYPE html>
<html>
<head>
    <title>Searching</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <asp:Literal ID="mtaRefresh" runat="server" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSearching" runat="server">
        <input type="hidden" id="txtSS_ID" runat="server" />
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td class="title"><asp:Label ID="lblMessage" runat="server" Text="Searching ..." /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnCtlReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
