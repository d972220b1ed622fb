' Stand-in for the maker's client libraries: CylaTia.Clients.Web (the signed-in web user) and
' CylaTia.Clients.WebAdmin (creating, changing and removing users), on the stand-in's data folder.
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace CylaTia.Clients.Web
   Public Class WebUser
      Public Property Credentials As New Net.NetworkCredential
      Public Property Postoffice As String
      Public Property Mailbox As String
      Public Property Enabled As Boolean
      Public Property Rights As String
   End Class
End Namespace

Namespace CylaTia.Clients.WebAdmin
   Public Class UserObject
      Friend ReadOnly MailboxName, Postoffice, Password, Rights, RedirectAddress As String
      Friend ReadOnly Status, Limit As Long
      Friend ReadOnly RedirectStatus As Boolean

      ' The last three arguments are taken as the site passes them; the stand-in doesn't use them.
      Public Sub New(ByVal mailboxName As String, ByVal postoffice As String, ByVal password As String, ByVal rights As String, ByVal status As Long, ByVal redirectStatus As Boolean, ByVal redirectAddress As String, ByVal limitedQuota As Boolean, ByVal quota As Integer, ByVal unlimitedQuota As Boolean, ByVal createMailbox As Boolean, ByVal template As Object, ByVal notifyUser As Boolean)
         Me.MailboxName = mailboxName
         Me.Postoffice = postoffice
         Me.Password = password
         Me.Rights = rights
         Me.Status = status
         Me.RedirectStatus = redirectStatus
         Me.RedirectAddress = redirectAddress
         Me.Limit = If(limitedQuota AndAlso Not unlimitedQuota, quota, -1)
      End Sub
   End Class

   Public Class User
      Private Const InvalidPasswordCharacters As String = " ""'<>"

      Public Enum LoginResult
         OK
         InvalidCredentials
         PasswordContainsInvalidCharacters
         DoesNotSatisfyPasswordPolicy
      End Enum

      ' The postoffice's policy: a password of at least its MinPasswordLength, none of the invalid characters.
      Private Shared Function CheckPassword(ByVal postoffice As String, ByVal password As String) As LoginResult
         If password.IndexOfAny(InvalidPasswordCharacters.ToCharArray()) >= 0 Then Return LoginResult.PasswordContainsInvalidCharacters
         If password.Length < CInt(FindPostoffice(postoffice).@MinPasswordLength) Then Return LoginResult.DoesNotSatisfyPasswordPolicy
         Return LoginResult.OK
      End Function

      ' 0 when the mailbox and its login are added; 13 invalid name, 4 exists, 20 policy, 21 invalid characters.
      Public Shared Function Create(ByVal info As UserObject, ByRef message As String, ByVal host As String) As Long
         If Not Regex.IsMatch(info.MailboxName, "^[A-Za-z0-9._-]+$") Then Return 13
         If FindMailbox(info.Postoffice, info.MailboxName) IsNot Nothing Then Return 4
         Select Case CheckPassword(info.Postoffice, info.Password)
            Case LoginResult.PasswordContainsInvalidCharacters : Return 21
            Case LoginResult.DoesNotSatisfyPasswordPolicy : Return 20
         End Select
         Change(Sub(root) root.Add(<Mailbox Postoffice=<%= info.Postoffice %> Name=<%= info.MailboxName %>
                                      Password=<%= info.Password %> Rights=<%= info.Rights %> Status=<%= info.Status %>
                                      RedirectAddress=<%= info.RedirectAddress %> RedirectStatus=<%= If(info.RedirectStatus, 1, 0) %>
                                      Limit=<%= info.Limit %> Size="0" Description="" Key="" TimeZone=""/>))
         Return 0
      End Function

      Public Shared Function ChangePassword(ByVal mailbox As String, ByVal postoffice As String, ByVal oldPassword As String, ByVal newPassword As String, ByVal host As Object) As LoginResult
         Dim result As LoginResult = CheckPassword(postoffice, newPassword)
         If result <> LoginResult.OK Then Return result
         result = LoginResult.InvalidCredentials
         Change(Sub(root)
                   Dim box As XElement = FindMailbox(root, postoffice, mailbox)
                   If box IsNot Nothing AndAlso box.@Password = oldPassword Then
                      box.@Password = newPassword
                      result = LoginResult.OK
                   End If
                End Sub)
         Return result
      End Function

      Public Shared Function Remove(ByVal loginName As String, ByVal postoffice As String) As Administration.Mailbox.RemoveResult
         Dim result As Administration.Mailbox.RemoveResult = Administration.Mailbox.RemoveResult.NotFound
         Change(Sub(root)
                   Dim box As XElement = FindMailbox(root, postoffice, loginName.Split("@"c)(0))
                   If box Is Nothing Then Return
                   box.Remove()
                   result = Administration.Mailbox.RemoveResult.Ok
                End Sub)
         Return result
      End Function
   End Class
End Namespace
