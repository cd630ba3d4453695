' Stand-in for the third-party WinForms grid control (namespace Infragistics.Win.UltraWinGrid):
' rows, group-by rows, cells and the row scroll region. A row wraps one item of the bound list;
' reading a cell reads the item's field, writing it writes the field back to the data source.

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>A list of rows: the grid's top level (kept in display order by the grid) or a group-by row's rows.</summary>
    Public Class RowsCollection
        Implements IEnumerable
        Private ReadOnly _grid As UltraGrid
        Private ReadOnly _rows As List(Of UltraGridRow)

        ''' <summary>The grid's top level: read through the grid, which orders and groups it first.</summary>
        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub

        Friend Sub New(rows As List(Of UltraGridRow))
            _rows = rows
        End Sub

        Friend ReadOnly Property List As List(Of UltraGridRow)
            Get
                If _grid IsNot Nothing Then Return _grid.TopRows()
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>Rows not taken out by the column filters (group-by rows count when any of their rows is in).</summary>
        Public ReadOnly Property FilteredInRowCount As Integer
            Get
                Dim n As Integer = 0
                For Each r As UltraGridRow In List
                    If Not r.IsFilteredOut Then n += 1
                Next
                Return n
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Private _hidden As Boolean
        Private _appearance As Infragistics.Win.Appearance
        Private _cells As CellsCollection
        Friend ReadOnly Unbound As New Dictionary(Of UltraGridColumn, Object)
        Friend ParentRow As UltraGridGroupByRow
        Friend FilteredOut As Boolean

        Private _listObject As Object

        Friend Sub New(grid As UltraGrid, listObject As Object)
            Me.Grid = grid
            _listObject = listObject
        End Sub

        ''' <summary>The item of the bound list this row shows (a DataRowView for tables).</summary>
        Public Property ListObject As Object
            Get
                Return _listObject
            End Get
            Friend Set(value As Object)
                _listObject = value
            End Set
        End Property

        Public Overridable ReadOnly Property IsGroupByRow As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Band As UltraGridBand
            Get
                ' Every row reports the grid's first band in this stub; in Infragistics, a row in
                ' a hierarchical grid reports the band it belongs to, which can be a child band.
                Return Grid.DisplayLayout.Bands(0)
            End Get
        End Property

        Public Overridable ReadOnly Property Cells As CellsCollection
            Get
                If _cells Is Nothing Then _cells = New CellsCollection(Me)
                Return _cells
            End Get
        End Property

        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(value As Boolean)
                If _hidden = value Then Return
                _hidden = value
                Grid.InvalidateView()
            End Set
        End Property

        Public Property Appearance As Infragistics.Win.Appearance
            Get
                If _appearance Is Nothing Then _appearance = New Infragistics.Win.Appearance()
                Return _appearance
            End Get
            Set(value As Infragistics.Win.Appearance)
                _appearance = value
                Grid.RefreshRowView(Me)
            End Set
        End Property

        Friend ReadOnly Property AppearanceIfSet As Infragistics.Win.Appearance
            Get
                Return _appearance
            End Get
        End Property

        Public Overridable ReadOnly Property IsFilteredOut As Boolean
            Get
                Grid.EnsureFilter()
                Return FilteredOut
            End Get
        End Property

        ''' <summary>
        ''' For data rows in this stub, reading always gives False and setting is ignored; in
        ''' Infragistics, a data row keeps its expanded state, which decides whether its child rows
        ''' are shown.
        ''' </summary>
        Public Overridable Property Expanded As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' The empty ExpandAll and CollapseAll bodies do nothing for data rows in this stub,
        ''' whereas in Infragistics they expand or collapse the row's descendant rows.
        ''' </summary>
        Public Overridable Sub ExpandAll()
        End Sub

        Public Overridable Sub CollapseAll()
        End Sub

        ''' <summary>Removes the row's item from the data source (after asking, when displayPrompt).</summary>
        Public Function Delete(Optional displayPrompt As Boolean = True) As Boolean
            Return Grid.DeleteRows(New UltraGridRow() {Me}, displayPrompt)
        End Function

    End Class

    Public Class UltraGridGroupByRow
        Inherits UltraGridRow
        Private _expanded As Boolean
        Private _description As String

        Friend Sub New(grid As UltraGrid, column As UltraGridColumn, value As Object)
            MyBase.New(grid, Nothing)
            Me.Column = column
            Me.Value = value
            Rows = New RowsCollection(New List(Of UltraGridRow))
        End Sub

        Public ReadOnly Property Column As UltraGridColumn
        Public ReadOnly Property Value As Object
        Public ReadOnly Property Rows As RowsCollection

        Public Overrides ReadOnly Property IsGroupByRow As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Group-by rows have no cells.</summary>
        Public Overrides ReadOnly Property Cells As CellsCollection
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The text shown on the row: from the band's GroupByRowDescriptionMask unless set.</summary>
        Public Property Description As String
            Get
                If _description IsNot Nothing Then Return _description
                Dim n As Integer = 0
                For Each r As UltraGridRow In Rows.List
                    If Not r.IsFilteredOut Then n += 1
                Next
                Dim mask As String = Column.Band.ResolveMask()
                If String.IsNullOrEmpty(mask) Then mask = "[caption] : [value] ([count] [count_items])"
                Return mask.Replace("[caption]", Column.Header.Caption) _
                           .Replace("[value]", If(Value Is Nothing OrElse TypeOf Value Is DBNull, "", Value.ToString())) _
                           .Replace("[count]", n.ToString()) _
                           .Replace("[count_items]", If(n = 1, "item", "items"))
            End Get
            Set(value As String)
                _description = value
                Grid.RefreshRowView(Me)
            End Set
        End Property

        Public Overrides ReadOnly Property IsFilteredOut As Boolean
            Get
                For Each r As UltraGridRow In Rows.List
                    If Not r.IsFilteredOut Then Return False
                Next
                Return True
            End Get
        End Property

        ''' <summary>Group-by rows start collapsed.</summary>
        Public Overrides Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(value As Boolean)
                If _expanded = value Then Return
                _expanded = value
                Grid.InvalidateView()
            End Set
        End Property

        Public Overrides Sub ExpandAll()
            Expanded = True
            For Each r As UltraGridRow In Rows.List
                r.ExpandAll()
            Next
        End Sub

        Public Overrides Sub CollapseAll()
            Expanded = False
            For Each r As UltraGridRow In Rows.List
                r.CollapseAll()
            Next
        End Sub
    End Class

    Public Class CellsCollection
        Private ReadOnly _row As UltraGridRow
        Private ReadOnly _cells As New Dictionary(Of UltraGridColumn, UltraGridCell)

        Friend Sub New(row As UltraGridRow)
            _row = row
        End Sub

        Default Public ReadOnly Property Item(key As String) As UltraGridCell
            Get
                Return Item(_row.Band.Columns(key))
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridCell
            Get
                Return Item(_row.Band.Columns(index))
            End Get
        End Property

        Default Public ReadOnly Property Item(column As UltraGridColumn) As UltraGridCell
            Get
                Dim c As UltraGridCell = Nothing
                If Not _cells.TryGetValue(column, c) Then
                    c = New UltraGridCell(_row, column)
                    _cells(column) = c
                End If
                Return c
            End Get
        End Property

    End Class

    Public Class UltraGridCell
        Private _style As ColumnStyle
        Private _editor As Infragistics.Win.EmbeddableEditorBase
        Private _appearance As Infragistics.Win.Appearance
        Private _buttonAppearance As Infragistics.Win.Appearance
        Private _activation As Activation

        Friend Sub New(row As UltraGridRow, column As UltraGridColumn)
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn

        ''' <summary>The field of the row's item (DBNull for an empty table field); setting it writes the field and raises AfterCellUpdate.</summary>
        Public Property Value As Object
            Get
                Return Row.Grid.ReadValue(Row, Column)
            End Get
            Set(value As Object)
                SetValue(value, False)
            End Set
        End Property

        ''' <summary>
        ''' storeInUndo is ignored and True is always returned in this stub, whereas in Infragistics
        ''' the flag decides whether the change is recorded for undo, and the result reports whether
        ''' the value was actually set.
        ''' </summary>
        Public Function SetValue(value As Object, storeInUndo As Boolean) As Boolean
            Row.Grid.WriteValue(Me, value, True)
            Return True
        End Function

        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Return Row.Grid.IsCellInEditMode(Me)
            End Get
        End Property

        ''' <summary>Overrides the column's style for this cell.</summary>
        Public Property Style As ColumnStyle
            Get
                Return _style
            End Get
            Set(value As ColumnStyle)
                _style = value
                Row.Grid.RefreshRowView(Row)
            End Set
        End Property

        ''' <summary>This cell's own editor (Nothing: the column's kind of cell).</summary>
        Public Property Editor As Infragistics.Win.EmbeddableEditorBase
            Get
                Return _editor
            End Get
            Set(value As Infragistics.Win.EmbeddableEditorBase)
                _editor = value
                Row.Grid.RefreshRowView(Row)
            End Set
        End Property

        Public Property Activation As Activation
            Get
                Return _activation
            End Get
            Set(value As Activation)
                _activation = value
                Row.Grid.RefreshRowView(Row)
            End Set
        End Property

        Public Property Appearance As Infragistics.Win.Appearance
            Get
                If _appearance Is Nothing Then _appearance = New Infragistics.Win.Appearance()
                Return _appearance
            End Get
            Set(value As Infragistics.Win.Appearance)
                _appearance = value
                Row.Grid.RefreshRowView(Row)
            End Set
        End Property

        Friend ReadOnly Property AppearanceIfSet As Infragistics.Win.Appearance
            Get
                Return _appearance
            End Get
        End Property

        ''' <summary>Look of the cell's button (stored).</summary>
        Public Property ButtonAppearance As Infragistics.Win.Appearance
            Get
                If _buttonAppearance Is Nothing Then _buttonAppearance = New Infragistics.Win.Appearance()
                Return _buttonAppearance
            End Get
            Set(value As Infragistics.Win.Appearance)
                _buttonAppearance = value
            End Set
        End Property

    End Class

    ''' <summary>The rows area of the grid.</summary>
    Public Class RowScrollRegion
        Private ReadOnly _grid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub

        ''' <summary>The topmost row a person sees.</summary>
        Public Property FirstRow As UltraGridRow
            Get
                Return _grid.FirstDisplayedRow()
            End Get
            Set(value As UltraGridRow)
                _grid.ScrollRowToTop(value)
            End Set
        End Property
    End Class

End Namespace
