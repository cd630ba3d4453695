' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): MAPIFolder, Folders and
' Items with their events (FolderAdd/FolderChange/FolderRemove, ItemAdd/ItemChange/ItemRemove) and
' Items.Restrict.


Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Keeps a store's folder tree and item lists in memory. Each MAPIFolder holds its subfolders
    ''' and items in lists guarded by the store's Sync lock, and Folders and Items enumerate copies
    ''' of those lists. Renames, adds and deletes save the store first and then raise the
    ''' Outlook-style events through the store's Notify.
    ''' </summary>
    Public Class MAPIFolder

        Friend ReadOnly Store As OutlookStore
        Friend ParentFolder As MAPIFolder
        Friend ItemType As OlItemType
        ''' <summary>The OlDefaultFolders kind when this is a default folder, else 0.</summary>
        Friend DefaultKind As Integer
        Friend ReadOnly ItemList As New List(Of StoreItem)
        Friend ReadOnly FolderList As New List(Of MAPIFolder)
        Private strName As String
        Private ReadOnly strEntryID As String
        Private ReadOnly colItems As Items
        Private ReadOnly colFolders As Folders

        Friend Sub New(store As OutlookStore, parent As MAPIFolder, name As String, entryID As String, itemType As OlItemType, kind As Integer)
            Me.Store = store
            ParentFolder = parent
            strName = name
            strEntryID = entryID
            Me.ItemType = itemType
            DefaultKind = kind
            colItems = New Items(Me, Nothing)
            colFolders = New Folders(store, Me)
        End Sub

        Public Property Name As String
            Get
                Return strName
            End Get
            Set(value As String)
                If value = strName Then Return
                If DefaultKind <> 0 OrElse ParentFolder Is Nothing Then Throw New InvalidOperationException("A default folder cannot be renamed.")
                strName = value
                Store.Save()
                ParentFolder.Folders.OnFolderChange(Me)
            End Set
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return strEntryID
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return Store.StoreID
            End Get
        End Property

        Public ReadOnly Property DefaultItemType As OlItemType
            Get
                Return ItemType
            End Get
        End Property

        ''' <summary>The folder's items; one object per folder, so its events stay connected.</summary>
        Public ReadOnly Property Items As Items
            Get
                Return colItems
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return colFolders
            End Get
        End Property

        ''' <summary>The parent folder, or the NameSpace for the store's root folder.</summary>
        Public ReadOnly Property Parent As Object
            Get
                If ParentFolder Is Nothing Then Return Store.App.Session
                Return ParentFolder
            End Get
        End Property

        Friend ReadOnly Property FolderPath As String
            Get
                Return If(ParentFolder Is Nothing, "\\" & strName, ParentFolder.FolderPath & "\" & strName)
            End Get
        End Property

        Friend Function IsInside(folder As MAPIFolder) As Boolean
            Dim f As MAPIFolder = Me
            While f IsNot Nothing
                If f Is folder Then Return True
                f = f.ParentFolder
            End While
            Return False
        End Function

        ''' <summary>Moves the folder to Deleted Items; a folder already there is removed for good.</summary>
        Public Sub Delete()
            If DefaultKind <> 0 OrElse ParentFolder Is Nothing Then Throw New InvalidOperationException("A default folder cannot be deleted.")
            Dim trash As MAPIFolder = Store.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            Dim oldParent As MAPIFolder = ParentFolder
            SyncLock Store.Sync
                oldParent.FolderList.Remove(Me)
                If IsInside(trash) Then
                    Unindex(Me)
                Else
                    ParentFolder = trash
                    trash.FolderList.Add(Me)
                End If
                Store.Save()
            End SyncLock
            oldParent.Folders.OnFolderRemove()
            If ParentFolder IsNot oldParent Then trash.Folders.OnFolderAdd(Me)
        End Sub

        Private Sub Unindex(folder As MAPIFolder)
            Store.FolderIndex.Remove(folder.EntryID)
            For Each item As StoreItem In folder.ItemList
                Store.ItemIndex.Remove(item.EntryID)
                item.Deleted = True
            Next
            For Each f As MAPIFolder In folder.FolderList
                Unindex(f)
            Next
        End Sub

        Public Overrides Function ToString() As String
            Return strName
        End Function

    End Class

    Public Class Folders
        Implements IEnumerable

        Private ReadOnly objStore As OutlookStore
        Private ReadOnly objOwner As MAPIFolder

        Public Event FolderAdd(Folder As MAPIFolder)
        Public Event FolderChange(Folder As MAPIFolder)
        Public Event FolderRemove()

        ''' <summary>owner Nothing: the NameSpace's folders (the store's root folder).</summary>
        Friend Sub New(store As OutlookStore, owner As MAPIFolder)
            objStore = store
            objOwner = owner
        End Sub

        Private Function Snapshot() As List(Of MAPIFolder)
            SyncLock objStore.Sync
                If objOwner Is Nothing Then Return New List(Of MAPIFolder) From {objStore.Root}
                Return New List(Of MAPIFolder)(objOwner.FolderList)
            End SyncLock
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Snapshot.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As MAPIFolder
            Get
                Dim list As List(Of MAPIFolder) = Snapshot()
                If TypeOf Index Is String Then
                    Dim f As MAPIFolder = list.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If f Is Nothing Then Throw New ArgumentException("The folder '" & CStr(Index) & "' was not found.")
                    Return f
                End If
                Return list(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Type is an OlDefaultFolders kind (contacts, calendar, tasks ...); without it the parent's item type.</summary>
        Public Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
            If objOwner Is Nothing Then Throw New InvalidOperationException("No new store can be added.")
            Dim f As MAPIFolder
            SyncLock objStore.Sync
                If objOwner.FolderList.Any(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New ArgumentException("A folder named '" & Name & "' already exists.")
                End If
                Dim itemType As OlItemType = If(Type Is Nothing, objOwner.DefaultItemType, OutlookStore.ItemTypeOfKind(CInt(Type)))
                f = New MAPIFolder(objStore, objOwner, Name, OutlookStore.NewID(), itemType, 0)
                objOwner.FolderList.Add(f)
                objStore.FolderIndex(f.EntryID) = f
                objStore.Save()
            End SyncLock
            OnFolderAdd(f)
            Return f
        End Function

        Friend Sub OnFolderAdd(folder As MAPIFolder)
            objStore.Notify(Sub()
                                RaiseEvent FolderAdd(folder)
                                objStore.NotifyFolders()
                            End Sub)
        End Sub

        Friend Sub OnFolderChange(folder As MAPIFolder)
            objStore.Notify(Sub()
                                RaiseEvent FolderChange(folder)
                                objStore.NotifyFolders()
                            End Sub)
        End Sub

        Friend Sub OnFolderRemove()
            objStore.Notify(Sub()
                                RaiseEvent FolderRemove()
                                objStore.NotifyFolders()
                            End Sub)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Snapshot.GetEnumerator
        End Function

    End Class

    Public Class Items
        Implements IEnumerable

        Private ReadOnly objFolder As MAPIFolder
        Private ReadOnly lstFixed As List(Of StoreItem)

        Public Event ItemAdd(Item As Object)
        Public Event ItemChange(Item As Object)
        Public Event ItemRemove()

        ''' <summary>fixedList Nothing: the folder's live items; else a Restrict result.</summary>
        Friend Sub New(folder As MAPIFolder, fixedList As List(Of StoreItem))
            objFolder = folder
            lstFixed = fixedList
        End Sub

        Private Function Snapshot() As List(Of StoreItem)
            If lstFixed IsNot Nothing Then Return lstFixed
            SyncLock objFolder.Store.Sync
                Return New List(Of StoreItem)(objFolder.ItemList)
            End SyncLock
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Snapshot.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                ' Only a number is accepted here. Outlook's Items.Item also takes a text that is
                ' matched against the items' default property, and this stub's CInt turns such a
                ' text into a conversion error, or into a position if the text is numeric.
                Return Snapshot()(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>A new, unsaved item of the given OlItemType (default: the folder's); it joins the folder on Save.</summary>
        Public Function Add(Optional Type As Object = Nothing) As Object
            ' Outlook's Items.Add also takes a message class text, but here Type must convert to a
            ' number. Any OlItemType other than contact, appointment, task or post, such as a
            ' note, journal or distribution list, yields a MailItem instead of that kind of item.
            Dim t As OlItemType = If(Type Is Nothing, objFolder.DefaultItemType, CType(CInt(Type), OlItemType))
            Dim item As StoreItem
            Select Case t
                Case OlItemType.olContactItem : item = New ContactItem(objFolder)
                Case OlItemType.olAppointmentItem : item = New AppointmentItem(objFolder)
                Case OlItemType.olTaskItem : item = New TaskItem(objFolder)
                Case OlItemType.olPostItem : item = New PostItem(objFolder)
                Case Else : item = New MailItem(objFolder)
            End Select
            item.InitNew()
            Return item
        End Function

        ''' <summary>
        ''' The items matching a filter of the form [Property] op value, joined by AND / OR (AND binds
        ''' first); op is =, &lt;&gt;, &lt;, &gt;, &lt;=, &gt;=; value is "text", 'text' or a number. A
        ''' name that is no property of the item is looked up among its user properties; an item
        ''' without it does not match. Dates are read as dd.MM.yyyy (else in the current culture), texts
        ''' compare without case.
        ''' </summary>
        Public Function Restrict(Filter As String) As Items
            Dim groups As New List(Of List(Of Match))
            ' Only bracketed property comparisons joined by AND and OR are parsed. Outlook's
            ' Restrict also accepts NOT, parentheses and filters starting with @SQL=, which here
            ' end in the ArgumentException below. Unlike Outlook, any public property of the item
            ' may be filtered on, Body and EntryID included.
            Dim clause As New Regex("^\s*\[(?<n>[^\]]+)\]\s*(?<op><>|>=|<=|=|<|>)\s*(?<v>""[^""]*""|'[^']*'|\S+)\s*$")
            For Each orPart As String In SplitOutsideQuotes(Filter, "OR")
                Dim group As New List(Of Match)
                For Each andPart As String In SplitOutsideQuotes(orPart, "AND")
                    Dim m As Match = clause.Match(andPart)
                    If Not m.Success Then Throw New ArgumentException("Cannot parse the condition: " & andPart)
                    group.Add(m)
                Next
                groups.Add(group)
            Next
            Dim result As New List(Of StoreItem)
            For Each item As StoreItem In Snapshot()
                If groups.Any(Function(g) g.All(Function(m) Matches(item, m))) Then result.Add(item)
            Next
            Return New Items(objFolder, result)
        End Function

        Private Shared Function SplitOutsideQuotes(text As String, word As String) As List(Of String)
            Dim parts As New List(Of String)
            Dim start As Integer = 0
            Dim quote As Char = Nothing
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = """"c OrElse c = "'"c Then
                    quote = c
                ElseIf Char.IsWhiteSpace(c) AndAlso i + word.Length + 1 < text.Length AndAlso
                       String.Compare(text.Substring(i + 1, word.Length), word, StringComparison.OrdinalIgnoreCase) = 0 AndAlso
                       Char.IsWhiteSpace(text(i + word.Length + 1)) Then
                    parts.Add(text.Substring(start, i - start))
                    i += word.Length + 1
                    start = i
                End If
                i += 1
            End While
            parts.Add(text.Substring(start))
            Return parts
        End Function

        Private Shared Function Matches(item As StoreItem, m As Match) As Boolean
            Dim name As String = m.Groups("n").Value.Trim
            Dim text As String = m.Groups("v").Value
            If text.Length >= 2 AndAlso (text.StartsWith("""") OrElse text.StartsWith("'")) Then text = text.Substring(1, text.Length - 2)
            Dim value As Object
            Dim prop As PropertyInfo = item.GetType.GetProperty(name, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If prop IsNot Nothing AndAlso prop.GetIndexParameters.Length = 0 Then
                value = prop.GetValue(item, Nothing)
            Else
                Dim up As UserProperty = item.UserProperties.Find(name)
                If up Is Nothing Then Return False
                value = up.Value
            End If
            Dim cmp As Integer
            If TypeOf value Is Date Then
                Dim d As Date
                If Not Date.TryParseExact(text, {"dd.MM.yyyy", "dd.MM.yyyy HH:mm", "dd.MM.yyyy HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) AndAlso
                   Not Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then
                    d = Date.Parse(text, CultureInfo.InvariantCulture)
                End If
                cmp = CDate(value).CompareTo(d)
            ElseIf TypeOf value Is [Enum] OrElse TypeOf value Is Integer OrElse TypeOf value Is Boolean Then
                cmp = CDbl(If(TypeOf value Is Boolean, If(CBool(value), 1, 0), CInt(value))).CompareTo(Val(text))
            Else
                cmp = String.Compare(Convert.ToString(value, CultureInfo.InvariantCulture), text, StringComparison.OrdinalIgnoreCase)
            End If
            Select Case m.Groups("op").Value
                Case "=" : Return cmp = 0
                Case "<>" : Return cmp <> 0
                Case "<" : Return cmp < 0
                Case ">" : Return cmp > 0
                Case "<=" : Return cmp <= 0
                Case Else : Return cmp >= 0
            End Select
        End Function

        Friend Sub OnItemAdd(item As StoreItem)
            objFolder.Store.Notify(Sub()
                                       RaiseEvent ItemAdd(item)
                                       objFolder.Store.NotifyItems(objFolder)
                                   End Sub)
        End Sub

        Friend Sub OnItemChange(item As StoreItem)
            objFolder.Store.Notify(Sub()
                                       RaiseEvent ItemChange(item)
                                       objFolder.Store.NotifyItems(objFolder, item)
                                   End Sub)
        End Sub

        Friend Sub OnItemRemove()
            objFolder.Store.Notify(Sub()
                                       RaiseEvent ItemRemove()
                                       objFolder.Store.NotifyItems(objFolder)
                                   End Sub)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Snapshot.GetEnumerator
        End Function

    End Class

End Namespace
