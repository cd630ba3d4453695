' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): _Application/Application,
' NameSpace, Explorers/Explorer/Selection and Inspectors/Inspector.
'
' The host starts it with New Application(storePath) (the store file is created with the default
' folders when missing), hands it to the add-in as its host application, then shows
' app.ActiveExplorer().Window (see ExplorerWindow.vb). Closing the explorer window raises Quit.

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Imitates Outlook's application, session, explorer and inspector objects over one
    ''' OutlookStore. The application makes a single explorer on the Inbox at start-up and keeps a
    ''' list of inspectors, one per opened item. Explorer and inspector windows report activation
    ''' and closing back to it, which keeps ActiveExplorer, ActiveInspector and the collections
    ''' current. Closing the explorer closes every inspector and raises Quit.
    ''' </summary>
    Public Class _Application

        Friend ReadOnly Store As OutlookStore
        Private ReadOnly objSession As [NameSpace]
        Private ReadOnly objExplorers As Explorers
        Private ReadOnly objInspectors As New Inspectors
        Private objActiveInspector As Inspector

        ''' <summary>Raised when the explorer window has been closed.</summary>
        Public Event Quit()

        Friend Sub New(storePath As String)
            Store = New OutlookStore(Me, storePath)
            objSession = New [NameSpace](Store)
            objExplorers = New Explorers(New Explorer(Me, Store.GetDefaultFolder(OlDefaultFolders.olFolderInbox)))
        End Sub

        ''' <summary>
        ''' This stub always returns a fixed string, whereas Outlook reports the version of the
        ''' installed application.
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return "16.0.0.0"
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return objSession
            End Get
        End Property

        ''' <summary>Type "MAPI".</summary>
        Public Function GetNamespace(Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Only the MAPI namespace exists.")
            Return objSession
        End Function

        ''' <summary>The explorer, Nothing once it has been closed.</summary>
        Public Function ActiveExplorer() As Explorer
            Return If(objExplorers.Count > 0, objExplorers(1), Nothing)
        End Function

        ''' <summary>The inspector activated last, Nothing when none is open.</summary>
        Public Function ActiveInspector() As Inspector
            Return objActiveInspector
        End Function

        Public ReadOnly Property Explorers As Explorers
            Get
                Return objExplorers
            End Get
        End Property

        Public ReadOnly Property Inspectors As Inspectors
            Get
                Return objInspectors
            End Get
        End Property

        ''' <summary>Shows the item in its inspector (a new one raises Inspectors.NewInspector first).</summary>
        Friend Sub OpenInspector(item As StoreItem)
            Dim insp As Inspector = objInspectors.OfType(Of Inspector).FirstOrDefault(Function(i) i.CurrentItem Is item)
            If insp Is Nothing Then
                insp = New Inspector(Me, item)
                objInspectors.Add(insp)
            End If
            insp.Display()
        End Sub

        Friend Sub InspectorActivated(insp As Inspector)
            objActiveInspector = insp
        End Sub

        Friend Sub InspectorClosed(insp As Inspector)
            objInspectors.Remove(insp)
            If objActiveInspector Is insp Then objActiveInspector = Nothing
        End Sub

        Friend Sub ExplorerClosed(explorer As Explorer)
            objExplorers.Remove(explorer)
            For Each insp As Inspector In objInspectors.OfType(Of Inspector).ToList
                insp.Close()
            Next
            RaiseEvent Quit()
        End Sub

    End Class

    ''' <summary>The application the host creates: New Application(storePath).</summary>
    Public Class Application
        Inherits _Application

        Public Sub New(storePath As String)
            MyBase.New(storePath)
        End Sub

    End Class

    Public Class [NameSpace]

        Private ReadOnly objStore As OutlookStore
        Private ReadOnly colFolders As Folders

        Friend Sub New(store As OutlookStore)
            objStore = store
            colFolders = New Folders(store, Nothing)
        End Sub

        ''' <summary>The store's root folder.</summary>
        Public ReadOnly Property Folders As Folders
            Get
                Return colFolders
            End Get
        End Property

        ''' <summary>
        ''' This stub always returns a fixed name; Outlook returns the name of the profile in use.
        ''' </summary>
        Public ReadOnly Property CurrentProfileName As String
            Get
                Return "Outlook"
            End Get
        End Property

        Public ReadOnly Property AddressLists As AddressLists
            Get
                Return New AddressLists(objStore)
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Dim f As MAPIFolder = objStore.GetDefaultFolder(FolderType)
            If f Is Nothing Then Throw New ArgumentException("No default folder of type " & FolderType.ToString & ".")
            Return f
        End Function

        ''' <summary>
        ''' EntryIDStore is ignored in this stub and only the one store is searched; Outlook uses it
        ''' to find the store that holds the folder.
        ''' </summary>
        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
            SyncLock objStore.Sync
                Dim f As MAPIFolder = Nothing
                If EntryIDFolder IsNot Nothing AndAlso objStore.FolderIndex.TryGetValue(EntryIDFolder, f) Then Return f
            End SyncLock
            Throw New ArgumentException("The folder with the EntryID '" & EntryIDFolder & "' was not found.")
        End Function

        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
            SyncLock objStore.Sync
                Dim item As StoreItem = Nothing
                If EntryIDItem IsNot Nothing AndAlso objStore.ItemIndex.TryGetValue(EntryIDItem, item) Then Return item
            End SyncLock
            Throw New ArgumentException("The item with the EntryID '" & EntryIDItem & "' was not found.")
        End Function

    End Class

    Public Class Explorers
        Implements IEnumerable

        Private ReadOnly lstExplorers As New List(Of Explorer)

        Friend Sub New(explorer As Explorer)
            lstExplorers.Add(explorer)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lstExplorers.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Explorer
            Get
                Return lstExplorers(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Remove(explorer As Explorer)
            lstExplorers.Remove(explorer)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return lstExplorers.ToList.GetEnumerator
        End Function

    End Class

    ''' <summary>
    ''' The main window's object: current folder and selection with their events. Window is the
    ''' stand-in's WinForms form (created on first use, so the object model also works without a
    ''' display); AddToSelection/ClearSelection select items in code as in Outlook 2010 and later.
    ''' </summary>
    Public Class Explorer

        Private ReadOnly objApp As _Application
        Private objFolder As MAPIFolder
        Private ReadOnly lstSelection As New List(Of Object)
        Private objWindow As ExplorerWindow
        Private ReadOnly objCommandBars As New Microsoft.Office.Core.CommandBars

        Public Event Activate()
        Public Event BeforeFolderSwitch(NewFolder As Object, ByRef Cancel As Boolean)
        Public Event FolderSwitch()
        Public Event SelectionChange()

        Friend Sub New(app As _Application, folder As MAPIFolder)
            objApp = app
            objFolder = folder
        End Sub

        Friend ReadOnly Property App As _Application
            Get
                Return objApp
            End Get
        End Property

        ''' <summary>Setting it raises BeforeFolderSwitch (which may cancel), FolderSwitch and SelectionChange.</summary>
        Public Property CurrentFolder As MAPIFolder
            Get
                Return objFolder
            End Get
            Set(value As MAPIFolder)
                If value Is objFolder OrElse value Is Nothing Then Return
                Dim cancel As Boolean = False
                RaiseEvent BeforeFolderSwitch(value, cancel)
                If cancel Then Return
                objFolder = value
                SyncLock lstSelection
                    lstSelection.Clear()
                End SyncLock
                If objWindow IsNot Nothing Then objWindow.ShowFolder()
                RaiseEvent FolderSwitch()
                RaiseEvent SelectionChange()
            End Set
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                SyncLock lstSelection
                    Return New Selection(lstSelection.ToList)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
            Get
                Return objCommandBars
            End Get
        End Property

        ''' <summary>The explorer's window (stand-in member).</summary>
        Public ReadOnly Property Window As ExplorerWindow
            Get
                If objWindow Is Nothing Then objWindow = New ExplorerWindow(Me)
                Return objWindow
            End Get
        End Property

        Public Sub Display()
            Window.Show()
        End Sub

        Public Sub Close()
            If objWindow IsNot Nothing AndAlso Not objWindow.IsDisposed Then objWindow.Close() Else objApp.ExplorerClosed(Me)
        End Sub

        ''' <summary>Adds an item of the current folder to the selection.</summary>
        Public Sub AddToSelection(Item As Object)
            Dim si As StoreItem = TryCast(Item, StoreItem)
            If si Is Nothing OrElse si.Folder IsNot objFolder Then Throw New ArgumentException("The item is not in the current folder.")
            Dim list As List(Of Object)
            SyncLock lstSelection
                If lstSelection.Contains(Item) Then Return
                list = lstSelection.ToList
            End SyncLock
            list.Add(Item)
            SetSelection(list)
            If objWindow IsNot Nothing Then objWindow.ShowSelection()
        End Sub

        Public Sub ClearSelection()
            SetSelection(New List(Of Object))
            If objWindow IsNot Nothing Then objWindow.ShowSelection()
        End Sub

        ''' <summary>Replaces the selection; SelectionChange when it differs or, as in Outlook, when a selected item was saved (Changed).</summary>
        Friend Sub SetSelection(items As List(Of Object), Optional changed As Object = Nothing)
            SyncLock lstSelection
                If items.Count = lstSelection.Count AndAlso items.All(Function(i) lstSelection.Contains(i)) AndAlso Not items.Contains(changed) Then Return
                lstSelection.Clear()
                lstSelection.AddRange(items)
            End SyncLock
            RaiseEvent SelectionChange()
        End Sub

        Friend Sub OnActivate()
            RaiseEvent Activate()
        End Sub

        Friend Sub OnClosed()
            objApp.ExplorerClosed(Me)
        End Sub

    End Class

    Public Class Selection
        Implements IEnumerable

        Private ReadOnly lstItems As List(Of Object)

        Friend Sub New(items As List(Of Object))
            lstItems = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lstItems.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return lstItems(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return lstItems.GetEnumerator
        End Function

    End Class

    Public Class Inspectors
        Implements IEnumerable

        Private ReadOnly lstInspectors As New List(Of Inspector)

        ''' <summary>Raised for a new inspector before its window is shown.</summary>
        Public Event NewInspector(Inspector As Inspector)

        Public ReadOnly Property Count As Integer
            Get
                Return lstInspectors.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Inspector
            Get
                Return lstInspectors(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Add(insp As Inspector)
            lstInspectors.Add(insp)
            RaiseEvent NewInspector(insp)
        End Sub

        Friend Sub Remove(insp As Inspector)
            lstInspectors.Remove(insp)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return lstInspectors.ToList.GetEnumerator
        End Function

    End Class

    ''' <summary>An item's window object. Window is the stand-in's WinForms form (see InspectorWindow.vb).</summary>
    Public Class Inspector

        Private ReadOnly objApp As _Application
        Private ReadOnly objItem As StoreItem
        Private objWindow As InspectorWindow

        Public Event Activate()

        Friend Sub New(app As _Application, item As StoreItem)
            objApp = app
            objItem = item
        End Sub

        Public ReadOnly Property CurrentItem As Object
            Get
                Return objItem
            End Get
        End Property

        ''' <summary>The inspector's window (stand-in member).</summary>
        Public ReadOnly Property Window As InspectorWindow
            Get
                If objWindow Is Nothing Then objWindow = New InspectorWindow(Me)
                Return objWindow
            End Get
        End Property

        ''' <summary>
        ''' Modal is ignored in this stub, so the window always opens modeless; in Outlook,
        ''' Display(True) opens the inspector modally.
        ''' </summary>
        Public Sub Display(Optional Modal As Object = Nothing)
            Window.Show()
            Window.Activate()
        End Sub

        ''' <summary>Closes the window; unsaved changes in it are dropped.</summary>
        Public Sub Close(Optional SaveMode As Object = Nothing)
            ' SaveMode is ignored in this stub; Outlook honours it, saving the item for olSave and
            ' asking the user for olPromptForSave.
            If objWindow IsNot Nothing AndAlso Not objWindow.IsDisposed Then objWindow.Close() Else objApp.InspectorClosed(Me)
        End Sub

        Friend Sub OnActivate()
            objApp.InspectorActivated(Me)
            RaiseEvent Activate()
        End Sub

        Friend Sub OnClosed()
            objApp.InspectorClosed(Me)
        End Sub

    End Class

End Namespace
