Imports System.Web.UI.WebControls

Public Class Mailboxes
    Inherits MobilePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Title = String.Format("{0} Mailboxes", AuthenticatedUser.Postoffice)

        ' Overwritten on every load with the current user's postoffice.
        Session("UserPostofficeName") = AuthenticatedUser.Postoffice
        
        Dim Features As New CylaTia.Features()
        ' Add is offered only when CanAddMailbox allows it for this postoffice and rights level.
        AddMailboxButton.Visible = Features.CanAddMailbox(AuthenticatedUser.Postoffice, AuthenticatedUser.Rights)
    End Sub
End Class
