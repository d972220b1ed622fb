' Stand-in for the maker's CylaTia.Features (what each postoffice may do, from its settings in the
' data folder) and CylaTia.SystemMessages (the system messages kept there).
Imports System.Xml.Linq

Namespace CylaTia
   Public Class Features
      Private Shared Function IsAdministrator(ByVal rights As String) As Boolean
         Return rights = "SYSADMIN" OrElse rights = "ADMIN"
      End Function

      ' An administrator may add mailboxes while the postoffice holds fewer than its MaxMailboxes (-1: no limit).
      Public Function CanAddMailbox(ByVal postoffice As String, ByVal rights As String) As Boolean
         Dim max As Integer = CInt(FindPostoffice(postoffice).@MaxMailboxes)
         Return IsAdministrator(rights) AndAlso (max < 0 OrElse Data().Elements("Mailbox").Count(Function(m) Same(m.@Postoffice, postoffice)) < max)
      End Function

      Public Function CanEditMailboxes(ByVal postoffice As String, ByVal rights As String) As Boolean
         Return IsAdministrator(rights) AndAlso FindPostoffice(postoffice).@EditMailboxes = "1"
      End Function

      Public Function WebAdminEnabled(ByVal postoffice As String) As Boolean
         Return FindPostoffice(postoffice).@WebAdmin = "1"
      End Function

      ' The largest mailbox in the postoffice, -1 for no limit.
      Public Shared Function MaxMailboxSize(ByVal postoffice As String) As Integer
         Return CInt(FindPostoffice(postoffice).@MaxMailboxSize)
      End Function
   End Class
End Namespace

Namespace CylaTia.SystemMessages
   Public Class SystemMessage
      Public Property Time As Date
      Public Property Severity As String
      Public Property Text As String
   End Class

   Public Class SystemMessagesStore
      Public ReadOnly Property Messages As New List(Of SystemMessage)

      Public Shared Function Load() As SystemMessagesStore
         Dim store As New SystemMessagesStore
         For Each message As XElement In Data().Elements("Message")
            store.Messages.Add(New SystemMessage With {.Time = CDate(message.@Time), .Severity = message.@Severity, .Text = message.Value})
         Next
         Return store
      End Function
   End Class
End Namespace
