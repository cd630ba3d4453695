' Stand-in for the add-in framework's per-window work (AddinExpress.MSO): what the framework puts into one explorer or
' inspector window of the Outlook stand-in while the module is connected (ribbon tabs, item context menu entries, File
' menu commands, keyboard shortcuts, folder pages) and the Outlook events it passes on (ADXOutlookAppEvents, forms
' managers).
Namespace AddinExpress.MSO

    Friend Class OfficeWindow

        Private ReadOnly m_module As ADXAddinModule
        Private ReadOnly m_explorer As Olk.Explorer
        Private ReadOnly m_inspector As Olk.Inspector
        Private ReadOnly m_form As Form
        Private ReadOnly m_docks As New AddinExpress.OL.WindowDocks
        Private ReadOnly m_views As RibbonViews
        Private ReadOnly m_built As New List(Of Control)
        Private ReadOnly m_menuEntries As New List(Of ToolStripItem)
        Private ReadOnly m_contextEntries As New List(Of ToolStripItem)
        Private ReadOnly m_pages As New List(Of ADXOlPropertyPage)
        Private ReadOnly m_unhook As New List(Of Action)
        Private m_released As Boolean

        Public ReadOnly Property IsExplorer As Boolean
            Get
                Return m_explorer IsNot Nothing
            End Get
        End Property

        Private ReadOnly Property Host As Object
            Get
                Return If(CObj(m_explorer), m_inspector)
            End Get
        End Property

        Public Sub New(addinModule As ADXAddinModule, explorer As Olk.Explorer)
            m_module = addinModule
            m_explorer = explorer
            Dim window As Olk.ExplorerWindow = explorer.Window
            m_form = window
            m_views = New RibbonViews(addinModule, explorer)
            SetDocks(window.LeftDock, window.RightDock, window.TopDock, window.BottomDock)
            BuildRibbon(window.RibbonPanel, ADXRibbons.OutlookExplorer)
            BuildFileMenu()
            HookKeys()

            AddHandler window.ItemContextMenu.Opening, AddressOf OnContextMenuOpening
            AddHandler window.FolderPropertiesOpening, AddressOf OnFolderPropertiesOpening
            AddHandler window.FolderPropertiesApply, AddressOf OnFolderPropertiesApply
            AddHandler window.OfficeThemeChanged, AddressOf OnOfficeThemeChanged
            AddHandler explorer.FolderSwitch, AddressOf OnFolderSwitch
            AddHandler explorer.SelectionChange, AddressOf OnSelectionChange
            AddHandler explorer.Activate, AddressOf OnActivated
            m_unhook.Add(Sub()
                             RemoveHandler window.ItemContextMenu.Opening, AddressOf OnContextMenuOpening
                             RemoveHandler window.FolderPropertiesOpening, AddressOf OnFolderPropertiesOpening
                             RemoveHandler window.FolderPropertiesApply, AddressOf OnFolderPropertiesApply
                             RemoveHandler window.OfficeThemeChanged, AddressOf OnOfficeThemeChanged
                             RemoveHandler explorer.FolderSwitch, AddressOf OnFolderSwitch
                             RemoveHandler explorer.SelectionChange, AddressOf OnSelectionChange
                             RemoveHandler explorer.Activate, AddressOf OnActivated
                             For Each e As ToolStripItem In m_contextEntries
                                 window.ItemContextMenu.Items.Remove(e)
                             Next
                         End Sub)
        End Sub

        Public Sub New(addinModule As ADXAddinModule, inspector As Olk.Inspector)
            m_module = addinModule
            m_inspector = inspector
            Dim window As Olk.InspectorWindow = inspector.Window
            m_form = window
            m_views = New RibbonViews(addinModule, inspector)
            SetDocks(window.LeftDock, window.RightDock, window.TopDock, window.BottomDock)
            BuildRibbon(window.RibbonPanel, RibbonViews.InspectorKind(inspector.CurrentItem))
            HookKeys()

            AddHandler inspector.Activate, AddressOf OnActivated
            AddHandler m_form.FormClosed, AddressOf OnFormClosed
            m_unhook.Add(Sub()
                             RemoveHandler inspector.Activate, AddressOf OnActivated
                             RemoveHandler m_form.FormClosed, AddressOf OnFormClosed
                         End Sub)
        End Sub

        Private Sub SetDocks(left As Panel, right As Panel, top As Panel, bottom As Panel)
            m_docks.Left = left
            m_docks.Right = right
            m_docks.Top = top
            m_docks.Bottom = bottom
        End Sub

        Private Sub AppEvents(raise As Action(Of ADXOutlookAppEvents))
            For Each events As ADXOutlookAppEvents In m_module.ComponentsOf(Of ADXOutlookAppEvents)()
                m_module.Guard(Sub() raise(events))
            Next
        End Sub

        Private Function App() As Object
            Return m_module.HostApplication
        End Function

#Region "Ribbon, File menu, keys"

        ''' <summary>The module's tabs whose Ribbons include this window's bit, in the window's ribbon panel.</summary>
        Private Sub BuildRibbon(panel As FlowLayoutPanel, windowBit As ADXRibbons)
            For Each tab As ADXRibbonTab In m_module.ComponentsOf(Of ADXRibbonTab)()
                If (tab.Ribbons And windowBit) = 0 Then Continue For
                Dim ctl As Control = m_views.BuildTab(tab)
                panel.Controls.Add(ctl)
                m_built.Add(ctl)
            Next
        End Sub

        ''' <summary>Backstage fast commands of enabled explorer backstage views go into the window's first menu (File),
        ''' before the entry named InsertBeforeIdMso, or before its last entry.</summary>
        Private Sub BuildFileMenu()
            Dim menu As ToolStripMenuItem = Nothing
            If m_form.MainMenuStrip IsNot Nothing AndAlso m_form.MainMenuStrip.Items.Count > 0 Then
                menu = TryCast(m_form.MainMenuStrip.Items(0), ToolStripMenuItem)
            End If
            If menu Is Nothing Then Return
            For Each view As ADXBackstageView In m_module.ComponentsOf(Of ADXBackstageView)()
                If Not view.Enabled OrElse (view.Ribbons And ADXRibbons.OutlookExplorer) = 0 Then Continue For
                For Each command As ADXBackstageFastCommandButton In view.Controls.OfType(Of ADXBackstageFastCommandButton)()
                    Dim entry As ToolStripMenuItem = m_views.BuildMenuItem(command)
                    Dim at As Integer = menu.DropDownItems.IndexOfKey(command.InsertBeforeIdMso)
                    If at < 0 Then at = Math.Max(0, menu.DropDownItems.Count - 1)
                    menu.DropDownItems.Insert(at, entry)
                    m_menuEntries.Add(entry)
                Next
            Next
            m_unhook.Add(Sub()
                             For Each e As ToolStripItem In m_menuEntries
                                 menu.DropDownItems.Remove(e)
                                 e.Dispose()
                             Next
                         End Sub)
        End Sub

        ''' <summary>Office's theme changed by the user: the module hears it as from Office.</summary>
        Private Sub OnOfficeThemeChanged(theme As Integer)
            m_module.ChangeOfficeColorScheme(CType(theme, OfficeColorScheme))
        End Sub

        Private Sub HookKeys()
            m_form.KeyPreview = True
            AddHandler m_form.KeyDown, AddressOf OnKeyDown
            m_unhook.Add(Sub() RemoveHandler m_form.KeyDown, AddressOf OnKeyDown)
        End Sub

        Private Sub OnKeyDown(sender As Object, e As KeyEventArgs)
            If Not m_module.HandleShortcuts Then Return
            For Each shortcut As ADXKeyboardShortcut In m_module.ComponentsOf(Of ADXKeyboardShortcut)()
                If shortcut.Enabled AndAlso shortcut.SupportedApps = ADXOfficeHostApp.ohaOutlook AndAlso
                   shortcut.ShortcutKeys() <> Keys.None AndAlso shortcut.ShortcutKeys() = e.KeyData Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    m_module.Guard(Sub() shortcut.RaiseAction())
                End If
            Next
        End Sub

#End Region

#Region "Item context menu"

        ''' <summary>The Office name of the item context menu for a selection.</summary>
        Private Shared Function ContextMenuName(selection As Olk.Selection) As String
            If selection Is Nothing OrElse selection.Count = 0 Then Return ""
            If selection.Count > 1 Then Return "Outlook.Explorer.ContextMenuMultipleItems"
            Dim kind As String = TypeName(selection.Item(1))
            If kind = "AppointmentItem" Then kind = "CalendarItem"
            Return "Outlook.Explorer.ContextMenu" & kind
        End Function

        Private Sub OnContextMenuOpening(sender As Object, e As CancelEventArgs)
            Dim menu As ContextMenuStrip = DirectCast(sender, ContextMenuStrip)
            For Each entry As ToolStripItem In m_contextEntries
                menu.Items.Remove(entry)
                entry.Dispose()
            Next
            m_contextEntries.Clear()
            Dim selection As Olk.Selection = m_explorer.Selection
            Dim name As String = ContextMenuName(selection)
            For Each cm As ADXRibbonContextMenu In m_module.ComponentsOf(Of ADXRibbonContextMenu)()
                If Not cm.Enabled OrElse (cm.Ribbons And ADXRibbons.OutlookExplorer) = 0 Then Continue For
                If Not cm.ContextMenuNames.Contains(name) Then Continue For
                Dim entries As List(Of ToolStripItem) = m_views.BuildMenuItems(cm, selection)
                If entries.Count > 0 AndAlso menu.Items.Count > 0 Then entries.Insert(0, New ToolStripSeparator())
                For Each entry As ToolStripItem In entries
                    menu.Items.Add(entry)
                    m_contextEntries.Add(entry)
                Next
            Next
            If menu.Items.Count = 0 Then e.Cancel = True
        End Sub

#End Region

#Region "Folder properties"

        ''' <summary>A folder's Properties opens: NamespaceOptionPagesAdd, then a tab for every folder page whose
        ''' ItemTypes include the folder's default item type.</summary>
        Private Sub OnFolderPropertiesOpening(folder As Olk.MAPIFolder, pages As TabControl)
            Dim app As Object = Me.App()
            ' Handlers receive the dialog's WinForms TabControl as the pages argument here.
            ' Outlook's NameSpace.OptionsPagesAdd instead passes a PropertyPages collection, to
            ' which pages are added with a title.
            AppEvents(Sub(ev) ev.RaiseNamespaceOptionPagesAdd(app, pages, folder))
            m_pages.RemoveAll(Function(p) p.IsDisposed)
            Dim bit As Integer = 1 << CInt(folder.DefaultItemType)
            For Each fp As ADXOlFolderPage In m_module.FolderPages
                If (CInt(fp.ItemTypes) And bit) = 0 Then Continue For
                Dim page As ADXOlPropertyPage = Nothing
                m_module.Guard(Sub() page = fp.CreatePage(m_module.GetType().Assembly))
                If page Is Nothing Then Continue For
                Dim tab As New TabPage(fp.PageTitle)
                page.Dock = DockStyle.Fill
                tab.Controls.Add(page)
                pages.TabPages.Add(tab)
                m_pages.Add(page)
                Dim p As ADXOlPropertyPage = page
                AddHandler page.StatusChanged, Sub(s, e) UpdateApplyButton(p.FindForm())
            Next
        End Sub

        ''' <summary>As Office does after a page's OnStatusChange: the pages of the dialog are asked Dirty, and the dialog's
        ''' Apply button is enabled when one is.</summary>
        Private Sub UpdateApplyButton(dialog As Form)
            If dialog Is Nothing Then Return
            Dim dirty As Boolean = False
            For Each page As ADXOlPropertyPage In m_pages
                If page.IsDisposed OrElse page.FindForm() IsNot dialog Then Continue For
                Dim p As ADXOlPropertyPage = page
                m_module.Guard(Sub() dirty = dirty Or p.IsDirty())
            Next
            Dim apply As Button = FindButton(dialog, "Apply")
            If apply IsNot Nothing AndAlso dirty Then apply.Enabled = True
        End Sub

        Private Shared Function FindButton(parent As Control, text As String) As Button
            For Each c As Control In parent.Controls
                If TypeOf c Is Button AndAlso c.Text = text Then Return DirectCast(c, Button)
                Dim inner As Button = FindButton(c, text)
                If inner IsNot Nothing Then Return inner
            Next
            Return Nothing
        End Function

        ''' <summary>The dialog's Apply: every page of this dialog that reports Dirty gets Apply.</summary>
        Private Sub OnFolderPropertiesApply(folder As Olk.MAPIFolder)
            ' Outlook calls Apply only on the pages of the dialog whose Apply was pressed. This
            ' stub asks every live page this window has added, whichever dialog holds it, and
            ' applies each one that reports Dirty.
            For Each page As ADXOlPropertyPage In m_pages.ToList()
                If page.IsDisposed Then Continue For
                Dim p As ADXOlPropertyPage = page
                Dim dirty As Boolean = False
                m_module.Guard(Sub() dirty = p.IsDirty())
                If dirty Then m_module.Guard(Sub() p.RaiseApply())
            Next
        End Sub

#End Region

#Region "Window events"

        ''' <summary>After start and for each new inspector: the forms managers place their panes.</summary>
        Public Sub ShowForms()
            For Each manager As AddinExpress.OL.ADXOlFormsManager In m_module.ComponentsOf(Of AddinExpress.OL.ADXOlFormsManager)()
                If IsExplorer Then
                    manager.ExplorerFolderSwitch(m_explorer, m_docks, m_explorer.CurrentFolder)
                Else
                    manager.InspectorOpened(m_inspector, m_docks)
                End If
            Next
            If IsExplorer Then
                Dim app As Object = Me.App()
                AppEvents(Sub(ev) ev.RaiseCommandBarsUpdate(app))
            End If
        End Sub

        Private Sub OnFolderSwitch()
            For Each manager As AddinExpress.OL.ADXOlFormsManager In m_module.ComponentsOf(Of AddinExpress.OL.ADXOlFormsManager)()
                manager.ExplorerFolderSwitch(m_explorer, m_docks, m_explorer.CurrentFolder)
            Next
            Dim app As Object = Me.App()
            AppEvents(Sub(ev) ev.RaiseCommandBarsUpdate(app))
        End Sub

        Private Sub OnSelectionChange()
            For Each manager As AddinExpress.OL.ADXOlFormsManager In m_module.ComponentsOf(Of AddinExpress.OL.ADXOlFormsManager)()
                manager.ExplorerSelectionChange(m_explorer)
            Next
            Dim app As Object = Me.App()
            AppEvents(Sub(ev) ev.RaiseCommandBarsUpdate(app))
        End Sub

        Private Sub OnActivated()
            Dim app As Object = Me.App()
            If IsExplorer Then
                AppEvents(Sub(ev) ev.RaiseExplorerActivate(app, m_explorer))
            Else
                Dim folderName As String = ""
                Try
                    folderName = CStr(m_inspector.CurrentItem.Parent.Name)
                Catch
                End Try
                AppEvents(Sub(ev) ev.RaiseInspectorActivate(app, m_inspector, folderName))
            End If
        End Sub

        ''' <summary>An inspector window closed (the explorer's closing comes as the application's Quit).</summary>
        Private Sub OnFormClosed(sender As Object, e As FormClosedEventArgs)
            m_module.WindowClosed(Me)
        End Sub

        ''' <summary>Takes everything the framework put into the window out again (panes hidden and disposed).</summary>
        Public Sub Release()
            If m_released Then Return
            m_released = True
            For Each manager As AddinExpress.OL.ADXOlFormsManager In m_module.ComponentsOf(Of AddinExpress.OL.ADXOlFormsManager)()
                manager.WindowClosed(Host)
            Next
            For Each a As Action In m_unhook
                a()
            Next
            m_unhook.Clear()
            For Each ctl As Control In m_built
                If ctl.Parent IsNot Nothing Then ctl.Parent.Controls.Remove(ctl)
                ctl.Dispose()
            Next
            m_built.Clear()
            m_views.Release()
        End Sub

#End Region

    End Class

End Namespace
