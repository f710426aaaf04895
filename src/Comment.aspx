<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Comment.aspx.vb" Inherits="FacialRecognition.Comment" %>
<!DOCTYPE html>
<html>
<head>
    <title>Probe Comment</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmComment" runat="server">
        <input type="hidden" id="txtFP_ID" runat="server" />
        <table id="tblControl" runat="server" class="tblControl">
            <tr>
                <td><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td>
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" CssClass="lblMessage" />
                </td>
            </tr>
        </table>
        <div class="divComment">
            <asp:Label ID="lblComment" runat="server" Text="Comment:" /><br />
            <asp:TextBox ID="txtComment" runat="server" TextMode="MultiLine" Rows="5" Columns="60" /><br />
            <asp:Button ID="btnSave" runat="server" Text="Save" CssClass="button" />
            <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
        </div>
    </form>
</body>
</html>
