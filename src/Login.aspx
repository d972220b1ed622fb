<%@ Page Language="VB" MasterPageFile="~/MobileWebAdminPage.master" CodeBehind="Login.aspx.vb" Inherits="CylaTia.Clients.WebAdmin.Mobile.LoginPage" Title="Sign In" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
  <mobile:TextBox ID="Username" runat="server" Label="Username" Placeholder="mailbox@postoffice" />
  <asp:RequiredFieldValidator ID="UsernameIsRequired" runat="server" ControlToValidate="Username" ErrorMessage="Username is required." Display="None" />
  <mobile:TextBox ID="Password" runat="server" TextMode="Password" Label="Password" Placeholder="Password" />
  <asp:RequiredFieldValidator ID="PasswordIsRequired" runat="server" ControlToValidate="Password" ErrorMessage="Password is required." Display="None" />
  <mobile:TextBox ID="Key" runat="server" Label="Key" Placeholder="Key" />
  <asp:RequiredFieldValidator ID="KeyIsRequired" runat="server" ControlToValidate="Key" ErrorMessage="Key is required." Display="None" />
  <mobile:CheckBox ID="PersistentLogin" runat="server" Text="Remember me" />
  <asp:Button ID="Login" runat="server" Text="Sign In" />
  <asp:ValidationSummary ID="ValidationErrors" runat="server" />
  <asp:Label ID="Feedback" runat="server" Visible="false" EnableViewState="false" />
  <% If iPhoneClient AndAlso CanAddShortcut Then %><p><a href="?AddShortcut=1">Add shortcut</a></p><% End If %>
</asp:Content>
