Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Public Class LoginPage
    Inherits Page

    Public ReadOnly Property LoggingOut() As Boolean
        Get
            ' True only when a Logout value of exactly "1" is found in any collection that
            ' Request() searches. A missing value compares as not equal, so the result is False.
            Return Request("Logout") = "1"
        End Get
    End Property

    Public ReadOnly Property iPhoneClient() As Boolean
        Get
            ' Matches the text anywhere in the user agent, ignoring case, so an agent string
            ' containing "ipad" also counts. A request with no user agent header yields False
            ' instead of throwing.
            Return Not Request.UserAgent Is Nothing _
                AndAlso (Request.UserAgent.IndexOf("iPhone", StringComparison.OrdinalIgnoreCase) >= 0 _
                        OrElse Request.UserAgent.IndexOf("iPad", StringComparison.OrdinalIgnoreCase) >= 0)

        End Get
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' AddShortcut writes the payload and ends the response, so the rest of Page_Load never
        ' runs for that request.
        If Request("AddShortcut") = "1" Then
            AddShortcut()
        End If

        ' The key field and its validator are reset on every load. Login_Click turns them back on
        ' only when Authenticate asks for a second factor, so an ordinary login never requires a
        ' key.
        Key.Visible = False
        KeyIsRequired.Enabled = False

        If LoggingOut Then
            Logoff()
            Feedback.Text = "Logged out."
            Feedback.Visible = True
        End If
    End Sub

#Region " Login handler "
    Private Sub Login_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Login.Click
        ' Authenticate is tried only after the validators pass. Key.Text is passed even when the
        ' key field was hidden.
        If Page.IsValid Then
            Select Case Authenticate(Username.Text, Password.Text, Key.Text)
                Case Administration.Login.AuthResult.Authenticated

                    ' This reads AuthenticatedUser straight after Authenticate reports success, to
                    ' store the postoffice and mailbox with the username.
                    If PersistentLogin.Checked Then
                        PersistLogin(Username.Text, AuthenticatedUser.Postoffice, AuthenticatedUser.Mailbox)
                    Else
                        DiscardSecurityToken()
                    End If

                    Response.Redirect("Default.aspx")

                Case Administration.Login.AuthResult.TwoFactorCredentialsRequired
                    ' The form comes back with the key field shown and required, and the user
                    ' submits it again with all three values.
                    Key.Visible = True
                    KeyIsRequired.Enabled = True

                Case Else
                    ' Every other result, including any not named here, gets the same generic
                    ' message.
                    Feedback.Text = "Authentication failed."
                    Feedback.Visible = True
            End Select
        End If
    End Sub

#End Region 

#Region " Add Shortcut handler "
    Private Sub AddShortcut()
        Response.Clear()
        Response.ContentType = "text/xml"
        ' The payload is sent as an XML attachment named payload.mobileconfig, so the client
        ' receives a configuration file rather than an HTML page.
        Response.AddHeader("Content-Disposition", "attachment; filename=""payload.mobileconfig""")
        Response.Write(ShortcutPayload)
        ' Ending the response stops page processing, so no page markup is appended after the
        ' payload.
        Response.End()
    End Sub

    Public ReadOnly Property CanAddShortcut() As Boolean
        Get
            ' False when either template file is missing, because ShortcutPayload then stays
            ' Nothing.
            Return Not String.IsNullOrEmpty(ShortcutPayload)
        End Get
    End Property

    ''' <summary>
    ''' Cached for the life of this page instance. An empty result is not cached, so each read
    ''' retries the file lookup.
    ''' </summary>
    Private _ShortcutPayload As String
    Private ReadOnly Property ShortcutPayload() As String
        Get
            If String.IsNullOrEmpty(_ShortcutPayload) Then
                ' The templates live under the mail configuration directory. For example, a
                ' directory of D:\Mail gives D:\Mail\iPhoneConfig\Templates.
                Dim Directory As New DirectoryInfo(String.Format("{0}\iPhoneConfig\Templates", CylaTia.Administration.modConfig.GetMailConfigDirectory("")))
                Dim ConfigTemplate As New FileInfo(String.Format("{0}\doc.txt", Directory.FullName))
                Dim ProtocolsTemplate As New FileInfo(String.Format("{0}\Admin\MobileWebAdmin\template.txt", Directory.FullName))

                ' Both templates must exist; otherwise the property returns Nothing and
                ' CanAddShortcut is False.
                If ConfigTemplate.Exists AndAlso ProtocolsTemplate.Exists Then
                    ' The protocols template, with its protocol="MobileWebAdmin" attribute text
                    ' removed, replaces the {Protocols} placeholder in the main template.
                    _ShortcutPayload = File.ReadAllText(ConfigTemplate.FullName).Replace("{Protocols}", File.ReadAllText(ProtocolsTemplate.FullName).Replace(" protocol=""MobileWebAdmin""", String.Empty))
                    ' The shortcut URL is this page's own URL without the flag, so
                    ' .../Login.aspx?AddShortcut=1 becomes .../Login.aspx. Only the exact text
                    ' ?AddShortcut=1 or &AddShortcut=1 is removed.
                    _ShortcutPayload = _ShortcutPayload.Replace("{MobileWebAdminURL}", Request.Url.ToString().Replace("?AddShortcut=1", String.Empty).Replace("&AddShortcut=1", String.Empty))
                    ' The remaining placeholders get fixed text, not any user's details.
                    _ShortcutPayload = _ShortcutPayload.Replace("{Postoffice}", "Postoffice")
                    _ShortcutPayload = _ShortcutPayload.Replace("{Mailbox}", "CylaTia Administrator")
                    _ShortcutPayload = _ShortcutPayload.Replace("{DisplayName}", "CylaTia Administrator")
                End If
            End If

            Return _ShortcutPayload
        End Get
    End Property
#End Region 
End Class
