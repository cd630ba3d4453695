' Stand-in for the third-party WinForms control library, namespace Infragistics.Win (core types):
' appearances, the enums the designer files set, value lists, UI elements (hit testing) and the
' embeddable editors a grid cell can carry. Appearance values are stored and read back, not drawn.

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum HAlign
        [Default] = 0
        Left = 1
        Center = 2
        Right = 3
    End Enum

    Public Enum VAlign
        [Default] = 0
        Top = 1
        Middle = 2
        Bottom = 3
    End Enum

    Public Enum TextTrimming
        [Default] = 0
        None
        Character
        Word
        EllipsisCharacter
        EllipsisWord
        EllipsisPath
    End Enum

    Public Enum GradientStyle
        [Default] = 0
        None
        Horizontal
        Vertical
    End Enum

    Public Enum GradientAlignment
        [Default] = 0
        Element
        Form
        Client
    End Enum

    Public Enum Alpha
        [Default] = 0
        Opaque
        Transparent
        UseAlphaLevel
    End Enum

    Public Enum UIElementBorderStyle
        [Default] = 0
        None
        Solid
        Dotted
        Dashed
        Inset
        InsetSoft
        Raised
        RaisedSoft
        Rounded1
    End Enum

    Public Enum UIElementButtonStyle
        [Default] = 0
        Button
        Flat
        WindowsXPToolbarItem
    End Enum

    Public Enum HeaderStyle
        [Default] = 0
        Standard
        WindowsXPCommand
    End Enum

    Public Enum EmbeddableElementDisplayStyle
        [Default] = 0
        Standard
        Office2007
        Office2010
    End Enum

    Public Enum ToolTipImage
        [Default] = 0
        None
        Info
        Warning
        [Error]
        Custom
    End Enum

    Public Enum ToolTipDisplayStyle
        [Default] = 0
        Standard
        BalloonTip
        Office2007
    End Enum

    Public Enum ValueListSortStyle
        None = 0
        Ascending
        Descending
    End Enum

    ''' <summary>Font settings of an appearance. DefaultableBoolean values with string twins the designers use.</summary>
    Public Class FontData
        Public Property Name As String
        Public Property SizeInPoints As Single
        Public Property Bold As DefaultableBoolean
        Public Property Italic As DefaultableBoolean
        Public Property Underline As DefaultableBoolean
        Public Property Strikeout As DefaultableBoolean

        Public Property BoldAsString As String
            Get
                Return Bold.ToString()
            End Get
            Set(value As String)
                Bold = ParseBool(value)
            End Set
        End Property

        Public Property UnderlineAsString As String
            Get
                Return Underline.ToString()
            End Get
            Set(value As String)
                Underline = ParseBool(value)
            End Set
        End Property

        Public Property StrikeoutAsString As String
            Get
                Return Strikeout.ToString()
            End Get
            Set(value As String)
                Strikeout = ParseBool(value)
            End Set
        End Property

        Private Shared Function ParseBool(value As String) As DefaultableBoolean
            Return CType([Enum].Parse(GetType(DefaultableBoolean), value, True), DefaultableBoolean)
        End Function
    End Class

    ''' <summary>A set of look settings a control, row, cell or header refers to.</summary>
    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderColor2 As Color = Color.Empty
        Public Property BorderColor3DBase As Color = Color.Empty
        Public Property BorderAlpha As Alpha
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property Image As Object
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property TextHAlign As HAlign
        Public Property TextVAlign As VAlign
        Public Property TextTrimming As TextTrimming
        Public ReadOnly Property FontData As New FontData()

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property

        Public Property TextVAlignAsString As String
            Get
                Return TextVAlign.ToString()
            End Get
            Set(value As String)
                TextVAlign = CType([Enum].Parse(GetType(VAlign), value, True), VAlign)
            End Set
        End Property
    End Class

    ''' <summary>One entry of a value list: the stored value and the text shown for it.</summary>
    Public Class ValueListItem
        Public Sub New(dataValue As Object, displayText As String)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub

        Public Property DataValue As Object
        Public Property DisplayText As String

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    Public Class ValueListItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ValueListItem)

        Private ReadOnly _owner As ValueList

        Friend Sub New(owner As ValueList)
            _owner = owner
        End Sub

        Public Overloads Function Add(dataValue As Object) As ValueListItem
            Return Add(dataValue, If(dataValue Is Nothing, "", dataValue.ToString()))
        End Function

        Public Overloads Function Add(dataValue As Object, displayText As String) As ValueListItem
            Dim item As New ValueListItem(dataValue, displayText)
            MyBase.Add(item)
            Return item
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As ValueListItem)
            ' A sorted list keeps its items in order of their display text.
            If _owner.SortStyle <> ValueListSortStyle.None Then
                index = 0
                While index < Count AndAlso _owner.Compare(Me(index), item) <= 0
                    index += 1
                End While
            End If
            MyBase.InsertItem(index, item)
        End Sub

        Friend Sub Sort()
            Dim items As New List(Of ValueListItem)(Me)
            MyBase.ClearItems()
            For Each item As ValueListItem In items
                InsertItem(Count, item)
            Next
        End Sub
    End Class

    ''' <summary>A list of value/text pairs a cell or column picks from.</summary>
    Public Class ValueList
        Private _sortStyle As ValueListSortStyle

        Public Sub New()
            ValueListItems = New ValueListItemsCollection(Me)
        End Sub

        Public ReadOnly Property ValueListItems As ValueListItemsCollection

        Public Property SortStyle As ValueListSortStyle
            Get
                Return _sortStyle
            End Get
            Set(value As ValueListSortStyle)
                _sortStyle = value
                ValueListItems.Sort()
            End Set
        End Property

        Friend Function Compare(a As ValueListItem, b As ValueListItem) As Integer
            Dim c As Integer = String.Compare(a.DisplayText, b.DisplayText, StringComparison.CurrentCultureIgnoreCase)
            Return If(_sortStyle = ValueListSortStyle.Descending, -c, c)
        End Function

        ''' <summary>The text shown for a stored value (the value's own text when it is not in the list).</summary>
        Public Function GetText(dataValue As Object) As String
            For Each item As ValueListItem In ValueListItems
                If Object.Equals(item.DataValue, dataValue) OrElse (item.DataValue IsNot Nothing AndAlso dataValue IsNot Nothing AndAlso item.DataValue.ToString() = dataValue.ToString()) Then Return item.DisplayText
            Next
            Return If(dataValue Is Nothing, "", dataValue.ToString())
        End Function
    End Class

    ''' <summary>
    ''' A part of a control on screen. The control that owns it builds the tree: each element has a
    ''' rectangle and a context object (a row, a cell...). ElementFromPoint returns the innermost
    ''' element at a point; GetContext walks up from an element to the first context of a type.
    ''' A control whose parts are not built ahead derives from it and overrides ElementFromPoint.
    ''' </summary>
    Public Class UIElement
        Public Sub New(parent As UIElement, rect As Rectangle, context As Object)
            Me.Parent = parent
            Me.Rect = rect
            Me.Context = context
            If parent IsNot Nothing Then parent.ChildElements.Add(Me)
        End Sub

        Public ReadOnly Property Parent As UIElement
        Public Property Rect As Rectangle
        Public Property Context As Object
        Public ReadOnly Property ChildElements As New List(Of UIElement)

        Public Overridable Function ElementFromPoint(point As Point) As UIElement
            If Not Rect.Contains(point) Then Return Nothing
            For Each child As UIElement In ChildElements
                Dim hit As UIElement = child.ElementFromPoint(point)
                If hit IsNot Nothing Then Return hit
            Next
            Return Me
        End Function

        Public Function GetContext(type As Type) As Object
            Dim element As UIElement = Me
            While element IsNot Nothing
                If element.Context IsNot Nothing AndAlso type.IsInstanceOfType(element.Context) Then Return element.Context
                element = element.Parent
            End While
            Return Nothing
        End Function
    End Class

    ''' <summary>Imported by a form; it holds nothing the stand-in draws.</summary>
    Public NotInheritable Class UIElementDrawParams
        Private Sub New()
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.AppStyling

    ''' <summary>Application-wide style library. Nothing is drawn with it; Load reads the file and keeps its name.</summary>
    Public NotInheritable Class StyleManager
        Private Sub New()
        End Sub

        Public Shared Sub Load(fileName As String)
            Using s As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            End Using
        End Sub
    End Class

End Namespace
