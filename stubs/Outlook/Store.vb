' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): the message store.
' Folders and the saved state of every item live in one XML file, loaded when the Application is
' created and written again whenever an item is saved, added, moved or deleted, or a folder is
' added, renamed or removed.
'
' File layout (a person may prepare or read it; EntryID attributes may be left out, they are
' generated once and written back):
'   <OutlookStore StoreID="...">
'     <Folder Name="Personal Folders" EntryID="..." ItemType="0">
'       <Folder Name="Contacts" EntryID="..." ItemType="2" DefaultFolder="10">
'         <ContactItem EntryID="...">
'           <FirstName>Max</FirstName>  <Birthday>1970-05-01T00:00:00</Birthday>  <Sensitivity>olPrivate</Sensitivity>
'           <Categories>cRM, Kunde</Categories>
'           <UserProperty Name="cRMSID">...</UserProperty>
'           <Recipient Name="..." Address="..." Type="1" />            (1 To, 2 CC, 3 BCC; AddressType="EX" SmtpAddress="...")
'           <Attachment FileName="a.txt" DisplayName="a.txt" Position="0">base64</Attachment>
'         </ContactItem>
' Item elements are named by class (MailItem, PostItem, ReportItem, MeetingItem, TaskRequestItem,
' ContactItem, AppointmentItem, TaskItem); each other child is a property named as on the class
' (dates as yyyy-MM-ddTHH:mm:ss, enums by number or name). TransportMessageHeaders holds the
' internet headers that PropertyAccessor returns for PR_TRANSPORT_MESSAGE_HEADERS.


Namespace Microsoft.Office.Interop.Outlook

    Friend Class OutlookStore

        Friend ReadOnly Sync As New Object
        Friend ReadOnly FilePath As String
        Friend ReadOnly StoreID As String
        Friend ReadOnly Root As MAPIFolder
        Friend ReadOnly App As _Application
        Friend ReadOnly FolderIndex As New Dictionary(Of String, MAPIFolder)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly ItemIndex As New Dictionary(Of String, StoreItem)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Raised after items of a folder were added, changed or removed (the windows listen).</summary>
        Friend Event ItemsChanged(folder As MAPIFolder, item As StoreItem)
        ''' <summary>Raised after a folder was added, renamed, moved or removed.</summary>
        Friend Event FoldersChanged()

        Private Shared ReadOnly DefaultFolderNames As New Dictionary(Of OlDefaultFolders, String) From {
            {OlDefaultFolders.olFolderInbox, "Inbox"},
            {OlDefaultFolders.olFolderSentMail, "Sent Items"},
            {OlDefaultFolders.olFolderDeletedItems, "Deleted Items"},
            {OlDefaultFolders.olFolderOutbox, "Outbox"},
            {OlDefaultFolders.olFolderContacts, "Contacts"},
            {OlDefaultFolders.olFolderCalendar, "Calendar"},
            {OlDefaultFolders.olFolderTasks, "Tasks"}}

        Friend Const DateFormat As String = "yyyy-MM-ddTHH:mm:ss"

        Friend Shared Function NewID() As String
            Return "00000000" & Guid.NewGuid.ToString("N").ToUpperInvariant
        End Function

        ''' <summary>Outlook's item type for a folder created as one of the default folder kinds.</summary>
        Friend Shared Function ItemTypeOfKind(kind As Integer) As OlItemType
            Select Case kind
                Case OlDefaultFolders.olFolderContacts : Return OlItemType.olContactItem
                Case OlDefaultFolders.olFolderCalendar : Return OlItemType.olAppointmentItem
                Case OlDefaultFolders.olFolderTasks : Return OlItemType.olTaskItem
                Case Else : Return OlItemType.olMailItem
            End Select
        End Function

        Friend Sub New(app As _Application, path As String)
            Me.App = app
            FilePath = System.IO.Path.GetFullPath(path)
            If File.Exists(FilePath) Then
                Dim doc As XDocument = XDocument.Load(FilePath)
                StoreID = If(CStr(doc.Root.Attribute("StoreID")), NewID())
                Root = LoadFolder(doc.Root.Element("Folder"), Nothing)
            Else
                StoreID = NewID()
                Root = New MAPIFolder(Me, Nothing, "Personal Folders", NewID(), OlItemType.olMailItem, 0)
                FolderIndex(Root.EntryID) = Root
            End If
            ' Every store has the default folders: a folder of the same name directly below the root
            ' becomes the default one, otherwise it is created.
            For Each kvp In DefaultFolderNames
                If GetDefaultFolder(kvp.Key) Is Nothing Then
                    Dim f As MAPIFolder = Root.FolderList.FirstOrDefault(Function(x) x.DefaultKind = 0 AndAlso String.Equals(x.Name, kvp.Value, StringComparison.OrdinalIgnoreCase))
                    If f Is Nothing Then
                        f = New MAPIFolder(Me, Root, kvp.Value, NewID(), ItemTypeOfKind(kvp.Key), kvp.Key)
                        Root.FolderList.Add(f)
                        FolderIndex(f.EntryID) = f
                    Else
                        f.DefaultKind = kvp.Key
                        f.ItemType = ItemTypeOfKind(kvp.Key)
                    End If
                End If
            Next
            Save()
        End Sub

        Friend Function GetDefaultFolder(kind As OlDefaultFolders) As MAPIFolder
            SyncLock Sync
                Return FolderIndex.Values.FirstOrDefault(Function(f) f.DefaultKind = kind)
            End SyncLock
        End Function

        Private Function LoadFolder(el As XElement, parent As MAPIFolder) As MAPIFolder
            Dim kind As Integer = CInt(Val(If(CStr(el.Attribute("DefaultFolder")), "0")))
            Dim itemType As OlItemType
            If el.Attribute("ItemType") IsNot Nothing Then
                itemType = CType(CInt(el.Attribute("ItemType")), OlItemType)
            ElseIf kind <> 0 Then
                itemType = ItemTypeOfKind(kind)
            ElseIf parent IsNot Nothing Then
                itemType = parent.DefaultItemType
            End If
            Dim folder As New MAPIFolder(Me, parent, If(CStr(el.Attribute("Name")), "Folder"), If(CStr(el.Attribute("EntryID")), NewID()), itemType, kind)
            FolderIndex(folder.EntryID) = folder
            For Each child As XElement In el.Elements
                If child.Name.LocalName = "Folder" Then
                    folder.FolderList.Add(LoadFolder(child, folder))
                Else
                    Dim item As StoreItem = StoreItem.Create(child.Name.LocalName, folder)
                    item.LoadXml(child)
                    folder.ItemList.Add(item)
                    ItemIndex(item.EntryID) = item
                End If
            Next
            Return folder
        End Function

        Private Function FolderXml(folder As MAPIFolder) As XElement
            Dim el As New XElement("Folder",
                                   New XAttribute("Name", folder.Name),
                                   New XAttribute("EntryID", folder.EntryID),
                                   New XAttribute("ItemType", CInt(folder.DefaultItemType)))
            If folder.DefaultKind <> 0 Then el.Add(New XAttribute("DefaultFolder", folder.DefaultKind))
            For Each item As StoreItem In folder.ItemList
                el.Add(item.SavedXml)
            Next
            For Each f As MAPIFolder In folder.FolderList
                el.Add(FolderXml(f))
            Next
            Return el
        End Function

        ''' <summary>Writes the whole store file.</summary>
        Friend Sub Save()
            SyncLock Sync
                Dim doc As New XDocument(New XElement("OutlookStore", New XAttribute("StoreID", StoreID), FolderXml(Root)))
                ' Entitize keeps the CR of CRLF line breaks in texts (bodies, internet headers).
                Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(FilePath, New Xml.XmlWriterSettings With {.Indent = True, .NewLineHandling = Xml.NewLineHandling.Entitize})
                    doc.Save(writer)
                End Using
            End SyncLock
        End Sub

        Private objUiContext As Threading.SynchronizationContext
        Private objUiThread As Threading.Thread

        ''' <summary>Called on the windows' thread: from then on Items and Folders events go to that thread.</summary>
        Friend Sub SetUiThread()
            If Threading.SynchronizationContext.Current Is Nothing Then Return
            objUiContext = Threading.SynchronizationContext.Current
            objUiThread = Threading.Thread.CurrentThread
        End Sub

        ''' <summary>
        ''' Runs a change notification (Items and Folders events). As in Outlook these reach the add-in on
        ''' the main (window) thread: a change made on another thread is posted there.
        ''' </summary>
        Friend Sub Notify(action As Action)
            If objUiContext Is Nothing OrElse Threading.Thread.CurrentThread Is objUiThread Then
                action()
            Else
                objUiContext.Post(Sub(state) action(), Nothing)
            End If
        End Sub

        Friend Sub NotifyItems(folder As MAPIFolder, Optional item As StoreItem = Nothing)
            RaiseEvent ItemsChanged(folder, item)
        End Sub

        Friend Sub NotifyFolders()
            RaiseEvent FoldersChanged()
        End Sub

        ''' <summary>Text of a stored value.</summary>
        Friend Shared Function ValueToText(value As Object) As String
            If TypeOf value Is Date Then Return CDate(value).ToString(DateFormat, CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), "true", "false")
            If TypeOf value Is [Enum] Then Return CInt(value).ToString(CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A stored text converted to the type of the class's property of that name (String when there is none).</summary>
        Friend Shared Function TextToValue(owner As Type, name As String, text As String) As Object
            Dim prop As PropertyInfo = owner.GetProperty(name, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            Dim t As Type = If(prop Is Nothing, GetType(String), prop.PropertyType)
            If t Is GetType(Date) Then
                Dim d As Date
                If Date.TryParseExact(text, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Return Date.Parse(text, CultureInfo.InvariantCulture)
            ElseIf t Is GetType(Boolean) Then
                Return text.Trim.ToLowerInvariant = "true" OrElse text.Trim = "1"
            ElseIf t.IsEnum Then
                Return CInt([Enum].Parse(t, text.Trim, True))
            ElseIf t Is GetType(Integer) Then
                Return CInt(text)
            End If
            ' Line breaks typed into the file come back as LF; Outlook's texts use CRLF.
            Return Regex.Replace(text, "(?<!\r)\n", vbCrLf)
        End Function

    End Class

End Namespace
