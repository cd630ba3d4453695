' Stand-in for the third-party WinForms grid control (namespace Infragistics.Win.UltraWinGrid):
' the grid's layout — DisplayLayout with its bands, columns, headers, Override settings, group-by
' box, sorted columns and column filters. Settings that change what a person sees or can do are
' applied by the grid (UltraWinGrid.vb); appearance-only settings are stored.

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The grid's DisplayLayout.</summary>
    Public Class UltraGridLayout
        Friend ReadOnly Grid As UltraGrid
        Private _autoFitStyle As AutoFitStyle
        Private _viewStyleBand As ViewStyleBand
        Private _captionVisible As DefaultableBoolean
        Private _uiElement As GridUIElement

        Friend Sub New(grid As UltraGrid)
            Me.Grid = grid
            Bands = New BandsCollection(Me)
            Override = New UltraGridOverride(Me)
            GroupByBox = New GroupByBox()
        End Sub

        Public ReadOnly Property Bands As BandsCollection
        Public ReadOnly Property Override As UltraGridOverride
        Public ReadOnly Property GroupByBox As GroupByBox

        ''' <summary>The designer adds its bands here; a band replaces the one at its place.</summary>
        Public ReadOnly Property BandsSerializer As BandsCollection
            Get
                Return Bands
            End Get
        End Property

        ''' <summary>The grid's top-level rows (group-by rows while grouped).</summary>
        Public ReadOnly Property Rows As RowsCollection
            Get
                Return Grid.Rows
            End Get
        End Property

        Public ReadOnly Property UIElement As Infragistics.Win.UIElement
            Get
                If _uiElement Is Nothing Then _uiElement = New GridUIElement(Grid)
                Return _uiElement
            End Get
        End Property

        Public Property AutoFitStyle As AutoFitStyle
            Get
                Return _autoFitStyle
            End Get
            Set(value As AutoFitStyle)
                _autoFitStyle = value
                Grid.InvalidateView()
            End Set
        End Property

        Public Property ViewStyleBand As ViewStyleBand
            Get
                Return _viewStyleBand
            End Get
            Set(value As ViewStyleBand)
                _viewStyleBand = value
                Grid.OrderChanged()
            End Set
        End Property

        Public Property CaptionVisible As DefaultableBoolean
            Get
                Return _captionVisible
            End Get
            Set(value As DefaultableBoolean)
                _captionVisible = value
                Grid.UpdateCaption()
            End Set
        End Property

        Private _appearance As Infragistics.Win.Appearance
        Public Property Appearance As Infragistics.Win.Appearance
            Get
                If _appearance Is Nothing Then _appearance = New Infragistics.Win.Appearance()
                Return _appearance
            End Get
            Set(value As Infragistics.Win.Appearance)
                _appearance = value
            End Set
        End Property
        Friend ReadOnly Property AppearanceIfSet As Infragistics.Win.Appearance
            Get
                Return _appearance
            End Get
        End Property

        Private _captionAppearance As Infragistics.Win.Appearance
        Public Property CaptionAppearance As Infragistics.Win.Appearance
            Get
                If _captionAppearance Is Nothing Then _captionAppearance = New Infragistics.Win.Appearance()
                Return _captionAppearance
            End Get
            Set(value As Infragistics.Win.Appearance)
                _captionAppearance = value
                Grid.UpdateCaption()
            End Set
        End Property

        Public Property ViewStyle As ViewStyle
        Public Property BorderStyle As UIElementBorderStyle
        Public Property BorderStyleCaption As UIElementBorderStyle
        Public Property UseFixedHeaders As Boolean
        Public Property MaxRowScrollRegions As Integer
        Public Property MaxColScrollRegions As Integer
        Public Property ScrollStyle As ScrollStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property TabNavigation As TabNavigation
        Public Property RowConnectorStyle As RowConnectorStyle
        Public Property LoadStyle As LoadStyle
    End Class

    ''' <summary>Settings of the layout or of one band; a band's value wins unless it is left at Default.</summary>
    Public Class UltraGridOverride
        Private ReadOnly _layout As UltraGridLayout
        Private ReadOnly _band As UltraGridBand

        Friend Sub New(layout As UltraGridLayout)
            _layout = layout
        End Sub

        Friend Sub New(band As UltraGridBand)
            _band = band
        End Sub

        Private Sub Changed()
            Dim g As UltraGrid = Nothing
            If _layout IsNot Nothing Then g = _layout.Grid
            If _band IsNot Nothing AndAlso _band.Layout IsNot Nothing Then g = _band.Layout.Grid
            If g IsNot Nothing Then g.InvalidateView()
        End Sub

        Private _allowUpdate As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
            Get
                Return _allowUpdate
            End Get
            Set(value As DefaultableBoolean)
                _allowUpdate = value
                Changed()
            End Set
        End Property

        Private _allowDelete As DefaultableBoolean
        Public Property AllowDelete As DefaultableBoolean
            Get
                Return _allowDelete
            End Get
            Set(value As DefaultableBoolean)
                _allowDelete = value
                Changed()
            End Set
        End Property

        Private _rowSelectors As DefaultableBoolean
        Public Property RowSelectors As DefaultableBoolean
            Get
                Return _rowSelectors
            End Get
            Set(value As DefaultableBoolean)
                _rowSelectors = value
                Changed()
            End Set
        End Property

        Private _cellClickAction As CellClickAction
        Public Property CellClickAction As CellClickAction
            Get
                Return _cellClickAction
            End Get
            Set(value As CellClickAction)
                _cellClickAction = value
                Changed()
            End Set
        End Property

        Private _selectTypeRow As SelectType
        Public Property SelectTypeRow As SelectType
            Get
                Return _selectTypeRow
            End Get
            Set(value As SelectType)
                _selectTypeRow = value
                Changed()
            End Set
        End Property

        Private _allowColSizing As AllowColSizing
        Public Property AllowColSizing As AllowColSizing
            Get
                Return _allowColSizing
            End Get
            Set(value As AllowColSizing)
                _allowColSizing = value
                Changed()
            End Set
        End Property

        Private _allowColMoving As AllowColMoving
        Public Property AllowColMoving As AllowColMoving
            Get
                Return _allowColMoving
            End Get
            Set(value As AllowColMoving)
                _allowColMoving = value
                Changed()
            End Set
        End Property

        Private _rowSizing As RowSizing
        Public Property RowSizing As RowSizing
            Get
                Return _rowSizing
            End Get
            Set(value As RowSizing)
                _rowSizing = value
                Changed()
            End Set
        End Property

        Private _minRowHeight As Integer
        Public Property MinRowHeight As Integer
            Get
                Return _minRowHeight
            End Get
            Set(value As Integer)
                _minRowHeight = value
                Changed()
            End Set
        End Property

        Private _groupByRowDescriptionMask As String
        Public Property GroupByRowDescriptionMask As String
            Get
                Return _groupByRowDescriptionMask
            End Get
            Set(value As String)
                _groupByRowDescriptionMask = value
                Changed()
            End Set
        End Property

        ' Read when a header is clicked.
        Public Property HeaderClickAction As HeaderClickAction

        ' Stored only.
        Public Property SelectTypeCol As SelectType
        Public Property SelectTypeCell As SelectType
        Public Property SummaryDisplayArea As SummaryDisplayAreas
        Public Property AllowRowSummaries As AllowRowSummaries
        Public Property AllowAddNew As AllowAddNew
        Public Property FixedRowIndicator As FixedRowIndicator
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property AllowColSwapping As AllowColSwapping
        Public Property AllowRowFiltering As DefaultableBoolean
        Public Property RowFilterMode As RowFilterMode
        Public Property FilterUIType As FilterUIType
        Public Property HeaderStyle As HeaderStyle
        Public Property CellPadding As Integer
        Public Property TipStyleScroll As TipStyle
        Public Property RowSizingArea As RowSizingArea
        Public Property MergedCellStyle As MergedCellStyle
        Public Property ColumnSizingArea As ColumnSizingArea
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode

        ' Appearances: created when first read, Nothing (not set) until then.
        Private ReadOnly _apps As New Dictionary(Of String, Infragistics.Win.Appearance)

        Private Function GetApp(name As String) As Infragistics.Win.Appearance
            Dim a As Infragistics.Win.Appearance = Nothing
            If Not _apps.TryGetValue(name, a) Then
                a = New Infragistics.Win.Appearance()
                _apps(name) = a
            End If
            Return a
        End Function

        Private Sub SetApp(name As String, value As Infragistics.Win.Appearance)
            _apps(name) = value
            Changed()
        End Sub

        Friend Function AppIfSet(name As String) As Infragistics.Win.Appearance
            Dim a As Infragistics.Win.Appearance = Nothing
            _apps.TryGetValue(name, a)
            Return a
        End Function

        Public Property RowAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("Row")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("Row", value)
            End Set
        End Property

        Public Property RowAlternateAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("RowAlternate")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("RowAlternate", value)
            End Set
        End Property

        Public Property CellAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("Cell")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("Cell", value)
            End Set
        End Property

        Public Property SelectedRowAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("SelectedRow")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("SelectedRow", value)
            End Set
        End Property

        Public Property ActiveRowAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("ActiveRow")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("ActiveRow", value)
            End Set
        End Property

        Public Property ActiveCellAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("ActiveCell")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("ActiveCell", value)
            End Set
        End Property

        Public Property HeaderAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("Header")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("Header", value)
            End Set
        End Property

        Public Property GroupByRowAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("GroupByRow")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("GroupByRow", value)
            End Set
        End Property

        Public Property TemplateAddRowAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("TemplateAddRow")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("TemplateAddRow", value)
            End Set
        End Property

        Public Property CardAreaAppearance As Infragistics.Win.Appearance
            Get
                Return GetApp("CardArea")
            End Get
            Set(value As Infragistics.Win.Appearance)
                SetApp("CardArea", value)
            End Set
        End Property
    End Class

    ''' <summary>The box above the rows where a person drags headers to group by (stored; not shown).</summary>
    Public Class GroupByBox
        Public Property Hidden As Boolean
        Public Property BorderStyle As UIElementBorderStyle
        Public Property Appearance As New Infragistics.Win.Appearance()
        Public Property BandLabelAppearance As New Infragistics.Win.Appearance()
        Public Property PromptAppearance As New Infragistics.Win.Appearance()
    End Class

    Public Class BandsCollection
        Implements IEnumerable
        Private ReadOnly _layout As UltraGridLayout
        Private ReadOnly _bands As New List(Of UltraGridBand)

        Friend Sub New(layout As UltraGridLayout)
            _layout = layout
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _bands.Count
            End Get
        End Property

        ''' <summary>Band 0 exists from the start, so a layout can be set before data is bound.</summary>
        Default Public ReadOnly Property Item(index As Integer) As UltraGridBand
            Get
                ' The library's collection throws for an index past its end, but this stub treats
                ' any such index as a request to add bands up to it. For example, reading Bands(2)
                ' on an empty layout creates three bands keyed "Band 0" to "Band 2", whose
                ' ParentIndex values are -1, 0 and 1.
                While _bands.Count <= index
                    Dim b As New UltraGridBand("Band " & _bands.Count.ToString(), _bands.Count - 1) With {.Layout = _layout, .Index = _bands.Count}
                    _bands.Add(b)
                End While
                Return _bands(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As UltraGridBand
            Get
                For Each b As UltraGridBand In _bands
                    If String.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase) Then Return b
                Next
                Throw New ArgumentException("Key not found: " & key, NameOf(key))
            End Get
        End Property

        ''' <summary>Adds a band made by the designer; the first one replaces band 0 and the grid re-applies its binding.</summary>
        Public Function Add(band As UltraGridBand) As Integer
            band.Layout = _layout
            Dim index As Integer = _bands.Count
            If band.ParentIndex < 0 AndAlso _bands.Count > 0 Then
                _bands(0) = band
                index = 0
            Else
                _bands.Add(band)
            End If
            band.Index = index
            If index = 0 Then _layout.Grid.BandReplaced()
            Return index
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _bands.GetEnumerator()
        End Function
    End Class

    Public Class UltraGridBand
        Private _colHeadersVisible As Boolean = True

        Public Sub New(key As String, parentIndex As Integer)
            Me.Key = key
            Me.ParentIndex = parentIndex
            Columns = New ColumnsCollection(Me)
            Override = New UltraGridOverride(Me)
            Header = New BandHeader()
            SortedColumns = New SortedColumnsCollection(Me)
            ColumnFilters = New ColumnFiltersCollection(Me)
        End Sub

        Public ReadOnly Property Key As String
        Friend ReadOnly Property ParentIndex As Integer
        Public Property Index As Integer
        Public Property Layout As UltraGridLayout
        Public ReadOnly Property Columns As ColumnsCollection
        Public ReadOnly Property Override As UltraGridOverride
        Public ReadOnly Property Header As BandHeader
        Public ReadOnly Property SortedColumns As SortedColumnsCollection
        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection

        Public Property ColHeadersVisible As Boolean
            Get
                Return _colHeadersVisible
            End Get
            Set(value As Boolean)
                _colHeadersVisible = value
                Changed()
            End Set
        End Property

        Friend ReadOnly Property Grid As UltraGrid
            Get
                If Layout Is Nothing Then Return Nothing
                Return Layout.Grid
            End Get
        End Property

        Friend Sub Changed()
            If Grid IsNot Nothing Then Grid.InvalidateView()
        End Sub

        ''' <summary>A setting of this band's Override, else of the layout's (Default on both: Default).</summary>
        Friend Function Resolve(Of T)(pick As Func(Of UltraGridOverride, T)) As T
            Dim v As T = pick(Override)
            If Convert.ToInt32(v) = 0 AndAlso Layout IsNot Nothing Then v = pick(Layout.Override)
            Return v
        End Function

        Friend Function ResolveApp(name As String) As Infragistics.Win.Appearance
            Dim a As Infragistics.Win.Appearance = Override.AppIfSet(name)
            If a Is Nothing AndAlso Layout IsNot Nothing Then a = Layout.Override.AppIfSet(name)
            Return a
        End Function

        Friend Function ResolveMask() As String
            Dim m As String = Override.GroupByRowDescriptionMask
            If String.IsNullOrEmpty(m) AndAlso Layout IsNot Nothing Then m = Layout.Override.GroupByRowDescriptionMask
            Return m
        End Function
    End Class

    ''' <summary>Band and column headers (stored; band headers are not shown).</summary>
    Public Class HeaderBase
        Public Property Editor As Infragistics.Win.EmbeddableEditorBase
        Public Property Enabled As Boolean = True
    End Class

    Public Class BandHeader
        Inherits HeaderBase
    End Class

    Public Class ColumnHeader
        Inherits HeaderBase
        Private ReadOnly _column As UltraGridColumn
        Private _caption As String
        Private _visiblePosition As Integer = -1

        Friend Sub New(column As UltraGridColumn)
            _column = column
        End Sub

        ''' <summary>The column's key until a caption is set.</summary>
        Public Property Caption As String
            Get
                If _caption Is Nothing Then Return _column.Key
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                _column.Changed()
            End Set
        End Property

        Public Property VisiblePosition As Integer
            Get
                If _visiblePosition < 0 Then Return _column.Index
                Return _visiblePosition
            End Get
            Set(value As Integer)
                _visiblePosition = value
                _column.Changed()
            End Set
        End Property

        Friend ReadOnly Property VisiblePositionSet As Boolean
            Get
                Return _visiblePosition >= 0
            End Get
        End Property

        Public Property Fixed As Boolean
        Public Property FixedHeaderIndicator As FixedHeaderIndicator
    End Class

    Public Class ColumnsCollection
        Implements IEnumerable
        Private ReadOnly _band As UltraGridBand
        Friend ReadOnly List As New List(Of UltraGridColumn)

        Friend Sub New(band As UltraGridBand)
            _band = band
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridColumn
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>Keys match without regard to case, as in the grid.</summary>
        Default Public ReadOnly Property Item(key As String) As UltraGridColumn
            Get
                Dim c As UltraGridColumn = Find(key)
                If c Is Nothing Then Throw New ArgumentException("Key not found: " & key, NameOf(key))
                Return c
            End Get
        End Property

        Friend Function Find(key As String) As UltraGridColumn
            For Each c As UltraGridColumn In List
                If String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>Designer columns: settings for the data source's fields of the same key.</summary>
        Public Sub AddRange(columns As Object())
            For Each o As Object In columns
                Dim c As UltraGridColumn = DirectCast(o, UltraGridColumn)
                Attach(c, List.Count)
                If c.DesignSortIndicator <> SortIndicator.None Then _band.SortedColumns.Add(c, c.DesignSortIndicator = SortIndicator.Descending, c.DesignGroupBy)
            Next
        End Sub

        ''' <summary>An unbound column: its values live in the grid's rows.</summary>
        Public Function Add(key As String) As UltraGridColumn
            Return Insert(List.Count, key)
        End Function

        Public Function Insert(index As Integer, key As String) As UltraGridColumn
            If Find(key) IsNot Nothing Then Throw New ArgumentException("Key already exists: " & key, NameOf(key))
            Dim c As New UltraGridColumn(key) With {.IsUnbound = True}
            Attach(c, index)
            _band.Changed()
            Return c
        End Function

        Friend Sub Attach(c As UltraGridColumn, index As Integer)
            c.Band = _band
            List.Insert(index, c)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class UltraGridColumn
        Private _hidden As Boolean
        Private _width As Integer
        Private _style As ColumnStyle
        Private _cellActivation As Activation
        Private _cellClickAction As CellClickAction
        Private _valueList As Infragistics.Win.ValueList
        Private _dataType As Type

        Public Sub New(key As String)
            Me.Key = key
            Header = New ColumnHeader(Me)
        End Sub

        ''' <summary>Designer form: key, band index, value list, sort position, sort indicator, group-by.</summary>
        Public Sub New(key As String, bandIndex As Integer, valueList As Object, sortIndex As Integer, sortIndicator As SortIndicator, groupBy As Boolean)
            Me.New(key)
            DesignSortIndicator = sortIndicator
            DesignGroupBy = groupBy
        End Sub

        Friend DesignSortIndicator As SortIndicator
        Friend DesignGroupBy As Boolean

        Public ReadOnly Property Key As String
        Public Property Band As UltraGridBand
        Public ReadOnly Property Header As ColumnHeader
        Public Property IsUnbound As Boolean
        Friend Property PropertyDescriptor As PropertyDescriptor

        Friend ReadOnly Property Index As Integer
            Get
                If Band Is Nothing Then Return 0
                Return Band.Columns.List.IndexOf(Me)
            End Get
        End Property

        Friend Sub Changed()
            If Band IsNot Nothing Then Band.Changed()
        End Sub

        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(value As Boolean)
                _hidden = value
                Changed()
            End Set
        End Property

        ''' <summary>Pixels; 0 until set or sized (the grid then uses its default width).</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                If _width = value Then Return
                _width = value
                If Band IsNot Nothing AndAlso Band.Grid IsNot Nothing Then Band.Grid.ColumnWidthChanged(Me)
            End Set
        End Property

        Public Property Style As ColumnStyle
            Get
                Return _style
            End Get
            Set(value As ColumnStyle)
                _style = value
                Changed()
            End Set
        End Property

        Public Property CellActivation As Activation
            Get
                Return _cellActivation
            End Get
            Set(value As Activation)
                _cellActivation = value
                Changed()
            End Set
        End Property

        Public Property CellClickAction As CellClickAction
            Get
                Return _cellClickAction
            End Get
            Set(value As CellClickAction)
                _cellClickAction = value
                Changed()
            End Set
        End Property

        Public Property ValueList As Infragistics.Win.ValueList
            Get
                Return _valueList
            End Get
            Set(value As Infragistics.Win.ValueList)
                _valueList = value
                Changed()
            End Set
        End Property

        ''' <summary>The field's type for bound columns; settable for unbound ones.</summary>
        Public Property DataType As Type
            Get
                If _dataType IsNot Nothing Then Return _dataType
                If PropertyDescriptor IsNot Nothing Then Return PropertyDescriptor.PropertyType
                Return GetType(String)
            End Get
            Set(value As Type)
                _dataType = value
                Changed()
            End Set
        End Property

        ''' <summary>Ascending/Descending puts the column into the band's SortedColumns, None takes it out.</summary>
        Public Property SortIndicator As SortIndicator
            Get
                If Band Is Nothing Then Return DesignSortIndicator
                Return Band.SortedColumns.IndicatorOf(Me)
            End Get
            Set(value As SortIndicator)
                If Band Is Nothing Then
                    DesignSortIndicator = value
                ElseIf value = SortIndicator.Ascending OrElse value = SortIndicator.Descending Then
                    Band.SortedColumns.Add(Me, value = SortIndicator.Descending, IsGroupByColumn)
                Else
                    Band.SortedColumns.Remove(Me)
                End If
            End Set
        End Property

        Public ReadOnly Property IsGroupByColumn As Boolean
            Get
                Return Band IsNot Nothing AndAlso Band.SortedColumns.IsGroupBy(Me)
            End Get
        End Property

        ' Stored only.
        Public Property AutoSizeMode As ColumnAutoSizeMode
        Public Property ButtonDisplayStyle As ButtonDisplayStyle
        Public Property MaskDisplayMode As Infragistics.Win.UltraWinMaskedEdit.MaskMode
        Public Property MaskDataMode As Infragistics.Win.UltraWinMaskedEdit.MaskMode

        ''' <summary>Sets the width to fit the header and the cell texts of the rows a person can see.</summary>
        Public Sub PerformAutoResize(type As PerformAutoSizeType, Optional includeHeader As Boolean = True)
            If Band Is Nothing OrElse Band.Grid Is Nothing OrElse type = PerformAutoSizeType.None Then Return
            Width = Band.Grid.MeasureColumn(Me, includeHeader)
        End Sub
    End Class

    ''' <summary>The band's sort order: columns with their direction; group-by columns come first.</summary>
    Public Class SortedColumnsCollection
        Implements IEnumerable
        Private ReadOnly _band As UltraGridBand
        Friend ReadOnly Entries As New List(Of SortEntry)

        Friend Class SortEntry
            Public Column As UltraGridColumn
            Public Descending As Boolean
            Public GroupBy As Boolean
        End Class

        Friend Sub New(band As UltraGridBand)
            _band = band
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Entries.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridColumn
            Get
                Return Entries(index).Column
            End Get
        End Property

        Public Function Add(key As String, descending As Boolean, Optional groupBy As Boolean = False) As UltraGridColumn
            Return Add(_band.Columns(key), descending, groupBy)
        End Function

        Public Function Add(column As UltraGridColumn, descending As Boolean, Optional groupBy As Boolean = False) As UltraGridColumn
            Dim e As SortEntry = Entries.Find(Function(x) x.Column Is column)
            If e Is Nothing Then
                e = New SortEntry With {.Column = column}
                If groupBy Then
                    Entries.Insert(Entries.FindAll(Function(x) x.GroupBy).Count, e)
                Else
                    Entries.Add(e)
                End If
            End If
            e.Descending = descending
            e.GroupBy = groupBy
            Changed()
            Return column
        End Function

        Public Sub Remove(column As UltraGridColumn)
            If Entries.RemoveAll(Function(x) x.Column Is column) > 0 Then Changed()
        End Sub

        Public Sub Clear()
            Entries.Clear()
            Changed()
        End Sub

        Friend Function IndicatorOf(column As UltraGridColumn) As SortIndicator
            Dim e As SortEntry = Entries.Find(Function(x) x.Column Is column)
            If e Is Nothing Then Return SortIndicator.None
            Return If(e.Descending, SortIndicator.Descending, SortIndicator.Ascending)
        End Function

        Friend Function IsGroupBy(column As UltraGridColumn) As Boolean
            Dim e As SortEntry = Entries.Find(Function(x) x.Column Is column)
            Return e IsNot Nothing AndAlso e.GroupBy
        End Function

        Private Sub Changed()
            If _band.Grid IsNot Nothing Then _band.Grid.OrderChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entries.ConvertAll(Function(x) x.Column).GetEnumerator()
        End Function
    End Class

    Public Class ColumnFiltersCollection
        Private ReadOnly _band As UltraGridBand
        Friend ReadOnly Filters As New List(Of ColumnFilter)

        Friend Sub New(band As UltraGridBand)
            _band = band
        End Sub

        ''' <summary>The filter of a column (by key, without regard to case); made on first use.</summary>
        Default Public ReadOnly Property Item(key As String) As ColumnFilter
            Get
                Return Item(_band.Columns(key))
            End Get
        End Property

        Default Public ReadOnly Property Item(column As UltraGridColumn) As ColumnFilter
            Get
                Dim f As ColumnFilter = Filters.Find(Function(x) x.Column Is column)
                If f Is Nothing Then
                    f = New ColumnFilter(column)
                    Filters.Add(f)
                End If
                Return f
            End Get
        End Property
    End Class

    Public Class ColumnFilter
        Friend Sub New(column As UltraGridColumn)
            Me.Column = column
            FilterConditions = New FilterConditionsCollection(Me)
        End Sub

        Public ReadOnly Property Column As UltraGridColumn
        Public ReadOnly Property FilterConditions As FilterConditionsCollection

        Friend Sub Changed()
            If Column.Band IsNot Nothing AndAlso Column.Band.Grid IsNot Nothing Then Column.Band.Grid.FilterChanged(Me)
        End Sub

        ''' <summary>True when the value passes all of this column's conditions.</summary>
        Friend Function Passes(value As Object) As Boolean
            For Each c As FilterCondition In FilterConditions.List
                If Not c.Matches(value) Then Return False
            Next
            Return True
        End Function
    End Class

    Public Class FilterConditionsCollection
        Private ReadOnly _filter As ColumnFilter
        Friend ReadOnly List As New List(Of FilterCondition)

        Friend Sub New(filter As ColumnFilter)
            _filter = filter
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As FilterCondition
            Get
                Return List(index)
            End Get
        End Property

        Public Function Add(comparisionOperator As FilterComparisionOperator, compareValue As Object) As FilterCondition
            Return Add(New FilterCondition(comparisionOperator, compareValue))
        End Function

        Public Function Add(condition As FilterCondition) As FilterCondition
            List.Add(condition)
            _filter.Changed()
            Return condition
        End Function

        Public Sub Clear()
            List.Clear()
            _filter.Changed()
        End Sub
    End Class

    Public Class FilterCondition
        Public Sub New(comparisionOperator As FilterComparisionOperator, compareValue As Object)
            Me.ComparisionOperator = comparisionOperator
            Me.CompareValue = compareValue
        End Sub

        Public Property ComparisionOperator As FilterComparisionOperator
        Public Property CompareValue As Object

        ''' <summary>Text comparisons ignore case; Equals and the ordering operators compare as the cell's type when they can.</summary>
        Friend Function Matches(value As Object) As Boolean
            Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
            Dim cmpNull As Boolean = CompareValue Is Nothing OrElse TypeOf CompareValue Is DBNull
            Dim text As String = If(isNull, "", Convert.ToString(value)).ToLowerInvariant()
            Dim pattern As String = If(cmpNull, "", Convert.ToString(CompareValue)).ToLowerInvariant()
            Select Case ComparisionOperator
                Case FilterComparisionOperator.StartsWith : Return text.StartsWith(pattern, StringComparison.Ordinal)
                Case FilterComparisionOperator.Contains : Return text.Contains(pattern)
            End Select
            Dim c As Integer
            If isNull OrElse cmpNull Then
                c = If(isNull AndAlso cmpNull, 0, If(isNull, -1, 1))
            Else
                c = UltraGrid.CompareValues(value, CompareValue)
            End If
            Select Case ComparisionOperator
                Case FilterComparisionOperator.Equals : Return c = 0
                Case FilterComparisionOperator.NotEquals : Return c <> 0
                Case FilterComparisionOperator.LessThan : Return c < 0
                Case FilterComparisionOperator.LessThanOrEqualTo : Return c <= 0
                Case FilterComparisionOperator.GreaterThan : Return c > 0
                Case FilterComparisionOperator.GreaterThanOrEqualTo : Return c >= 0
            End Select
            Return True
        End Function
    End Class

    ''' <summary>DisplayLayout.UIElement: resolves a point on the grid to the row and cell under it.</summary>
    Friend Class GridUIElement
        Inherits Infragistics.Win.UIElement
        Private ReadOnly _grid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            MyBase.New(Nothing, grid.ClientRectangle, grid.DisplayLayout)
            _grid = grid
        End Sub

        ''' <summary>
        ''' This stub builds at most two levels: a plain row element, and a cell element inside it,
        ''' each carrying the row or cell as its context. The library instead returns its own
        ''' element types, such as CellUIElement, down to the innermost element under the point.
        ''' Code that tests the type of the returned element therefore sees a difference.
        ''' </summary>
        Public Overrides Function ElementFromPoint(point As Point) As Infragistics.Win.UIElement
            ChildElements.Clear()
            Rect = _grid.ClientRectangle
            If Not Rect.Contains(point) Then Return Nothing
            Dim row As UltraGridRow = Nothing, cell As UltraGridCell = Nothing, rowRect As Rectangle, cellRect As Rectangle
            If Not _grid.HitTest(point, row, cell, rowRect, cellRect) Then Return Me
            Dim rowElement As New Infragistics.Win.UIElement(Me, rowRect, row)
            If cell Is Nothing Then Return rowElement
            Return New Infragistics.Win.UIElement(rowElement, cellRect, cell)
        End Function
    End Class

End Namespace
