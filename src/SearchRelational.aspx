<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchRelational.aspx.vb" Inherits="FacialRecognition.SearchRelational" %>
<!DOCTYPE html>
<html>
<head>
    <title>Relational Search</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmSearchRelational" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempD_ID" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <asp:LinkButton ID="RelationalClick" runat="server" CssClass="hidden" Text="Relational" OnClick="Relational_Click" />
        <table class="tblSearch">
            <tr>
                <td class="title"><asp:Label ID="lblDBDesc" runat="server" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="btnFind" runat="server" Text="Find" CssClass="button" />
                    <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
            <tr>
                <td class="searchForm"><iframe id="frameForm" runat="server" name="frameForm" frameborder="0"></iframe></td>
            </tr>
        </table>
    </form>
</body>
</html>
