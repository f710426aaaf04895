<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="ImageDisplay.ascx.vb" Inherits="FacialRecognition.ImageDisplay" %>
<input type="hidden" id="txtSelectedPosition" runat="server" />
<table id="tblImageGrid" runat="server" class="tblImageGrid">
    <tr>
        <td colspan="3" class="imageCell"><img id="image1" runat="server" alt="" class="recordImage" /></td>
    </tr>
    <tr>
        <td><asp:Button ID="btnPrevious" runat="server" Text="Previous" CssClass="button" /></td>
        <td class="imageCaption">
            <asp:Label ID="lblImageCaption" runat="server" /><br />
            <asp:Label ID="lblMessage" runat="server" />
        </td>
        <td><asp:Button ID="btnNext" runat="server" Text="Next" CssClass="button" /></td>
    </tr>
    <tr>
        <td colspan="3"><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
    </tr>
</table>
