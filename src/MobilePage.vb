Option Strict On
Option Explicit On

Imports System.Web
Imports CylaTia.Clients.Web

''' <summary>
''' Base page that redirects to Login.aspx during Load when no authenticated user is present, unless
''' the derived page has turned RequiresAuthentication off.
''' </summary>
Public MustInherit Class MobilePage
   Inherits Page


   ''' <summary>
   ''' Defaults to True, so every derived page requires a login unless it sets this to False before
   ''' Load runs.
   ''' </summary>
   Private _RequiresAuthentication As Boolean = True

   Protected Property RequiresAuthentication() As Boolean
      Get
         Return _RequiresAuthentication
      End Get
      Set(ByVal Value As Boolean)
         _RequiresAuthentication = Value
      End Set
   End Property

   Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      If Me.RequiresAuthentication AndAlso Me.AuthenticatedUser Is Nothing Then
         ' Response.Redirect with one argument ends the response, so the rest of the request's
         ' processing does not run.
         Me.Response.Redirect("Login.aspx")
      End If
   End Sub

End Class
