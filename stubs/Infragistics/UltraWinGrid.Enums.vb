' Stand-in for the third-party WinForms grid control (namespace Infragistics.Win.UltraWinGrid):
' the enums the designer files and the add-in set, the grid's event argument types and the
' grid's text customizer. Values the stand-in does not act on are stored only.

Namespace Infragistics.Win.UltraWinGrid

    Public Enum SelectType
        [Default] = 0
        None
        [Single]
        Extended
    End Enum

    Public Enum ColumnAutoSizeMode
        [Default] = 0
        None
        AllRowsInBand
    End Enum

    Public Enum AutoFitStyle
        None = 0
        ResizeAllColumns
        ExtendLastColumn
    End Enum

    Public Enum AllowRowSummaries
        [Default] = 0
        [False]
    End Enum

    Public Enum AllowAddNew
        [Default] = 0
        No
    End Enum

    Public Enum FixedRowIndicator
        [Default] = 0
        None
        Image
    End Enum

    <Flags>
    Public Enum SummaryDisplayAreas
        None = 0
        TopFixed = 2
    End Enum

    Public Enum AllowColSwapping
        [Default] = 0
        NotAllowed
        WithinBand
    End Enum

    Public Enum AllowColMoving
        [Default] = 0
        NotAllowed
        WithinBand
    End Enum

    Public Enum AllowColSizing
        [Default] = 0
        None
        Free
        Synchronized
    End Enum

    Public Enum RowSizing
        [Default] = 0
        Fixed
        Free
        AutoFree
    End Enum

    Public Enum RowSizingArea
        [Default] = 0
        EntireRow
    End Enum

    Public Enum ColumnSizingArea
        [Default] = 0
        EntireColumn
    End Enum

    Public Enum HeaderClickAction
        [Default] = 0
        SortSingle
        SortMulti
    End Enum

    Public Enum CellClickAction
        [Default] = 0
        Edit
        RowSelect
        EditAndSelectText
    End Enum

    Public Enum Activation
        AllowEdit = 0
        ActivateOnly
        NoEdit
        Disabled
    End Enum

    Public Enum FixedHeaderIndicator
        [Default] = 0
        None
    End Enum

    Public Enum ViewStyle
        MultiBand = 0
        SingleBand
    End Enum

    Public Enum ViewStyleBand
        Vertical = 0
        OutlookGroupBy
    End Enum

    Public Enum RowFilterMode
        [Default] = 0
        AllRowsInBand
    End Enum

    Public Enum FilterUIType
        [Default] = 0
        HeaderIcons
        FilterRow
    End Enum

    ''' <summary>
    ''' Only eight operators are defined in this stub. The library's enum has more, among them
    ''' EndsWith, DoesNotContain, Like and Match, so code that names those would not build against
    ''' this stub.
    ''' </summary>
    Public Enum FilterComparisionOperator
        Equals = 0
        NotEquals
        LessThan
        LessThanOrEqualTo
        GreaterThan
        GreaterThanOrEqualTo
        StartsWith
        Contains
    End Enum

    Public Enum ColumnStyle
        [Default] = 0
        EditButton
        CheckBox
        TriStateCheckBox
        DropDownList
        Button
    End Enum

    Public Enum SortIndicator
        None = 0
        Ascending
        Descending
    End Enum

    Public Enum ScrollStyle
        Deferred = 0
        Immediate
    End Enum

    Public Enum ScrollBounds
        ScrollToLastItem = 0
        ScrollToFill
    End Enum

    Public Enum TipStyle
        [Default] = 0
        Show
    End Enum

    Public Enum TabNavigation
        NextCell = 0
        NextControl
    End Enum

    Public Enum RowConnectorStyle
        [Default] = 0
        None
    End Enum

    Public Enum MergedCellStyle
        [Default] = 0
        Always
    End Enum

    Public Enum LoadStyle
        PreloadRows = 0
        LoadOnDemand
    End Enum

    Public Enum ButtonDisplayStyle
        OnMouseEnter = 0
        Always
    End Enum

    Public Enum UpdateMode
        OnRowChangeOrLostFocus = 0
        OnRowChange
    End Enum

    ''' <summary>
    ''' The library's enum also has AllRowsInBand, but this stub offers only None and VisibleRows.
    ''' </summary>
    Public Enum PerformAutoSizeType
        None = 0
        VisibleRows
    End Enum

    ''' <summary>
    ''' Only ExitEditMode is defined here. The library's enum holds many more actions for
    ''' PerformAction, such as moving to the next cell or entering edit mode.
    ''' </summary>
    Public Enum UltraGridAction
        ExitEditMode = 0
    End Enum

    ' ---- event arguments ----

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Public Sub New(layout As UltraGridLayout)
            Me.Layout = layout
        End Sub
        Public ReadOnly Property Layout As UltraGridLayout
    End Class

    Public Class InitializeRowEventArgs
        Inherits EventArgs
        Public Sub New(row As UltraGridRow, reInitialize As Boolean)
            Me.Row = row
            Me.ReInitialize = reInitialize
        End Sub
        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property ReInitialize As Boolean
    End Class

    Public Class InitializeGroupByRowEventArgs
        Inherits EventArgs
        Public Sub New(row As UltraGridGroupByRow, reInitialize As Boolean)
            Me.Row = row
            Me.ReInitialize = reInitialize
        End Sub
        Public ReadOnly Property Row As UltraGridGroupByRow
        Public ReadOnly Property ReInitialize As Boolean
    End Class

    Public Class CellEventArgs
        Inherits EventArgs
        Public Sub New(cell As UltraGridCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraGridCell
    End Class

    Public Class AfterRowFilterChangedEventArgs
        Inherits EventArgs
        Public Sub New(column As UltraGridColumn, rows As RowsCollection, filter As ColumnFilter)
            Me.Column = column
            Me.Rows = rows
            Me.NewColumnFilter = filter
        End Sub
        Public ReadOnly Property Column As UltraGridColumn
        Public ReadOnly Property Rows As RowsCollection
        Public ReadOnly Property NewColumnFilter As ColumnFilter
    End Class

    ''' <summary>Texts of the grid's own dialogs and tips, replaceable by name (kept; the stand-in shows none of those dialogs).</summary>
    Public Class GridResourceCustomizer
        Private ReadOnly _strings As New Dictionary(Of String, String)(StringComparer.Ordinal)

        Public Sub SetCustomizedString(name As String, value As String)
            _strings(name) = value
        End Sub

        Public Function GetCustomizedString(name As String) As String
            Dim s As String = Nothing
            If _strings.TryGetValue(name, s) Then Return s
            Return Nothing
        End Function

    End Class

    Public NotInheritable Class Resources
        Private Sub New()
        End Sub
        Public Shared ReadOnly Property Customizer As New GridResourceCustomizer()
    End Class

End Namespace
