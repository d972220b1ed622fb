Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class MailboxDetails
    Inherits MobilePage

#Region " Properties "

    ''' <summary>
    ''' "Add" means creating a mailbox and "Del" means deleting one. Any other value, including
    ''' none, means editing an existing mailbox.
    ''' </summary>
    Public ReadOnly Property Operation() As String
        Get
            Return Request("Op")
        End Get
    End Property

    Public ReadOnly Property CreationMode() As Boolean
        Get
            Return Operation = "Add"
        End Get
    End Property

    Private _Mailbox As Administration.Mailbox
    ''' <summary>
    ''' Looked up from the Name request value on first read, then reused for the rest of the
    ''' request.
    ''' </summary>
    Public ReadOnly Property Mailbox() As Administration.Mailbox
        Get
            If _Mailbox Is Nothing Then GetMailboxFromRequest()
            Return _Mailbox
        End Get
    End Property

    Private _Login As Administration.Login
    ''' <summary>
    ''' GetLogin builds the login from Mailbox, so reading this also loads the mailbox if it is not
    ''' loaded yet.
    ''' </summary>
    Public ReadOnly Property Login() As Administration.Login
        Get
            If _Login Is Nothing Then GetLogin()
            Return _Login
        End Get
    End Property

    Private _MailboxExists As Boolean = False
    Public ReadOnly Property MailboxExists() As Boolean
        Get
            ' This read triggers the lookup because only GetMailboxFromRequest sets
            ' _MailboxExists. Without it, the default False would send every edit back to the
            ' list.
            If _Mailbox Is Nothing Then GetMailboxFromRequest()
            Return _MailboxExists
        End Get
    End Property

    Private _LoginExists As Boolean = False
    Public ReadOnly Property LoginExists() As Boolean
        Get
            ' As with MailboxExists, the flag is only valid after GetLogin has run.
            If _Login Is Nothing Then GetLogin()
            Return _LoginExists
        End Get
    End Property

#End Region 

#Region " Page load handler "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim CanEdit As Boolean
        Dim Features As New CylaTia.Features()
        ' CanEdit gates deletion here and, at the end of this method, hides or disables the
        ' editing controls.
        CanEdit = Features.CanEditMailboxes(AuthenticatedUser.Postoffice, AuthenticatedUser.Rights)

        ' A non-create request whose Name is not found returns to the list. Because "Del" is not
        ' "Add", deletion is only ever tried for a mailbox that exists.
        If Not CreationMode AndAlso Not MailboxExists Then
            Response.Redirect("Mailboxes.aspx")
        ElseIf Operation = "Del" AndAlso CanEdit Then
            DeleteMailbox()
        Else
            MailboxName.Visible = CreationMode
            ' A password is required only when creating. When editing, an empty password means
            ' keep the current one.
            PasswordRequired.Enabled = CreationMode
            DeleteButton.Visible = Not CreationMode
            ConfirmDeletion.Visible = DeleteButton.Visible

            If CreationMode Then
                Title = "Create Mailbox"
                Password.Label = "Password"
                Password.Placeholder = "Password"
                PasswordConfirmation.Placeholder = "Confirm Password"
            Else
                MailboxName.Text = Mailbox.MailboxName
                Title = Mailbox.MailboxName

                ' Status 1 counts as enabled, so any other status shows as disabled. The box is
                ' set only on the first load, so the user's change survives a postback.
                If Not IsPostBack Then DisabledCheckBox.Checked = Mailbox.Status <> 1

                ' URL-encoding keeps names that contain & or spaces intact in the delete link.
                ConfirmDeletion.ConfirmButtonDestination = String.Format("?Name={0}&Op=Del", Server.UrlEncode(Mailbox.MailboxName))
            End If
        End If

        ' These lines run after every branch, so a user without CanEdit always gets these controls
        ' hidden or disabled. With CanEdit, each control keeps the setting made above.
        EditMailboxButtons.Visible = EditMailboxButtons.Visible AndAlso CanEdit
        DeleteMailboxButton.Visible = DeleteMailboxButton.Visible AndAlso CanEdit
        MailboxName.Enabled = MailboxName.Enabled AndAlso CanEdit
        Password.Visible = Password.Visible AndAlso CanEdit
        ' The confirmation field follows the password field's visibility and enabled state.
        PasswordConfirmation.Visible = Password.Visible
        PasswordConfirmation.Enabled = Password.Enabled
        DisabledCheckBox.Enabled = DisabledCheckBox.Enabled AndAlso CanEdit
    End Sub

#End Region

#Region " Change password handler "
    Private Function DefaultMailboxQuota() As Int32
        ' Falls back to -1 when the registry value is not read.
        Return Administration.RegistryAccess.GetRegistryLong("SOFTWARE\cylatia\cylatia", _
                                                             "Default Mailbox Quota", -1, String.Empty)
    End Function

    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        If Page.IsValid Then
            Dim Success As Boolean = True
            ' A checked box maps to status 0 and an unchecked one to 1. This value is compared
            ' with Mailbox.Status when editing.
            Dim DesiredStatus As Long = If(DisabledCheckBox.Checked, 0, 1)

            If CreationMode Then
                'Add mailbox flow
                Dim Quota As Int32 = CylaTia.Features.MaxMailboxSize(AuthenticatedUser.Postoffice)
                ' A quota of -1 means unlimited, so LimitedQuota and the later Not LimitedQuota
                ' argument are always opposite.
                Dim LimitedQuota As Boolean = Quota <> -1  'Unlimited quota flag

                Dim UserInfo As New UserObject(MailboxName.Text, AuthenticatedUser.Postoffice, Password.Text _
                                                  , "USER", DesiredStatus, False, String.Empty, LimitedQuota _
                                                  , Quota, Not LimitedQuota, True, Nothing, False)

                Dim uRes As Long = CylaTia.Clients.WebAdmin.User.Create(UserInfo, Feedback.Text, "")
                ' A result of 0 is success. Text that Create already put in Feedback is kept, and
                ' only when it is empty is the code mapped below. For example, 13 gives "Invalid
                ' mailbox name", and unlisted codes get the generic message.
                Success = uRes = 0

                If Not Success AndAlso String.IsNullOrEmpty(Feedback.Text) Then
                    Select Case uRes
                        Case 4
                            Feedback.Text = "User exists"

                        Case 13
                            Feedback.Text = "Invalid mailbox name"

                        Case 20
                            Feedback.Text = "Password does not satisfy policy"

                        Case 21
                            Feedback.Text = "Password contains invalid characters."

                        Case Else
                            Feedback.Text = "Failed to create mailbox"
                    End Select
                End If
            Else
                ' Status is written only when it differs. For example, an enabled mailbox (1) with
                ' the box checked (0) triggers EditMailbox, with every other field passed back
                ' unchanged. A return of 1 means success.
                If DesiredStatus <> Mailbox.Status Then
                    Success = Mailbox.EditMailbox(Mailbox.Postoffice, Mailbox.MailboxName, Mailbox.RedirectAddress, Mailbox.RedirectStatus, DesiredStatus, Mailbox.Limit, Mailbox.Size) = 1

                    If Not Success Then Feedback.Text = "Failed to edit mailbox."
                End If

                If Success Then
                    ' The password step runs only if the status step succeeded, and only when a
                    ' new password was typed.
                    Dim ShouldChangePassword As Boolean = Not String.IsNullOrEmpty(Password.Text)

                    If ShouldChangePassword Then
                        ' Login is loaded lazily here, and its Password goes in alongside the new
                        ' password.
                        Dim Res As User.LoginResult = CylaTia.Clients.WebAdmin.User.ChangePassword(Mailbox.MailboxName, Mailbox.Postoffice _
                                                                             , Login.Password, Password.Text, Nothing)
                        Success = Res = CylaTia.Clients.WebAdmin.User.LoginResult.OK

                        If Not Success Then
                            Select Case Res
                                Case CylaTia.Clients.WebAdmin.User.LoginResult.PasswordContainsInvalidCharacters
                                    Feedback.Text = "Password contains invalid characters."
                                Case CylaTia.Clients.WebAdmin.User.LoginResult.DoesNotSatisfyPasswordPolicy
                                    Feedback.Text = "Password does not satisfy policy."
                                Case Else
                                    Feedback.Text = "Failed to change password."
                            End Select
                        End If
                    End If
                End If
            End If

            ' Any failure keeps the user on the page with Feedback shown; success returns to the
            ' list.
            If Success Then
                Response.Redirect("Mailboxes.aspx")
            Else
                Feedback.Visible = True
            End If
        End If
    End Sub
#End Region 

#Region " Delete mailbox handler "
    Private Sub DeleteMailbox()
        ' Removes by Login.UserName (mailbox@postoffice) within the authenticated user's
        ' postoffice. The numeric result is cast to RemoveResult, and only Ok counts as success.
        Dim Success As Boolean = CType(CylaTia.Clients.WebAdmin.User.Remove(Login.UserName, AuthenticatedUser.Postoffice), Administration.Mailbox.RemoveResult) = Administration.Mailbox.RemoveResult.Ok

        If Not Success Then
            Feedback.Text = "Failed to remove mailbox."
        End If

        If Success Then
            Response.Redirect("Mailboxes.aspx")
        Else
            Feedback.Visible = True
        End If
    End Sub
#End Region 

#Region " Helper functions "
    Private Sub GetMailboxFromRequest()
        ' A fresh object gets placeholder values, and only Postoffice and MailboxName come from
        ' the request. GetMailbox then fills the rest, and a return of 1 means the mailbox was
        ' found.
        _Mailbox = New Administration.Mailbox

        With _Mailbox
            .Host = ""
            .SetHost()
            .Postoffice = AuthenticatedUser.Postoffice
            .MailboxName = Request("Name")
            .RedirectAddress = ""
            .RedirectStatus = -1
            .Limit = -1
            .Size = -2
            .Status = -1
            _MailboxExists = (.GetMailbox() = 1)
        End With
    End Sub

    Private Sub GetLogin()
        _Login = New Administration.Login
        ' For example, mailbox info in postoffice Sales gives info@Sales.
        _Login.UserName = String.Format("{0}@{1}", Mailbox.MailboxName, Mailbox.Postoffice)
        _Login.Password = ""
        _Login.Description = ""
        _Login.Account = ""
        _Login.Rights = ""
        _Login.Status = -1
        ' True only when GetLogin returns 1.
        _LoginExists = _Login.GetLogin = 1
    End Sub
#End Region 
  
End Class
