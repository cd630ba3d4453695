' Stand-in for the third-party WinForms control library, namespace Infragistics.Win.UltraWinToolbars:
' a toolbars manager holding tools (buttons and pop-up menus) and raising ToolClick. Its pop-up menus
' are shown by an UltraDropDownButton (Misc) as a ContextMenuStrip; docked toolbars are not built
' (the project has none), so the dock areas are empty strips.

Namespace Infragistics.Win.UltraWinToolbars

    Public Enum ToolDisplayStyle
        [Default] = 0
        ImageOnlyOnToolbars
        TextOnlyAlways
        TextOnlyInMenus
        ImageAndText
    End Enum

    Public Enum DockedPosition
        Left = 0
        Right
        Top
        Bottom
    End Enum

    Public Class AppearancesSmall
        Public Property Appearance As New Appearance()
    End Class

    ''' <summary>Properties of a tool.</summary>
    Public Class ToolPropsBase
        Public Property Caption As String = ""
        Public Property DisplayStyle As ToolDisplayStyle
        Public ReadOnly Property AppearancesSmall As New AppearancesSmall()
    End Class

    ''' <summary>Properties shared by all instances of a tool.</summary>
    Public Class SharedProps
        Inherits ToolPropsBase
    End Class

    Public MustInherit Class ToolBase
        Protected Sub New(key As String)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property SharedProps As New SharedProps()
    End Class

    Public Class ButtonTool
        Inherits ToolBase

        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class PopupMenuTool
        Inherits ToolBase

        Public Sub New(key As String)
            MyBase.New(key)
            Tools = New ToolsCollection()
        End Sub

        Public ReadOnly Property Tools As ToolsCollection
    End Class

    Public Class ToolsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ToolBase)

        Default Public Overloads ReadOnly Property Item(key As String) As ToolBase
            Get
                For Each t As ToolBase In Me
                    If String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase) Then Return t
                Next
                Throw New ArgumentException("No tool with key " & key)
            End Get
        End Property

        Public Function Exists(key As String) As Boolean
            For Each t As ToolBase In Me
                If String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public Sub AddRange(tools As ToolBase())
            For Each t As ToolBase In tools
                Add(t)
            Next
        End Sub
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs

        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub

        Public ReadOnly Property Tool As ToolBase
    End Class

    Public Delegate Sub ToolClickEventHandler(sender As Object, e As ToolClickEventArgs)

    ''' <summary>Component holding the tools of a form; ToolClick is raised when one is clicked.</summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Public Event ToolClick As ToolClickEventHandler

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Tools As New ToolsCollection()
        Public Property DesignerFlags As Integer
        Public Property DockWithinContainer As ContainerControl
        Public Property DockWithinContainerBaseType As Type

        ''' <summary>Builds a menu of a pop-up menu tool's tools; an item click raises ToolClick.</summary>
        Friend Function BuildMenu(popupKey As String) As ContextMenuStrip
            If Not Tools.Exists(popupKey) Then Return Nothing
            Dim popup As PopupMenuTool = TryCast(Tools(popupKey), PopupMenuTool)
            If popup Is Nothing Then Return Nothing
            Dim menu As New ContextMenuStrip()
            For Each t As ToolBase In popup.Tools
                Dim tool As ToolBase = t
                Dim item As New ToolStripMenuItem(tool.SharedProps.Caption, TryCast(tool.SharedProps.AppearancesSmall.Appearance.Image, Image))
                AddHandler item.Click, Sub() RaiseEvent ToolClick(Me, New ToolClickEventArgs(tool))
                menu.Items.Add(item)
            Next
            Return menu
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Area at a container edge where toolbars dock. No toolbars are docked here: it stays empty.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Control

        Public Property DockedPosition As DockedPosition
        Public Property ToolbarsManager As UltraToolbarsManager
    End Class

End Namespace
