' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): the explorer window,
' plain WinForms (runs under Mono and Xvfb): folder tree, item list of the current folder
' (multi-select = Explorer.Selection), File menu (New item, Open, Delete, New folder, Delete
' folder, folder Properties, Close).
'
' CONTRACT with the add-in framework stand-in (stubs/AddinExpress) and the host example:
' - Start: Dim app As New Microsoft.Office.Interop.Outlook.Application(storePath)
'          (connect the add-in with app as its host application), then
'          app.ActiveExplorer().Display() and System.Windows.Forms.Application.Run(app.ActiveExplorer().Window).
'          Closing the explorer window closes the inspectors and raises app.Quit.
' - Explorer.Window As ExplorerWindow and Inspector.Window As InspectorWindow return the forms
'   (both classes in namespace Microsoft.Office.Interop.Outlook, Inherits Form; created on first use).
' - Both windows: Public ReadOnly Property RibbonPanel As FlowLayoutPanel (docked top below the
'   menu/tool bar, empty, auto-sized, for ribbon controls) and LeftDock, RightDock, TopDock,
'   BottomDock As Panel (around the main content, hidden while empty, shown as soon as a control
'   is added; width 280 / height 180 by default, the adder may change it).
' - ExplorerWindow.ItemContextMenu As ContextMenuStrip: the item list's context menu (Open, Delete;
'   add more items to it).
' - ExplorerWindow events: FolderPropertiesOpening(folder As MAPIFolder, pages As TabControl),
'   raised by the folder Properties dialog before it shows (add TabPages to pages),
'   FolderPropertiesApply(folder As MAPIFolder), raised on OK and on Apply, and
'   OfficeThemeChanged(theme As Integer), raised when the user picks Office's theme (Options menu),
'   after it is kept as Office keeps it (HKCU\Software\Microsoft\Office\(version).0\Common, "UI Theme").
' - Object-model events: Explorer.Activate (window activated), BeforeFolderSwitch, FolderSwitch,
'   SelectionChange; Inspectors.NewInspector (before the inspector window shows); Inspector.Activate;
'   Application.Quit; item PropertyChange/Write/BeforeDelete; Items ItemAdd/ItemChange/ItemRemove;
'   Folders FolderAdd/FolderChange/FolderRemove. Items and Folders events come on the window thread
'   once the explorer window exists (a change made on another thread is posted there, as in Outlook);
'   the others on the thread that caused them.

Namespace Microsoft.Office.Interop.Outlook

    Public Class ExplorerWindow
        Inherits Form

        Private ReadOnly objExplorer As Explorer
        Private ReadOnly objStore As OutlookStore
        Private ReadOnly pnlRibbon As FlowLayoutPanel = WindowParts.NewRibbon()
        Private ReadOnly pnlLeft As Panel = WindowParts.NewDock(DockStyle.Left)
        Private ReadOnly pnlRight As Panel = WindowParts.NewDock(DockStyle.Right)
        Private ReadOnly pnlTop As Panel = WindowParts.NewDock(DockStyle.Top)
        Private ReadOnly pnlBottom As Panel = WindowParts.NewDock(DockStyle.Bottom)
        Private ReadOnly cmnItems As New ContextMenuStrip
        Private ReadOnly cmnFolders As New ContextMenuStrip
        Private ReadOnly tvwFolders As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Private ReadOnly lvwItems As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = True, .HideSelection = False}
        Private bolFilling As Boolean
        Private bolSelectionPending As Boolean
        Private intListedType As Integer = -1

        Public Event FolderPropertiesOpening(folder As MAPIFolder, pages As TabControl)
        Public Event FolderPropertiesApply(folder As MAPIFolder)
        Public Event OfficeThemeChanged(theme As Integer)

        Friend Sub New(explorer As Explorer)
            objExplorer = explorer
            objStore = explorer.App.Store
            objStore.SetUiThread()
            Text = "Outlook"
            Size = New Size(1000, 650)

            Dim mnuMain As New MenuStrip
            Dim mnuFile As New ToolStripMenuItem("&File")
            mnuFile.DropDownItems.Add(New ToolStripMenuItem("&New item", Nothing, Sub() NewItem(), Keys.Control Or Keys.N))
            mnuFile.DropDownItems.Add("&Open", Nothing, Sub() OpenSelected())
            mnuFile.DropDownItems.Add("&Delete", Nothing, Sub() DeleteSelected())
            mnuFile.DropDownItems.Add(New ToolStripSeparator)
            mnuFile.DropDownItems.Add("New &folder...", Nothing, Sub() NewFolder())
            mnuFile.DropDownItems.Add("Delete folder", Nothing, Sub() DeleteFolder())
            mnuFile.DropDownItems.Add("Folder &properties...", Nothing, Sub() ShowFolderProperties(objExplorer.CurrentFolder))
            mnuFile.DropDownItems.Add(New ToolStripSeparator)
            mnuFile.DropDownItems.Add("&Close", Nothing, Sub() Close())
            mnuMain.Items.Add(mnuFile)
            Dim mnuTheme As New ToolStripMenuItem("Office &theme")
            For Each strTheme As String In {"Blue=1", "Silver=2", "Black=3", "Dark gray=4", "Light gray=6", "White=7"}
                Dim intTheme As Integer = CInt(strTheme.Split("="c)(1))
                mnuTheme.DropDownItems.Add(strTheme.Split("="c)(0), Nothing, Sub() SetOfficeTheme(intTheme))
            Next
            mnuMain.Items.Add(New ToolStripMenuItem("&Options", Nothing, mnuTheme))

            cmnItems.Items.Add("&Open", Nothing, Sub() OpenSelected())
            cmnItems.Items.Add("&Delete", Nothing, Sub() DeleteSelected())
            lvwItems.ContextMenuStrip = cmnItems
            cmnFolders.Items.Add("New &folder...", Nothing, Sub() NewFolder())
            cmnFolders.Items.Add("Delete folder", Nothing, Sub() DeleteFolder())
            cmnFolders.Items.Add("&Properties...", Nothing, Sub() ShowFolderProperties(objExplorer.CurrentFolder))
            tvwFolders.ContextMenuStrip = cmnFolders

            Dim splMain As New SplitContainer With {.Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel1}
            splMain.Panel1.Controls.Add(tvwFolders)
            splMain.Panel2.Controls.Add(lvwItems)

            ' The control added last docks outermost.
            Controls.Add(splMain)
            Controls.Add(pnlLeft)
            Controls.Add(pnlRight)
            Controls.Add(pnlBottom)
            Controls.Add(pnlTop)
            Controls.Add(pnlRibbon)
            Controls.Add(mnuMain)
            MainMenuStrip = mnuMain
            splMain.SplitterDistance = 220

            AddHandler tvwFolders.AfterSelect, AddressOf Folders_AfterSelect
            ' Right-clicking a folder here makes it the selected node, which runs
            ' Folders_AfterSelect, sets CurrentFolder and raises the folder-switch events. In
            ' Outlook, a right-click opens the folder's menu without switching the explorer's
            ' folder.
            AddHandler tvwFolders.NodeMouseClick, Sub(s, e) If e.Button = MouseButtons.Right Then tvwFolders.SelectedNode = e.Node
            AddHandler lvwItems.SelectedIndexChanged, AddressOf Items_SelectedIndexChanged
            AddHandler lvwItems.DoubleClick, Sub() OpenSelected()
            AddHandler lvwItems.KeyDown, AddressOf Items_KeyDown
            AddHandler objStore.ItemsChanged, AddressOf Store_ItemsChanged
            AddHandler objStore.FoldersChanged, AddressOf Store_FoldersChanged

            FillTree()
            FillList()
        End Sub

        ''' <summary>Office's theme picked by the user: kept in the registry as Office keeps it, then OfficeThemeChanged.</summary>
        Private Sub SetOfficeTheme(Theme As Integer)
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\" & CInt(Val(objExplorer.App.Version)).ToString & ".0\Common")
                key.SetValue("UI Theme", Theme)
            End Using
            ' Outlook's object model has no event for a change of Office theme. This stub writes
            ' the registry value itself and then raises OfficeThemeChanged, so handlers see the
            ' new value already stored.
            RaiseEvent OfficeThemeChanged(Theme)
        End Sub

        Public ReadOnly Property RibbonPanel As FlowLayoutPanel
            Get
                Return pnlRibbon
            End Get
        End Property

        Public ReadOnly Property LeftDock As Panel
            Get
                Return pnlLeft
            End Get
        End Property

        Public ReadOnly Property RightDock As Panel
            Get
                Return pnlRight
            End Get
        End Property

        Public ReadOnly Property TopDock As Panel
            Get
                Return pnlTop
            End Get
        End Property

        Public ReadOnly Property BottomDock As Panel
            Get
                Return pnlBottom
            End Get
        End Property

        Public ReadOnly Property ItemContextMenu As ContextMenuStrip
            Get
                Return cmnItems
            End Get
        End Property

        ' Activate is raised when the window is shown (Xvfb without a window manager gives no
        ' activation) and on each activation after a deactivation.
        Private bolActive As Boolean

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            OnActivated(e)
        End Sub

        Protected Overrides Sub OnActivated(e As EventArgs)
            MyBase.OnActivated(e)
            If bolActive Then Return
            bolActive = True
            objExplorer.OnActivate()
        End Sub

        Protected Overrides Sub OnDeactivate(e As EventArgs)
            MyBase.OnDeactivate(e)
            bolActive = False
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            RemoveHandler objStore.ItemsChanged, AddressOf Store_ItemsChanged
            RemoveHandler objStore.FoldersChanged, AddressOf Store_FoldersChanged
            MyBase.OnFormClosed(e)
            objExplorer.OnClosed()
        End Sub

        Private Sub RunOnUI(action As Action)
            If IsDisposed Then Return
            If InvokeRequired Then BeginInvoke(action) Else action()
        End Sub

        Private Sub Store_ItemsChanged(folder As MAPIFolder, item As StoreItem)
            If folder Is objExplorer.CurrentFolder Then RunOnUI(Sub() FillList(item))
        End Sub

        Private Sub Store_FoldersChanged()
            RunOnUI(AddressOf FillTree)
        End Sub

#Region "Folder tree"

        Private Sub FillTree()
            bolFilling = True
            tvwFolders.BeginUpdate()
            tvwFolders.Nodes.Clear()
            For Each f As MAPIFolder In objExplorer.App.Session.Folders
                tvwFolders.Nodes.Add(FolderNode(f))
            Next
            tvwFolders.ExpandAll()
            SelectFolderNode(tvwFolders.Nodes)
            tvwFolders.EndUpdate()
            bolFilling = False
        End Sub

        Private Function FolderNode(folder As MAPIFolder) As TreeNode
            Dim node As New TreeNode(folder.Name) With {.Tag = folder}
            For Each f As MAPIFolder In folder.Folders
                node.Nodes.Add(FolderNode(f))
            Next
            Return node
        End Function

        Private Sub SelectFolderNode(nodes As TreeNodeCollection)
            For Each node As TreeNode In nodes
                If node.Tag Is objExplorer.CurrentFolder Then tvwFolders.SelectedNode = node
                SelectFolderNode(node.Nodes)
            Next
        End Sub

        Private Sub Folders_AfterSelect(sender As Object, e As TreeViewEventArgs)
            If bolFilling OrElse e.Node Is Nothing Then Return
            objExplorer.CurrentFolder = DirectCast(e.Node.Tag, MAPIFolder)
            If objExplorer.CurrentFolder IsNot e.Node.Tag Then
                ' BeforeFolderSwitch cancelled: back to the current folder.
                bolFilling = True
                SelectFolderNode(tvwFolders.Nodes)
                bolFilling = False
            End If
        End Sub

        ''' <summary>Called by the Explorer after CurrentFolder changed.</summary>
        Friend Sub ShowFolder()
            RunOnUI(Sub()
                        bolFilling = True
                        SelectFolderNode(tvwFolders.Nodes)
                        bolFilling = False
                        FillList()
                    End Sub)
        End Sub

        Private Sub NewFolder()
            Dim name As String = Interaction.InputBox("Name of the new folder:", "New folder").Trim
            If name.Length = 0 Then Return
            Try
                objExplorer.CurrentFolder.Folders.Add(name)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "New folder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Private Sub DeleteFolder()
            Dim folder As MAPIFolder = objExplorer.CurrentFolder
            If MessageBox.Show(Me, "Delete the folder '" & folder.Name & "'?", "Delete folder", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            Try
                objExplorer.CurrentFolder = objStore.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
                folder.Delete()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Delete folder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Private Sub ShowFolderProperties(folder As MAPIFolder)
            Using dlg As New Form With {.Text = "Properties: " & folder.Name, .Size = New Size(520, 460), .StartPosition = FormStartPosition.CenterParent,
                                        .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
                Dim general As New TabPage("General")
                Dim txtName As New TextBox With {.Text = folder.Name, .Location = New Point(100, 20), .Width = 360, .ReadOnly = folder.DefaultKind <> 0 OrElse folder.ParentFolder Is Nothing}
                general.Controls.Add(New Label With {.Text = "Name:", .Location = New Point(12, 23), .AutoSize = True})
                general.Controls.Add(txtName)
                general.Controls.Add(New Label With {.Text = "Path: " & folder.FolderPath & vbCrLf & vbCrLf &
                                                             "Contains: " & folder.DefaultItemType.ToString & vbCrLf & vbCrLf &
                                                             "Items: " & folder.Items.Count.ToString, .Location = New Point(12, 60), .AutoSize = True})
                tabs.TabPages.Add(general)

                Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
                Dim btnApply As New Button With {.Text = "Apply"}
                Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
                Dim btnOK As New Button With {.Text = "OK"}
                pnlButtons.Controls.AddRange({btnApply, btnCancel, btnOK})
                dlg.Controls.Add(tabs)
                dlg.Controls.Add(pnlButtons)
                dlg.AcceptButton = btnOK
                dlg.CancelButton = btnCancel

                Dim apply As Func(Of Boolean) = Function()
                                                    Try
                                                        If Not txtName.ReadOnly AndAlso txtName.Text.Trim.Length > 0 Then folder.Name = txtName.Text.Trim
                                                        OnFolderPropertiesApply(folder)
                                                        Return True
                                                    Catch ex As Exception
                                                        MessageBox.Show(dlg, ex.Message, dlg.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                        Return False
                                                    End Try
                                                End Function
                AddHandler btnApply.Click, Sub() apply()
                AddHandler btnOK.Click, Sub()
                                            If apply() Then dlg.DialogResult = DialogResult.OK
                                        End Sub

                RaiseEvent FolderPropertiesOpening(folder, tabs)
                dlg.ShowDialog(Me)
            End Using
        End Sub

        Private Sub OnFolderPropertiesApply(folder As MAPIFolder)
            RaiseEvent FolderPropertiesApply(folder)
        End Sub

#End Region

#Region "Item list"

        ''' <summary>Lists the current folder's items; a saved item (Changed) that is selected is reported again.</summary>
        Private Sub FillList(Optional changed As StoreItem = Nothing)
            Dim folder As MAPIFolder = objExplorer.CurrentFolder
            Text = folder.Name & " - Outlook"
            Dim selected As List(Of Object) = objExplorer.Selection.Cast(Of Object).ToList
            bolFilling = True
            lvwItems.BeginUpdate()
            If intListedType <> folder.DefaultItemType Then
                intListedType = folder.DefaultItemType
                lvwItems.Columns.Clear()
                Dim headers As String()
                Select Case folder.DefaultItemType
                    Case OlItemType.olContactItem : headers = {"Full name", "Company", "E-mail", "Business phone", "Categories"}
                    Case OlItemType.olAppointmentItem : headers = {"Subject", "Location", "Start", "End", "Categories"}
                    Case OlItemType.olTaskItem : headers = {"Subject", "Status", "Due date", "Categories"}
                    Case Else : headers = {"From", "Subject", "Received", "Categories"}
                End Select
                For Each h As String In headers
                    lvwItems.Columns.Add(h, If(h = "Subject" OrElse h = "Full name", 260, 150))
                Next
            End If
            lvwItems.Items.Clear()
            Dim still As New List(Of Object)
            For Each item As StoreItem In folder.Items
                Dim lvi As New ListViewItem(ColumnTexts(item, folder.DefaultItemType)) With {.Tag = item}
                lvwItems.Items.Add(lvi)
                If selected.Contains(item) Then
                    lvi.Selected = True
                    still.Add(item)
                End If
            Next
            lvwItems.EndUpdate()
            bolFilling = False
            objExplorer.SetSelection(still, changed)
        End Sub

        Private Shared Function ColumnTexts(item As StoreItem, folderType As OlItemType) As String()
            Select Case folderType
                Case OlItemType.olContactItem
                    Dim c As ContactItem = TryCast(item, ContactItem)
                    Return {If(c Is Nothing, item.Subject, c.FullName), item.GetStr("CompanyName"), item.GetStr("Email1Address"), item.GetStr("BusinessTelephoneNumber"), item.Categories}
                Case OlItemType.olAppointmentItem
                    Return {item.Subject, item.GetStr("Location"), WindowParts.DateText(item.GetDate("Start")), WindowParts.DateText(item.GetDate("End")), item.Categories}
                Case OlItemType.olTaskItem
                    Return {item.Subject, CType(item.GetInt("Status", 0), OlTaskStatus).ToString, WindowParts.DateText(item.GetDate("DueDate")), item.Categories}
                Case Else
                    Dim received As Date = item.GetDate("ReceivedTime")
                    Return {item.GetStr("SenderName"), item.Subject, WindowParts.DateText(If(received = StoreItem.NoDate, item.CreationTime, received)), item.Categories}
            End Select
        End Function

        Private Sub Items_SelectedIndexChanged(sender As Object, e As EventArgs)
            ' One SelectionChange for a burst of list changes (shift-click etc.).
            If bolFilling OrElse bolSelectionPending Then Return
            bolSelectionPending = True
            BeginInvoke(New Action(Sub()
                                       bolSelectionPending = False
                                       objExplorer.SetSelection(lvwItems.SelectedItems.Cast(Of ListViewItem).Select(Function(l) l.Tag).ToList)
                                   End Sub))
        End Sub

        ''' <summary>Called by the Explorer after AddToSelection/ClearSelection.</summary>
        Friend Sub ShowSelection()
            RunOnUI(Sub()
                        Dim selected As List(Of Object) = objExplorer.Selection.Cast(Of Object).ToList
                        bolFilling = True
                        For Each lvi As ListViewItem In lvwItems.Items
                            lvi.Selected = selected.Contains(lvi.Tag)
                        Next
                        bolFilling = False
                    End Sub)
        End Sub

        Private Sub Items_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Delete Then DeleteSelected()
            If e.KeyCode = Keys.Enter Then OpenSelected()
        End Sub

        Private Sub NewItem()
            Try
                DirectCast(objExplorer.CurrentFolder.Items.Add(), StoreItem).Display()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "New item", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Private Sub OpenSelected()
            For Each item As StoreItem In objExplorer.Selection
                item.Display()
            Next
        End Sub

        Private Sub DeleteSelected()
            Try
                For Each item As StoreItem In objExplorer.Selection
                    item.Delete()
                Next
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Delete", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

#End Region

    End Class

    ''' <summary>Pieces both windows use.</summary>
    Friend NotInheritable Class WindowParts

        Friend Shared Function NewRibbon() As FlowLayoutPanel
            Return New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = True}
        End Function

        ''' <summary>A docking place, hidden while it has no controls.</summary>
        Friend Shared Function NewDock(dock As DockStyle) As Panel
            Dim pnl As New Panel With {.Dock = dock, .Visible = False, .Width = 280, .Height = 180}
            AddHandler pnl.ControlAdded, Sub() pnl.Visible = True
            AddHandler pnl.ControlRemoved, Sub() pnl.Visible = pnl.Controls.Count > 0
            Return pnl
        End Function

        ''' <summary>A date as shown in the windows; Outlook's "none" date (4501-01-01) is empty.</summary>
        Friend Shared Function DateText(d As Date) As String
            Return If(d.Year = 4501, "", d.ToString("g"))
        End Function

    End Class

End Namespace
