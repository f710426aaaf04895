<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchSearching.aspx.vb" Inherits="FacialRecognition.SearchSearching" %>
<!DOCTYPE html>
<html>
<head>
    <title>Searching</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <asp:Literal ID="mtaRefresh" runat="server" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyLogon">
    <form id="frmSearchSearching" runat="server">
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><asp:Label ID="lblMessage" runat="server" CssClass="title" /></td>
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
