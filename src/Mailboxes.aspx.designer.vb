Option Strict On
Option Explicit On


Partial Public Class Mailboxes

    '''<summary>
    '''MailboxesList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MailboxesList As Global.System.Web.UI.WebControls.ListView

    '''<summary>
    '''MailboxesSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MailboxesSource As Global.System.Web.UI.WebControls.ObjectDataSource

    '''<summary>
    '''AddMailboxButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddMailboxButton As Global.System.Web.UI.WebControls.PlaceHolder
End Class
