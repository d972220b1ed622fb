Imports Xunit

' The mailbox list, creating a mailbox, its details, its password and its deletion.
<Collection("Site")>
Public Class MailboxTests
   ''' <summary>
   ''' Every test class in the "Site" collection is handed this one shared Site, and xUnit runs
   ''' those classes one test at a time. Mailboxes created here stay in its data file for all later
   ''' tests. So each test that creates a mailbox uses a name no other test uses (created, toggled,
   ''' renamed, removed), and "refused" is a name that must never get created.
   ''' </summary>
   Private ReadOnly Site As Site

   Public Sub New(ByVal site As Site)
      Me.Site = site
   End Sub

   ''' <summary>
   ''' Signs in as the example.com administrator and posts the add form. The confirmation falls back
   ''' to the password, so only a caller that passes a third argument sends a mismatch. The browser
   ''' is returned on whatever page the post led to.
   ''' </summary>
   Private Function Created(ByVal name As String, ByVal password As String, Optional ByVal confirmation As String = Nothing) As Browser
      Dim browser As Browser = Site.SignedIn("admin@example.com", "admin1")
      browser.Get("MailboxDetails.aspx?Op=Add")
      browser.Post("SaveButton", "MailboxName", name, "Password", password, "PasswordConfirmation", If(confirmation, password))
      Return browser
   End Function

   <Fact>
   Public Sub ListShowsThePostofficesMailboxesAndAddWhereAllowed()
      Dim browser As Browser = Site.SignedIn("admin@example.com", "admin1")
      ' The example.com list leaves out example.net's sales mailbox, because the listing keeps
      ' only mailboxes whose Postoffice matches.
      Assert.Contains("<a href='MailboxDetails.aspx?Name=user'>user</a>", browser.Page)
      Assert.DoesNotContain("Name=sales", browser.Page)
      Assert.Contains("MailboxDetails.aspx?Op=Add", browser.Page)
      ' The example.net administrator sees that postoffice's sales mailbox but gets no Add link
      ' there.
      browser = Site.SignedIn("admin@example.net", "admin1")
      Assert.Contains("Name=sales", browser.Page)
      Assert.DoesNotContain("MailboxDetails.aspx?Op=Add", browser.Page)
   End Sub

   <Fact>
   Public Sub CreatedMailboxIsListedAndSignsIn()
      Dim browser As Browser = Created("created", "start1")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
      ' The trailing quote pins the whole name, so a longer name beginning with "created" could
      ' not satisfy the check.
      Assert.Contains("Name=created'", browser.Page)
      ' The new mailbox signs in with its password, and the page it reaches says it has no
      ' administration privileges.
      Assert.Contains("You do not have administration privileges.", Site.SignedIn("created@example.com", "start1").Page)
   End Sub

   <Fact>
   Public Sub CreationFailuresShowTheirMessages()
      Assert.Contains("User exists", Created("user", "start1").Page)
      Assert.Contains("Invalid mailbox name", Created("new box", "start1").Page)
      Assert.Contains("Password does not satisfy policy", Created("refused", "abc").Page)
      Assert.Contains("Password contains invalid characters.", Created("refused", "ab cdef").Page)
      ' These last cases expect the form's own messages rather than messages tied to Create's
      ' codes.
      Assert.Contains("The passwords do not match.", Created("refused", "start1", "start2").Page)
      Dim browser As Browser = Created("", "")
      Assert.Contains("Mailbox name is required.", browser.Page)
      Assert.Contains("Password is required.", browser.Page)
      ' None of the failed attempts may leave a mailbox named refused in the list.
      Assert.DoesNotContain("Name=refused'", Site.SignedIn("admin@example.com", "admin1").Page)
   End Sub

   <Fact>
   Public Sub DetailsDisableAndEnableTheMailbox()
      Dim browser As Browser = Created("toggled", "start1")
      browser.Get("MailboxDetails.aspx?Name=toggled")
      ' A new mailbox starts enabled, so its details page has no checked box.
      Assert.DoesNotContain("checked=""checked""", browser.Page)
      ' Posting the box as "on" disables the mailbox, and its sign-in then reports the account as
      ' disabled.
      browser.Post("SaveButton", "DisabledCheckBox", "on")
      browser.Get("MailboxDetails.aspx?Name=toggled")
      Assert.Contains("checked=""checked""", browser.Page)
      Assert.Contains("Your account has been disabled.", Site.SignedIn("toggled@example.com", "start1").Page)
      ' Posting without the field enables the mailbox again, since a browser sends nothing for an
      ' unchecked box.
      browser.Post("SaveButton")
      browser.Get("MailboxDetails.aspx?Name=toggled")
      Assert.DoesNotContain("checked=""checked""", browser.Page)
      ' Asking for a mailbox that does not exist sends the browser back to the list.
      browser.Get("MailboxDetails.aspx?Name=nobody")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
   End Sub

   <Fact>
   Public Sub DetailsAreReadOnlyWhereTheMailboxesCannotBeEdited()
      ' example.net's mailboxes cannot be edited, so the details form is rendered disabled, with
      ' no save button, delete link or password field.
      Dim browser As Browser = Site.SignedIn("admin@example.net", "admin1")
      browser.Get("MailboxDetails.aspx?Name=sales")
      Assert.Contains("disabled=""disabled""", browser.Page)
      Assert.DoesNotContain("$SaveButton", browser.Page)
      Assert.DoesNotContain("DeleteButton", browser.Page)
      Assert.DoesNotContain("$Password", browser.Page)
      ' Requesting the delete address directly must not remove the mailbox either; the list still
      ' shows sales afterwards.
      browser.Get("MailboxDetails.aspx?Name=sales&Op=Del")
      browser.Get("Mailboxes.aspx")
      Assert.Contains("Name=sales", browser.Page)
   End Sub

   <Fact>
   Public Sub PasswordChangesWithinThePolicy()
      Dim browser As Browser = Created("renamed", "start1")
      browser.Get("MailboxDetails.aspx?Name=renamed")
      ' A refused change keeps the browser on the details page, so the following posts go to the
      ' same form. The length check and the character check each give their own message.
      browser.Post("SaveButton", "Password", "abc", "PasswordConfirmation", "abc")
      Assert.Contains("Password does not satisfy policy.", browser.Page)
      browser.Post("SaveButton", "Password", "ab cdef", "PasswordConfirmation", "ab cdef")
      Assert.Contains("Password contains invalid characters.", browser.Page)
      browser.Post("SaveButton", "Password", "second2", "PasswordConfirmation", "second2")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
      ' Once the change succeeds, the old password fails and the new one reaches the home page.
      Assert.Contains("Authentication failed.", Site.SignedIn("renamed@example.com", "start1").Page)
      Assert.Equal("/Default.aspx", Site.SignedIn("renamed@example.com", "second2").Path)
   End Sub

   <Fact>
   Public Sub DeleteConfirmsThenRemovesTheMailbox()
      Dim browser As Browser = Created("removed", "start1")
      browser.Get("MailboxDetails.aspx?Name=removed")
      ' The Delete link only targets the dialog's anchor; the mailbox is removed only when the
      ' dialog's Confirm address is requested.
      Assert.Contains("href=""#ConfirmDeletion"">Delete</a>", browser.Page)
      ' The & in the confirm address appears as &amp; because the dialog attribute-encodes it. The
      ' pattern's dots do not match a line break, so the div and the Confirm link must be rendered
      ' on one line.
      Assert.Matches("<div id=""ConfirmDeletion"" class=""dialog"">.*<a href=""\?Name=removed&amp;Op=Del"">Confirm</a>", browser.Page)
      browser.Get("MailboxDetails.aspx?Name=removed&Op=Del")
      Assert.Equal("/Mailboxes.aspx", browser.Path)
      Assert.DoesNotContain("Name=removed'", browser.Page)
      ' Sign-in fails afterwards because the login goes with the mailbox.
      Assert.Contains("Authentication failed.", Site.SignedIn("removed@example.com", "start1").Page)
   End Sub
End Class
