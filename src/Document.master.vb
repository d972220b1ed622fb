Option Strict On
Option Explicit On

Imports CylaTia.Web.UI.WebControls

''' <summary>
''' Master page whose Load handler shows or hides the header, menu, back button and footer regions
''' from inherited flags, and points the style path at the skin directory.
''' </summary>
Public Class MobileDocument
   Inherits CylaTia.Web.UI.MobileMasterPage

   Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Me.StylesAndScripts.StylesVirtualPath = Me.SkinDirectoryVirtualPath

      Me.HeaderControls.Visible = Me.IncludeHeader
      Me.NavigationMenuButton.Visible = Me.IncludeMenu
      Me.NavigationMenu.Visible = Me.IncludeMenu
      Me.BackButton.Visible = Me.IncludeBackButton
      ' The footer region appears only when the footer has content, so pages that put nothing
      ' there render no footer block.
      Me.FooterControls.Visible = Me.Footer.HasContent


   End Sub

End Class
