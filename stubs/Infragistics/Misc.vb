' Stand-in for the third-party WinForms control library, namespace Infragistics.Win.Misc: button, drop-down
' button, label, panel, splitter and expandable group box, each on its System.Windows.Forms counterpart.
' Buttons take text, image (from ImageList by index or key), colours and alignment from Appearance;
' hot-track/pressed appearances and the style switches are stored, not drawn.

Namespace Infragistics.Win.Misc

    Public Enum SplitButtonDisplayStyle
        [Default] = 0
        DropDownButtonOnly
        DropDownButtonOnRight
        DropDownButtonOnRightWithDivider
    End Enum

    Friend Module ButtonLook
        Private Function Align(h As HAlign, v As VAlign) As ContentAlignment
            Dim col As Integer = If(h = HAlign.Left, 0, If(h = HAlign.Right, 2, 1))
            Dim row As Integer = If(v = VAlign.Top, 0, If(v = VAlign.Bottom, 2, 1))
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function

        ''' <summary>Puts an appearance's colours, image and alignment on a WinForms button.</summary>
        Friend Sub Apply(button As ButtonBase, look As Appearance, images As ImageList)
            If look Is Nothing Then Return
            If Not look.BackColor.IsEmpty Then button.BackColor = look.BackColor
            If Not look.ForeColor.IsEmpty Then button.ForeColor = look.ForeColor
            button.ImageList = images
            If TypeOf look.Image Is Image Then
                button.Image = DirectCast(look.Image, Image)
            ElseIf TypeOf look.Image Is String AndAlso images IsNot Nothing Then
                button.ImageKey = CStr(look.Image)
            ElseIf TypeOf look.Image Is Integer AndAlso images IsNot Nothing Then
                button.ImageIndex = CInt(look.Image)
            End If
            button.TextAlign = Align(look.TextHAlign, look.TextVAlign)
            button.ImageAlign = Align(look.ImageHAlign, look.ImageVAlign)
            If look.Image IsNot Nothing AndAlso look.ImageVAlign = VAlign.Top AndAlso look.TextVAlign = VAlign.Bottom Then
                button.TextImageRelation = TextImageRelation.ImageAboveText
            End If
        End Sub
    End Module

    Public Class UltraButton
        Inherits Button

        Private _appearance As Appearance
        Private _imageList As ImageList

        Public Property HotTrackAppearance As Appearance
        Public Property PressedAppearance As Appearance
        Public Property ImageSize As Size

        Public Shadows Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(value As Appearance)
                _appearance = value
                ButtonLook.Apply(Me, _appearance, _imageList)
            End Set
        End Property

        Public Shadows Property ImageList As ImageList
            Get
                Return _imageList
            End Get
            Set(value As ImageList)
                _imageList = value
                ButtonLook.Apply(Me, _appearance, _imageList)
            End Set
        End Property
    End Class

    ''' <summary>Button that drops down the pop-up menu PopupItemKey of its PopupItemProvider (a toolbars manager).</summary>
    Public Class UltraDropDownButton
        Inherits Button

        Private _appearance As Appearance
        Private _menu As ContextMenuStrip

        Public Property HotTrackAppearance As Appearance
        Public Property PressedAppearance As Appearance
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property Style As SplitButtonDisplayStyle
        Public Property UseFlatMode As DefaultableBoolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property UseAppStyling As Boolean = True
        Public Property PopupItemKey As String = ""
        Public Property PopupItemProvider As UltraWinToolbars.UltraToolbarsManager

        Public Shadows Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(value As Appearance)
                _appearance = value
                ButtonLook.Apply(Me, _appearance, Nothing)
            End Set
        End Property

        ''' <summary>
        ''' The menu drops down on every click, after Click is raised, whatever Style holds. In the
        ''' library, the split styles (DropDownButtonOnRight and DropDownButtonOnRightWithDivider)
        ''' open it only from the arrow part, and a click on the rest of the button just raises
        ''' Click.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            DropDown()
        End Sub

        Private Sub DropDown()
            CloseUp()
            If PopupItemProvider Is Nothing Then Return
            _menu = PopupItemProvider.BuildMenu(PopupItemKey)
            If _menu IsNot Nothing Then _menu.Show(Me, New Point(0, Height))
        End Sub

        Public Sub CloseUp()
            If _menu Is Nothing Then Return
            _menu.Close()
            _menu = Nothing
        End Sub
    End Class

    Public Class UltraLabel
        Inherits Label

        Private _wrapText As Boolean = True

        Public Property BorderStyleInner As UIElementBorderStyle
        Public Property UseOsThemes As DefaultableBoolean

        ''' <summary>Space around the text, as a size (width left and right, height top and bottom).</summary>
        Public Shadows Property Padding As Size
            Get
                Return New Size(MyBase.Padding.Left, MyBase.Padding.Top)
            End Get
            Set(value As Size)
                MyBase.Padding = New Padding(value.Width, value.Height, value.Width, value.Height)
            End Set
        End Property

        Public Property WrapText As Boolean
            Get
                Return _wrapText
            End Get
            Set(value As Boolean)
                _wrapText = value
                AutoEllipsis = Not value
            End Set
        End Property
    End Class

    ''' <summary>Panel whose child controls go into ClientArea. ClientArea takes the panel's size at once, also while
    ''' layouts are suspended (designer code), so the controls anchored in it keep the places the designer gives them.</summary>
    Public Class UltraPanel
        Inherits Panel

        Public Sub New()
            ClientArea = New Panel() With {.Dock = DockStyle.Fill, .Bounds = DisplayRectangle}
            Controls.Add(ClientArea)
        End Sub

        Public ReadOnly Property ClientArea As Panel

        Protected Overrides Sub OnClientSizeChanged(e As EventArgs)
            MyBase.OnClientSizeChanged(e)
            If ClientArea IsNot Nothing Then ClientArea.Bounds = DisplayRectangle
        End Sub
    End Class

    Public Class SplitterDragCompletedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub SplitterDragCompletedEventHandler(sender As Object, e As SplitterDragCompletedEventArgs)

    ''' <summary>Splitter (docked left unless set otherwise); SplitterDragCompleted is raised when a drag ends.</summary>
    Public Class UltraSplitter
        Inherits Splitter

        Public Event SplitterDragCompleted As SplitterDragCompletedEventHandler

        Public Property DragIndicatorColor As Color
        Public Property DragIndicatorOpacity As Double
        Public Property RestoreExtent As Integer

        Protected Overrides Sub OnSplitterMoved(sevent As SplitterEventArgs)
            MyBase.OnSplitterMoved(sevent)
            RaiseEvent SplitterDragCompleted(Me, New SplitterDragCompletedEventArgs())
        End Sub
    End Class

    ''' <summary>The content panel of an expandable group box (shown while the box is expanded).</summary>
    Public Class UltraExpandableGroupBoxPanel
        Inherits Panel

        Public Sub New()
            Dock = DockStyle.Fill
        End Sub
    End Class

    ''' <summary>Group box with a header row; clicking the header expands it to ExpandedSize or collapses it to the header.</summary>
    Public Class UltraExpandableGroupBox
        Inherits Control
        Implements ISupportInitialize

        Private _expanded As Boolean = True
        Private _expandedSize As Size

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property HeaderAppearance As Appearance

        Private ReadOnly Property HeaderHeight As Integer
            Get
                Return Font.Height + 8
            End Get
        End Property

        Public Property ExpandedSize As Size
            Get
                Return _expandedSize
            End Get
            Set(value As Size)
                _expandedSize = value
                If _expanded AndAlso Not value.IsEmpty Then Size = value
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(value As Boolean)
                If _expanded = value Then Return
                If Not value Then _expandedSize = Size
                _expanded = value
                If value Then
                    If Not _expandedSize.IsEmpty Then Size = _expandedSize
                Else
                    Height = HeaderHeight
                End If
                For Each c As Control In Controls
                    If TypeOf c Is UltraExpandableGroupBoxPanel Then c.Visible = value
                Next
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is UltraExpandableGroupBoxPanel Then e.Control.Dock = DockStyle.Fill
        End Sub

        ''' <summary>The area below the header where the panel goes.</summary>
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Return New Rectangle(1, HeaderHeight, Math.Max(0, Width - 2), Math.Max(0, Height - HeaderHeight - 1))
            End Get
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim header As New Rectangle(0, 0, Width - 1, HeaderHeight - 1)
            e.Graphics.FillRectangle(SystemBrushes.Control, header)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, header)
            Dim glyph As String = If(_expanded, ChrW(&H25BC), ChrW(&H25BA))
            TextRenderer.DrawText(e.Graphics, glyph & "  " & Text, Font, New Rectangle(4, 0, Width - 8, HeaderHeight), ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            If _expanded Then e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Y < HeaderHeight Then Expanded = Not Expanded
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each c As Control In Controls
                If TypeOf c Is UltraExpandableGroupBoxPanel Then c.Visible = _expanded
            Next
        End Sub
    End Class

End Namespace
