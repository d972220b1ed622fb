Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq

Public Class MailboxesDataSource
    ''' <summary>
    ''' Walks the postoffice with one search object and copies each hit into the list. The result is
    ''' an empty array when FindFirstMailbox does not return 1.
    ''' </summary>
    Public Function GetItems(ByVal PostofficeName As String) As ICollection
        Dim MailboxList As New List(Of Administration.Mailbox)
        Dim Mailbox As New Administration.Mailbox

        With Mailbox
            .Host = ""
            .SetHost()
            .Postoffice = PostofficeName
            .MailboxName = ""
            .RedirectAddress = ""
            .RedirectStatus = -1
            .Limit = -1
            .Size = -2
            .Status = -1

            If .FindFirstMailbox = 1 Then
                ' The first mailbox found is added before FindNextMailbox is called. The loop
                ' stops at the first result other than 1.
                Do
                    ' The search object is overwritten by each FindNextMailbox and reset below.
                    ' Adding it directly would leave every list entry pointing at the same object.
                    Dim MailboxToBind As Administration.Mailbox = GetShallowCopyOfMailbox(Mailbox)
                    MailboxList.Add(MailboxToBind)

                    ' Reset the object to avoid property cross contamination
                    .Postoffice = PostofficeName
                    .MailboxName = ""
                    .RedirectAddress = ""
                    .RedirectStatus = -1
                    .Limit = -1
                    .Size = -2
                    .Status = -1
                Loop Until .FindNextMailbox <> 1
            End If
        End With

        ' Returns an array snapshot, which serves as the ICollection.
        Return MailboxList.ToArray
    End Function

    ' To avoid cross contamination of the binding being accessed by multiple threads
    Private Function GetShallowCopyOfMailbox(ByVal RefMailbox As Administration.Mailbox) As Administration.Mailbox
        ' Copies the eight properties that the search fills; nothing else on the source is carried
        ' over.
        Dim Mailbox As New Administration.Mailbox()

        With Mailbox
            .Host = RefMailbox.Host
            .Limit = RefMailbox.Limit
            .MailboxName = RefMailbox.MailboxName
            .Postoffice = RefMailbox.Postoffice
            .RedirectAddress = RefMailbox.RedirectAddress
            .RedirectStatus = RefMailbox.RedirectStatus
            .Size = RefMailbox.Size
            .Status = RefMailbox.Status
        End With

        Return Mailbox
    End Function
End Class
