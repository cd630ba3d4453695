' Stand-in for the third-party WinForms control library, namespace Infragistics.Win.UltraWinTabControl
' (and the tab enum of Infragistics.Win.UltraWinTabs): a tab control whose pages are child controls
' (UltraTabPageControl) linked to tabs (UltraTab). The control draws a plain row of tab headers;
' clicking one selects it and shows its page. Tab appearances are stored, not drawn.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabCloseButtonVisibility
        [Default] = 0
        Always
        Never
        WhenSelected
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Enum ViewStyle
        [Default] = 0
        Standard
        Office2003
        VisualStudio2005
        Office2007
    End Enum

    Public Class Margins
        Public Property Left As Integer = 1
        Public Property Top As Integer = 1
        Public Property Right As Integer = 1
        Public Property Bottom As Integer = 1
    End Class

    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs

        Public Sub New(tab As UltraTab, previousSelectedTab As UltraTab)
            Me.Tab = tab
            Me.PreviousSelectedTab = previousSelectedTab
        End Sub

        Public ReadOnly Property Tab As UltraTab
        Public ReadOnly Property PreviousSelectedTab As UltraTab
    End Class

    Public Delegate Sub SelectedTabChangedEventHandler(sender As Object, e As SelectedTabChangedEventArgs)

    ''' <summary>One tab: its header text and the page it shows.</summary>
    Public Class UltraTab
        Private _text As String = ""
        Private _visible As Boolean = True
        Private _tabPage As UltraTabPageControl

        Public Sub New()
        End Sub

        Friend Property Control As UltraTabControl

        Public Property Key As String = ""
        Public Property ToolTipText As String = ""
        Public Property Appearance As Appearance
        Public Property ActiveAppearance As Appearance
        Public Property SelectedAppearance As Appearance
        Public Property HotTrackAppearance As Appearance
        Public Property ClientAreaAppearance As Appearance
        ''' <summary>
        ''' CloseButtonVisibility is only stored and never read, so this stub draws no close button
        ''' for any setting, while the library's tab control can show close buttons on its tabs.
        ''' </summary>
        Public Property CloseButtonVisibility As UltraWinTabs.TabCloseButtonVisibility

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                If Control IsNot Nothing Then Control.Invalidate()
            End Set
        End Property

        Public Property TabPage As UltraTabPageControl
            Get
                Return _tabPage
            End Get
            Set(value As UltraTabPageControl)
                _tabPage = value
                If value IsNot Nothing Then value.Tab = Me
                If Control IsNot Nothing Then Control.PerformLayout()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If _visible = value Then Return
                _visible = value
                If Control IsNot Nothing Then Control.TabVisibilityChanged(Me)
            End Set
        End Property

        ''' <summary>The tab that has the focus of the tab row (set with the selection on a click).</summary>
        Public Property Active As Boolean
            Get
                Return Control IsNot Nothing AndAlso Control.ActiveTab Is Me
            End Get
            Set(value As Boolean)
                If value AndAlso Control IsNot Nothing Then Control.ActiveTab = Me
            End Set
        End Property

        ''' <summary>The tab whose page is shown.</summary>
        Public Property Selected As Boolean
            Get
                Return Control IsNot Nothing AndAlso Control.SelectedTab Is Me
            End Get
            Set(value As Boolean)
                If value AndAlso Control IsNot Nothing Then Control.SelectedTab = Me
            End Set
        End Property
    End Class

    Public Class UltraTabsCollection
        Implements IEnumerable(Of UltraTab)

        Private ReadOnly _owner As UltraTabControl
        Private ReadOnly _list As New List(Of UltraTab)

        Friend Sub New(owner As UltraTabControl)
            _owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraTab
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As UltraTab
            Get
                For Each t As UltraTab In _list
                    If String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase) Then Return t
                Next
                Throw New ArgumentException("No tab with key " & key)
            End Get
        End Property

        Public Function IndexOf(tab As UltraTab) As Integer
            Return _list.IndexOf(tab)
        End Function

        Public Sub AddRange(tabs As UltraTab())
            For Each t As UltraTab In tabs
                t.Control = _owner
                _list.Add(t)
            Next
            _owner.TabsChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of UltraTab) Implements IEnumerable(Of UltraTab).GetEnumerator
            Return _list.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ''' <summary>The page of one tab; the tab control places it under the tab row when its tab is selected.</summary>
    Public Class UltraTabPageControl
        Inherits Panel

        Public Property Tab As UltraTab
    End Class

    ''' <summary>Page for controls shown on every tab. It holds none here and stays hidden.</summary>
    Public Class UltraTabSharedControlsPage
        Inherits Panel

        Public Sub New()
            Visible = False
        End Sub
    End Class

    ''' <summary>Tab control: a header row of tabs over the page of the selected tab.</summary>
    Public Class UltraTabControl
        Inherits Control
        Implements ISupportInitialize

        Private _activeTab As UltraTab
        Private _selectedTab As UltraTab
        Private _sharedControlsPage As UltraTabSharedControlsPage
        Private _hotTab As UltraTab
        Private _initializing As Boolean
        Private ReadOnly _tip As New ToolTip() With {.ShowAlways = True}

        Public Event SelectedTabChanged As SelectedTabChangedEventHandler

        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public ReadOnly Property Tabs As UltraTabsCollection
        Public ReadOnly Property TabPageMargins As New Margins()
        Public Property Appearance As Appearance
        ''' <summary>
        ''' UseOsThemes and ViewStyle are stored but OnPaint never reads them, so every value draws
        ''' the same flat header row; in the library's control these settings change how the tabs
        ''' are drawn.
        ''' </summary>
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ViewStyle As ViewStyle

        Public Property SharedControlsPage As UltraTabSharedControlsPage
            Get
                Return _sharedControlsPage
            End Get
            Set(value As UltraTabSharedControlsPage)
                _sharedControlsPage = value
                If value IsNot Nothing Then value.Visible = False
            End Set
        End Property

        Public Property ActiveTab As UltraTab
            Get
                Return _activeTab
            End Get
            Set(value As UltraTab)
                _activeTab = value
                Invalidate()
            End Set
        End Property

        Public Property SelectedTab As UltraTab
            Get
                Return _selectedTab
            End Get
            Set(value As UltraTab)
                If value IsNot Nothing AndAlso Not value.Visible Then Return
                If value Is _selectedTab Then Return
                Dim previous As UltraTab = _selectedTab
                _selectedTab = value
                If value IsNot Nothing Then _activeTab = value
                ArrangePages()
                PerformLayout()
                Invalidate()
                ' The designer code fills the tabs between BeginInit and EndInit: no events then.
                If Not _initializing Then RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs(value, previous))
            End Set
        End Property

        Private ReadOnly Property HeaderHeight As Integer
            Get
                Return Font.Height + 8
            End Get
        End Property

        Private Function HeaderRects() As Dictionary(Of UltraTab, Rectangle)
            Dim rects As New Dictionary(Of UltraTab, Rectangle)
            Dim x As Integer = 2
            For Each t As UltraTab In Tabs
                If Not t.Visible Then Continue For
                Dim w As Integer = TextRenderer.MeasureText(t.Text, Font).Width + 16
                rects(t) = New Rectangle(x, 2, w, HeaderHeight - 2)
                x += w
            Next
            Return rects
        End Function

        Friend Sub TabsChanged()
            If _selectedTab Is Nothing Then SelectFirstVisible()
            PerformLayout()
            Invalidate()
        End Sub

        Friend Sub TabVisibilityChanged(tab As UltraTab)
            If Not tab.Visible AndAlso tab Is _selectedTab Then
                _selectedTab = Nothing
                SelectFirstVisible()
            ElseIf tab.Visible AndAlso _selectedTab Is Nothing Then
                SelectedTab = tab
            End If
            PerformLayout()
            Invalidate()
        End Sub

        Private Sub SelectFirstVisible()
            For Each t As UltraTab In Tabs
                If t.Visible Then
                    SelectedTab = t
                    Return
                End If
            Next
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            ArrangePages()
        End Sub

        ''' <summary>Shows the selected tab's page over the client area and hides the others (also while the
        ''' designer code holds the layout suspended).</summary>
        Private Sub ArrangePages()
            Dim page As New Rectangle(TabPageMargins.Left, HeaderHeight + TabPageMargins.Top,
                                      Math.Max(0, Width - TabPageMargins.Left - TabPageMargins.Right),
                                      Math.Max(0, Height - HeaderHeight - TabPageMargins.Top - TabPageMargins.Bottom))
            For Each c As Control In Controls
                Dim p As UltraTabPageControl = TryCast(c, UltraTabPageControl)
                If p Is Nothing Then Continue For
                Dim shown As Boolean = _selectedTab IsNot Nothing AndAlso _selectedTab.TabPage Is p
                If shown Then p.Bounds = page
                p.Visible = shown
            Next
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is UltraTabPageControl OrElse TypeOf e.Control Is UltraTabSharedControlsPage Then e.Control.Visible = False
            PerformLayout()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.Clear(If(Appearance IsNot Nothing AndAlso Not Appearance.BackColor.IsEmpty, Appearance.BackColor, SystemColors.Control))
            Dim h As Integer = HeaderHeight
            g.DrawLine(SystemPens.ControlDark, 0, h, Width, h)
            For Each kv As KeyValuePair(Of UltraTab, Rectangle) In HeaderRects()
                Dim r As Rectangle = kv.Value
                Dim selected As Boolean = kv.Key Is _selectedTab
                If selected Then r = New Rectangle(r.X, r.Y - 2, r.Width, r.Height + 3)
                g.FillRectangle(If(selected, SystemBrushes.Window, If(kv.Key Is _hotTab, SystemBrushes.ControlLightLight, SystemBrushes.Control)), r)
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1)
                TextRenderer.DrawText(g, kv.Key.Text, Font, r, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            Next
        End Sub

        Private Function TabAt(pt As Point) As UltraTab
            For Each kv As KeyValuePair(Of UltraTab, Rectangle) In HeaderRects()
                If kv.Value.Contains(pt) Then Return kv.Key
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim t As UltraTab = TabAt(e.Location)
            If t IsNot Nothing AndAlso e.Button = MouseButtons.Left Then SelectedTab = t
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim t As UltraTab = TabAt(e.Location)
            If t Is _hotTab Then Return
            _hotTab = t
            _tip.SetToolTip(Me, If(t Is Nothing, "", t.ToolTipText))
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            _hotTab = Nothing
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _selectedTab Is Nothing Then SelectFirstVisible()
            _initializing = False
            PerformLayout()
        End Sub
    End Class

End Namespace
