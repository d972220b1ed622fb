Option Strict On
Option Explicit On

Imports CylaTia.Clients.Web

Public Class MobileWebAdminPage
    Inherits CylaTia.Web.UI.MobileMasterPage

    ''' <summary>
    ''' Uses the session key "AuthenticatedUser", the same key Page reads and writes, so a user
    ''' signed in through a page is visible to this master.
    ''' </summary>
    Public Property AuthenticatedUser() As WebUser
       Get
          Return CType(Me.Session.Item("AuthenticatedUser"), WebUser)
       End Get
       Set(ByVal Value As WebUser)
          Me.Session.Item("AuthenticatedUser") = Value
       End Set
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
       ' SYSADMIN rights show both link containers, ADMIN shows only the admin links, and any
       ' other rights value or no signed-in user hides both.
       Me.SysAdminLinksContainer.Visible = (Not Me.AuthenticatedUser Is Nothing AndAlso Me.AuthenticatedUser.Rights = "SYSADMIN")
       Me.AdminLinksContainer.Visible = (Not Me.AuthenticatedUser Is Nothing AndAlso (Me.AuthenticatedUser.Rights = "SYSADMIN" OrElse Me.AuthenticatedUser.Rights = "ADMIN"))
    End Sub

 End Class
