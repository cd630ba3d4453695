' Stand-in for the add-in framework's Outlook forms manager (AddinExpress.OL: ADXOlFormsManager, ADXOlFormsCollectionItem,
' ADXOlForm, BeforeFormInstanceCreateEventArgs and the layout/item-type enumerations). For the explorer's current folder
' and for each open inspector, every collection item that fits (folder, item types, message class) is offered through
' ADXBeforeFormInstanceCreate, then its form (FormClassName, created from the add-in's assembly) is docked as a pane into
' the window's Left/Right/Top/Bottom dock panel of the Outlook stand-in.
Namespace AddinExpress.OL

    Public Enum ADXRegionState
        Hidden = 1
        Minimized = 2
        Normal = 3
    End Enum

    ''' <summary>Folder default item types; bit n stands for Outlook's OlItemType value n.</summary>
    <Flags()> Public Enum ADXOlExplorerItemTypes
        olMailItem = 1
        olAppointmentItem = 2
        olContactItem = 4
        olTaskItem = 8
        olPostItem = 64
    End Enum

    ''' <summary>Kinds of item an inspector shows (see FormPlacement.InspectorItemType).</summary>
    <Flags()> Public Enum ADXOlInspectorItemTypes
        olAppointment = &H2
        olMeetingRequest = &H4
        olContact = &H80
        olMail = &H200
        olPost = &H400
        olTask = &H800
        olTaskRequest = &H1000
        olReport = &H20000
    End Enum

    ''' <summary>Where a pane goes in the explorer window.</summary>
    Public Enum ADXOlExplorerLayout
        Unknown = 0
        LeftSubpane = 1
        BottomSubpane = 2
        RightSubpane = 3
        TopSubpane = 4
    End Enum

    ''' <summary>Where a pane goes in the inspector window.</summary>
    Public Enum ADXOlInspectorLayout
        Unknown = 0
        LeftSubpane = 1
        BottomSubpane = 2
        RightSubpane = 3
        TopSubpane = 4
    End Enum

    ''' <summary>Regions a user may drag a pane to (stored only: panes are not dragged here).</summary>
    <Flags()> Public Enum ADXOlExplorerAllowedDropRegions
        LeftSubpane = 1
        BottomSubpane = 2
        RightSubpane = 4
        TopSubpane = 8
    End Enum

    <Flags()> Public Enum ADXOlInspectorAllowedDropRegions
        LeftSubpane = 1
        BottomSubpane = 2
        RightSubpane = 4
        TopSubpane = 8
    End Enum

    Public Class BeforeFormInstanceCreateEventArgs
        Inherits EventArgs

        Friend Sub New(item As ADXOlFormsCollectionItem, explorer As Object, inspector As Object, folder As Object)
            Me.Item = item
            ExplorerObj = explorer
            InspectorObj = inspector
            FolderObj = folder
        End Sub

        Public ReadOnly Property Item As ADXOlFormsCollectionItem
        Public ReadOnly Property ExplorerObj As Object
        Public ReadOnly Property InspectorObj As Object
        Public ReadOnly Property FolderObj As Object
        Public Property Cancel As Boolean
    End Class

    Public Class ADXOlFormsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ADXOlFormsCollectionItem)
    End Class

    ''' <summary>The dock panels of one Outlook window.</summary>
    Friend Class WindowDocks
        Public Left, Right, Top, Bottom As Panel

        Public Function Region(layout As Integer) As Panel
            Select Case layout
                Case ADXOlExplorerLayout.LeftSubpane : Return Left
                Case ADXOlExplorerLayout.BottomSubpane : Return Bottom
                Case ADXOlExplorerLayout.TopSubpane : Return Top
                Case Else : Return Right
            End Select
        End Function
    End Class

    Public Class ADXOlFormsManager
        Inherits Component

        Public Event ADXBeforeFormInstanceCreate(sender As Object, args As BeforeFormInstanceCreateEventArgs)

        Private m_owner As Object

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Items As New ADXOlFormsCollection

        ''' <summary>The add-in module whose assembly holds the forms (FormClassName).</summary>
        Public Sub SetOwner(owner As Object)
            m_owner = owner
        End Sub

        Private Function Module_() As AddinExpress.MSO.ADXAddinModule
            Return TryCast(m_owner, AddinExpress.MSO.ADXAddinModule)
        End Function

        Private Sub Guard(action As Action)
            Dim m As AddinExpress.MSO.ADXAddinModule = Module_()
            If m Is Nothing Then action() Else m.Guard(action)
        End Sub

        ''' <summary>The explorer shows another folder (also at start): panes that fit are created or shown again and get
        ''' ADXFolderSwitch; panes that no longer fit are hidden.</summary>
        Friend Sub ExplorerFolderSwitch(explorer As Object, docks As WindowDocks, folder As Object)
            For Each item As ADXOlFormsCollectionItem In Items
                Dim fits As Boolean = False
                Guard(Sub() fits = item.FitsExplorer(folder))
                Dim form As ADXOlForm = item.InstanceFor(explorer)
                If fits Then
                    If form Is Nothing Then
                        form = CreateInstance(item, explorer, Nothing, folder)
                        If form Is Nothing Then Continue For
                        form.DockInto(docks.Region(item.ExplorerLayout), item.AlwaysShowHeader)
                    End If
                    form.FolderObj = folder
                    Dim f As ADXOlForm = form
                    If Not form.IsShownByManager Then Guard(Sub() f.ShowPane())
                    Guard(Sub() f.RaiseFolderSwitch(folder))
                ElseIf form IsNot Nothing Then
                    Dim f As ADXOlForm = form
                    Guard(Sub() f.HidePane())
                End If
            Next
        End Sub

        Friend Sub ExplorerSelectionChange(explorer As Object)
            For Each item As ADXOlFormsCollectionItem In Items
                Dim form As ADXOlForm = item.InstanceFor(explorer)
                If form IsNot Nothing AndAlso form.IsShownByManager Then Guard(Sub() form.RaiseSelectionChange())
            Next
        End Sub

        ''' <summary>An inspector opened: panes for its item are created, docked and shown.</summary>
        Friend Sub InspectorOpened(inspector As Object, docks As WindowDocks)
            Dim currentItem As Object = Nothing
            Dim folder As Object = Nothing
            Try
                currentItem = inspector.CurrentItem
                folder = currentItem.Parent
            Catch
            End Try
            For Each item As ADXOlFormsCollectionItem In Items
                Dim fits As Boolean = False
                Guard(Sub() fits = item.FitsInspector(currentItem, folder))
                If Not fits OrElse item.InstanceFor(inspector) IsNot Nothing Then Continue For
                Dim form As ADXOlForm = CreateInstance(item, Nothing, inspector, folder)
                If form Is Nothing Then Continue For
                form.DockInto(docks.Region(item.InspectorLayout), item.AlwaysShowHeader)
                Guard(Sub() form.ShowPane())
            Next
        End Sub

        ''' <summary>The window closes (or the add-in disconnects): its panes are hidden and disposed.</summary>
        Friend Sub WindowClosed(host As Object)
            For Each item As ADXOlFormsCollectionItem In Items
                Dim form As ADXOlForm = item.InstanceFor(host)
                If form Is Nothing Then Continue For
                Guard(Sub() form.HidePane())
                item.Instances.Remove(form)
                Guard(Sub() form.Undock())
            Next
        End Sub

        Private Function CreateInstance(item As ADXOlFormsCollectionItem, explorer As Object, inspector As Object, folder As Object) As ADXOlForm
            Dim args As New BeforeFormInstanceCreateEventArgs(item, explorer, inspector, folder)
            Guard(Sub() RaiseEvent ADXBeforeFormInstanceCreate(Me, args))
            If args.Cancel Then Return Nothing
            Dim formType As Type = Nothing
            If m_owner IsNot Nothing Then formType = m_owner.GetType().Assembly.GetType(item.FormClassName)
            If formType Is Nothing Then
                For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    formType = asm.GetType(item.FormClassName)
                    If formType IsNot Nothing Then Exit For
                Next
            End If
            If formType Is Nothing Then
                Guard(Sub() Throw New TypeLoadException("Form class not found: " & item.FormClassName))
                Return Nothing
            End If
            Dim form As ADXOlForm = Nothing
            Guard(Sub() form = DirectCast(Activator.CreateInstance(formType), ADXOlForm))
            If form Is Nothing Then Return Nothing
            form.ExplorerObj = explorer
            form.InspectorObj = inspector
            form.FolderObj = folder
            form.Host = If(explorer, inspector)
            form.RegionState = item.DefaultRegionState
            item.Instances.Add(form)
            Return form
        End Function

    End Class

    Public Class ADXOlFormsCollectionItem
        Inherits Component

        Friend ReadOnly Instances As New List(Of ADXOlForm)

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property FormClassName As String = ""
        Public Property FolderName As String = ""
        Public Property ExplorerItemTypes As ADXOlExplorerItemTypes
        Public Property ExplorerMessageClass As String = ""
        Public Property ExplorerLayout As ADXOlExplorerLayout = ADXOlExplorerLayout.RightSubpane
        Public Property ExplorerAllowedDropRegions As ADXOlExplorerAllowedDropRegions
        Public Property InspectorItemTypes As ADXOlInspectorItemTypes
        Public Property InspectorMessageClass As String = ""
        Public Property InspectorLayout As ADXOlInspectorLayout = ADXOlInspectorLayout.RightSubpane
        Public Property InspectorAllowedDropRegions As ADXOlInspectorAllowedDropRegions
        Public Property DefaultRegionState As ADXRegionState = ADXRegionState.Normal
        Public Property AlwaysShowHeader As Boolean
        ''' <summary>
        ''' This flag is never read in this stub, so a pane can never be dragged whatever it is set
        ''' to; in the framework, setting it to true lets the user drag a pane to another of its
        ''' allowed drop regions.
        ''' </summary>
        Public Property IsDragDropAllowed As Boolean

        Public ReadOnly Property FormInstanceCount As Integer
            Get
                Return Instances.Count
            End Get
        End Property

        Public ReadOnly Property FormInstances(index As Integer) As ADXOlForm
            Get
                Return Instances(index)
            End Get
        End Property

        Friend Function InstanceFor(host As Object) As ADXOlForm
            Return Instances.FirstOrDefault(Function(f) f.Host Is host)
        End Function

        ''' <summary>FolderName "*" (or empty) fits every folder, otherwise the folder's name or path.</summary>
        Private Function FitsFolder(folder As Object) As Boolean
            If FolderName = "" OrElse FolderName = "*" Then Return True
            If folder Is Nothing Then Return False
            Dim name As String = "", path As String = ""
            Try : name = CStr(folder.Name) : path = CStr(folder.FolderPath) : Catch : End Try
            Return String.Equals(FolderName, name, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(FolderName, path, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The folder's default item type is one of ExplorerItemTypes, or the folder's default message class
        ''' starts with ExplorerMessageClass.</summary>
        Friend Function FitsExplorer(folder As Object) As Boolean
            If folder Is Nothing OrElse Not FitsFolder(folder) Then Return False
            Dim itemType As Integer = CInt(folder.DefaultItemType)
            If (CInt(ExplorerItemTypes) And (1 << itemType)) <> 0 Then Return True
            If ExplorerMessageClass = "" Then Return False
            Dim messageClass As String = ""
            Try : messageClass = CStr(folder.DefaultMessageClass) : Catch : End Try
            Return messageClass.StartsWith(ExplorerMessageClass, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The item's kind is one of InspectorItemTypes, or its message class starts with InspectorMessageClass.</summary>
        Friend Function FitsInspector(item As Object, folder As Object) As Boolean
            If item Is Nothing OrElse Not FitsFolder(folder) Then Return False
            If (InspectorItemTypes And InspectorItemType(item)) <> 0 Then Return True
            If InspectorMessageClass = "" Then Return False
            Dim messageClass As String = ""
            Try : messageClass = CStr(item.MessageClass) : Catch : End Try
            Return messageClass.StartsWith(InspectorMessageClass, StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Shared Function InspectorItemType(item As Object) As ADXOlInspectorItemTypes
            Select Case TypeName(item).ToLowerInvariant()
                Case "mailitem" : Return ADXOlInspectorItemTypes.olMail
                Case "postitem" : Return ADXOlInspectorItemTypes.olPost
                Case "appointmentitem" : Return ADXOlInspectorItemTypes.olAppointment
                Case "meetingitem" : Return ADXOlInspectorItemTypes.olMeetingRequest
                Case "contactitem" : Return ADXOlInspectorItemTypes.olContact
                Case "taskitem" : Return ADXOlInspectorItemTypes.olTask
                Case "taskrequestitem" : Return ADXOlInspectorItemTypes.olTaskRequest
                Case "reportitem" : Return ADXOlInspectorItemTypes.olReport
                Case Else : Return 0
            End Select
        End Function

    End Class

    ''' <summary>A pane form. The manager docks it into a window region, inside a frame with a header (its Text) that
    ''' minimizes and restores it; RegionState and Visible decide what is shown.</summary>
    Public Class ADXOlForm
        Inherits Form

        Public Class ADXFolderSwitchEventArgs
            Inherits EventArgs
            Friend Sub New(folder As Object)
                FolderObj = folder
            End Sub
            Public ReadOnly Property FolderObj As Object
        End Class

        Public Class ADXAfterFormHideEventArgs
            Inherits EventArgs
        End Class

        Public Event ADXBeforeFormShow()
        Public Event ADXAfterFormShow()
        Public Event ADXAfterFormHide(sender As Object, e As ADXAfterFormHideEventArgs)
        Public Event ADXFolderSwitch(sender As Object, args As ADXFolderSwitchEventArgs)
        Public Event ADXSelectionChange()

        Private m_state As ADXRegionState = ADXRegionState.Normal
        Private m_wantVisible As Boolean = True
        Private m_enabled As Boolean = True
        Private m_frame As Panel
        Private m_header As Label
        Private m_alwaysHeader As Boolean
        Friend Host As Object
        Friend IsShownByManager As Boolean

        Public Property FolderObj As Object
        Public Property ExplorerObj As Object
        Public Property InspectorObj As Object

        ''' <summary>The form's own state: in Outlook a pane is a window of its own, which stays enabled while a modal
        ''' dialog disables the window around it (under Mono a dialog of any thread disables the explorer).</summary>
        Public Shadows Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
            Set(value As Boolean)
                m_enabled = value
                MyBase.Enabled = value
            End Set
        End Property

        Public Property RegionState As ADXRegionState
            Get
                Return m_state
            End Get
            Set(value As ADXRegionState)
                m_state = value
                UpdateFrame()
            End Set
        End Property

        Protected Overrides Sub SetVisibleCore(value As Boolean)
            m_wantVisible = value
            MyBase.SetVisibleCore(value)
            UpdateFrame()
        End Sub

        Friend Sub DockInto(region As Panel, alwaysShowHeader As Boolean)
            Dim designSize As Size = ClientSize
            m_alwaysHeader = alwaysShowHeader
            TopLevel = False
            FormBorderStyle = FormBorderStyle.None
            m_frame = New Panel With {.Visible = False, .Tag = designSize}
            m_header = New Label With {.Dock = DockStyle.Top, .Height = 20, .Text = Text, .Cursor = Cursors.Hand,
                .BackColor = SystemColors.ActiveCaption, .ForeColor = SystemColors.ActiveCaptionText,
                .TextAlign = ContentAlignment.MiddleLeft, .Visible = alwaysShowHeader}
            AddHandler m_header.Click, Sub(s, e) RegionState = If(m_state = ADXRegionState.Minimized, ADXRegionState.Normal, ADXRegionState.Minimized)
            AddHandler TextChanged, Sub(s, e) m_header.Text = Text
            m_frame.Controls.Add(m_header)
            m_frame.Controls.Add(Me)
            AddHandler m_frame.Resize, Sub(s, e) PlaceForm()
            region.Controls.Add(m_frame)
            AddHandler region.Resize, AddressOf RegionResize
        End Sub

        Friend Sub Undock()
            Dim region As Control = If(m_frame IsNot Nothing, m_frame.Parent, Nothing)
            If region IsNot Nothing Then
                RemoveHandler region.Resize, AddressOf RegionResize
                region.Controls.Remove(m_frame)
                LayoutRegion(region)
            End If
            Dispose()
            If m_frame IsNot Nothing Then m_frame.Dispose()
            m_frame = Nothing
        End Sub

        ''' <summary>The form fills the frame below the header. A minimized pane keeps the form's size and the frame
        ''' clips it (Mono's X11 driver does not cope with a child form shrunk to nothing).</summary>
        Private Sub PlaceForm()
            Dim top As Integer = If(m_alwaysHeader OrElse m_state = ADXRegionState.Minimized, m_header.Height, 0)
            Dim h As Integer = m_frame.ClientSize.Height - top
            If m_state = ADXRegionState.Minimized OrElse h <= 0 OrElse m_frame.ClientSize.Width <= 0 Then Return
            SetBounds(0, top, m_frame.ClientSize.Width, h)
        End Sub

        Private Sub RegionResize(sender As Object, e As EventArgs)
            LayoutRegion(DirectCast(sender, Control))
        End Sub

        Friend Sub ShowPane()
            m_wantVisible = True
            RaiseEvent ADXBeforeFormShow()
            If m_wantVisible Then MyBase.SetVisibleCore(True)
            IsShownByManager = True
            UpdateFrame()
            If m_wantVisible AndAlso m_state <> ADXRegionState.Hidden Then RaiseEvent ADXAfterFormShow()
        End Sub

        Friend Sub HidePane()
            If Not IsShownByManager Then Return
            IsShownByManager = False
            UpdateFrame()
            RaiseEvent ADXAfterFormHide(Me, New ADXAfterFormHideEventArgs())
        End Sub

        Friend Sub RaiseFolderSwitch(folder As Object)
            RaiseEvent ADXFolderSwitch(Me, New ADXFolderSwitchEventArgs(folder))
        End Sub

        Friend Sub RaiseSelectionChange()
            RaiseEvent ADXSelectionChange()
        End Sub

        ''' <summary>Shows the frame when the manager shows the pane, the form wants to be visible and the region state is
        ''' not Hidden; Minimized leaves only the header. Then lays out the region.</summary>
        Private Sub UpdateFrame()
            If m_frame Is Nothing OrElse m_frame.IsDisposed Then Return
            If m_frame.InvokeRequired Then
                m_frame.BeginInvoke(New Action(AddressOf UpdateFrame))
                Return
            End If
            m_frame.Visible = IsShownByManager AndAlso m_wantVisible AndAlso m_state <> ADXRegionState.Hidden
            m_header.Visible = m_alwaysHeader OrElse m_state = ADXRegionState.Minimized
            PlaceForm()
            If m_frame.Parent IsNot Nothing Then LayoutRegion(m_frame.Parent)
        End Sub

        ''' <summary>Stacks the visible frames of a region top to bottom: minimized ones get their header's height, the
        ''' others share the rest. The region is shown while it has a visible frame, sized to the widest (left/right)
        ''' or tallest (top/bottom) pane's design size, at most half the window.</summary>
        Private Shared Sub LayoutRegion(region As Control)
            Dim frames As List(Of Panel) = region.Controls.OfType(Of Panel)().Where(Function(p) FrameShown(p)).ToList()
            region.Visible = frames.Count > 0
            If frames.Count = 0 Then Return
            Dim vertical As Boolean = (region.Dock = DockStyle.Left OrElse region.Dock = DockStyle.Right)
            Dim design As Size = frames.Select(Function(p) DirectCast(p.Tag, Size)).Aggregate(Function(a, b) New Size(Math.Max(a.Width, b.Width), Math.Max(a.Height, b.Height)))
            Dim room As Size = If(region.Parent IsNot Nothing, region.Parent.ClientSize, design)
            Dim minimized As List(Of Panel) = frames.Where(Function(p) FormOf(p).RegionState = ADXRegionState.Minimized).ToList()
            Dim headerHeight As Integer = 20
            If vertical Then
                region.Width = Math.Min(design.Width, Math.Max(200, room.Width \ 2))
            Else
                Dim needed As Integer = minimized.Count * headerHeight + If(frames.Count > minimized.Count, design.Height + headerHeight, 0)
                region.Height = Math.Min(needed, Math.Max(120, room.Height \ 2))
            End If
            Dim rest As Integer = Math.Max(0, region.ClientSize.Height - minimized.Count * headerHeight)
            Dim normalCount As Integer = frames.Count - minimized.Count
            Dim y As Integer = 0
            For Each p As Panel In frames
                Dim h As Integer = If(minimized.Contains(p), headerHeight, rest \ Math.Max(1, normalCount))
                p.SetBounds(0, y, region.ClientSize.Width, h)
                p.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                y += h
            Next
        End Sub

        Private Shared Function FormOf(frame As Panel) As ADXOlForm
            Return frame.Controls.OfType(Of ADXOlForm)().FirstOrDefault()
        End Function

        Private Shared Function FrameShown(frame As Panel) As Boolean
            Dim f As ADXOlForm = FormOf(frame)
            Return f IsNot Nothing AndAlso f.IsShownByManager AndAlso f.m_wantVisible AndAlso f.m_state <> ADXRegionState.Hidden
        End Function

    End Class

End Namespace
