' Stand-in for the mail server's administration API (CylaTia.Administration): logins, mailboxes,
' registry values, region rules, the audit log and persistent-login tokens, all kept in the
' stand-in's data folder (DataFolder.vb).
Imports System.Xml.Linq
Imports TimeZoneConverter

Namespace CylaTia.Administration

   Public Class Login
      Public Enum AuthResult
         InvalidCredentials = 0
         Authenticated = 1
         TwoFactorCredentialsRequired = 2
      End Enum

      Public Property UserName As String
      Public Property Password As String
      Public Property Description As String
      Public Property Account As String
      Public Property Rights As String
      Public Property Status As Long

      ' 1 when the login is found, filling the fields; a name without "@" is in the default account.
      Public Function GetLogin() As Long
         Dim parts() As String = UserName.Split("@"c)
         Dim postoffice As String = If(parts.Length > 1, parts(1), RegistryAccess.GetRegistryString("SOFTWARE\CylaTia\CylaTia\Providers\Authentication", "Default Account", ""))
         Dim box As XElement = FindMailbox(postoffice, parts(0))
         If box Is Nothing Then Return 0
         Password = box.@Password
         Description = box.@Description
         Account = box.@Postoffice
         Rights = box.@Rights
         Status = CLng(box.@Status)
         Return 1
      End Function

      ' True while the mailbox has a two-factor key and the key given is not that key.
      Public Shared Function RequireTwoFactorKey(ByVal mailbox As String, ByVal account As String, ByVal key As String, ByVal countryCode As String, ByVal ip As String) As Boolean
         Dim stored As String = FindMailbox(account, mailbox).@Key
         Return Not String.IsNullOrEmpty(stored) AndAlso stored <> key
      End Function
   End Class

   Public Class Mailbox
      Public Enum RemoveResult
         Ok = 0
         NotFound = 1
      End Enum

      Private _Found As List(Of XElement)
      Private _Next As Integer

      Public Property Host As String
      Public Property Postoffice As String
      Public Property MailboxName As String
      Public Property RedirectAddress As String
      Public Property RedirectStatus As Long
      Public Property Limit As Long
      Public Property Size As Long
      Public Property Status As Long

      Public Sub SetHost()
         If String.IsNullOrEmpty(Host) Then Host = Environment.MachineName
      End Sub

      Public Function GetMailbox() As Long
         Return Fill(FindMailbox(Postoffice, MailboxName))
      End Function

      Public Function FindFirstMailbox() As Long
         _Found = Data().Elements("Mailbox").Where(Function(m) Same(m.@Postoffice, Postoffice)).ToList()
         _Next = 0
         Return FindNextMailbox()
      End Function

      Public Function FindNextMailbox() As Long
         If _Found Is Nothing OrElse _Next >= _Found.Count Then Return 0
         _Next += 1
         Return Fill(_Found(_Next - 1))
      End Function

      Private Function Fill(ByVal box As XElement) As Long
         If box Is Nothing Then Return 0
         Postoffice = box.@Postoffice
         MailboxName = box.@Name
         RedirectAddress = box.@RedirectAddress
         RedirectStatus = CLng(box.@RedirectStatus)
         Limit = CLng(box.@Limit)
         Size = CLng(box.@Size)
         Status = CLng(box.@Status)
         Return 1
      End Function

      ' 1 when the mailbox is found and changed.
      Public Function EditMailbox(ByVal postoffice As String, ByVal name As String, ByVal redirectAddress As String, ByVal redirectStatus As Long, ByVal status As Long, ByVal limit As Long, ByVal size As Long) As Long
         Dim done As Long = 0
         Change(Sub(root)
                   Dim box As XElement = FindMailbox(root, postoffice, name)
                   If box Is Nothing Then Return
                   box.@RedirectAddress = redirectAddress
                   box.@RedirectStatus = redirectStatus.ToString()
                   box.@Status = status.ToString()
                   box.@Limit = limit.ToString()
                   box.@Size = size.ToString()
                   done = 1
                End Sub)
         Return done
      End Function

      Public Function GetTimeZone() As String
         Return FindMailbox(Postoffice, MailboxName).@TimeZone
      End Function

      Public Sub SetTimeZone(ByVal name As String)
         Change(Sub(root) FindMailbox(root, Postoffice, MailboxName).@TimeZone = name)
      End Sub

      ' Minutes to add to the zone's standard time to reach UTC (west positive).
      Public Function GetGMTAdjustment(ByVal name As String) As Integer
         Return CInt(-TZConvert.GetTimeZoneInfo(name).BaseUtcOffset.TotalMinutes)
      End Function
   End Class

   Public Class SystemOption
      ' The country code of the address in the data's country table, "" when none holds it or it is no address.
      Public Shared Function GetCountryCodeByIPAddress(ByVal ip As String) As String
         Dim address As Long = AddressNumber(ip)
         For Each range As XElement In Data().Elements("Country")
            If AddressNumber(range.@From) <= address AndAlso address <= AddressNumber(range.@To) Then Return range.@Code
         Next
         Return ""
      End Function

      ' The address as one number, -1 (in no range) when the text is no address.
      Private Shared Function AddressNumber(ByVal ip As String) As Long
         Dim parsed As Net.IPAddress = Nothing
         If Not Net.IPAddress.TryParse(ip, parsed) Then Return -1
         Dim number As Long = 0
         For Each part As Byte In parsed.MapToIPv4().GetAddressBytes()
            number = number * 256 + part
         Next
         Return number
      End Function

      ' 0 where a region rule denies the service to the country in the account.
      Public Shared Function CountryIsPermitted(ByVal countryCode As String, ByVal account As String, ByVal mailbox As String, ByVal service As String) As Long
         Return If(Data().Elements("Deny").Any(Function(r) Same(r.@Country, countryCode) AndAlso Same(r.@Postoffice, account) AndAlso Same(r.@Service, service)), 0, 1)
      End Function
   End Class

   Public Class RegistryAccess
      Public Shared Function GetRegistryString(ByVal key As String, ByVal name As String, ByVal defaultValue As String) As String
         Dim value As XElement = Data().Elements("Registry").FirstOrDefault(Function(r) Same(r.@Key, key) AndAlso Same(r.@Name, name))
         Return If(value Is Nothing, defaultValue, value.@Value)
      End Function

      Public Shared Function GetRegistryLong(ByVal key As String, ByVal name As String, ByVal defaultValue As Long, ByVal host As String) As Long
         Return CLng(GetRegistryString(key, name, defaultValue.ToString()))
      End Function
   End Class

   Public Module modConfig
      Public Function GetMailConfigDirectory(ByVal host As String) As String
         Return DataFolder.Path
      End Function
   End Module

   Public Module Audit
      ' Appends one line to Audit.log in the data folder.
      Public Sub AuditEntry(ByVal id As Long, ByVal account As String, ByVal mailbox As String, ByVal text As String, ByVal severity As Long, ByVal category As Long)
         Dim line As String = String.Join(vbTab, Date.Now.ToString("s"), id, account, mailbox, severity, category, text)
         SyncLock GetType(Audit)
            IO.File.AppendAllText(IO.Path.Combine(DataFolder.Path, "Audit.log"), line & vbLf)
         End SyncLock
      End Sub
   End Module

   ' Tokens of persistent logins, each for one mailbox and client address.
   Public Class WebSecurityTokenRepository
      Public Function IssueToken(ByVal mailbox As String, ByVal postoffice As String, ByVal ip As String) As String
         Dim token As String = Guid.NewGuid().ToString("N")
         Change(Sub(root) root.Add(<Token Value=<%= token %> Mailbox=<%= mailbox %> Postoffice=<%= postoffice %> IP=<%= ip %>/>))
         Return token
      End Function

      Public Function ValidateToken(ByVal token As String, ByVal mailbox As String, ByVal postoffice As String, ByVal ip As String) As Boolean
         Dim found As XElement = FindToken(Data(), token, mailbox, postoffice)
         Return found IsNot Nothing AndAlso found.@IP = ip
      End Function

      Public Sub DiscardToken(ByVal token As String, ByVal mailbox As String, ByVal postoffice As String)
         Change(Sub(root) FindToken(root, token, mailbox, postoffice)?.Remove())
      End Sub

      Private Function FindToken(ByVal root As XElement, ByVal token As String, ByVal mailbox As String, ByVal postoffice As String) As XElement
         Return root.Elements("Token").FirstOrDefault(Function(t) token IsNot Nothing AndAlso t.@Value = token AndAlso Same(t.@Mailbox, mailbox) AndAlso Same(t.@Postoffice, postoffice))
      End Function
   End Class

End Namespace
