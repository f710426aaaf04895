<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="WatchList.aspx.vb" Inherits="FacialRecognition.WatchList" %>
<!DOCTYPE html>
<html>
<head>
    <title>Watch List</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmWatchList" runat="server">
        <input type="hidden" id="txtSS_ID" runat="server" />
        <input type="hidden" id="txtFP_ID" runat="server" />
        <div class="tblControl">
        <table id="tblControl" runat="server" class="tblForm">
            <tr>
                <td colspan="2"><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
            </tr>
            <tr>
                <td colspan="2" class="title"><asp:Label ID="lblUserInfo" runat="server" Text="Your contact information" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblLastName" runat="server" Text="Last Name:" /></td>
                <td><asp:TextBox ID="txtLastName" runat="server" MaxLength="50" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblFirstName" runat="server" Text="First Name:" /></td>
                <td><asp:TextBox ID="txtFirstName" runat="server" MaxLength="50" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblPhone" runat="server" Text="Phone:" /></td>
                <td><asp:TextBox ID="txtPhone" runat="server" MaxLength="50" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblEmail" runat="server" Text="Email:" /></td>
                <td><asp:TextBox ID="txtEmail" runat="server" MaxLength="128" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblAgency" runat="server" Text="Agency:" /></td>
                <td><asp:TextBox ID="txtAgency" runat="server" MaxLength="128" /></td>
            </tr>
        </table>
        <!-- a plain table: in the server table a multi-line text box gets the writer's indentation in its text -->
        <table class="tblForm">
            <tr>
                <td colspan="2" class="title"><asp:Label ID="lblWatchList" runat="server" Text="Watch list" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblAdditionalEmail" runat="server" Text="Also notify (emails, separated by ;):" /></td>
                <td><asp:TextBox ID="txtAdditionalEmail" runat="server" Columns="40" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblReason" runat="server" Text="Reason:" /></td>
                <td><asp:TextBox ID="txtReason" runat="server" TextMode="MultiLine" Rows="4" Columns="40" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Button ID="btnSave" runat="server" Text="Save" CssClass="button" />
                    <asp:Button ID="btnReturn" runat="server" Text="Return" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </td>
            </tr>
        </table>
        </div>
    </form>
</body>
</html>
