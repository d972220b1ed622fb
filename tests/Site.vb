Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

' The site started as the README starts it, on a free port with a fresh copy of the sample data;
' the start script's temporary folder, data included, is made inside this site's own Folder.
Public Class Site
   Implements IDisposable

   ''' <summary>
   ''' Goes four folders up from the test binary folder to reach the repository root, where start.sh
   ''' is expected.
   ''' </summary>
   Public Shared ReadOnly Repository As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
   ''' <summary>
   ''' A new temporary folder is made for each Site and deleted with everything in it by Dispose.
   ''' </summary>
   Public ReadOnly Folder As String = Directory.CreateTempSubdirectory().FullName
   Public ReadOnly Address As Uri
   Private ReadOnly Server As Process

   Public Sub New()
      Me.New(Nothing)
   End Sub

   Friend Sub New(ByVal webRoot As String)
      ' Binding to port 0 lets the operating system choose an unused port, which is read back and
      ' then released so the server can bind it.
      Dim listener As New TcpListener(IPAddress.Loopback, 0)
      listener.Start()
      Address = New Uri($"http://127.0.0.1:{CType(listener.LocalEndpoint, IPEndPoint).Port}/")
      listener.Stop()
      ' setsid runs bash in a new process group whose ID is the process ID, so Dispose can signal
      ' the script and all its children together.
      Dim start As New ProcessStartInfo("setsid", {"bash", Path.Combine(Repository, "start.sh")})
      If webRoot IsNot Nothing Then start.ArgumentList.Add(webRoot)
      start.Environment("PORT") = Address.Port.ToString()
      ' The script's temporary files land inside Folder, which is why DataFolder searches there.
      start.Environment("TMPDIR") = Folder
      Server = Process.Start(start)
      Using client As New HttpClient()
         ' Polls up to 300 times, 500 ms apart, for about 150 seconds plus request time; a refused
         ' connection surfaces through Result as an AggregateException and is ignored.
         For attempt As Integer = 1 To 300
            Try
               If client.GetAsync(New Uri(Address, "Skin/Styles.css")).Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(500)
         Next
      End Using
      Throw New TimeoutException("The site did not start.")
   End Sub

   Public ReadOnly Property DataFolder() As String
      Get
         ' Single throws unless exactly one folder named data exists anywhere under Folder.
         Return Directory.GetDirectories(Folder, "data", SearchOption.AllDirectories).Single()
      End Get
   End Property

   ' A browser that has signed in on Login.aspx.
   Public Function SignedIn(ByVal userName As String, ByVal password As String) As Browser
      Dim browser As New Browser(Address)
      browser.Get("Login.aspx")
      ' Post needs the page loaded by Get to find the hidden fields and the full field names.
      browser.Post("Login", "Username", userName, "Password", password)
      Return browser
   End Function

   Public Sub Dispose() Implements IDisposable.Dispose
      ' The minus before the ID makes kill signal the whole process group; the -- keeps that
      ' negative number from being read as an option.
      Process.Start("kill", {"-TERM", "--", "-" & Server.Id}).WaitForExit()
      Server.WaitForExit()
      Directory.Delete(Folder, True)
   End Sub
End Class

''' <summary>
''' xUnit shares one Site among every test class in the "Site" collection and disposes it after they
''' finish.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
   Implements ICollectionFixture(Of Site)
End Class

' Reads pages and posts their forms back as a browser does, keeping cookies and the current address.
Public Class Browser
   Public ReadOnly Cookies As New CookieContainer
   Public ReadOnly Client As HttpClient
   Public Property Page As String
   Public Property Address As Uri
   Public Property Headers As Headers.HttpContentHeaders

   Public Sub New(ByVal baseAddress As Uri, Optional ByVal userAgent As String = "Mozilla/5.0")
      Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies}) With {.BaseAddress = baseAddress, .Timeout = TimeSpan.FromMinutes(5)}
      Client.DefaultRequestHeaders.UserAgent.ParseAdd(userAgent)
   End Sub

   Public Sub [Get](ByVal path As String)
      Keep(Client.GetAsync(path).Result)
   End Sub

   ' Posts the form with its hidden fields, the given pairs of control ID and value, and the button.
   Public Sub Post(ByVal button As String, ParamArray ByVal fields() As String)
      Dim form As New Dictionary(Of String, String)
      ' Matches only inputs whose attributes appear in the order type, name, id, value.
      For Each hidden As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
         form(hidden.Groups(1).Value) = WebUtility.HtmlDecode(hidden.Groups(2).Value)
      Next
      ' The button's own ID is sent as its value.
      form(FieldName(button)) = button
      ' fields must hold ID and value pairs, so its length must be even.
      For i As Integer = 0 To fields.Length - 1 Step 2
         form(FieldName(fields(i))) = fields(i + 1)
      Next
      ' Posts back to the current page, not the base address.
      Keep(Client.PostAsync(Address, New FormUrlEncodedContent(form)).Result)
   End Sub

   Private Function FieldName(ByVal id As String) As String
      ' Returns the first name ending in "$" and the ID, or an empty string when none matches.
      Return Regex.Match(Page, "name=""([^""]*\$" & id & ")""").Groups(1).Value
   End Function

   Private Sub Keep(ByVal response As HttpResponseMessage)
      Page = response.Content.ReadAsStringAsync().Result
      ' After redirects, RequestUri is the final page address.
      Address = response.RequestMessage.RequestUri
      Headers = response.Content.Headers
      ' Page is stored first so that a failing assertion shows the page body.
      Assert.True(response.IsSuccessStatusCode, Page)
   End Sub

   Public ReadOnly Property Path() As String
      Get
         Return Address.PathAndQuery
      End Get
   End Property

   Public ReadOnly Property Cookie(ByVal name As String) As String
      Get
         ' Yields Nothing when no cookie of that name is stored for the base address.
         Return Cookies.GetCookies(Client.BaseAddress)(name)?.Value
      End Get
   End Property
End Class
