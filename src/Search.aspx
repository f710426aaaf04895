<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Search.aspx.vb" Inherits="FacialRecognition.Search" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSearch" runat="server">
        <input type="hidden" id="txttempXMLData" runat="server" />
        <input type="hidden" id="txttempD_ID" runat="server" />
        <input type="hidden" id="txttempRelational" runat="server" />
        <input type="hidden" id="txtTabCur" runat="server" />
        <asp:LinkButton ID="RelationalClick" runat="server" CssClass="hidden" Text="Relational" OnClick="Relational_Click" />
        <asp:LinkButton ID="NextImage" runat="server" CssClass="hidden" Text="Next" OnClick="NextImage_Click" />
        <asp:LinkButton ID="PrevImage" runat="server" CssClass="hidden" Text="Previous" OnClick="PrevImage_Click" />
        <table id="tblControl" runat="server" class="tblSearch">
            <tr>
                <td colspan="2"><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /> <span class="title">Search</span></td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Label ID="lblDatabase" runat="server" Text="Database:" />
                    <asp:DropDownList ID="lstDatabases" runat="server" AutoPostBack="true" />
                    <asp:Button ID="btnSearch" runat="server" Text="Find" CssClass="button" />
                    <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                    <asp:Button ID="btnSession" runat="server" Text="Session" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" />
                </td>
            </tr>
            <tr>
                <td class="searchForm"><iframe id="frameForm" runat="server" name="frameForm" frameborder="0"></iframe></td>
                <td class="searchResults"><asp:Table ID="tblImages" runat="server" CssClass="tblSearchImages" /></td>
            </tr>
        </table>
    </form>
</body>
</html>
