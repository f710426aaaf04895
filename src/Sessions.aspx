<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Sessions.aspx.vb" Inherits="FacialRecognition.Sessions" %>
<!DOCTYPE html>
<html>
<head>
    <title>Sessions</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSessions" runat="server">
        <table id="tblControl" runat="server" class="tblSessions">
            <tr>
                <td id="tdFace" runat="server" class="tdFace"><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
                <td class="label"><asp:Label ID="lblUserName" runat="server" Text="User Name:" /></td>
                <td><asp:TextBox ID="txtUserName" runat="server" MaxLength="128" /></td>
                <td><asp:Button ID="btnNew" runat="server" Text="New" CssClass="button" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblId" runat="server" Text="Identifier:" /></td>
                <td><asp:TextBox ID="txtId" runat="server" MaxLength="10" /></td>
                <td><asp:Button ID="btnChangePassword" runat="server" Text="Change Password" CssClass="button" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblDesc" runat="server" Text="Description:" /></td>
                <td><asp:TextBox ID="txtDescription" runat="server" MaxLength="255" /></td>
                <td><asp:Button ID="btnLogon" runat="server" Text="Log Off" CssClass="button" /></td>
            </tr>
            <tr id="trSecondaryDesc" runat="server">
                <td class="label"><asp:Label ID="lblSecondaryDesc" runat="server" /></td>
                <td>
                    <asp:TextBox ID="txtSecondaryDesc" runat="server" MaxLength="255" />
                    <asp:DropDownList ID="lstSecondaryDesc" runat="server">
                        <asp:ListItem Value="" Text="" />
                        <asp:ListItem Value="Robbery" Text="Robbery" />
                        <asp:ListItem Value="Burglary" Text="Burglary" />
                        <asp:ListItem Value="Theft" Text="Theft" />
                        <asp:ListItem Value="Assault" Text="Assault" />
                        <asp:ListItem Value="Fraud" Text="Fraud" />
                        <asp:ListItem Value="Other" Text="Other" />
                    </asp:DropDownList>
                </td>
                <td></td>
            </tr>
            <tr id="trInvestigativeLead" runat="server">
                <td class="label"><asp:Label ID="lblInvestigativeLead" runat="server" /></td>
                <td>
                    <asp:DropDownList ID="lstInvestigativeLead" runat="server">
                        <asp:ListItem Value="" Text="" />
                        <asp:ListItem Value="1" Text="Yes" />
                        <asp:ListItem Value="0" Text="No" />
                    </asp:DropDownList>
                </td>
                <td></td>
            </tr>
            <tr id="trRequestAgency" runat="server">
                <td class="label"><asp:Label ID="lblRequestAgency" runat="server" /></td>
                <td><asp:TextBox ID="txtRequestAgency" runat="server" MaxLength="255" /></td>
                <td></td>
            </tr>
            <tr id="trRequester" runat="server">
                <td class="label"><asp:Label ID="lblRequester" runat="server" /></td>
                <td><asp:TextBox ID="txtRequester" runat="server" MaxLength="255" /></td>
                <td></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblDTStart" runat="server" Text="Start Date:" /></td>
                <td><asp:TextBox ID="txtDTStart" runat="server" MaxLength="30" /></td>
                <td><asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" /></td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblDTEnd" runat="server" Text="End Date:" /></td>
                <td><asp:TextBox ID="txtDTEnd" runat="server" MaxLength="30" /></td>
                <td></td>
            </tr>
            <tr>
                <td></td>
                <td><asp:CheckBox ID="chbShowHidden" runat="server" Text="Show deleted sessions" /></td>
                <td>
                    <asp:Button ID="btnFind" runat="server" Text="Find" CssClass="button" />
                    <asp:Button ID="btnReset" runat="server" Text="Reset" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td colspan="4"><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
            </tr>
        </table>
        <table class="tblPaging">
            <tr>
                <td id="cellPrev" runat="server" class="cellPrev">
                    <asp:ImageButton ID="btnFirst" runat="server" ImageUrl="graphics/first.svg" AlternateText="First" ToolTip="First page" />
                    <asp:ImageButton ID="btnPrev" runat="server" ImageUrl="graphics/prev.svg" AlternateText="Previous" ToolTip="Previous page" />
                </td>
                <td id="cellStatus" runat="server" class="cellStatus"><asp:Label ID="lblStatus" runat="server" Text="Sessions" /></td>
                <td id="cellNext" runat="server" class="cellNext">
                    <asp:ImageButton ID="btnNext" runat="server" ImageUrl="graphics/next.svg" AlternateText="Next" ToolTip="Next page" />
                    <asp:ImageButton ID="btnLast" runat="server" ImageUrl="graphics/last.svg" AlternateText="Last" ToolTip="Last page" />
                </td>
            </tr>
        </table>
        <div id="divState" runat="server" class="divState"></div>
    </form>
</body>
</html>
