Imports System.IO
Imports System.Net
Imports Xunit

' Sign-in, two-factor key, region rule, remember me, credentials in the
' request, log out, the home page and the configuration check.
<Collection("Site")>
Public Class SignInTests
   Private ReadOnly Site As Site

   Public Sub New(ByVal site As Site)
      Me.Site = site
   End Sub

   <Fact>
   Public Sub AdministratorSignsInAndLandsOnTheMailboxList()
      Dim browser As Browser = Site.SignedIn("admin@example.com", "admin1")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
      Assert.Contains("example.com Mailboxes", browser.Page)
   End Sub

   <Fact>
   Public Sub BareNameSignsInToTheDefaultAccount()
      ' A name without @ signs in to the postoffice named by the Default Account registry value.
      Assert.Equal("/Mailboxes.aspx", Site.SignedIn("admin", "admin1").Path)
   End Sub

   <Fact>
   Public Sub MissingFieldsWrongPasswordAndUnknownUserAreRefused()
      ' Empty fields get both required messages at once.
      Dim browser As Browser = Site.SignedIn("", "")
      Assert.Contains("Username is required.", browser.Page)
      Assert.Contains("Password is required.", browser.Page)
      ' A wrong password and an unknown mailbox get the same message and both stay on the login
      ' page.
      For Each login As String() In {New String() {"admin@example.com", "wrong1"}, New String() {"nobody@example.com", "admin1"}}
         browser = Site.SignedIn(login(0), login(1))
         Assert.Equal("/Login.aspx", browser.Path)
         Assert.Contains("Authentication failed.", browser.Page)
      Next
   End Sub

   <Fact>
   Public Sub TwoFactorAccountIsAskedForItsKeyAndSignsInOnlyWithIt()
      Dim browser As Browser = Site.SignedIn("secure@example.com", "secure1")
      ' The first attempt, without a key, is answered with a page holding a Key field.
      Assert.Contains("$Key""", browser.Page)
      ' A key that differs from the mailbox's stored Key keeps the browser on the login page; the
      ' stored key reaches the list.
      browser.Post("Login", "Username", "secure@example.com", "Password", "secure1", "Key", "111111")
      Assert.Equal("/Login.aspx", browser.Path)
      browser.Post("Login", "Username", "secure@example.com", "Password", "secure1", "Key", "482916")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
   End Sub

   <Fact>
   Public Sub SignInFromADeniedRegionFailsAndIsAudited()
      Dim browser As Browser = Site.SignedIn("admin@example.org", "admin1")
      Assert.Contains("Authentication failed.", browser.Page)
      Dim audit As String = File.ReadAllText(Path.Combine(Site.DataFolder, "Audit.log"))
      ' After the time, the audit line's fields follow AuditEntry's order: id, account, mailbox,
      ' severity 5, category 2, then the text naming the client address and its country.
      Assert.Contains("example.org" & vbTab & "admin" & vbTab & "5" & vbTab & "2" & vbTab & "WEBADMIN LOGIN-Access from this region is denied. ClientIP=127.0.0.1, Country=ZZ", audit)
      browser = New Browser(Site.Address)
      ' Sending an X-Forwarded-For header that names the same address does not get past the region
      ' rule.
      browser.Client.DefaultRequestHeaders.Add("X-Forwarded-For", "127.0.0.1")
      browser.Get("Login.aspx")
      browser.Post("Login", "Username", "admin@example.org", "Password", "admin1")
      Assert.Contains("Authentication failed.", browser.Page)
   End Sub

   ''' <summary>
   ''' Starts a fresh session holding only the given AuthenticationToken cookie and asks for the
   ''' home page. The landing path then shows whether the token alone signed the session in.
   ''' </summary>
   Private Function WithToken(ByVal cookie As String) As Browser
      Dim browser As New Browser(Site.Address)
      browser.Cookies.Add(Site.Address, New Cookie("AuthenticationToken", cookie))
      browser.Get("Default.aspx")
      Return browser
   End Function

   <Fact>
   Public Sub RememberedLoginSignsInANewSessionUnlessItsTokenIsUnknown()
      Dim browser As New Browser(Site.Address)
      browser.Get("Login.aspx")
      browser.Post("Login", "Username", "admin@example.com", "Password", "admin1", "PersistentLogin", "on")
      Dim cookie As String = browser.Cookie("AuthenticationToken")
      Assert.Equal("/Mailboxes.aspx", WithToken(cookie).Path)
      ' Inserting a 0 after "Token=" gives a value that matches no issued token, so the new
      ' session is sent to the login page.
      Assert.Equal("/Login.aspx", WithToken(cookie.Replace("Token=", "Token=0")).Path)
   End Sub

   <Fact>
   Public Sub CredentialsInTheRequestSignInAndPersist()
      Dim browser As New Browser(Site.Address)
      ' Username, password and PersistentLogin in the query string sign in just as the form does,
      ' and they also issue a token that works in a later session.
      browser.Get("Default.aspx?Username=admin@example.com&Password=admin1&PersistentLogin=on")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
      Assert.Equal("/Mailboxes.aspx", WithToken(browser.Cookie("AuthenticationToken")).Path)
   End Sub

   <Fact>
   Public Sub LogOutDiscardsTheToken()
      Dim browser As New Browser(Site.Address)
      browser.Get("Default.aspx?Username=admin@example.com&Password=admin1&PersistentLogin=on")
      Dim cookie As String = browser.Cookie("AuthenticationToken")
      ' Logging out ends this session and discards the token, so neither the old session nor a new
      ' one carrying the cookie gets past the login page.
      browser.Get("Login.aspx?Logout=1")
      Assert.Contains("Logged out.", browser.Page)
      browser.Get("Mailboxes.aspx")
      Assert.Equal("/Login.aspx", browser.Path)
      Assert.Equal("/Login.aspx", WithToken(cookie).Path)
   End Sub

   <Fact>
   Public Sub HomePageTellsWhyAnAccountCannotAdministerOrGoesOn()
      ' Each account meets a different refusal: disabled, web administration off for its
      ' postoffice, or no administrator rights. A system administrator goes on to the list, and a
      ' visitor without a session is sent to the login page.
      Assert.Contains("Your account has been disabled.", Site.SignedIn("former@example.com", "former1").Page)
      Assert.Contains("Web Administration is disabled for your postoffice.", Site.SignedIn("admin@example.info", "admin1").Page)
      Assert.Contains("You do not have administration privileges.", Site.SignedIn("user@example.com", "user12").Page)
      Assert.Equal("/Mailboxes.aspx", Site.SignedIn("sysadmin@example.com", "system1").Path)
      Dim visitor As New Browser(Site.Address)
      visitor.Get("Default.aspx")
      Assert.Equal("/Login.aspx", visitor.Path)
   End Sub

   <Fact>
   Public Sub PagesShowTheNoticeWithoutTheTagPrefixEntry()
      ' Copies the site's source to a temporary folder, so the web.config can be altered without
      ' touching the shared Site.
      Dim webRoot As String = Directory.CreateTempSubdirectory().FullName
      Try
         For Each name As String In Directory.GetFiles(Path.Combine(Site.Repository, "src"), "*.*", SearchOption.AllDirectories)
            Dim target As String = Path.Combine(webRoot, Path.GetRelativePath(Path.Combine(Site.Repository, "src"), name))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(name, target)
         Next
         Dim config As String = Path.Combine(webRoot, "web.config")
         ' ReadAllLines reads the whole file before WriteAllLines opens it, so the file can be
         ' rewritten in place. Every line holding the tagPrefix="asp" entry is dropped.
         File.WriteAllLines(config, File.ReadAllLines(config).Where(Function(line) Not line.Contains("tagPrefix=""asp""")))
         ' A second Site on the altered copy must show the not-configured notice on its login
         ' page. It is disposed before the Finally removes the folder.
         Using unconfigured As New Site(webRoot)
            Dim browser As New Browser(unconfigured.Address)
            browser.Get("Login.aspx")
            Assert.Contains("Mobile WebAdmin Not Configured Correctly", browser.Page)
         End Using
         ' The shared Site, whose web.config still has the entry, shows no notice.
         Assert.DoesNotContain("Not Configured Correctly", Site.SignedIn("admin@example.com", "admin1").Page)
      Finally
         ' The copy is removed even when an assertion fails.
         Directory.Delete(webRoot, True)
      End Try
   End Sub
End Class
