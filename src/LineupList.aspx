<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Lineup_List.aspx.vb" Inherits="FacialRecognition.LineupList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title id="HEADTITLE" runat="server">Find Lineup</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmLineupList" runat="server">
        <table class="tblLineupList">
            <tr>
                <td>
                    <asp:DataGrid ID="datagridLineupList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10"
 CssClass="gridLineups">
                        <Columns>
                            <asp:ButtonColumn ButtonType="LinkButton" CommandName="Select" DataTextField="Column1" HeaderText="Identifier" />
                            <asp:BoundColumn DataField="Column0" Visible="false" />
                            <asp:BoundColumn DataField="Column1" Visible="false" />
                            <asp:BoundColumn DataField="Column2" HeaderText="Description" />
                            <asp:BoundColumn DataField="Column3" HeaderText="Narrative" />
                            <asp:BoundColumn DataField="Column4" HeaderText="Rows" />
                            <asp:BoundColumn DataField="Column5" HeaderText="Columns" />
                            <asp:BoundColumn DataField="Column6" Visible="false" />
                            <asp:BoundColumn DataField="Column7" HeaderText="Search" />
                            <asp:BoundColumn DataField="Column8" Visible="false" />
                            <asp:BoundColumn DataField="Column9" Visible="false" />
                            <asp:BoundColumn DataField="Column10" Visible="false" />
                            <asp:BoundColumn DataField="Column11" Visible="false" />
                            <asp:BoundColumn DataField="Column12" Visible="false" />
                            <asp:BoundColumn DataField="Column13" Visible="false" />
                            <asp:BoundColumn DataField="Column14" Visible="false" />
                        </Columns>
                    </asp:DataGrid>
                </td>
                <td class="gridArrows">
                    <asp:LinkButton ID="ArrowUp" runat="server" Text="&#9650;" ToolTip="Previous lineup" OnClick="Arrow_Up" /><br />
                    <asp:LinkButton ID="ArrowDown" runat="server" Text="&#9660;" ToolTip="Next lineup" OnClick="Arrow_Down" />
                </td>
            </tr>
            <tr>
                <td colspan="2" class="panelStatus">
                    <asp:Button ID="btnPrev" runat="server" Text="Prev" CssClass="button" CommandArgument="prev" OnClick="PagerButtonClick" />
                    <asp:Label ID="lblPage" runat="server" Text="Page" />
                    <asp:Label ID="lblPageCount" runat="server" />
                    <asp:Button ID="btnNext" runat="server" Text="Next" CssClass="button" CommandArgument="next" OnClick="PagerButtonClick" />
                </td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td colspan="2" class="right">
                    <asp:Button ID="btnOK" runat="server" Text="Open" CssClass="button" />
                    <asp:Button ID="btnDelete" runat="server" Text="Delete" CssClass="button" />
                    <asp:Button ID="btnWitness" runat="server" Text="Witness" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                    <asp:ImageButton ID="btnHelpButton" runat="server" ImageUrl="graphics/lineup/help.svg" AlternateText="Help" CssClass="toolButton" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
