Option Explicit On

Imports System.Web
Imports CylaTia.Administration.Login
Imports CylaTia.Administration

''' <summary>
''' Page base that resolves the current user from the session, from Username/Password request
''' fields, or from a persistent "AuthenticationToken" cookie checked against a token repository; it
''' also checks web.config on load and caches a per-user UTC offset in the session.
''' </summary>
Public Class Page
   Inherits CylaTia.Web.UI.MobilePage

   ''' <summary>
   ''' Cache for the persistent login cookie: filled from the request on first read, or replaced by
   ''' a new cookie when a token is issued.
   ''' </summary>
   Private _PersistentLoginCookie As HttpCookie
   Private ReadOnly _SecurityTokens As WebSecurityTokenRepository = New WebSecurityTokenRepository
   ''' <summary>
   ''' Nullable so the token check runs at most once per page instance; Nothing means it has not
   ''' been checked yet.
   ''' </summary>
   Private _ValidSecurityTokenProvided As Boolean?
   Private _Mailbox As Administration.Mailbox

   ''' <summary>
   ''' Shadows the inherited member. Reading it with an empty session calls Authenticate(), so a
   ''' plain read can sign a user in from request fields or the cookie as a side effect, and it can
   ''' still return Nothing.
   ''' </summary>
   Public Shadows Property AuthenticatedUser() As Web.WebUser
      Get
         If (Me.Session.Item("AuthenticatedUser") Is Nothing) Then
            Me.Authenticate()
         End If
         Return CType(Me.Session.Item("AuthenticatedUser"), Web.WebUser)
      End Get
      Set(ByVal Value As Web.WebUser)
         Me.Session.Item("AuthenticatedUser") = Value
      End Set
   End Property

   ''' <summary>
   ''' Looks up the login record and returns InvalidCredentials when the lookup fails, the password
   ''' differs or the country is denied. It returns TwoFactorCredentialsRequired when a second
   ''' factor is needed. Otherwise it stores a new WebUser in the session and returns Authenticated.
   ''' </summary>
   Private Function AuthenticateUser( _
         ByVal Username As String, _
         Optional ByVal Password As String = "", _
         Optional ByVal ValidatePassword As Boolean = True, _
         Optional ByVal Key As String = "") As AuthResult

      Dim _result As AuthResult = AuthResult.InvalidCredentials
      ' Test the credentials
      Dim Login As Login = New Login
      Login.UserName = Username
      Login.Password = Password
      Login.Description = ""
      Login.Account = ""
      Login.Rights = ""
      Login.Status = -1

      ' Only a result of 1 counts as a found login; any other value falls through to
      ' InvalidCredentials.
      If Login.GetLogin() = 1 Then
         ' compare with the actual password stored
         If ((ValidatePassword) AndAlso (Password <> Login.Password)) Then
            Return AuthResult.InvalidCredentials
         End If

         ' Before we allow a login by an authentication key, pull the country code and validate it
         ' Get the users country... 
         Dim sCountryCode As String
         ' The mailbox is the text before the first "@", and a name without "@" is used whole; for
         ' example "sales@po1" gives "sales".
         Dim sMailbox As String = Login.UserName.Split("@")(0)
         ' The forwarded-for header is preferred over REMOTE_ADDR, and its value is passed on
         ' unchanged.
         Dim sClientIP As String = Me.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

         If String.IsNullOrEmpty(sClientIP) Then
            sClientIP = Me.Request.ServerVariables("REMOTE_ADDR")
         End If

         If (Not (String.IsNullOrEmpty(sClientIP))) Then
            ' The country code is cached in the session. If no client address is found, an earlier
            ' session value stays and is still used in the check below.
            Session("Country_Code") = Administration.SystemOption.GetCountryCodeByIPAddress(sClientIP)
         End If

         If (Not (String.IsNullOrEmpty(CType(Session("Country_Code"), String)))) Then
            sCountryCode = CType(Session("Country_Code"), String)

            ' A result of 0 means the region is denied, so an audit entry is written and the login
            ' is refused. With no country code known, this check is skipped.
            If (SystemOption.CountryIsPermitted(sCountryCode, Login.Account, sMailbox, "Login") = 0) Then
               Dim sAuditText As String
               sAuditText = "WEBADMIN LOGIN-Access from this region is denied. ClientIP=" & sClientIP & ", Country=" & Session("Country_Code")

               AuditEntry(27, Login.Account, sMailbox, sAuditText, 5, 2)

               Return AuthResult.InvalidCredentials
            End If
         End If

         ' This call receives REMOTE_ADDR directly, not the forwarded address chosen above.
         If Administration.Login.RequireTwoFactorKey(sMailbox, Login.Account, Key, Session("Country_Code"), Request.ServerVariables("REMOTE_ADDR")) Then
               Return AuthResult.TwoFactorCredentialsRequired
         End If

         ' The setter stores the user in the session. Each following line reads through the
         ' getter, which now finds that entry, so Authenticate is not entered again.
         Me.AuthenticatedUser = New Web.WebUser()

         Me.AuthenticatedUser.Credentials.UserName = Username
         ' The stored password comes from the login record, not from the caller; on the cookie
         ' path no password was supplied at all.
         Me.AuthenticatedUser.Credentials.Password = Login.Password
         Me.AuthenticatedUser.Postoffice = Login.Account
         Me.AuthenticatedUser.Mailbox = sMailbox
         ' Enabled only when Status is exactly 1.
         Me.AuthenticatedUser.Enabled = (Login.Status = 1)
         Me.AuthenticatedUser.Rights = Login.Rights

         _result = AuthResult.Authenticated
      End If

      Return _result
   End Function

   ''' <summary>
   ''' Both values must be non-empty, otherwise the result is InvalidCredentials without any lookup;
   ''' the non-short-circuit And only evaluates two plain checks.
   ''' </summary>
   Public Function Authenticate(ByVal Username As String, ByVal Password As String, Optional ByVal Key As String = "") As AuthResult

      Dim _result As AuthResult = AuthResult.InvalidCredentials

      If Not String.IsNullOrEmpty(Username) And _
            Not String.IsNullOrEmpty(Password) Then
         _result = Me.AuthenticateUser(Username, Password, Key:=Key)
      End If

      Return _result
   End Function

   ''' <summary>
   ''' Request fields are tried first; the cookie is tried only when no Username/Password pair is in
   ''' the request. If neither path applies, the result is InvalidCredentials.
   ''' </summary>
   Public Function Authenticate() As AuthResult
      Dim _result As AuthResult = AuthResult.InvalidCredentials
      Dim _credentials As System.Net.NetworkCredential

      ' Try to use Token from request.
      _credentials = CredentialsFromRequest()
      If _credentials IsNot Nothing Then
         _result = Me.Authenticate(_credentials.UserName, _credentials.Password)
         ' The cookie is issued only when the PersistentLogin field is "on" and the And of that
         ' flag with the result's numeric value is nonzero.
         If _result And LoginPersistenceRequested Then
            Dim _mailboxName As String = String.Empty
            Dim _postoffice As String = String.Empty
            ' "box@po" splits into mailbox and postoffice. A name without "@" takes the registry
            ' default account as its postoffice, which is the same rule
            ' PersistentLoginUsernameMatchesToken applies when the cookie comes back.
            If _credentials.UserName.Contains("@") Then
               Dim _unpackedUsername() As String = _credentials.UserName.Split("@".ToCharArray())
               _mailboxName = _unpackedUsername(0)
               _postoffice = _unpackedUsername(1)
            Else
               _mailboxName = _credentials.UserName
               _postoffice = RegistryAccess.GetRegistryString("SOFTWARE\CylaTia\CylaTia\Providers\Authentication", "Default Account", "")
            End If
            Me.PersistLogin(_credentials.UserName, _postoffice, _mailboxName)
         End If

      ElseIf Me.ValidSecurityTokenProvided AndAlso Me.PersistentLoginUsernameMatchesToken() Then
         ' Attempt to retreive username from security token
         _result = Me.AuthenticateUser(Me.PersistentLoginCookie("Username"), ValidatePassword:=False)
      End If

      Return _result
   End Function

   ''' <summary>
   ''' True only for the exact value "on", which is what an HTML checkbox sends when ticked;
   ''' Request.Item searches the query string, form, cookies and server variables.
   ''' </summary>
   Protected ReadOnly Property LoginPersistenceRequested() As Boolean
      Get
         Return Me.Request.Item("PersistentLogin") = "on"
      End Get
   End Property

   ''' <summary>
   ''' The getter reads the request cookie once and can return Nothing when it is absent. The setter
   ''' also adds the cookie to the response, so later changes to its Values or Expires go out to the
   ''' client.
   ''' </summary>
   Private Property PersistentLoginCookie() As HttpCookie
      Get
         If _PersistentLoginCookie Is Nothing Then
            _PersistentLoginCookie = Me.Request.Cookies("AuthenticationToken")
         End If
         Return _PersistentLoginCookie
      End Get
      Set(ByVal value As HttpCookie)
         _PersistentLoginCookie = value

         Me.Response.Cookies.Add(_PersistentLoginCookie)
      End Set
   End Property

   ''' <summary>
   ''' Replaces any cookie read from the request, so later reads in this request see the new, empty
   ''' cookie.
   ''' </summary>
   Private Sub CreateNewAuthenticationToken()
      Me.PersistentLoginCookie = New HttpCookie("AuthenticationToken")
   End Sub

   ''' <summary>
   ''' The token is validated against Mailbox/Postoffice, but login uses Username, so this ties them
   ''' together. For example, "sales@po1" matches Mailbox "sales" with Postoffice "po1", ignoring
   ''' case. A bare "sales" also needs Postoffice to equal the registry default account. An empty
   ''' Username or Mailbox fails.
   ''' </summary>
   Private Function PersistentLoginUsernameMatchesToken() As Boolean
      Dim _username As String = Me.PersistentLoginCookie("Username")
      Dim _mailboxName As String = Me.PersistentLoginCookie("Mailbox")
      Dim _postoffice As String = Me.PersistentLoginCookie("Postoffice")
      If String.IsNullOrEmpty(_username) OrElse String.IsNullOrEmpty(_mailboxName) Then
         Return False
      End If
      If _username.Contains("@") Then
         Return String.Equals(_username, _mailboxName & "@" & _postoffice, StringComparison.OrdinalIgnoreCase)
      End If
      Return String.Equals(_username, _mailboxName, StringComparison.OrdinalIgnoreCase) AndAlso _
         String.Equals(_postoffice, RegistryAccess.GetRegistryString("SOFTWARE\CylaTia\CylaTia\Providers\Authentication", "Default Account", ""), StringComparison.OrdinalIgnoreCase)
   End Function


   ''' <summary>
   ''' Returns Nothing unless both fields are non-empty, which sends Authenticate() on to the cookie
   ''' path.
   ''' </summary>
   Private Function CredentialsFromRequest() As System.Net.NetworkCredential
      ' Try to extract username and password from request
      'NOTE: These should be the only two parameters used in a request.  Otherwise
      ' we begin to get ambiguous.
      Dim _credentials As System.Net.NetworkCredential = Nothing
      If Not String.IsNullOrEmpty(Me.Request.Item("Username")) And _
         Not String.IsNullOrEmpty(Me.Request.Item("Password")) Then
         _credentials = New System.Net.NetworkCredential(Me.Request.Item("Username"), Me.Request.Item("Password"))
      End If
      Return _credentials

   End Function

   Private ReadOnly Property SecurityTokens() As WebSecurityTokenRepository
      Get
         Return _SecurityTokens
      End Get
   End Property

   ''' <summary>
   ''' Missing cookie gives False. Otherwise the token, Mailbox and Postoffice from the cookie, plus
   ''' the client host address, go to the repository; a failed check sets the cookie's expiry to
   ''' now.
   ''' </summary>
   Public ReadOnly Property ValidSecurityTokenProvided() As Boolean
      Get
         If Not _ValidSecurityTokenProvided.HasValue Then
            _ValidSecurityTokenProvided = False
            If Me.PersistentLoginCookie IsNot Nothing Then
               _ValidSecurityTokenProvided = Me.SecurityTokens.ValidateToken(Me.PersistentLoginCookie("Token"), _
                                                                             Me.PersistentLoginCookie("Mailbox"), _
                                                                             Me.PersistentLoginCookie("Postoffice"), _
                                                                             Me.Request.UserHostAddress)
               If Not _ValidSecurityTokenProvided Then
                  Me.PersistentLoginCookie.Expires = Date.Now
               End If
            End If
         End If
         Return CBool(_ValidSecurityTokenProvided)
      End Get
   End Property


   ''' <summary>
   ''' Order matters: CreateNewAuthenticationToken runs first, so the values land in the new cookie
   ''' that is already added to the response. The cookie expires 14 days from now.
   ''' </summary>
   Protected Sub PersistLogin(ByVal Username As String, ByVal Postoffice As String, ByVal Mailbox As String)
      Me.CreateNewAuthenticationToken()
      Me.PersistentLoginCookie.Values.Add("Username", Username)
      Me.PersistentLoginCookie.Values.Add("Postoffice", Postoffice)
      Me.PersistentLoginCookie.Values.Add("Mailbox", Mailbox)
      ' The token is issued for the same mailbox, postoffice and host address that ValidateToken
      ' later receives, so the check depends on the client address staying the same.
      Me.PersistentLoginCookie.Values.Add("Token", Me.SecurityTokens.IssueToken(Mailbox, _
                                                                                   Postoffice, _
                                                                                   Me.Request.UserHostAddress))


      Me.PersistentLoginCookie.Expires = Date.Now.AddDays(14)
   End Sub

   ''' <summary>
   ''' Removes the token from the repository and sets the cookie's expiry to now; it does nothing
   ''' when there is no cookie.
   ''' </summary>
   Protected Sub DiscardSecurityToken()
      If Me.PersistentLoginCookie IsNot Nothing Then
         Me.SecurityTokens.DiscardToken(Me.PersistentLoginCookie("Token"), _
                                        Me.PersistentLoginCookie("Mailbox"), _
                                        Me.PersistentLoginCookie("Postoffice"))
         Me.PersistentLoginCookie.Expires = Date.Now

      End If
   End Sub


   ''' <summary>
   ''' The token is discarded first, then the session user is cleared. With the session empty, the
   ''' next read of AuthenticatedUser tries Authenticate() again.
   ''' </summary>
   Public Sub Logoff()
      Me.DiscardSecurityToken()

      Me.AuthenticatedUser = Nothing
   End Sub

   ''' <summary>
   ''' The request's Host header value.
   ''' </summary>
   Protected ReadOnly Property SiteName() As String
      Get
         Return Me.Request.ServerVariables.Item("HTTP_HOST")
      End Get
   End Property

   ''' <summary>
   ''' Built once per page instance from the current user, so it requires a signed-in user; with
   ''' none, the AuthenticatedUser read returns Nothing.
   ''' </summary>
   Protected ReadOnly Property Mailbox As Administration.Mailbox
      Get
         If _Mailbox Is Nothing Then
            _Mailbox = New Administration.Mailbox
            _Mailbox.Postoffice = Me.AuthenticatedUser.Postoffice
            _Mailbox.MailboxName = Me.AuthenticatedUser.Mailbox
         End If

         Return _Mailbox
      End Get
   End Property

   ''' <summary>
   ''' Minutes west of UTC, cached in the session under "Offset". With no cached value and no user,
   ''' the conversion of Nothing returns 0.
   ''' </summary>
   Public Property UserUtcOffset() As Integer
      Get
         If Session.Item("Offset") Is Nothing AndAlso Me.AuthenticatedUser IsNot Nothing Then
            Dim _userMailbox As New Administration.Mailbox
            _userMailbox.Postoffice = Me.AuthenticatedUser.Postoffice
            _userMailbox.MailboxName = Me.AuthenticatedUser.Mailbox

            Dim tz As String = _userMailbox.GetTimeZone()
            If String.IsNullOrEmpty(tz) Then
               ' Falls back to the server's zone with the sign flipped; for example, a server at
               ' UTC+1 gives -60.
               Session.Item("Offset") = -1 * System.TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now.ToUniversalTime()).TotalMinutes
            Else
               Session.Item("Offset") = _userMailbox.GetGMTAdjustment(tz)
            End If
         End If

         Return CType(Session("Offset"), Integer)
      End Get
      Set(ByVal Value As Integer)
         ' Values not in the table keep the server's standard zone name, for example 450.
         Dim _tz As String = TimeZone.CurrentTimeZone.StandardName

         ' Maps minutes west of UTC to Windows time zone IDs; for example, 480 is "Pacific
         ' Standard Time", which is UTC-8.
         Select Case Value

            Case 720 : _tz = "Dateline Standard Time"
            Case 660 : _tz = "Samoa Standard Time"
            Case 600 : _tz = "Hawaiian Standard Time"
            Case 540 : _tz = "Alaskan Standard Time"
            Case 480 : _tz = "Pacific Standard Time"
            Case 420 : _tz = "US Mountain Standard Time"
            Case 360 : _tz = "Central America Standard Time"
            Case 300 : _tz = "SA Pacific Standard Time"
            Case 240 : _tz = "Atlantic Standard Time"
            Case 210 : _tz = "Newfoundland Standard Time"
            Case 180 : _tz = "E. South America Standard Time"
            Case 120 : _tz = "Mid-Atlantic Standard Time"
            Case 60 : _tz = "Azores Standard Time"
            Case 0 : _tz = "Greenwich Standard Time"
            Case -60 : _tz = "W. Europe Standard Time"
            Case -120 : _tz = "GTB Standard Time"
            Case -180 : _tz = "Arabic Standard Time"
            Case -210 : _tz = "Iran Standard Time"
            Case -240 : _tz = "Arabian Standard Time"
            Case -270 : _tz = "Afghanistan Standard Time"
            Case -300 : _tz = "Ekaterinburg Standard Time"
            Case -330 : _tz = "India Standard Time"
            Case -345 : _tz = "Nepal Standard Time"
            Case -360 : _tz = "N. Central Asia Standard Time"
            Case -390 : _tz = "Myanmar Standard Time"
            Case -420 : _tz = "SE Asia Standard Time"
            Case -480 : _tz = "China Standard Time"
            Case -540 : _tz = "Tokyo Standard Time"
            Case -570 : _tz = "Cen. Australia Standard Time"
            Case -600 : _tz = "E. Australia Standard Time"
            Case -660 : _tz = "Central Pacific Standard Time"
            Case -720 : _tz = "New Zealand Standard Time"
            Case -780 : _tz = "Tonga Standard Time"

         End Select

         ' Requires a signed-in user. The zone is saved to the mailbox, and the session then
         ' caches the adjustment the mailbox computes for it, not Value itself.
         Dim _userMailbox As New Administration.Mailbox
         _userMailbox.Postoffice = Me.AuthenticatedUser.Postoffice
         _userMailbox.MailboxName = Me.AuthenticatedUser.Mailbox
         _userMailbox.SetTimeZone(_tz)
         Session.Item("Offset") = _userMailbox.GetGMTAdjustment(_tz)
      End Set
   End Property

   ''' <summary>
   ''' Checks that system.web/pages/controls registers every namespace listed in the dictionary. If
   ''' any is missing, it writes setup instructions and ends the response; otherwise it disables
   ''' caching.
   ''' </summary>
   Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' TryCast yields Nothing when the section is missing or of another type, and then every
      ' entry stays False.
      Dim _pagesSection As System.Web.Configuration.PagesSection = TryCast(System.Web.Configuration.WebConfigurationManager.GetSection("system.web/pages"), System.Web.Configuration.PagesSection)
      Dim _wasFound As New Dictionary(Of String, Boolean)
      _wasFound.Add("System.Web.UI.WebControls", False)
      If _pagesSection IsNot Nothing Then
         For Each _tagprefix As System.Web.Configuration.TagPrefixInfo In _pagesSection.Controls
            If _wasFound.ContainsKey(_tagprefix.Namespace) Then
               _wasFound.Item(_tagprefix.Namespace) = True
            End If
         Next
      End If
      Dim _allNamespacesFound As Boolean = True
      For Each _found As Boolean In _wasFound.Values
         ' One unfound namespace makes the combined flag False.
         _allNamespacesFound = _allNamespacesFound And _found
      Next
      If Not _allNamespacesFound Then
         Me.Response.Write("<h1>Mobile WebAdmin Not Configured Correctly</h1>")
         Me.Response.Write("<p>Mobile WebAdmin requires .NET 3.5. If you don't want to use MobileWebAdmin, you should disable it in the MMC. Otherwise, you should install .NET 3.5, and add the following to the web.config:</p>")
         Me.Response.Write("<pre>")
         Me.Response.Write("&lt;configuration&gt;" & vbNewLine)
         Me.Response.Write("  &lt;system.web&gt;" & vbNewLine)
         Me.Response.Write("    &lt;pages&gt;" & vbNewLine)
         Me.Response.Write("      &lt;controls&gt;" & vbNewLine)
         Me.Response.Write("        &lt;add tagPrefix=""asp"" namespace=""System.Web.UI.WebControls"" assembly=""System.Web.Extensions, Version=3.5.0.0, Culture=neutral, PublicKeyToken=31BF3856AD364E35""/&gt;" & vbNewLine)
         Me.Response.Write("      &lt;/controls&gt;" & vbNewLine)
         Me.Response.Write("    &lt;/pages&gt;" & vbNewLine)
         Me.Response.Write("  &lt;/system.web&gt;" & vbNewLine)
         Me.Response.Write("&lt;/configuration&gt;" & vbNewLine)
         Me.Response.Write("</pre>")
         Me.Response.End()
      End If
      With Response
         ' NoCache keeps pages that depend on the signed-in user from being served from caches.
         .Cache.SetCacheability(HttpCacheability.NoCache)
      End With
   End Sub

End Class
