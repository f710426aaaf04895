<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Session.aspx.vb" Inherits="FacialRecognition.Session" %>
<!DOCTYPE html>
<html>
<head>
    <title>Session</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body id="theBody" runat="server" class="bodyDefault">
    <form id="frmSession" runat="server">
        <input type="hidden" id="txtSS_ID" runat="server" />
        <table id="tblControl" runat="server" class="tblSession">
            <tr>
                <td rowspan="3"><img id="Logo" runat="server" src="graphics/dwplogo.png" alt="" /></td>
                <td class="label"><asp:Label ID="lblId" runat="server" Text="Id:" /></td>
                <td><asp:TextBox ID="txtId" runat="server" ReadOnly="true" CssClass="txtId" /></td>
                <td>
                    <asp:Button ID="btnAdd" runat="server" Text="Add Probe" CssClass="button" />
                    <asp:Button ID="btnSearch" runat="server" Text="Search" CssClass="button" />
                    <asp:Button ID="btnRefreshSession" runat="server" Text="Refresh" CssClass="button" />
                    <asp:Button ID="btnUnRemoveOne" runat="server" Text="Undo Last Remove" CssClass="button" />
                    <asp:Button ID="btnLineup" runat="server" Text="Lineups" CssClass="button" Visible="false" />
                </td>
            </tr>
            <tr>
                <td class="label"><asp:Label ID="lblDesc" runat="server" Text="Description:" /></td>
                <td><asp:TextBox ID="txtDescription" runat="server" MaxLength="255" CssClass="txtDescription" /></td>
                <td>
                    <asp:Button ID="btnDataFilter" runat="server" Text="Data Filters" CssClass="button" />
                    <asp:Button ID="btnSearchAll" runat="server" Text="Search All" CssClass="button" />
                    <asp:Button ID="btnSessionShare" runat="server" Text="Share" CssClass="button" />
                    <asp:Button ID="btnUnRemove" runat="server" Text="Undo All Removes" CssClass="button" />
                    <asp:Button ID="btnPrint" runat="server" Text="Print" CssClass="button" />
                </td>
            </tr>
            <tr>
                <td></td>
                <td></td>
                <td>
                    <asp:Button ID="btnSave" runat="server" Text="Save" CssClass="button" />
                    <asp:Button ID="btnSessions" runat="server" Text="Sessions" CssClass="button" />
                    <asp:Button ID="btnNewSession" runat="server" Text="New Session" CssClass="button" />
                    <asp:Button ID="btnDelete" runat="server" Text="Delete Session" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                    <asp:CheckBox ID="chbIPS" runat="server" Text="IPS" AutoPostBack="true" />
                </td>
            </tr>
            <tr id="trSecondaryDesc" runat="server">
                <td></td>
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
                <td>
                    <asp:Label ID="lblRequestAgency" runat="server" />
                    <asp:TextBox ID="txtRequestAgency" runat="server" MaxLength="255" />
                    <asp:Label ID="lblRequester" runat="server" />
                    <asp:TextBox ID="txtRequester" runat="server" MaxLength="255" />
                </td>
            </tr>
            <tr id="trInvestigativeLead" runat="server">
                <td></td>
                <td></td>
                <td colspan="2"><asp:CheckBox ID="chbInvestigativeLead" runat="server" AutoPostBack="true" /></td>
            </tr>
            <tr>
                <td></td>
                <td colspan="3">
                    <asp:Label ID="lblError" runat="server" CssClass="lblError" />
                    <asp:Label ID="lblMessage" runat="server" CssClass="lblMessage" />
                </td>
            </tr>
        </table>
        <div class="divOptions">
            <asp:Label ID="lblStatus" runat="server" Text="Probes and results" CssClass="title" />
            <asp:CheckBox ID="chbProbesBesidesAllRows" runat="server" Text="Probe beside every result row" AutoPostBack="true" />
            <asp:CheckBox ID="chbOnlyDataFilterRows" runat="server" Text="Only data filter rows" AutoPostBack="true" />
            <asp:Label ID="lblResultTypes" runat="server" Text="Result type:" />
            <asp:DropDownList ID="lstResultTypes" runat="server" AutoPostBack="true" />
            <asp:Label ID="lblDatabases" runat="server" Text="Database:" />
            <asp:DropDownList ID="lstDatabases" runat="server" AutoPostBack="true" />
        </div>
        <asp:Table ID="tblState" runat="server" CssClass="tblState" />
        <div class="divOptions">
            <asp:Label ID="lblCombinedResults" runat="server" Text="Combined Results" CssClass="title" />
            <asp:LinkButton ID="lbSideBySide" runat="server" Text="Side by Side" />
        </div>
        <asp:Table ID="tblCombinedResults" runat="server" CssClass="tblState" />
    </form>
</body>
</html>
