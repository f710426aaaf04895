<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Options.aspx.vb" Inherits="FacialRecognition.Options" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Options</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css" />
    <asp:Literal ID="StyleSheet" runat="server" />
    <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
</head>
<body class="bodyDefault">
    <form id="frmOptions" runat="server">
        <table class="tblControl tblOptions">
            <tr>
                <td colspan="2" class="title"><asp:Label ID="lblOptionsHeader" runat="server" Text="Options" /></td>
            </tr>
            <tr>
                <td colspan="2">
                    <select id="lstOptionCategories" runat="server" onchange="fnOptionCategory(this);">
                        <option value="Review">Review Settings</option>
                        <option value="Lineup">Lineup Settings</option>
                        <option value="Search">Search Settings</option>
                    </select>
                </td>
            </tr>
            <tr class="optReview">
                <td><asp:Label ID="lblReviewLeftClick" runat="server" Text="Left click (double):" /></td>
                <td><asp:DropDownList ID="lstReviewLeftClick" runat="server" /></td>
            </tr>
            <tr class="optReview">
                <td><asp:Label ID="lblReviewRight" runat="server" Text="Right click:" /></td>
                <td><asp:DropDownList ID="lstReviewRightClick" runat="server" /></td>
            </tr>
            <tr class="optReview">
                <td><asp:Label ID="lblReviewRows" runat="server" Text="Rows:" /></td>
                <td><asp:TextBox ID="txtReviewRows" runat="server" CssClass="txtPage" /></td>
            </tr>
            <tr class="optReview">
                <td><asp:Label ID="lblReviewCols" runat="server" Text="Columns:" /></td>
                <td><asp:TextBox ID="txtReviewCols" runat="server" CssClass="txtPage" /></td>
            </tr>
            <tr class="optLineup">
                <td><asp:Label ID="lblLineupLeftClick" runat="server" Text="Left click (double):" /></td>
                <td><asp:DropDownList ID="lstLineupLeftClick" runat="server" /></td>
            </tr>
            <tr class="optLineup">
                <td><asp:Label ID="lblLineupRightClick" runat="server" Text="Right click:" /></td>
                <td><asp:DropDownList ID="lstLineupRightClick" runat="server" /></td>
            </tr>
            <tr class="optLineup">
                <td><asp:Label ID="lblLineupRows" runat="server" Text="Rows:" /></td>
                <td><asp:TextBox ID="txtLineupRows" runat="server" CssClass="txtPage" /></td>
            </tr>
            <tr class="optLineup">
                <td><asp:Label ID="lblLineupCols" runat="server" Text="Columns:" /></td>
                <td><asp:TextBox ID="txtLineupCols" runat="server" CssClass="txtPage" /></td>
            </tr>
            <tr class="optLineup">
                <td><asp:Label ID="lblPreventDuplicates" runat="server" Text="Prevent duplicates:" /></td>
                <td>
                    <asp:RadioButtonList ID="rdoPreventDups" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="1" Text="Yes" />
                        <asp:ListItem Value="0" Text="No" />
                    </asp:RadioButtonList>
                </td>
            </tr>
            <tr class="optSearch">
                <td><asp:Label ID="lblIndexServer" runat="server" Text="Search type:" /></td>
                <td>
                    <asp:RadioButtonList ID="rdoIndexServer" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="0" Text="Index server" />
                        <asp:ListItem Value="1000" Text="Database" />
                    </asp:RadioButtonList>
                </td>
            </tr>
            <tr class="optSearch">
                <td><asp:Label ID="lblCategory" runat="server" Text="Image category:" /></td>
                <td><asp:DropDownList ID="lstCategories" runat="server" /></td>
            </tr>
            <tr class="optSearch">
                <td><asp:Label ID="lblView" runat="server" Text="Image view:" /></td>
                <td>
                    <asp:RadioButtonList ID="rdoImageView" runat="server" RepeatDirection="Horizontal">
                        <asp:ListItem Value="1" Text="Thumbnail" />
                        <asp:ListItem Value="0" Text="Full image" />
                    </asp:RadioButtonList>
                </td>
            </tr>
            <tr class="optSearch">
                <td><asp:Label ID="lblLanguage" runat="server" Text="Language:" /></td>
                <td><asp:DropDownList ID="lstLanguage" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:Label ID="lblError" runat="server" CssClass="lblError" Visible="false" /></td>
            </tr>
            <tr>
                <td><asp:CheckBox ID="chkSave" runat="server" Text="Save as my defaults" /></td>
                <td class="right">
                    <asp:Button ID="btnOk" runat="server" Text="OK" CssClass="button" />
                    <asp:Button ID="btnClose" runat="server" Text="Close" CssClass="button" />
                    <asp:ImageButton ID="btnHelpButton" runat="server" ImageUrl="graphics/lineup/help.svg" AlternateText="Help" CssClass="toolButton" />
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
