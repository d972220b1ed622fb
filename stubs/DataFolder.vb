' Stand-in for the mail server's configuration directory: one folder, named by the environment
' variable CYLATIA_DATA, holding the data file CylaTia.xml (postoffices, mailboxes with their
' logins, registry values, the country table, region rules, tokens, system messages) that every
' stand-in call reads and writes.
Imports System.Xml.Linq

Friend Module DataFolder
   Private ReadOnly Gate As New Object

   Friend ReadOnly Property Path() As String
      Get
         Return Environment.GetEnvironmentVariable("CYLATIA_DATA")
      End Get
   End Property

   Private ReadOnly Property DataFile() As String
      Get
         Return IO.Path.Combine(Path, "CylaTia.xml")
      End Get
   End Property

   Friend Function Data() As XElement
      SyncLock Gate
         Return XElement.Load(DataFile)
      End SyncLock
   End Function

   ' Reads the data file, lets edit change it, and writes it back.
   Friend Sub Change(ByVal edit As Action(Of XElement))
      SyncLock Gate
         Dim root As XElement = XElement.Load(DataFile)
         edit(root)
         root.Save(DataFile)
      End SyncLock
   End Sub

   Friend Function Same(ByVal a As String, ByVal b As String) As Boolean
      Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
   End Function

   Friend Function FindPostoffice(ByVal postoffice As String) As XElement
      Return Data().Elements("Postoffice").FirstOrDefault(Function(p) Same(p.@Name, postoffice))
   End Function

   Friend Function FindMailbox(ByVal root As XElement, ByVal postoffice As String, ByVal name As String) As XElement
      Return root.Elements("Mailbox").FirstOrDefault(Function(m) Same(m.@Postoffice, postoffice) AndAlso Same(m.@Name, name))
   End Function

   Friend Function FindMailbox(ByVal postoffice As String, ByVal name As String) As XElement
      Return FindMailbox(Data(), postoffice, name)
   End Function
End Module
