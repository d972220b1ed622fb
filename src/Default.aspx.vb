Imports System.Web.UI
Imports System.Web.UI.WebControls

    
Public Partial Class _Default
    Inherits MobilePage

    ''' <summary>
    ''' The checks run in order, so a disabled account sees only that message even when it also
    ''' lacks admin rights. Only a user who passes all three checks reaches the redirect.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Features As New CylaTia.Features()

        If Not AuthenticatedUser.Enabled Then
            ServiceUnavailableMessage.Text = "Your account has been disabled."
        ElseIf Not Features.WebAdminEnabled(AuthenticatedUser.Postoffice) Then
            ServiceUnavailableMessage.Text = "Web Administration is disabled for your postoffice."
        ElseIf Not AuthenticatedUser.Rights = "SYSADMIN" And Not AuthenticatedUser.Rights = "ADMIN" Then
            ServiceUnavailableMessage.Text = "You do not have administration privileges."
        Else

            Response.Redirect("Mailboxes.aspx")

        End If
    End Sub

End Class
