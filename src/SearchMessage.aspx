<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchMessage.aspx.vb" Inherits="FacialRecognition.SearchMessage" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Searching</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <asp:Literal ID="mtaRefresh" runat="server" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault">
    <form id="frmSearchMessage" runat="server">
        <table id="tblWait" runat="server" class="tblControl" visible="false">
            <tr>
                <td><asp:Image ID="imgLoading" runat="server" ImageUrl="graphics/loading.gif" AlternateText="" /></td>
                <td><span id="Span1" runat="server" class="title">Searching, please wait ...</span></td>
            </tr>
        </table>
    </form>
</body>
</html>
