Imports Xunit

' System messages, the iPhone shortcut and the menus by rights.
<Collection("Site")>
Public Class PageTests
   Private ReadOnly Site As Site

   Public Sub New(ByVal site As Site)
      Me.Site = site
   End Sub

   <Fact>
   Public Sub SystemAdministratorReadsTheSystemMessagesFromTheMenu()
      Dim browser As Browser = Site.SignedIn("sysadmin@example.com", "system1")
      ' Only the system administrator's menu links the messages page. Each message is shown as its
      ' severity, a colon and its text.
      Assert.Contains("<a href=""SystemMessages.aspx"">System Messages</a>", browser.Page)
      browser.Get("SystemMessages.aspx")
      Assert.Contains("Warning: The disk holding the mail store is 85% full.", browser.Page)
      Assert.Contains("Information: The spam filter rules were updated.", browser.Page)
   End Sub

   <Fact>
   Public Sub IPhoneIsOfferedTheShortcutPayload()
      ' A browser without an iPhone user agent gets no shortcut link on the login page.
      Dim other As New Browser(Site.Address)
      other.Get("Login.aspx")
      Assert.DoesNotContain("AddShortcut", other.Page)
      Dim iPhone As New Browser(Site.Address, "Mozilla/5.0 (iPhone; CPU iPhone OS 17_0 like Mac OS X)")
      iPhone.Get("Login.aspx")
      Assert.Contains("<a href=""?AddShortcut=1"">", iPhone.Page)
      iPhone.Get("Login.aspx?AddShortcut=1")
      ' The payload arrives as a download named payload.mobileconfig. Any quotes the header puts
      ' around the name are trimmed before comparing.
      Assert.Equal("payload.mobileconfig", iPhone.Headers.ContentDisposition.FileName.Trim(""""c))
      ' The payload must point at this site's own Login.aspx address.
      Assert.Contains("<string>" & Site.Address.ToString() & "Login.aspx</string>", iPhone.Page)
      Assert.Contains("<array><dict>", iPhone.Page)
      Assert.Contains("<string>CylaTia Administrator</string>", iPhone.Page)
      Assert.DoesNotContain("{", iPhone.Page)
   End Sub

   <Fact>
   Public Sub MenuLinksFollowTheRights()
      Dim sysadmin As String = Site.SignedIn("sysadmin@example.com", "system1").Page
      Dim admin As String = Site.SignedIn("admin@example.com", "admin1").Page
      Dim user As String = Site.SignedIn("user@example.com", "user12").Page
      ' Rights decide the menu: system messages only for system administrators, the mailbox link
      ' for administrators but not plain users, and a log-out link for plain users. The footer
      ' shows for administrators and not for plain users.
      Assert.Contains("SystemMessages.aspx", sysadmin)
      Assert.Contains(">Mailboxes</a>", sysadmin)
      Assert.DoesNotContain("SystemMessages.aspx", admin)
      Assert.Contains(">Mailboxes</a>", admin)
      Assert.DoesNotContain(">Mailboxes</a>", user)
      Assert.Contains("Login.aspx?Logout=1", user)
      Assert.Contains("class=""footer""", admin)
      Assert.DoesNotContain("class=""footer""", user)
   End Sub
End Class
