Option Strict On
Option Explicit On

Partial Public Class SystemMessages

    '''<summary>
    '''SystemMessagesList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SystemMessagesList As Global.System.Web.UI.WebControls.ListView

    '''<summary>
    '''SystemMessagesSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SystemMessagesSource As Global.System.Web.UI.WebControls.ObjectDataSource
End Class
