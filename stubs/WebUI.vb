' Stand-in for the maker's web UI library (CylaTia.Web.UI): the page and master page bases and the
' mobile controls that the site's markup and code-behind use.
Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CylaTia.Web.UI
   Public Class MobilePage
      Inherits System.Web.UI.Page
   End Class

   Public Class MobileMasterPage
      Inherits MasterPage

      Public Property SkinDirectoryVirtualPath As String = "~/Skin"
      Public Property IncludeHeader As Boolean = True
      Public Property IncludeMenu As Boolean = True
      Public Property IncludeBackButton As Boolean = True
   End Class
End Namespace

Namespace CylaTia.Web.UI.WebControls
   ' Links the skin's style sheet.
   Public Class IncludeStylesAndScripts
      Inherits Control

      Public Property StylesVirtualPath As String

      Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
         writer.Write("<link rel=""stylesheet"" type=""text/css"" href=""{0}/Styles.css"" />", ResolveUrl(StylesVirtualPath))
      End Sub
   End Class

   Public Module ContentPlaceHolderExtensions
      ' True when the placeholder, or one nested in it, holds a visible control or text.
      <Extension()>
      Public Function HasContent(ByVal holder As ContentPlaceHolder) As Boolean
         For Each child As Control In holder.Controls
            If TypeOf child Is ContentPlaceHolder Then
               If HasContent(CType(child, ContentPlaceHolder)) Then Return True
            ElseIf TypeOf child Is LiteralControl Then
               If CType(child, LiteralControl).Text.Trim() <> "" Then Return True
            ElseIf child.Visible Then
               Return True
            End If
         Next
         Return False
      End Function
   End Module
End Namespace

Namespace CylaTia.Web.UI.WebControls.Mobile
   ' A text box with its label and placeholder text.
   Public Class TextBox
      Inherits System.Web.UI.WebControls.TextBox

      Public Property Label As String
      Public Property Placeholder As String

      Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
         If Not String.IsNullOrEmpty(Label) Then writer.Write("<label for=""{0}"">{1}</label>", ClientID, HttpUtility.HtmlEncode(Label))
         If Not String.IsNullOrEmpty(Placeholder) Then Attributes("placeholder") = Placeholder
         MyBase.Render(writer)
      End Sub
   End Class

   Public Class CheckBox
      Inherits System.Web.UI.WebControls.CheckBox
   End Class

   ' A dialog, shown when the page's address targets its ID, with its content and a link to confirm.
   Public Class ConfirmationDialog
      Inherits Control

      Public Property ConfirmButtonDestination As String

      Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
         writer.Write("<div id=""{0}"" class=""dialog"">", ID)
         RenderChildren(writer)
         writer.Write("<a href=""{0}"">Confirm</a> <a href=""#"">Cancel</a></div>", HttpUtility.HtmlAttributeEncode(ConfirmButtonDestination))
      End Sub
   End Class
End Namespace
