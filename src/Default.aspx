<%@ Page Language="VB" MasterPageFile="~/MobileWebAdminPage.master" CodeBehind="Default.aspx.vb" Inherits="CylaTia.Clients.WebAdmin.Mobile._Default" Title="Mobile WebAdmin" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
  <p><asp:Label ID="ServiceUnavailableMessage" runat="server" /></p>
</asp:Content>
