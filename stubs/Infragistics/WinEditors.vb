' Stand-in for the third-party WinForms control library, namespace Infragistics.Win (embeddable editors):
' the editor objects a grid cell carries. An editor holds its owner's settings (data type, input mask,
' value list); the grid that shows the cell reads them to pick the cell's kind (text, combo, check box,
' date, colour, option set, progress) and marks while the cell is being edited.

Namespace Infragistics.Win

    ''' <summary>Settings handed to an editor through its owner.</summary>
    Public Class DefaultEditorOwnerSettings
        Public Property DataType As Type = GetType(String)
        Public Property MaskInput As String = ""
        Public Property ValueList As ValueList
    End Class

    ''' <summary>Owner of an editor outside a grid column: carries the settings it was made with.</summary>
    Public Class DefaultEditorOwner
        Public Sub New(settings As DefaultEditorOwnerSettings)
            Me.Settings = settings
        End Sub

        Public ReadOnly Property Settings As DefaultEditorOwnerSettings
    End Class

    ''' <summary>
    ''' Base of the editors. The grid that hosts a cell with this editor sets IsInEditMode and
    ''' ExitEditModeHandler (Friend) while the cell is edited; ExitEditMode asks it to end the edit.
    ''' </summary>
    Public MustInherit Class EmbeddableEditorBase
        Protected Sub New(owner As DefaultEditorOwner)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Owner As DefaultEditorOwner

        Public ReadOnly Property Settings As DefaultEditorOwnerSettings
            Get
                If Owner Is Nothing Then Return Nothing
                Return Owner.Settings
            End Get
        End Property

        Private _isInEditMode As Boolean

        Public Property IsInEditMode As Boolean
            Get
                Return _isInEditMode
            End Get
            Friend Set(value As Boolean)
                _isInEditMode = value
            End Set
        End Property

        ''' <summary>Set by the hosting grid: (forceExit, applyChanges) -> whether the edit ended.</summary>
        Friend ExitEditModeHandler As Func(Of Boolean, Boolean, Boolean)

        Public Function ExitEditMode(forceExit As Boolean, applyChanges As Boolean) As Boolean
            If Not IsInEditMode Then Return True
            If ExitEditModeHandler IsNot Nothing Then Return ExitEditModeHandler(forceExit, applyChanges)
            IsInEditMode = False
            Return True
        End Function
    End Class

    ''' <summary>Plain text.</summary>
    Public Class EditorWithText
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>Text with an input mask (Settings.MaskInput).</summary>
    Public Class EditorWithMask
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>Drop-down list of Settings.ValueList.</summary>
    Public Class EditorWithCombo
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>Check box; ThreeState adds the indeterminate state.</summary>
    Public Class CheckEditor
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub

        Public Property ThreeState As Boolean
    End Class

    ''' <summary>Date and time picker (mask in Settings.MaskInput).</summary>
    Public Class DateTimeEditor
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>One choice out of Settings.ValueList.</summary>
    Public Class OptionSetEditor
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>Colour picker (value is a System.Drawing.Color).</summary>
    Public Class ColorPickerEditor
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>Font name picked from Settings.ValueList.</summary>
    Public Class FontNameEditor
        Inherits EmbeddableEditorBase
        Public Sub New(owner As DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinProgressBar

    ''' <summary>Progress bar showing an Integer value (0..100).</summary>
    Public Class ProgressBarEditor
        Inherits Infragistics.Win.EmbeddableEditorBase
        Public Sub New(owner As Infragistics.Win.DefaultEditorOwner)
            MyBase.New(owner)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum MaskMode
        Raw = 0
        IncludeLiterals
        IncludePromptChars
        IncludeBoth
        IncludeLiteralsWithPadding
    End Enum

End Namespace
