' Stand-in for the add-in framework's Outlook event components (AddinExpress.MSO: ADXOutlookAppEvents,
' ADXOutlookFoldersEvents, ADXOutlookItemsEvents, ADXOutlookItemEvents, ADXCancelEventArgs). ADXOutlookAppEvents is raised by the module
' while it is connected (see ADXAddinModule.ConnectTo); the other three connect themselves to a folder's Folders
' collection, a folder's Items collection or one item of the Outlook stand-in and hand its events to their Process*
' methods.
Namespace AddinExpress.MSO

    ''' <summary>Application-level Outlook events, raised by the connected module: CommandBarsUpdate on folder switch and
    ''' selection change, ExplorerActivate / InspectorActivate when a window is activated, NamespaceOptionPagesAdd when a
    ''' folder's Properties opens, Quit when the explorer closes.</summary>
    Public Class ADXOutlookAppEvents
        Inherits Component

        Public Event CommandBarsUpdate(sender As Object, e As EventArgs)
        Public Event ExplorerActivate(sender As Object, explorer As Object)
        Public Event InspectorActivate(sender As Object, inspector As Object, folderName As String)
        Public Event NamespaceOptionPagesAdd(sender As Object, optionPages As Object, folder As Object)
        Public Event Quit(sender As Object, e As EventArgs)

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Friend Sub RaiseCommandBarsUpdate(app As Object)
            RaiseEvent CommandBarsUpdate(app, EventArgs.Empty)
        End Sub

        Friend Sub RaiseExplorerActivate(app As Object, explorer As Object)
            RaiseEvent ExplorerActivate(app, explorer)
        End Sub

        Friend Sub RaiseInspectorActivate(app As Object, inspector As Object, folderName As String)
            RaiseEvent InspectorActivate(app, inspector, folderName)
        End Sub

        Friend Sub RaiseNamespaceOptionPagesAdd(app As Object, pages As Object, folder As Object)
            RaiseEvent NamespaceOptionPagesAdd(app, pages, folder)
        End Sub

        Friend Sub RaiseQuit(app As Object)
            RaiseEvent Quit(app, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Watches a folder's subfolders (its Folders collection; with recursive also those below) and calls
    ''' ProcessFolderAdd / ProcessFolderChange / ProcessFolderRemove.</summary>
    Public MustInherit Class ADXOutlookFoldersEvents

        Private ReadOnly m_connected As New List(Of Olk.Folders)
        Private m_module As ADXAddinModule
        Private m_recursive As Boolean
        Private m_followNew As Boolean

        Public Sub New(addinModule As ADXAddinModule)
            m_module = addinModule
        End Sub

        Public MustOverride Sub ProcessFolderAdd(folder As Object)
        Public MustOverride Sub ProcessFolderChange(folder As Object)
        Public MustOverride Sub ProcessFolderRemove()

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_connected.Count > 0
            End Get
        End Property

        ''' <summary>Connects to folder's Folders collection; recursive adds every subfolder's, followNewFolders also the
        ''' ones of folders added later. False when folder is not a folder.</summary>
        Public Function ConnectTo(folder As Object, recursive As Boolean, Optional followNewFolders As Boolean = False) As Boolean
            Dim f As Olk.MAPIFolder = TryCast(folder, Olk.MAPIFolder)
            If f Is Nothing Then Return False
            RemoveConnection()
            m_recursive = recursive
            m_followNew = followNewFolders
            Hook(f)
            Return True
        End Function

        Private Sub Hook(folder As Olk.MAPIFolder)
            Dim folders As Olk.Folders = folder.Folders
            If m_connected.Contains(folders) Then Return
            AddHandler folders.FolderAdd, AddressOf OnFolderAdd
            AddHandler folders.FolderChange, AddressOf OnFolderChange
            AddHandler folders.FolderRemove, AddressOf OnFolderRemove
            m_connected.Add(folders)
            If m_recursive Then
                For Each child As Olk.MAPIFolder In folders
                    Hook(child)
                Next
            End If
        End Sub

        Private Sub Unhook(folders As Olk.Folders)
            RemoveHandler folders.FolderAdd, AddressOf OnFolderAdd
            RemoveHandler folders.FolderChange, AddressOf OnFolderChange
            RemoveHandler folders.FolderRemove, AddressOf OnFolderRemove
        End Sub

        ''' <summary>Keeps the top folder's connection, drops the subfolders'.</summary>
        Public Sub DisconnectSubFolders()
            For i As Integer = m_connected.Count - 1 To 1 Step -1
                Unhook(m_connected(i))
                m_connected.RemoveAt(i)
            Next
        End Sub

        Public Sub RemoveConnection()
            For Each folders As Olk.Folders In m_connected
                Unhook(folders)
            Next
            m_connected.Clear()
        End Sub

        Private Sub OnFolderAdd(folder As Olk.MAPIFolder)
            If m_recursive AndAlso m_followNew Then Hook(folder)
            Run(Sub() ProcessFolderAdd(folder))
        End Sub

        Private Sub OnFolderChange(folder As Olk.MAPIFolder)
            Run(Sub() ProcessFolderChange(folder))
        End Sub

        Private Sub OnFolderRemove()
            Run(Sub() ProcessFolderRemove())
        End Sub

        Private Sub Run(action As Action)
            If m_module Is Nothing Then action() Else m_module.Guard(action)
        End Sub
    End Class

    ''' <summary>Watches a folder's items (its Items collection; with recursive also the subfolders') and calls
    ''' ProcessItemAdd / ProcessItemChange / ProcessItemRemove.</summary>
    Public MustInherit Class ADXOutlookItemsEvents

        Private ReadOnly m_connected As New List(Of Olk.Items)
        Private m_module As ADXAddinModule

        Public Sub New(addinModule As ADXAddinModule)
            m_module = addinModule
        End Sub

        Public MustOverride Sub ProcessItemAdd(item As Object)
        Public MustOverride Sub ProcessItemChange(item As Object)
        Public MustOverride Sub ProcessItemRemove()

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_connected.Count > 0
            End Get
        End Property

        ''' <summary>Connects to folder's Items collection (and with recursive every subfolder's). False when folder is not
        ''' a folder.</summary>
        Public Function ConnectTo(folder As Object, recursive As Boolean) As Boolean
            Dim f As Olk.MAPIFolder = TryCast(folder, Olk.MAPIFolder)
            If f Is Nothing Then Return False
            RemoveConnection()
            Hook(f, recursive)
            Return True
        End Function

        Private Sub Hook(folder As Olk.MAPIFolder, recursive As Boolean)
            Dim items As Olk.Items = folder.Items
            AddHandler items.ItemAdd, AddressOf OnItemAdd
            AddHandler items.ItemChange, AddressOf OnItemChange
            AddHandler items.ItemRemove, AddressOf OnItemRemove
            m_connected.Add(items)
            If recursive Then
                For Each child As Olk.MAPIFolder In folder.Folders
                    Hook(child, True)
                Next
            End If
        End Sub

        Private Sub Unhook(items As Olk.Items)
            RemoveHandler items.ItemAdd, AddressOf OnItemAdd
            RemoveHandler items.ItemChange, AddressOf OnItemChange
            RemoveHandler items.ItemRemove, AddressOf OnItemRemove
        End Sub

        ''' <summary>Keeps the top folder's connection, drops the subfolders'.</summary>
        Public Sub DisconnectSubFolders()
            For i As Integer = m_connected.Count - 1 To 1 Step -1
                Unhook(m_connected(i))
                m_connected.RemoveAt(i)
            Next
        End Sub

        Public Sub RemoveConnection()
            For Each items As Olk.Items In m_connected
                Unhook(items)
            Next
            m_connected.Clear()
        End Sub

        Private Sub OnItemAdd(item As Object)
            Run(Sub() ProcessItemAdd(item))
        End Sub

        Private Sub OnItemChange(item As Object)
            Run(Sub() ProcessItemChange(item))
        End Sub

        Private Sub OnItemRemove()
            Run(Sub() ProcessItemRemove())
        End Sub

        Private Sub Run(action As Action)
            If m_module Is Nothing Then action() Else m_module.Guard(action)
        End Sub
    End Class

    Public Class ADXCancelEventArgs
        Inherits EventArgs
        Public Property Cancel As Boolean
    End Class

    ''' <summary>Watches single items of the Outlook stand-in and calls ProcessPropertyChange (a property was changed),
    ''' ProcessWrite (the item is being saved; Cancel stops the save) and ProcessBeforeDelete (Cancel stops the
    ''' deletion). Override the ones needed.</summary>
    Public MustInherit Class ADXOutlookItemEvents

        Private ReadOnly m_connected As New List(Of Olk.StoreItem)
        Private m_module As ADXAddinModule

        Public Sub New(addinModule As ADXAddinModule)
            m_module = addinModule
        End Sub

        Public Overridable Sub ProcessPropertyChange(name As String)
        End Sub

        Public Overridable Sub ProcessWrite(e As ADXCancelEventArgs)
        End Sub

        Public Overridable Sub ProcessBeforeDelete(item As Object, e As ADXCancelEventArgs)
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_connected.Count > 0
            End Get
        End Property

        ''' <summary>Connects to item's events; with disconnectPrevious the items connected so far are let go first.
        ''' False when item is not an Outlook item.</summary>
        Public Function ConnectTo(item As Object, disconnectPrevious As Boolean) As Boolean
            Dim i As Olk.StoreItem = TryCast(item, Olk.StoreItem)
            If i Is Nothing Then Return False
            If disconnectPrevious Then RemoveConnection()
            If m_connected.Contains(i) Then Return True
            AddHandler i.PropertyChange, AddressOf OnPropertyChange
            AddHandler i.Write, AddressOf OnWrite
            AddHandler i.BeforeDelete, AddressOf OnBeforeDelete
            m_connected.Add(i)
            Return True
        End Function

        Public Sub RemoveConnection()
            For Each i As Olk.StoreItem In m_connected
                RemoveHandler i.PropertyChange, AddressOf OnPropertyChange
                RemoveHandler i.Write, AddressOf OnWrite
                RemoveHandler i.BeforeDelete, AddressOf OnBeforeDelete
            Next
            m_connected.Clear()
        End Sub

        Private Sub OnPropertyChange(name As String)
            Run(Sub() ProcessPropertyChange(name))
        End Sub

        Private Sub OnWrite(ByRef cancel As Boolean)
            Dim e As New ADXCancelEventArgs With {.Cancel = cancel}
            Run(Sub() ProcessWrite(e))
            cancel = e.Cancel
        End Sub

        Private Sub OnBeforeDelete(item As Object, ByRef cancel As Boolean)
            Dim e As New ADXCancelEventArgs With {.Cancel = cancel}
            Run(Sub() ProcessBeforeDelete(item, e))
            cancel = e.Cancel
        End Sub

        Private Sub Run(action As Action)
            If m_module Is Nothing Then action() Else m_module.Guard(action)
        End Sub
    End Class

End Namespace
