<%@ Page Language="VB" MasterPageFile="~/MobileWebAdminPage.master" CodeBehind="MailboxDetails.aspx.vb" Inherits="CylaTia.Clients.WebAdmin.Mobile.MailboxDetails" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
  <mobile:TextBox ID="MailboxName" runat="server" Label="Mailbox" Placeholder="Mailbox" />
  <asp:RequiredFieldValidator ID="MailboxNameRequired" runat="server" ControlToValidate="MailboxName" ErrorMessage="Mailbox name is required." Display="None" />
  <mobile:TextBox ID="Password" runat="server" TextMode="Password" Label="New Password" Placeholder="New Password" />
  <mobile:TextBox ID="PasswordConfirmation" runat="server" TextMode="Password" Placeholder="Confirm New Password" />
  <asp:RequiredFieldValidator ID="PasswordRequired" runat="server" ControlToValidate="Password" ErrorMessage="Password is required." Display="None" />
  <asp:CompareValidator ID="ChangePasswordConfirmationMustMatch" runat="server" ControlToValidate="Password" ControlToCompare="PasswordConfirmation" ErrorMessage="The passwords do not match." Display="None" />
  <mobile:CheckBox ID="DisabledCheckBox" runat="server" Text="Disabled" />
  <asp:ValidationSummary ID="ValidationErrors" runat="server" />
  <asp:Label ID="Feedback" runat="server" Visible="false" EnableViewState="false" />
  <mobile:ConfirmationDialog ID="ConfirmDeletion" runat="server"><p>Delete this mailbox?</p></mobile:ConfirmationDialog>
</asp:Content>
<asp:Content ContentPlaceHolderID="Footer" runat="server">
  <asp:PlaceHolder ID="EditMailboxButtons" runat="server"><asp:Button ID="SaveButton" runat="server" Text="Save" /></asp:PlaceHolder>
  <asp:PlaceHolder ID="DeleteMailboxButton" runat="server"><a id="DeleteButton" runat="server" href="#ConfirmDeletion">Delete</a></asp:PlaceHolder>
</asp:Content>
