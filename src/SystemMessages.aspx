<%@ Page Language="VB" MasterPageFile="~/MobileWebAdminPage.master" CodeBehind="SystemMessages.aspx.vb" Inherits="CylaTia.Clients.WebAdmin.Mobile.SystemMessages" Title="System Messages" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
  <asp:ListView ID="SystemMessagesList" runat="server" DataSourceID="SystemMessagesSource">
    <LayoutTemplate><ul><asp:PlaceHolder ID="itemPlaceholder" runat="server" /></ul></LayoutTemplate>
    <ItemTemplate><li><%# Eval("Time") %> <%# Eval("Severity") %>: <%# Eval("Text") %></li></ItemTemplate>
  </asp:ListView>
  <asp:ObjectDataSource ID="SystemMessagesSource" runat="server" TypeName="CylaTia.Clients.WebAdmin.Mobile.SystemMessagesDataSource" SelectMethod="GetItems" />
</asp:Content>
