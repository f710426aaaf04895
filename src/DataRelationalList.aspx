<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DataRelationalList.aspx.vb" Inherits="FacialRecognition.DataRelationalList" %>
<!DOCTYPE html>
<html>
<head>
    <title>Related Records</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmRelationalList" runat="server">
        <h1 class="title">Related Records</h1>
        <div id="divPosition" runat="server" class="gridPosition">
            <!-- the row link, then the listed fields (R_ID, hidden, first); the page removes the spare columns -->
            <asp:DataGrid ID="datagridRelationalList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10"
                CssClass="grid" HeaderStyle-CssClass="gridHeader" SelectedItemStyle-CssClass="gridSelected" PagerStyle-Visible="false">
                <Columns>
                    <asp:ButtonColumn ButtonType="LinkButton" CommandName="Select" Text="&gt;" />
                    <asp:BoundColumn DataField="Column0" />
                    <asp:BoundColumn DataField="Column1" />
                    <asp:BoundColumn DataField="Column2" />
                    <asp:BoundColumn DataField="Column3" />
                    <asp:BoundColumn DataField="Column4" />
                    <asp:BoundColumn DataField="Column5" />
                    <asp:BoundColumn DataField="Column6" />
                    <asp:BoundColumn DataField="Column7" />
                    <asp:BoundColumn DataField="Column8" />
                    <asp:BoundColumn DataField="Column9" />
                    <asp:BoundColumn DataField="Column10" />
                    <asp:BoundColumn DataField="Column11" />
                </Columns>
            </asp:DataGrid>
        </div>
        <p>
            <asp:LinkButton ID="ArrowUp" runat="server" Text="&#9650;" ToolTip="Previous row" OnClick="Arrow_Up" />
            <asp:LinkButton ID="ArrowDown" runat="server" Text="&#9660;" ToolTip="Next row" OnClick="Arrow_Down" />
            <asp:Button ID="btnPrev" runat="server" Text="Prev" CssClass="button" CommandArgument="prev" OnClick="PagerButtonClick" />
            <asp:Label ID="lblPage" runat="server" Text="Page" />
            <asp:Label ID="lblPageCount" runat="server" />
            <asp:Button ID="btnNext" runat="server" Text="Next" CssClass="button" CommandArgument="next" OnClick="PagerButtonClick" />
        </p>
        <p>
            <asp:Button ID="btnUpdate" runat="server" Text="Open" CssClass="button" />
            <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
        </p>
        <p><asp:Label ID="lblError" runat="server" CssClass="lblError" /></p>
    </form>
</body>
</html>
