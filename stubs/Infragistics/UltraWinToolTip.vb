' Stand-in for the third-party WinForms control library, namespace Infragistics.Win.UltraWinToolTip:
' a tool-tip manager that gives controls tool tips (UltraToolTipInfo), shown with a WinForms ToolTip.
' Formatted text (a small HTML-like markup) is shown as plain text, the title on its first line; the
' image, display style and appearances are stored, not drawn.

Namespace Infragistics.Win.UltraWinToolTip

    ''' <summary>The tool tip of one control.</summary>
    Public Class UltraToolTipInfo
        Private _text As String = ""
        Private _textFormatted As String = ""
        Private _title As String

        Friend Manager As UltraToolTipManager
        Friend Control As Control

        Public Sub New()
        End Sub

        Public Sub New(toolTipText As String, toolTipImage As ToolTipImage, toolTipTitle As String, enabled As DefaultableBoolean)
            _text = If(toolTipText, "")
            Me.ToolTipImage = toolTipImage
            _title = toolTipTitle
            Me.Enabled = enabled
        End Sub

        Public Property ToolTipImage As ToolTipImage
        Public Property Enabled As DefaultableBoolean

        Public Property ToolTipText As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                Changed()
            End Set
        End Property

        Public Property ToolTipTextFormatted As String
            Get
                Return _textFormatted
            End Get
            Set(value As String)
                _textFormatted = If(value, "")
                Changed()
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                Changed()
            End Set
        End Property

        ''' <summary>The text shown: the formatted text without its markup, else the plain text.</summary>
        Friend ReadOnly Property DisplayText As String
            Get
                If _textFormatted.Length = 0 Then Return _text
                Dim s As String = Text.RegularExpressions.Regex.Replace(_textFormatted, "<br\s*/?>", vbCrLf, Text.RegularExpressions.RegexOptions.IgnoreCase)
                s = Text.RegularExpressions.Regex.Replace(s, "<[^>]*>", "")
                Return Net.WebUtility.HtmlDecode(s)
            End Get
        End Property

        Private Sub Changed()
            If Manager IsNot Nothing AndAlso Control IsNot Nothing Then Manager.Refresh(Control)
        End Sub
    End Class

    ''' <summary>Component that holds the tool tips of the controls of a form.</summary>
    Public Class UltraToolTipManager
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _tip As New ToolTip() With {.ShowAlways = True}
        Private ReadOnly _infos As New Dictionary(Of Control, UltraToolTipInfo)
        Private _title As String

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property ContainingControl As ContainerControl
        Public Property Appearance As Appearance
        Public Property ToolTipTitleAppearance As Appearance
        Public Property ToolTipImage As ToolTipImage

        Public Property ToolTipTitle As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                For Each c As Control In New List(Of Control)(_infos.Keys)
                    Refresh(c)
                Next
            End Set
        End Property

        Public Property DisplayStyle As ToolTipDisplayStyle

        Public Property InitialDelay As Integer
            Get
                Return _tip.InitialDelay
            End Get
            Set(value As Integer)
                _tip.InitialDelay = value
            End Set
        End Property

        Public Property AutoPopDelay As Integer
            Get
                Return _tip.AutoPopDelay
            End Get
            Set(value As Integer)
                _tip.AutoPopDelay = value
            End Set
        End Property

        Public Sub SetUltraToolTip(control As Control, info As UltraToolTipInfo)
            If info Is Nothing Then
                _infos.Remove(control)
            Else
                info.Manager = Me
                info.Control = control
                _infos(control) = info
            End If
            Refresh(control)
        End Sub

        ''' <summary>The control's tool tip; a control without one gets an empty one.</summary>
        Public Function GetUltraToolTip(control As Control) As UltraToolTipInfo
            Dim info As UltraToolTipInfo = Nothing
            If Not _infos.TryGetValue(control, info) Then
                info = New UltraToolTipInfo()
                SetUltraToolTip(control, info)
            End If
            Return info
        End Function

        Friend Sub Refresh(control As Control)
            Dim info As UltraToolTipInfo = Nothing
            Dim text As String = ""
            If _infos.TryGetValue(control, info) AndAlso info.Enabled <> DefaultableBoolean.False AndAlso info.DisplayText.Length > 0 Then
                ' The title (the tip's own, else the manager's) goes on the first line.
                Dim title As String = If(info.ToolTipTitle, If(ToolTipTitle, ""))
                text = If(title.Length > 0, title & vbCrLf, "") & info.DisplayText
            End If
            ' Mono's ToolTip finds a control that has its window through its parent's window, which it creates: a
            ' window made that early (the designer code) leaves the parent's controls stacked by creation, not as
            ' the form orders them (one covering the next). Such a control gets its tip once the parent has its window.
            If control.IsHandleCreated AndAlso control.Parent IsNot Nothing AndAlso Not control.Parent.IsHandleCreated Then
                Dim parent As Control = control.Parent
                Dim onParent As EventHandler = Nothing
                onParent = Sub()
                               RemoveHandler parent.HandleCreated, onParent
                               Refresh(control)
                           End Sub
                AddHandler parent.HandleCreated, onParent
                Return
            End If
            _tip.SetToolTip(control, text)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
