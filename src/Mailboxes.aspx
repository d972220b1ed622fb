<%@ Page Language="VB" MasterPageFile="~/MobileWebAdminPage.master" CodeBehind="Mailboxes.aspx.vb" Inherits="CylaTia.Clients.WebAdmin.Mobile.Mailboxes" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
  <asp:ListView ID="MailboxesList" runat="server" DataSourceID="MailboxesSource">
    <LayoutTemplate><ul><asp:PlaceHolder ID="itemPlaceholder" runat="server" /></ul></LayoutTemplate>
    <ItemTemplate><li><a href='MailboxDetails.aspx?Name=<%# Server.UrlEncode(Eval("MailboxName")) %>'><%# Eval("MailboxName") %></a></li></ItemTemplate>
  </asp:ListView>
  <asp:ObjectDataSource ID="MailboxesSource" runat="server" TypeName="CylaTia.Clients.WebAdmin.Mobile.MailboxesDataSource" SelectMethod="GetItems">
    <SelectParameters><asp:SessionParameter Name="PostofficeName" SessionField="UserPostofficeName" /></SelectParameters>
  </asp:ObjectDataSource>
</asp:Content>
<asp:Content ContentPlaceHolderID="Footer" runat="server">
  <asp:PlaceHolder ID="AddMailboxButton" runat="server"><a href="MailboxDetails.aspx?Op=Add">Add Mailbox</a></asp:PlaceHolder>
</asp:Content>
