<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="PasswordChange.aspx.vb" Inherits="FacialRecognition.PasswordChange" %>
<!DOCTYPE html>
<html>
<head>
    <title>Change Password</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
</head>
<body class="bodyDefault">
    <form id="frmPassword" runat="server">
        <asp:Table ID="tblControl" runat="server" CssClass="tblControl tblLogon">
            <asp:TableRow runat="server">
                <asp:TableCell runat="server" ColumnSpan="2" CssClass="title"><asp:Label ID="lblChangePassword" runat="server" Text="Change Password" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow runat="server">
                <asp:TableCell runat="server" CssClass="label"><asp:Label ID="lblUserName" runat="server" Text="User Name:" /></asp:TableCell>
                <asp:TableCell runat="server"><asp:TextBox ID="txtUsername" runat="server" MaxLength="128" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow runat="server">
                <asp:TableCell runat="server" CssClass="label"><asp:Label ID="lblOldPswd" runat="server" Text="Old Password:" /></asp:TableCell>
                <asp:TableCell runat="server"><asp:TextBox ID="txtOldPswd" runat="server" TextMode="Password" MaxLength="128" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow runat="server">
                <asp:TableCell runat="server" CssClass="label"><asp:Label ID="lblNewPswd" runat="server" Text="New Password:" /></asp:TableCell>
                <asp:TableCell runat="server"><asp:TextBox ID="txtNewPswd" runat="server" TextMode="Password" MaxLength="128" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow runat="server">
                <asp:TableCell runat="server" CssClass="label"><asp:Label ID="lblConfirmPswd" runat="server" Text="Confirm Password:" /></asp:TableCell>
                <asp:TableCell runat="server"><asp:TextBox ID="txtConfirmPswd" runat="server" TextMode="Password" MaxLength="128" /></asp:TableCell>
            </asp:TableRow>
            <asp:TableRow runat="server">
                <asp:TableCell runat="server"></asp:TableCell>
                <asp:TableCell runat="server">
                    <asp:Button ID="btnOK" runat="server" Text="OK" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                </asp:TableCell>
            </asp:TableRow>
            <asp:TableRow runat="server">
                <asp:TableCell runat="server" ColumnSpan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" /></asp:TableCell>
            </asp:TableRow>
        </asp:Table>
    </form>
</body>
</html>
