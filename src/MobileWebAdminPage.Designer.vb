Option Strict On
Option Explicit On

Partial Public Class MobileWebAdminPage

   '''<summary>
   '''SysAdminLinksContainer control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents SysAdminLinksContainer As Global.System.Web.UI.WebControls.PlaceHolder

   '''<summary>
   '''AdminLinksContainer control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents AdminLinksContainer As Global.System.Web.UI.WebControls.PlaceHolder

   '''<summary>
   '''Content control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Content As Global.System.Web.UI.WebControls.ContentPlaceHolder

   '''<summary>
   '''Footer control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Footer As Global.System.Web.UI.WebControls.ContentPlaceHolder
End Class
