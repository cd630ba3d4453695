' Stand-in for the add-in framework's ribbon components (AddinExpress.MSO: ADXRibbonTab, ADXRibbonGroup, ADXRibbonButton,
' ADXRibbonDropDown, ADXRibbonItem, ADXRibbonContextMenu, ADXBackstageView, ADXBackstageFastCommandButton,
' ADXKeyboardShortcut, IRibbonControl). The components only hold what the add-in sets; RibbonViews (below) turns them
' into real WinForms controls in the Outlook stand-in's windows and keeps those up to date when a property changes.
Namespace AddinExpress.MSO

    ''' <summary>Which Office windows show a ribbon component. The explorer has its own bit; every other bit is an
    ''' inspector kind (see RibbonViews.InspectorKind).</summary>
    <Flags()> Public Enum ADXRibbons
        OutlookMailCompose = &H1
        OutlookMailRead = &H2
        OutlookAppointment = &H4
        OutlookContact = &H8
        OutlookTask = &H10
        OutlookPost = &H20
        OutlookOtherItem = &H200
        OutlookExplorer = &H1000000
    End Enum

    Public Enum ADXRibbonXControlSize
        Regular = 0
        Large = 1
    End Enum

    Public Enum ADXOfficeHostApp
        ohaOutlook = 4
    End Enum

    ''' <summary>The control a ribbon callback comes from; Context is the Explorer or Inspector the control sits in
    ''' (for an item context menu the explorer's Selection).</summary>
    Public Interface IRibbonControl
        ''' <summary>
        ''' Only Context is offered in this stub; the library's IRibbonControl, like Office's own,
        ''' also gives the control's Id and Tag.
        ''' </summary>
        ReadOnly Property Context As Object
    End Interface

    Friend Class RibbonControlContext
        Implements IRibbonControl
        Private ReadOnly m_context As Object
        Public Sub New(context As Object)
            m_context = context
        End Sub
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
            Get
                Return m_context
            End Get
        End Property
    End Class

    ''' <summary>Common part of the ribbon components: the properties the add-in sets on all of them. Changed tells the
    ''' built views to refresh.</summary>
    Public MustInherit Class ADXRibbonComponent
        Inherits Component

        Friend Event Changed As EventHandler

        Private m_caption As String = ""
        Private m_visible As Boolean = True
        Private m_enabled As Boolean = True

        Protected Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Id As String = ""
        Public Property Ribbons As ADXRibbons
        Public Property ImageTransparentColor As Color = Color.Transparent

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(value As String)
                m_caption = value
                NotifyChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                m_visible = value
                NotifyChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                m_enabled = value
                NotifyChanged()
            End Set
        End Property

        Protected Friend Sub NotifyChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Child list of a tab, group, context menu or backstage view.</summary>
    Public Class ADXRibbonControls
        Inherits System.Collections.ObjectModel.Collection(Of ADXRibbonComponent)
    End Class

    Public Class ADXRibbonTab
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public ReadOnly Property Controls As New ADXRibbonControls
        ''' <summary>Every tab shows at once here: activating one makes sure it shows.</summary>
        Public Sub Activate()
            Visible = True
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public ReadOnly Property Controls As New ADXRibbonControls
    End Class

    Public Class ADXRibbonButton
        Inherits ADXRibbonComponent

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)

        Private m_screenTip As String = ""
        Private m_image As Integer = -1

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property ImageList As ImageList
        Public Property Size As ADXRibbonXControlSize
        Public Property Description As String = ""

        ''' <summary>Index into ImageList (or the module's Images when ImageList is not set).</summary>
        Public Property Image As Integer
            Get
                Return m_image
            End Get
            Set(value As Integer)
                m_image = value
                NotifyChanged()
            End Set
        End Property

        Public Property ScreenTip As String
            Get
                Return m_screenTip
            End Get
            Set(value As String)
                m_screenTip = value
                NotifyChanged()
            End Set
        End Property

        Friend Sub RaiseClick(context As Object)
            ' The pressed argument is always False in this stub, whereas the library passes the
            ' pressed state when the button is a toggle button.
            RaiseEvent OnClick(Me, New RibbonControlContext(context), False)
        End Sub
    End Class

    Public Class ADXRibbonItem
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    ''' <summary>Items of a drop-down; any change refreshes the drop-down's views.</summary>
    Public Class ADXRibbonItems
        Inherits System.Collections.ObjectModel.Collection(Of ADXRibbonItem)

        Private ReadOnly m_owner As ADXRibbonDropDown

        Friend Sub New(owner As ADXRibbonDropDown)
            m_owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ADXRibbonItem)
            MyBase.InsertItem(index, item)
            m_owner.NotifyChanged()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As ADXRibbonItem)
            MyBase.SetItem(index, item)
            m_owner.NotifyChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            m_owner.NotifyChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_owner.NotifyChanged()
        End Sub
    End Class

    Public Class ADXRibbonDropDown
        Inherits ADXRibbonComponent

        Public Event OnAction(sender As Object, control As IRibbonControl, selectedId As String, selectedIndex As Integer)

        Private m_screenTip As String = ""
        Private m_selected As Integer = -1
        Private ReadOnly m_items As ADXRibbonItems

        Public Sub New(container As IContainer)
            MyBase.New(container)
            m_items = New ADXRibbonItems(Me)
        End Sub

        Public ReadOnly Property Items As ADXRibbonItems
            Get
                Return m_items
            End Get
        End Property

        Public Property SelectedItemIndex As Integer
            Get
                Return m_selected
            End Get
            Set(value As Integer)
                m_selected = value
                NotifyChanged()
            End Set
        End Property

        Public Property ScreenTip As String
            Get
                Return m_screenTip
            End Get
            Set(value As String)
                m_screenTip = value
                NotifyChanged()
            End Set
        End Property

        ''' <summary>The user picked an entry: the selection moves there, then OnAction runs.</summary>
        Friend Sub RaiseAction(context As Object, index As Integer)
            m_selected = index
            Dim id As String = If(index >= 0 AndAlso index < m_items.Count, m_items(index).Id, "")
            RaiseEvent OnAction(Me, New RibbonControlContext(context), id, index)
        End Sub
    End Class

    ''' <summary>Buttons added to the Office context menus named in ContextMenuNames (in the explorer's item menu).</summary>
    Public Class ADXRibbonContextMenu
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public ReadOnly Property ContextMenuNames As New List(Of String)
        Public ReadOnly Property Controls As New ADXRibbonControls
    End Class

    Public Class ADXBackstageView
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public ReadOnly Property Controls As New ADXRibbonControls
    End Class

    ''' <summary>A command in Office's File menu, placed before the command named by InsertBeforeIdMso.</summary>
    Public Class ADXBackstageFastCommandButton
        Inherits ADXRibbonComponent

        Public Event OnClick(sender As Object, control As IRibbonControl)

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property Image As Integer = -1
        Public Property InsertBeforeIdMso As String = ""

        Friend Sub RaiseClick(context As Object)
            RaiseEvent OnClick(Me, New RibbonControlContext(context))
        End Sub
    End Class

    ''' <summary>A key combination (ShortcutText such as "Ctrl+F2") that raises Action in the Office windows while the
    ''' module's HandleShortcuts is on.</summary>
    Public Class ADXKeyboardShortcut
        Inherits Component

        Public Event Action(sender As Object)

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property ShortcutText As String = ""
        Public Property SupportedApps As ADXOfficeHostApp = ADXOfficeHostApp.ohaOutlook
        Public Property Enabled As Boolean = True

        ''' <summary>ShortcutText as Keys (modifiers Ctrl/Control, Shift, Alt joined by "+"); Keys.None when unreadable.</summary>
        Friend Function ShortcutKeys() As Keys
            Dim result As Keys = Keys.None
            For Each part As String In ShortcutText.Split("+"c)
                Dim p As String = part.Trim()
                Select Case p.ToLowerInvariant()
                    Case "ctrl", "control", "strg" : result = result Or Keys.Control
                    Case "shift", "umschalt" : result = result Or Keys.Shift
                    Case "alt" : result = result Or Keys.Alt
                    Case ""
                    Case Else
                        Dim k As Keys
                        If Not [Enum].TryParse(p, True, k) Then Return Keys.None
                        result = result Or k
                End Select
            Next
            Return result
        End Function

        Friend Sub RaiseAction()
            RaiseEvent Action(Me)
        End Sub
    End Class

    ''' <summary>Turns the ribbon components into WinForms controls for one window and keeps them in step with the
    ''' components (Caption, Visible, Enabled, ScreenTip, Image, drop-down items and selection).</summary>
    Friend Class RibbonViews

        Private ReadOnly m_module As ADXAddinModule
        Private ReadOnly m_context As Object
        Private ReadOnly m_tip As New ToolTip()
        Private ReadOnly m_unhook As New List(Of Action)

        Public Sub New(addinModule As ADXAddinModule, context As Object)
            m_module = addinModule
            m_context = context
        End Sub

        ''' <summary>The inspector kind bit (ADXRibbons) for the item an inspector shows.</summary>
        Public Shared Function InspectorKind(item As Object) As ADXRibbons
            Select Case If(item Is Nothing, "", TypeName(item).ToLowerInvariant())
                Case "mailitem"
                    ' A mail already in the store is read; a new one (not saved yet, no EntryID) is composed.
                    Dim saved As Boolean = False
                    Try : saved = CStr(item.EntryID) <> "" : Catch : End Try
                    Return If(saved, ADXRibbons.OutlookMailRead, ADXRibbons.OutlookMailCompose)
                Case "appointmentitem" : Return ADXRibbons.OutlookAppointment
                Case "contactitem" : Return ADXRibbons.OutlookContact
                Case "taskitem" : Return ADXRibbons.OutlookTask
                Case "postitem" : Return ADXRibbons.OutlookPost
                Case Else : Return ADXRibbons.OutlookOtherItem
            End Select
        End Function

        ''' <summary>Runs an update on the control's thread whenever the component changes, until the control goes.</summary>
        Private Sub Bind(component As ADXRibbonComponent, ctl As Control, update As Action)
            update()
            Dim handler As EventHandler = Sub(s, e)
                                              If ctl.IsDisposed Then Return
                                              If ctl.IsHandleCreated AndAlso ctl.InvokeRequired Then
                                                  ctl.BeginInvoke(update)
                                              Else
                                                  update()
                                              End If
                                          End Sub
            AddHandler component.Changed, handler
            m_unhook.Add(Sub() RemoveHandler component.Changed, handler)
        End Sub

        ''' <summary>Removes every binding (the window's controls are disposed by the caller).</summary>
        Public Sub Release()
            For Each a As Action In m_unhook
                a()
            Next
            m_unhook.Clear()
            m_tip.Dispose()
        End Sub

        Public Function ImageOf(index As Integer, list As ImageList, transparent As Color) As Image
            If list Is Nothing Then list = m_module.Images
            If list Is Nothing OrElse index < 0 OrElse index >= list.Images.Count Then Return Nothing
            Dim bmp As New Bitmap(list.Images(index))
            If transparent <> Color.Transparent AndAlso Not transparent.IsEmpty Then bmp.MakeTransparent(transparent)
            Return bmp
        End Function

        ''' <summary>A tab: its caption over a row of group boxes.</summary>
        Public Function BuildTab(tab As ADXRibbonTab) As Control
            Dim outer As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False,
                .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(2)}
            Dim header As New Label With {.AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
            Dim row As New FlowLayoutPanel With {.FlowDirection = FlowDirection.LeftToRight, .WrapContents = False,
                .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(0)}
            outer.Controls.Add(header)
            outer.Controls.Add(row)
            For Each child As ADXRibbonComponent In tab.Controls
                Dim group As ADXRibbonGroup = TryCast(child, ADXRibbonGroup)
                If group IsNot Nothing Then row.Controls.Add(BuildGroup(group))
            Next
            Bind(tab, outer, Sub()
                                 header.Text = tab.Caption
                                 outer.Visible = tab.Visible
                             End Sub)
            Return outer
        End Function

        Private Function BuildGroup(group As ADXRibbonGroup) As Control
            Dim box As New GroupBox With {.Margin = New Padding(2)}
            Dim flow As New FlowLayoutPanel With {.FlowDirection = FlowDirection.LeftToRight, .WrapContents = False,
                .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Location = New Point(4, 16)}
            box.Controls.Add(flow)
            For Each child As ADXRibbonComponent In group.Controls
                If TypeOf child Is ADXRibbonButton Then
                    flow.Controls.Add(BuildButton(DirectCast(child, ADXRibbonButton)))
                ElseIf TypeOf child Is ADXRibbonDropDown Then
                    flow.Controls.Add(BuildDropDown(DirectCast(child, ADXRibbonDropDown)))
                End If
            Next
            ' The box takes the size of its row of controls (and follows it when a control shows, hides or grows).
            Dim fit As Action = Sub() box.Size = New Size(Math.Max(flow.PreferredSize.Width, TextRenderer.MeasureText(box.Text, box.Font).Width) + 10, flow.PreferredSize.Height + 22)
            AddHandler flow.Layout, Sub(s, e) fit()
            Bind(group, box, Sub()
                                 box.Text = group.Caption
                                 box.Visible = group.Visible
                                 box.Enabled = group.Enabled
                                 fit()
                             End Sub)
            Return box
        End Function

        Private Function BuildButton(button As ADXRibbonButton) As Control
            Dim b As New Button With {.Margin = New Padding(2)}
            Dim large As Boolean = (button.Size = ADXRibbonXControlSize.Large)
            b.TextImageRelation = If(large, TextImageRelation.ImageAboveText, TextImageRelation.ImageBeforeText)
            AddHandler b.Click, Sub(s, e) m_module.Guard(Sub() button.RaiseClick(m_context))
            Bind(button, b, Sub()
                                b.Text = button.Caption
                                b.Image = ImageOf(button.Image, button.ImageList, button.ImageTransparentColor)
                                Dim textSize As Size = TextRenderer.MeasureText(b.Text, b.Font)
                                Dim imageSize As Size = If(b.Image Is Nothing, Size.Empty, b.Image.Size)
                                If large Then
                                    b.Size = New Size(Math.Max(64, Math.Max(textSize.Width, imageSize.Width) + 16), Math.Max(64, textSize.Height + imageSize.Height + 16))
                                Else
                                    b.Size = New Size(textSize.Width + imageSize.Width + 20, Math.Max(24, Math.Max(textSize.Height, imageSize.Height) + 8))
                                End If
                                b.Visible = button.Visible
                                b.Enabled = button.Enabled
                                m_tip.SetToolTip(b, (button.ScreenTip & vbLf & button.Description).Trim())
                            End Sub)
            Return b
        End Function

        Private Function BuildDropDown(dropDown As ADXRibbonDropDown) As Control
            Dim panel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False,
                .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(2)}
            Dim label As New Label With {.AutoSize = True}
            Dim combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
            panel.Controls.Add(label)
            panel.Controls.Add(combo)
            AddHandler combo.SelectionChangeCommitted,
                Sub(s, e)
                    Dim index As Integer = combo.SelectedIndex
                    m_module.Guard(Sub() dropDown.RaiseAction(m_context, index))
                End Sub
            Bind(dropDown, panel, Sub()
                                      label.Text = dropDown.Caption
                                      combo.BeginUpdate()
                                      combo.Items.Clear()
                                      For Each item As ADXRibbonItem In dropDown.Items
                                          combo.Items.Add(item.Caption)
                                      Next
                                      combo.EndUpdate()
                                      combo.SelectedIndex = If(dropDown.SelectedItemIndex >= 0 AndAlso dropDown.SelectedItemIndex < combo.Items.Count, dropDown.SelectedItemIndex, -1)
                                      panel.Visible = dropDown.Visible
                                      panel.Enabled = dropDown.Enabled
                                      m_tip.SetToolTip(combo, dropDown.ScreenTip)
                                      m_tip.SetToolTip(label, dropDown.ScreenTip)
                                  End Sub)
            Return panel
        End Function

        ''' <summary>Menu entries for the buttons of a context menu (Context of the click: the explorer's Selection).</summary>
        Public Function BuildMenuItems(menu As ADXRibbonContextMenu, selection As Object) As List(Of ToolStripItem)
            Dim result As New List(Of ToolStripItem)
            For Each child As ADXRibbonComponent In menu.Controls
                Dim button As ADXRibbonButton = TryCast(child, ADXRibbonButton)
                If button Is Nothing OrElse Not button.Visible Then Continue For
                Dim entry As New ToolStripMenuItem(button.Caption, ImageOf(button.Image, button.ImageList, button.ImageTransparentColor))
                entry.Enabled = button.Enabled
                entry.ToolTipText = button.ScreenTip
                AddHandler entry.Click, Sub(s, e) m_module.Guard(Sub() button.RaiseClick(selection))
                result.Add(entry)
            Next
            Return result
        End Function

        ''' <summary>A File-menu entry for a backstage fast command.</summary>
        Public Function BuildMenuItem(command As ADXBackstageFastCommandButton) As ToolStripMenuItem
            Dim entry As New ToolStripMenuItem()
            entry.Name = command.Id
            AddHandler entry.Click, Sub(s, e) m_module.Guard(Sub() command.RaiseClick(m_context))
            Dim update As Action = Sub()
                                       entry.Text = command.Caption
                                       entry.Image = ImageOf(command.Image, Nothing, command.ImageTransparentColor)
                                       entry.Visible = command.Visible
                                       entry.Enabled = command.Enabled
                                   End Sub
            update()
            Dim handler As EventHandler = Sub(s, e) update()
            AddHandler command.Changed, handler
            m_unhook.Add(Sub() RemoveHandler command.Changed, handler)
            Return entry
        End Function

    End Class

End Namespace
