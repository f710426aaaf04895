<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="DataDisplay.ascx.vb" Inherits="FacialRecognition.DataDisplay" %>
<table id="tblDataGrid" runat="server" class="tblDataGrid">
    <tr>
        <td><iframe id="data1" runat="server" class="recordFrame" frameborder="0"></iframe></td>
    </tr>
    <tr>
        <td><asp:Label ID="lblError" runat="server" CssClass="lblError" /></td>
    </tr>
</table>
