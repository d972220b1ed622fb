Imports CylaTia.SystemMessages

''' <summary>
''' Page with no Load logic of its own, so only the inherited login redirect applies.
''' </summary>
Public Class SystemMessages
   Inherits MobilePage

   Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

   End Sub

End Class

Public Class SystemMessagesDataSource


   ''' <summary>
   ''' Loads the store on each call and copies every message into an array, giving a data-bound
   ''' control a snapshot.
   ''' </summary>
   Public Function GetItems() As ICollection

      Dim _list As New List(Of SystemMessage)
      Dim _store As SystemMessagesStore = SystemMessagesStore.Load()
      For Each _msg As SystemMessage In _store.Messages
         _list.Add(_msg)
      Next
      Return _list.ToArray

   End Function
End Class
