' Stand-in for the third-party WinForms grid control (namespace Infragistics.Win.UltraWinGrid):
' UltraGrid, built on System.Windows.Forms.DataGridView. It binds DataSource/DataMember (tables,
' data sets, views, the library's UltraDataSource and other bindable lists), keeps band 0's rows in
' display order (sorted, grouped, filtered) and shows them in an inner DataGridView with the
' layout's columns, captions, widths, positions, check boxes, value lists and buttons. Cell edits
' are written back to the data source, and the grid raises its own events (InitializeLayout,
' InitializeRow, InitializeGroupByRow, BeforeEnterEditMode, CellChange, AfterCellUpdate,
' ClickCellButton, AfterRowActivate, AfterRowFilterChanged) and the WinForms mouse and key events.

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Public Event InitializeLayout(sender As Object, e As InitializeLayoutEventArgs)
        Public Event InitializeRow(sender As Object, e As InitializeRowEventArgs)
        Public Event InitializeGroupByRow(sender As Object, e As InitializeGroupByRowEventArgs)
        Public Event BeforeEnterEditMode(sender As Object, e As CancelEventArgs)
        Public Event CellChange(sender As Object, e As CellEventArgs)
        Public Event AfterCellUpdate(sender As Object, e As CellEventArgs)
        Public Event ClickCellButton(sender As Object, e As CellEventArgs)
        Public Event AfterRowActivate(sender As Object, e As EventArgs)
        Public Event AfterRowFilterChanged(sender As Object, e As AfterRowFilterChangedEventArgs)

        Private ReadOnly _layout As UltraGridLayout
        Private ReadOnly _rows As RowsCollection
        Friend ReadOnly View As GridView
        Private ReadOnly _caption As Label

        ' Binding
        Private _dataSource As Object
        Private _dataMember As String = ""
        Private _sourceChanged As Boolean
        Private _initializing As Boolean
        Private _list As IList
        Private _bindingList As IBindingList
        Friend ReadOnly DataRows As New List(Of UltraGridRow)
        Private ReadOnly _rowMap As New Dictionary(Of Object, UltraGridRow)(New RefComparer())

        ' Display order
        Private _top As New List(Of UltraGridRow)
        Private _groupRows As New Dictionary(Of String, UltraGridGroupByRow)
        Private _orderDirty As Boolean = True
        Private _filterDirty As Boolean = True

        ' View state
        Private _viewList As New List(Of UltraGridRow)
        Private _viewIndex As New Dictionary(Of UltraGridRow, Integer)
        Private _viewDirty As Boolean = True
        Private ReadOnly _pendingRefresh As New HashSet(Of UltraGridRow)
        Private _updatePosted As Boolean
        Private _inBuild As Boolean
        Private _settingView As Boolean
        Private _activeRow As UltraGridRow
        Private _activeCell As UltraGridCell
        Private _editCell As UltraGridCell
        Private _editControl As Control
        Private ReadOnly _fonts As New Dictionary(Of String, Font)

        Public Sub New()
            _layout = New UltraGridLayout(Me)
            _rows = New RowsCollection(Me)
            ActiveRowScrollRegion = New RowScrollRegion(Me)
            View = New GridView(Me) With {.Dock = DockStyle.Fill}
            _caption = New Label With {.Dock = DockStyle.Top, .Visible = False, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(3, 0, 0, 0)}
            Controls.Add(View)
            Controls.Add(_caption)
            TabStop = False
            AddHandler View.CellMouseClick, AddressOf View_CellMouseClick
            AddHandler View.CellBeginEdit, AddressOf View_CellBeginEdit
            AddHandler View.CellEndEdit, AddressOf View_CellEndEdit
            AddHandler View.CellValueChanged, AddressOf View_CellValueChanged
            AddHandler View.EditingControlShowing, AddressOf View_EditingControlShowing
            AddHandler View.CurrentCellChanged, AddressOf View_CurrentCellChanged
            AddHandler View.ColumnHeaderMouseClick, AddressOf View_ColumnHeaderMouseClick
            AddHandler View.ColumnWidthChanged, AddressOf View_ColumnWidthChanged
            AddHandler View.ColumnDisplayIndexChanged, AddressOf View_ColumnDisplayIndexChanged
            AddHandler View.RowPostPaint, AddressOf View_RowPostPaint
            AddHandler View.DataError, Sub(s, e) e.ThrowException = False
            AddHandler View.Enter, AddressOf View_Enter
            AddHandler View.MouseDown, Sub(s, e) OnMouseDown(ToGrid(e))
            AddHandler View.MouseUp, Sub(s, e) OnMouseUp(ToGrid(e))
            AddHandler View.Click, Sub(s, e) OnClick(e)
            AddHandler View.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler View.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler View.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler View.KeyPress, Sub(s, e) OnKeyPress(e)
        End Sub

#Region "Public surface"

        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return _layout
            End Get
        End Property

        ''' <summary>Top-level rows in display order (group-by rows while grouped).</summary>
        Public ReadOnly Property Rows As RowsCollection
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property ActiveRowScrollRegion As RowScrollRegion

        ''' <summary>Stored; edits are written to the data source when a cell is left.</summary>
        Public Property UpdateMode As UpdateMode

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                If value IsNot _dataSource Then _sourceChanged = True
                _dataSource = value
                If Not _initializing Then Bind()
            End Set
        End Property

        Public Property DataMember As String
            Get
                Return _dataMember
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If value = _dataMember Then Return
                _dataMember = value
                _sourceChanged = True
                If Not _initializing AndAlso _dataSource IsNot Nothing Then Bind()
            End Set
        End Property

        ''' <summary>The caption above the rows (shown while not empty, unless CaptionVisible is False).</summary>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                UpdateCaption()
            End Set
        End Property

        Public Property ActiveRow As UltraGridRow
            Get
                Return _activeRow
            End Get
            Set(value As UltraGridRow)
                If value Is _activeRow Then Return
                ' Only AfterRowActivate is raised here. The library's grid first raises the
                ' cancelable BeforeRowDeactivate and BeforeRowActivate, so in this stub no handler
                ' can refuse the change of row.
                _activeRow = value
                _activeCell = Nothing
                PushActiveToView()
                RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ActiveCell As UltraGridCell
            Get
                Return _activeCell
            End Get
            Set(value As UltraGridCell)
                Dim rowChanged As Boolean = value IsNot Nothing AndAlso value.Row IsNot _activeRow
                _activeCell = value
                If rowChanged Then _activeRow = value.Row
                PushActiveToView()
                If rowChanged Then RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>ExitEditMode commits the cell being edited to the data source.</summary>
        Public Function PerformAction(action As UltraGridAction) As Boolean
            ' Only ExitEditMode does anything in this stub. Every other action returns False
            ' without doing anything, whereas the library's grid carries out its other actions,
            ' such as moving between cells and rows or entering edit mode.
            If action <> UltraGridAction.ExitEditMode Then Return False
            If View.IsCurrentCellInEditMode Then Return View.EndEdit()
            Return True
        End Function

        Public Overrides Sub Refresh()
            DoUpdate()
            MyBase.Refresh()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Bind()
        End Sub

#End Region

#Region "Binding"

        ''' <summary>Reads the list and its fields, matches band 0's columns to the fields, makes the rows and raises InitializeLayout and InitializeRow.</summary>
        Private Sub Bind()
            If _bindingList IsNot Nothing Then RemoveHandler _bindingList.ListChanged, AddressOf List_ListChanged
            _bindingList = Nothing
            _list = Nothing
            Dim props As PropertyDescriptorCollection = Nothing
            If _dataSource IsNot Nothing Then ResolveList(props)

            Dim band As UltraGridBand = _layout.Bands(0)
            Dim cols As List(Of UltraGridColumn) = band.Columns.List
            If _sourceChanged Then cols.RemoveAll(Function(c) c.IsUnbound)
            _sourceChanged = False
            If props IsNot Nothing Then
                For Each c As UltraGridColumn In cols
                    c.PropertyDescriptor = Nothing
                Next
                For Each p As PropertyDescriptor In props
                    ' Child lists would be further bands; the grid shows band 0 only.
                    If GetType(IList).IsAssignableFrom(p.PropertyType) Then Continue For
                    Dim c As UltraGridColumn = band.Columns.Find(p.Name)
                    If c Is Nothing Then
                        c = New UltraGridColumn(p.Name)
                        band.Columns.Attach(c, cols.Count)
                    End If
                    c.PropertyDescriptor = p
                Next
                cols.RemoveAll(Function(c) Not c.IsUnbound AndAlso c.PropertyDescriptor Is Nothing)
                band.SortedColumns.Entries.RemoveAll(Function(x) Not cols.Contains(x.Column))
                band.ColumnFilters.Filters.RemoveAll(Function(x) Not cols.Contains(x.Column))
            End If

            DataRows.Clear()
            _rowMap.Clear()
            _groupRows.Clear()
            _activeRow = Nothing
            _activeCell = Nothing
            If _list IsNot Nothing Then
                RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(_layout))
                For Each item As Object In _list
                    AddRow(DataRows.Count, item)
                Next
                _bindingList = TryCast(_list, IBindingList)
                If _bindingList IsNot Nothing Then AddHandler _bindingList.ListChanged, AddressOf List_ListChanged
                For Each r As UltraGridRow In DataRows.ToArray()
                    RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r, False))
                Next
            End If
            OrderChanged()
        End Sub

        ''' <summary>
        ''' The list band 0 shows: a data set's table named by DataMember (else its first table), the list
        ''' of a list source (table, UltraDataSource), or the list itself. A member the source does not
        ''' know (the designer's "Band 0" on a single-band source) is passed over. Fields come from
        ''' ITypedList, else from the list's item type.
        ''' </summary>
        Private Sub ResolveList(ByRef props As PropertyDescriptorCollection)
            Dim source As Object = _dataSource
            Dim ds As DataSet = TryCast(source, DataSet)
            If ds IsNot Nothing Then
                If _dataMember.Length > 0 AndAlso ds.Tables.Contains(_dataMember) Then
                    source = ds.Tables(_dataMember)
                ElseIf ds.Tables.Count > 0 Then
                    source = ds.Tables(0)
                Else
                    Return
                End If
            End If
            Dim ls As IListSource = TryCast(source, IListSource)
            _list = If(ls IsNot Nothing, ls.GetList(), TryCast(source, IList))
            If _list Is Nothing Then Return
            Dim typed As ITypedList = TryCast(_list, ITypedList)
            If typed IsNot Nothing Then
                props = typed.GetItemProperties(Nothing)
            Else
                Dim itemType As Type = Nothing
                Dim indexer As Reflection.PropertyInfo = _list.GetType().GetProperty("Item", New Type() {GetType(Integer)})
                If indexer IsNot Nothing AndAlso indexer.PropertyType IsNot GetType(Object) Then itemType = indexer.PropertyType
                If itemType IsNot Nothing Then
                    props = TypeDescriptor.GetProperties(itemType)
                ElseIf _list.Count > 0 Then
                    props = TypeDescriptor.GetProperties(_list(0))
                Else
                    props = New PropertyDescriptorCollection(Nothing)
                End If
            End If
        End Sub

        Private Shared Function KeyOf(item As Object) As Object
            Dim drv As DataRowView = TryCast(item, DataRowView)
            If drv IsNot Nothing Then Return drv.Row
            Return item
        End Function

        Private Function AddRow(index As Integer, item As Object) As UltraGridRow
            Dim r As New UltraGridRow(Me, item)
            DataRows.Insert(index, r)
            _rowMap(KeyOf(item)) = r
            Return r
        End Function

        Private Sub List_ListChanged(sender As Object, e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.ItemAdded
                    If DataRows.Count + 1 = _list.Count AndAlso e.NewIndex >= 0 AndAlso e.NewIndex <= DataRows.Count Then
                        Dim r As UltraGridRow = AddRow(e.NewIndex, _list(e.NewIndex))
                        RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r, False))
                    Else
                        Resync()
                    End If
                    OrderChanged()
                Case ListChangedType.ItemDeleted
                    If DataRows.Count - 1 = _list.Count AndAlso e.NewIndex >= 0 AndAlso e.NewIndex < DataRows.Count Then
                        ForgetRow(DataRows(e.NewIndex))
                    Else
                        Resync()
                    End If
                    OrderChanged()
                Case ListChangedType.ItemChanged
                    If e.NewIndex >= 0 AndAlso e.NewIndex < DataRows.Count AndAlso DataRows.Count = _list.Count AndAlso
                       KeyOf(_list(e.NewIndex)) Is KeyOf(DataRows(e.NewIndex).ListObject) Then
                        Dim r As UltraGridRow = DataRows(e.NewIndex)
                        RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r, True))
                        RowDataChanged(r)
                    Else
                        Resync()
                        OrderChanged()
                    End If
                Case ListChangedType.PropertyDescriptorAdded, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorChanged
                    Bind()
                Case Else
                    Resync()
                    OrderChanged()
            End Select
        End Sub

        ''' <summary>Matches the rows to the list again: rows of items still there are kept, new items get new rows.</summary>
        Private Sub Resync()
            Dim created As New List(Of UltraGridRow)
            Dim rows As New List(Of UltraGridRow)
            Dim map As New Dictionary(Of Object, UltraGridRow)(New RefComparer())
            For Each item As Object In _list
                Dim k As Object = KeyOf(item)
                Dim r As UltraGridRow = Nothing
                If Not _rowMap.TryGetValue(k, r) OrElse map.ContainsKey(k) Then
                    r = New UltraGridRow(Me, item)
                    created.Add(r)
                Else
                    r.ListObject = item
                End If
                map(k) = r
                rows.Add(r)
            Next
            DataRows.Clear()
            DataRows.AddRange(rows)
            _rowMap.Clear()
            For Each kv As KeyValuePair(Of Object, UltraGridRow) In map
                _rowMap.Add(kv.Key, kv.Value)
            Next
            If _activeRow IsNot Nothing AndAlso Not _activeRow.IsGroupByRow AndAlso Not map.ContainsValue(_activeRow) Then
                _activeRow = Nothing
                _activeCell = Nothing
            End If
            For Each r As UltraGridRow In created
                RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r, False))
            Next
        End Sub

        Private Sub ForgetRow(r As UltraGridRow)
            DataRows.Remove(r)
            _rowMap.Remove(KeyOf(r.ListObject))
            If _activeRow Is r Then
                _activeRow = Nothing
                _activeCell = Nothing
            End If
        End Sub

        Private Sub RowDataChanged(r As UltraGridRow)
            _filterDirty = True
            If HasFilters() Then InvalidateView() Else RefreshRowView(r)
        End Sub

        ''' <summary>A designer band arrived: re-apply the binding so its column settings take effect.</summary>
        Friend Sub BandReplaced()
            If Not _initializing AndAlso _list IsNot Nothing Then Bind()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If _bindingList IsNot Nothing Then RemoveHandler _bindingList.ListChanged, AddressOf List_ListChanged
                _listMenu.Dispose()
            End If
            _bindingList = Nothing
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region "Values"

        Friend Function ReadValue(row As UltraGridRow, col As UltraGridColumn) As Object
            If col.PropertyDescriptor IsNot Nothing AndAlso row.ListObject IsNot Nothing Then
                Try
                    Return col.PropertyDescriptor.GetValue(row.ListObject)
                Catch ex As Exception When TypeOf ex Is DeletedRowInaccessibleException OrElse TypeOf ex Is RowNotInTableException
                    Return DBNull.Value
                End Try
            End If
            Dim v As Object = Nothing
            row.Unbound.TryGetValue(col, v)
            Return v
        End Function

        ''' <summary>Writes a cell's value: a bound field through the data source (which reports the change back), an unbound one into the row.</summary>
        Friend Sub WriteValue(cell As UltraGridCell, value As Object, raiseUpdate As Boolean)
            Dim row As UltraGridRow = cell.Row
            Dim col As UltraGridColumn = cell.Column
            Dim v As Object = ConvertValue(cell, value)
            If col.PropertyDescriptor IsNot Nothing AndAlso row.ListObject IsNot Nothing Then
                ' No BeforeCellUpdate is raised before the value reaches the data source, so
                ' unlike the library's grid no handler can cancel the write.
                col.PropertyDescriptor.SetValue(row.ListObject, v)
                If _bindingList Is Nothing OrElse Not _bindingList.SupportsChangeNotification Then RowDataChanged(row)
            Else
                row.Unbound(col) = v
                RowDataChanged(row)
            End If
            If raiseUpdate Then
                RaiseEvent AfterCellUpdate(Me, New CellEventArgs(cell))
                RefreshRowView(row)
            End If
        End Sub

        ''' <summary>Converts an edited value to the field's type (or the cell editor's, or the old value's, for Object fields).</summary>
        Private Function ConvertValue(cell As UltraGridCell, value As Object) As Object
            Dim tableRow As Boolean = TypeOf cell.Row.ListObject Is DataRowView
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return If(tableRow, DBNull.Value, value)
            Dim t As Type = cell.Column.DataType
            If t Is GetType(Object) Then
                Dim ed As Infragistics.Win.EmbeddableEditorBase = cell.Editor
                If ed IsNot Nothing AndAlso ed.Settings IsNot Nothing AndAlso ed.Settings.DataType IsNot Nothing Then
                    t = ed.Settings.DataType
                Else
                    Dim old As Object = cell.Value
                    If old IsNot Nothing AndAlso Not TypeOf old Is DBNull Then t = old.GetType()
                End If
            End If
            t = If(Nullable.GetUnderlyingType(t), t)
            If t Is GetType(Object) OrElse t.IsInstanceOfType(value) Then Return value
            If TypeOf value Is String Then
                Dim s As String = DirectCast(value, String)
                If s.Length = 0 Then Return If(tableRow, DBNull.Value, Nothing)
                Dim conv As TypeConverter = TypeDescriptor.GetConverter(t)
                If conv.CanConvertFrom(GetType(String)) Then Return conv.ConvertFromString(Nothing, Globalization.CultureInfo.CurrentCulture, s)
            End If
            If TypeOf value Is IConvertible AndAlso GetType(IConvertible).IsAssignableFrom(t) Then Return Convert.ChangeType(value, t, Globalization.CultureInfo.CurrentCulture)
            Return value
        End Function

        ''' <summary>Orders two cell values: empty first, then by the values' own order (text without regard to case).</summary>
        Friend Shared Function CompareValues(a As Object, b As Object) As Integer
            Dim an As Boolean = a Is Nothing OrElse TypeOf a Is DBNull
            Dim bn As Boolean = b Is Nothing OrElse TypeOf b Is DBNull
            If an OrElse bn Then Return If(an AndAlso bn, 0, If(an, -1, 1))
            If a.GetType() IsNot b.GetType() AndAlso Not TypeOf a Is String AndAlso TypeOf a Is IConvertible AndAlso TypeOf a Is IComparable Then
                Try
                    Return DirectCast(a, IComparable).CompareTo(Convert.ChangeType(b, a.GetType(), Globalization.CultureInfo.CurrentCulture))
                Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                End Try
            End If
            If TypeOf a Is String OrElse TypeOf b Is String OrElse a.GetType() IsNot b.GetType() OrElse Not TypeOf a Is IComparable Then
                Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase)
            End If
            Return DirectCast(a, IComparable).CompareTo(b)
        End Function

        Friend Enum CellKind
            Text
            Check
            TriCheck
            Combo
            Button
        End Enum

        ''' <summary>What kind of cell shows a value: from the cell's style or editor, else the column's style, value list or type.</summary>
        Friend Function KindOf(cell As UltraGridCell, ByRef list As Infragistics.Win.ValueList) As CellKind
            list = Nothing
            Dim style As ColumnStyle = cell.Style
            Dim ed As Infragistics.Win.EmbeddableEditorBase = cell.Editor
            If style = ColumnStyle.Default AndAlso ed IsNot Nothing Then
                If TypeOf ed Is Infragistics.Win.CheckEditor Then Return If(DirectCast(ed, Infragistics.Win.CheckEditor).ThreeState, CellKind.TriCheck, CellKind.Check)
                If ed.Settings IsNot Nothing AndAlso ed.Settings.ValueList IsNot Nothing Then
                    list = ed.Settings.ValueList
                    Return CellKind.Combo
                End If
                Return CellKind.Text
            End If
            Return ColumnKind(cell.Column, style, list)
        End Function

        Private Function ColumnKind(col As UltraGridColumn, style As ColumnStyle, ByRef list As Infragistics.Win.ValueList) As CellKind
            If style = ColumnStyle.Default Then style = col.Style
            Select Case style
                Case ColumnStyle.CheckBox : Return CellKind.Check
                Case ColumnStyle.TriStateCheckBox : Return CellKind.TriCheck
                Case ColumnStyle.Button, ColumnStyle.EditButton : Return CellKind.Button
            End Select
            If col.ValueList IsNot Nothing AndAlso (style = ColumnStyle.Default OrElse style = ColumnStyle.DropDownList) Then
                list = col.ValueList
                Return CellKind.Combo
            End If
            If style = ColumnStyle.Default AndAlso (col.DataType Is GetType(Boolean) OrElse col.DataType Is GetType(Boolean?)) Then Return CellKind.Check
            Return CellKind.Text
        End Function

        Friend Function DisplayText(cell As UltraGridCell) As String
            Dim list As Infragistics.Win.ValueList = Nothing
            Dim kind As CellKind = KindOf(cell, list)
            Dim v As Object = cell.Value
            If kind = CellKind.Check OrElse kind = CellKind.TriCheck Then Return ""
            If kind = CellKind.Combo Then Return list.GetText(v)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            If TypeOf v Is Color Then Return DirectCast(v, Color).Name
            Return Convert.ToString(v, Globalization.CultureInfo.CurrentCulture)
        End Function

        Friend Function IsCellInEditMode(cell As UltraGridCell) As Boolean
            Return View.IsCurrentCellInEditMode AndAlso _editCell Is cell
        End Function

        ''' <summary>AllowUpdate of band/layout, the column's and cell's Activation and the field's read-only flag.</summary>
        Friend Function IsEditable(cell As UltraGridCell) As Boolean
            If cell.Row.IsGroupByRow Then Return False
            If cell.Column.Band.Resolve(Function(o) o.AllowUpdate) = DefaultableBoolean.False Then Return False
            If cell.Column.CellActivation <> Activation.AllowEdit OrElse cell.Activation <> Activation.AllowEdit Then Return False
            If cell.Column.PropertyDescriptor IsNot Nothing AndAlso cell.Column.PropertyDescriptor.IsReadOnly Then Return False
            ' The library's data source keeps its read-only flags itself (not on the table's columns).
            Dim uds As Infragistics.Win.UltraWinDataSource.UltraDataSource = TryCast(_dataSource, Infragistics.Win.UltraWinDataSource.UltraDataSource)
            If uds IsNot Nothing AndAlso cell.Column.PropertyDescriptor IsNot Nothing Then
                If uds.ReadOnly Then Return False
                For Each dc As Infragistics.Win.UltraWinDataSource.UltraDataColumn In uds.Band.Columns
                    If String.Equals(dc.Key, cell.Column.Key, StringComparison.OrdinalIgnoreCase) Then Return dc.ReadOnly <> DefaultableBoolean.True
                Next
            End If
            Return True
        End Function

        Private Function ClickEdits(cell As UltraGridCell) As Boolean
            Dim a As CellClickAction = cell.Column.CellClickAction
            If a = CellClickAction.Default Then a = cell.Column.Band.Resolve(Function(o) o.CellClickAction)
            Return a = CellClickAction.Default OrElse a = CellClickAction.Edit OrElse a = CellClickAction.EditAndSelectText
        End Function

#End Region

#Region "Order, groups, filters"

        Friend Sub OrderChanged()
            _orderDirty = True
            _filterDirty = True
            InvalidateView()
        End Sub

        Friend Sub FilterChanged(filter As ColumnFilter)
            _filterDirty = True
            InvalidateView()
            RaiseEvent AfterRowFilterChanged(Me, New AfterRowFilterChangedEventArgs(filter.Column, Rows, filter))
        End Sub

        Private Function HasFilters() As Boolean
            For Each f As ColumnFilter In _layout.Bands(0).ColumnFilters.Filters
                If f.FilterConditions.Count > 0 Then Return True
            Next
            Return False
        End Function

        Friend Sub EnsureFilter()
            If Not _filterDirty Then Return
            _filterDirty = False
            Dim active As New List(Of ColumnFilter)
            For Each f As ColumnFilter In _layout.Bands(0).ColumnFilters.Filters
                If f.FilterConditions.Count > 0 Then active.Add(f)
            Next
            For Each r As UltraGridRow In DataRows
                r.FilteredOut = False
                For Each f As ColumnFilter In active
                    If Not f.Passes(ReadValue(r, f.Column)) Then
                        r.FilteredOut = True
                        Exit For
                    End If
                Next
            Next
        End Sub

        ''' <summary>The top level in display order: rows sorted by the band's SortedColumns, grouped by its group-by columns (OutlookGroupBy).</summary>
        Friend Function TopRows() As List(Of UltraGridRow)
            If _orderDirty Then BuildOrder()
            Return _top
        End Function

        Private Sub BuildOrder()
            _orderDirty = False
            Dim band As UltraGridBand = _layout.Bands(0)
            Dim sorts As New List(Of SortedColumnsCollection.SortEntry)(band.SortedColumns.Entries)
            Dim groups As New List(Of UltraGridColumn)
            If _layout.ViewStyleBand = ViewStyleBand.OutlookGroupBy Then
                For Each s As SortedColumnsCollection.SortEntry In sorts
                    If s.GroupBy Then groups.Add(s.Column)
                Next
            End If
            Dim rows As New List(Of UltraGridRow)(DataRows)
            If sorts.Count > 0 Then
                Dim pos As New Dictionary(Of UltraGridRow, Integer)
                Dim keys As New Dictionary(Of UltraGridRow, Object())
                For i As Integer = 0 To rows.Count - 1
                    pos(rows(i)) = i
                    Dim k(sorts.Count - 1) As Object
                    For j As Integer = 0 To sorts.Count - 1
                        k(j) = ReadValue(rows(i), sorts(j).Column)
                    Next
                    keys(rows(i)) = k
                Next
                rows.Sort(Function(a, b)
                              Dim ka As Object() = keys(a), kb As Object() = keys(b)
                              For j As Integer = 0 To sorts.Count - 1
                                  Dim c As Integer = CompareValues(ka(j), kb(j))
                                  If c <> 0 Then Return If(sorts(j).Descending, -c, c)
                              Next
                              Return pos(a).CompareTo(pos(b))
                          End Function)
            End If
            For Each r As UltraGridRow In rows
                r.ParentRow = Nothing
            Next
            If groups.Count = 0 Then
                _groupRows.Clear()
                _top = rows
                Return
            End If
            Dim created As New List(Of UltraGridGroupByRow)
            Dim found As New Dictionary(Of String, UltraGridGroupByRow)
            _top = Group(rows, groups, 0, Nothing, "", created, found)
            _groupRows = found
            For Each g As UltraGridGroupByRow In created
                RaiseEvent InitializeGroupByRow(Me, New InitializeGroupByRowEventArgs(g, False))
            Next
        End Sub

        ''' <summary>Splits sorted rows into group-by rows by one column's value; group-by rows of the same value path are kept.</summary>
        Private Function Group(rows As List(Of UltraGridRow), cols As List(Of UltraGridColumn), level As Integer, parent As UltraGridGroupByRow, path As String,
                               created As List(Of UltraGridGroupByRow), found As Dictionary(Of String, UltraGridGroupByRow)) As List(Of UltraGridRow)
            Dim result As New List(Of UltraGridRow)
            Dim col As UltraGridColumn = cols(level)
            Dim i As Integer = 0
            While i < rows.Count
                Dim v As Object = ReadValue(rows(i), col)
                Dim members As New List(Of UltraGridRow)
                While i < rows.Count AndAlso CompareValues(ReadValue(rows(i), col), v) = 0
                    members.Add(rows(i))
                    i += 1
                End While
                Dim key As String = path & "|" & col.Key & "=" & If(v Is Nothing OrElse TypeOf v Is DBNull, ChrW(0), v.ToString().ToLowerInvariant())
                Dim g As UltraGridGroupByRow = Nothing
                If Not _groupRows.TryGetValue(key, g) Then
                    g = New UltraGridGroupByRow(Me, col, v)
                    created.Add(g)
                End If
                found(key) = g
                g.ParentRow = parent
                g.Rows.List.Clear()
                If level + 1 < cols.Count Then
                    g.Rows.List.AddRange(Group(members, cols, level + 1, g, key, created, found))
                Else
                    For Each m As UltraGridRow In members
                        m.ParentRow = g
                        g.Rows.List.Add(m)
                    Next
                End If
                result.Add(g)
            End While
            Return result
        End Function

        Friend Function DeleteRows(rows As IList(Of UltraGridRow), displayPrompt As Boolean) As Boolean
            Dim data As New List(Of UltraGridRow)
            For Each r As UltraGridRow In rows
                If Not r.IsGroupByRow Then data.Add(r)
            Next
            If data.Count = 0 Then Return False
            If displayPrompt AndAlso MessageBox.Show(Me, String.Format("You have selected {0} row(s) for deletion.{1}Choose Yes to delete the row(s) or No to exit.", data.Count, Environment.NewLine),
                                                    "Delete Rows", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Return False
            For Each r As UltraGridRow In data
                Dim drv As DataRowView = TryCast(r.ListObject, DataRowView)
                If drv IsNot Nothing Then
                    drv.Delete()
                ElseIf _list IsNot Nothing AndAlso Not _list.IsFixedSize AndAlso Not _list.IsReadOnly AndAlso r.ListObject IsNot Nothing Then
                    _list.Remove(r.ListObject)
                End If
            Next
            If _bindingList Is Nothing AndAlso _list IsNot Nothing Then
                Resync()
                OrderChanged()
            End If
            Return True
        End Function

#End Region

#Region "View"

        ''' <summary>The grid's layout or rows changed: the inner view is rebuilt once the current message is done.</summary>
        Friend Sub InvalidateView()
            _viewDirty = True
            PostUpdate()
        End Sub

        ''' <summary>A row's values, styles or appearance changed: its view row is refilled once the current message is done.</summary>
        Friend Sub RefreshRowView(row As UltraGridRow)
            If _inBuild Then Return
            _pendingRefresh.Add(row)
            PostUpdate()
        End Sub

        Private Sub PostUpdate()
            If _updatePosted OrElse _inBuild OrElse Not IsHandleCreated Then Return
            _updatePosted = True
            BeginInvoke(New MethodInvoker(AddressOf DoUpdate))
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            _viewDirty = True
            PostUpdate()
        End Sub

        Private Sub DoUpdate()
            _updatePosted = False
            If IsDisposed Then Return
            If _viewDirty Then
                If View.IsCurrentCellInEditMode Then Return ' done when the edit ends
                RebuildView()
                Return
            End If
            Dim rows As New List(Of UltraGridRow)(_pendingRefresh)
            _pendingRefresh.Clear()
            For Each r As UltraGridRow In rows
                Dim i As Integer
                If _viewIndex.TryGetValue(r, i) Then FillViewRow(View.Rows(i), r, False)
            Next
        End Sub

        Friend Sub ColumnWidthChanged(col As UltraGridColumn)
            If _inBuild OrElse _viewDirty Then Return
            For Each dc As DataGridViewColumn In View.Columns
                If dc.Tag Is col AndAlso dc.Width <> col.Width AndAlso col.Width > 0 Then dc.Width = col.Width
            Next
        End Sub

        Private Function VisibleColumns() As List(Of UltraGridColumn)
            ' Group-by columns are not shown in the rows while grouped (their value is on the group-by row).
            Dim grouping As Boolean = _layout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
            Dim cols As New List(Of UltraGridColumn)
            For Each c As UltraGridColumn In _layout.Bands(0).Columns.List
                If Not c.Hidden AndAlso Not (grouping AndAlso c.IsGroupByColumn) Then cols.Add(c)
            Next
            Dim all As List(Of UltraGridColumn) = _layout.Bands(0).Columns.List
            cols.Sort(Function(a, b)
                          Dim c As Integer = a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition)
                          If c <> 0 Then Return c
                          Return all.IndexOf(a).CompareTo(all.IndexOf(b))
                      End Function)
            Return cols
        End Function

        ''' <summary>Rebuilds the inner view: grid settings, one view column per visible column, one view row per row a person can see.</summary>
        Private Sub RebuildView()
            _viewDirty = False
            _pendingRefresh.Clear()
            TopRows()
            EnsureFilter()
            Dim first As UltraGridRow = Nothing
            If View.FirstDisplayedScrollingRowIndex >= 0 AndAlso View.FirstDisplayedScrollingRowIndex < _viewList.Count Then first = _viewList(View.FirstDisplayedScrollingRowIndex)
            _inBuild = True
            Try
                View.Rows.Clear()
                View.Columns.Clear()
                _viewList = New List(Of UltraGridRow)
                _viewIndex = New Dictionary(Of UltraGridRow, Integer)
                ApplyGridSettings()
                Dim cols As List(Of UltraGridColumn) = VisibleColumns()
                For Each c As UltraGridColumn In cols
                    View.Columns.Add(MakeColumn(c))
                Next
                If cols.Count > 0 Then
                    Dim viewRows As New List(Of DataGridViewRow)
                    For Each r As UltraGridRow In _top
                        CollectViewRows(r, viewRows)
                    Next
                    View.Rows.AddRange(viewRows.ToArray())
                End If
                ApplyAutoFit()
                If first IsNot Nothing AndAlso _viewIndex.ContainsKey(first) Then View.FirstDisplayedScrollingRowIndex = _viewIndex(first)
            Finally
                _inBuild = False
            End Try
            PushActiveToView()
        End Sub

        Private Sub ApplyGridSettings()
            Dim band As UltraGridBand = _layout.Bands(0)
            View.ColumnHeadersVisible = band.ColHeadersVisible
            View.RowHeadersVisible = band.Resolve(Function(o) o.RowSelectors) <> DefaultableBoolean.False
            View.AllowUserToResizeColumns = band.Resolve(Function(o) o.AllowColSizing) <> AllowColSizing.None
            View.AllowUserToOrderColumns = band.Resolve(Function(o) o.AllowColMoving) <> AllowColMoving.NotAllowed
            Dim sizing As RowSizing = band.Resolve(Function(o) o.RowSizing)
            View.AllowUserToResizeRows = sizing = RowSizing.Free OrElse sizing = RowSizing.AutoFree
            View.SelectionMode = If(band.Resolve(Function(o) o.CellClickAction) = CellClickAction.RowSelect, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            Dim sel As SelectType = band.Resolve(Function(o) o.SelectTypeRow)
            View.MultiSelect = sel = SelectType.Default OrElse sel = SelectType.Extended

            Dim cellStyle As New DataGridViewCellStyle With {.BackColor = SystemColors.Window, .ForeColor = SystemColors.WindowText,
                .SelectionBackColor = SystemColors.Highlight, .SelectionForeColor = SystemColors.HighlightText, .Font = Font}
            ApplyApp(band.ResolveApp("Row"), cellStyle)
            ApplyApp(band.ResolveApp("Cell"), cellStyle)
            Dim selApp As Infragistics.Win.Appearance = band.ResolveApp("SelectedRow")
            If selApp IsNot Nothing Then
                If Not selApp.BackColor.IsEmpty Then cellStyle.SelectionBackColor = selApp.BackColor
                If Not selApp.ForeColor.IsEmpty Then cellStyle.SelectionForeColor = selApp.ForeColor
            End If
            View.DefaultCellStyle = cellStyle
            Dim alt As New DataGridViewCellStyle()
            Dim altApp As Infragistics.Win.Appearance = band.ResolveApp("RowAlternate")
            If altApp IsNot Nothing Then
                If Not altApp.BackColor.IsEmpty Then alt.BackColor = altApp.BackColor
                If Not altApp.ForeColor.IsEmpty Then alt.ForeColor = altApp.ForeColor
            End If
            View.AlternatingRowsDefaultCellStyle = alt
            Dim header As New DataGridViewCellStyle(View.ColumnHeadersDefaultCellStyle)
            ApplyApp(band.ResolveApp("Header"), header)
            View.ColumnHeadersDefaultCellStyle = header
            Dim back As Infragistics.Win.Appearance = _layout.AppearanceIfSet
            View.BackgroundColor = If(back IsNot Nothing AndAlso Not back.BackColor.IsEmpty, back.BackColor, SystemColors.Window)
            View.RowTemplate.Height = Math.Max(cellStyle.Font.Height + 7, band.Resolve(Function(o) o.MinRowHeight))
        End Sub

        Private Function MakeColumn(c As UltraGridColumn) As DataGridViewColumn
            Dim list As Infragistics.Win.ValueList = Nothing
            Dim dc As DataGridViewColumn
            Select Case ColumnKind(c, ColumnStyle.Default, list)
                Case CellKind.Check : dc = New DataGridViewCheckBoxColumn() With {.ThreeState = False}
                Case CellKind.TriCheck : dc = New DataGridViewCheckBoxColumn() With {.ThreeState = True}
                Case CellKind.Button : dc = New DataGridViewButtonColumn()
                Case CellKind.Combo : dc = New DataGridViewComboBoxColumn() With {.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton}
                Case Else : dc = New DataGridViewTextBoxColumn() With {.ValueType = GetType(String)}
            End Select
            dc.Name = c.Key
            dc.HeaderText = c.Header.Caption
            dc.Tag = c
            dc.SortMode = DataGridViewColumnSortMode.Programmatic
            If c.Width > 0 Then dc.Width = c.Width
            Select Case c.SortIndicator
                Case SortIndicator.Ascending : dc.HeaderCell.SortGlyphDirection = SortOrder.Ascending
                Case SortIndicator.Descending : dc.HeaderCell.SortGlyphDirection = SortOrder.Descending
            End Select
            Return dc
        End Function

        Private Sub ApplyAutoFit()
            Select Case _layout.AutoFitStyle
                Case AutoFitStyle.ResizeAllColumns
                    For Each dc As DataGridViewColumn In View.Columns
                        dc.FillWeight = Math.Max(dc.Width, 10)
                    Next
                    View.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                Case AutoFitStyle.ExtendLastColumn
                    View.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                    If View.Columns.Count > 0 Then View.Columns(View.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Case Else
                    View.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            End Select
        End Sub

        Private Sub CollectViewRows(r As UltraGridRow, list As List(Of DataGridViewRow))
            If r.IsGroupByRow Then
                If r.IsFilteredOut Then Return
            ElseIf r.Hidden OrElse r.IsFilteredOut Then
                Return
            End If
            Dim vr As New DataGridViewRow()
            vr.Height = View.RowTemplate.Height
            FillViewRow(vr, r, True)
            _viewIndex(r) = list.Count
            _viewList.Add(r)
            list.Add(vr)
            If r.IsGroupByRow AndAlso r.Expanded Then
                For Each c As UltraGridRow In DirectCast(r, UltraGridGroupByRow).Rows.List
                    CollectViewRows(c, list)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Puts a row's cells into a view row: the cell kind (text, check box, list, button), the shown
        ''' value, read-only and the appearances. A new row gets new cells; a shown row whose cell kind
        ''' changed is rebuilt with the view (cells are not swapped inside a shown row).
        ''' </summary>
        Private Sub FillViewRow(vr As DataGridViewRow, r As UltraGridRow, isNew As Boolean)
            _settingView = True
            Try
                Dim rowStyle As New DataGridViewCellStyle()
                If r.IsGroupByRow Then
                    Dim g As UltraGridGroupByRow = DirectCast(r, UltraGridGroupByRow)
                    rowStyle.BackColor = SystemColors.Control
                    rowStyle.Font = FontFor(Nothing, View.DefaultCellStyle.Font, True)
                    ApplyApp(g.Column.Band.ResolveApp("GroupByRow"), rowStyle)
                    ApplyApp(g.AppearanceIfSet, rowStyle)
                    rowStyle.SelectionBackColor = rowStyle.BackColor
                    rowStyle.SelectionForeColor = If(rowStyle.ForeColor.IsEmpty, SystemColors.ControlText, rowStyle.ForeColor)
                    For j As Integer = 0 To View.Columns.Count - 1
                        Dim tc As DataGridViewCell
                        If isNew Then
                            tc = New DataGridViewTextBoxCell()
                            vr.Cells.Add(tc)
                        Else
                            tc = vr.Cells(j)
                            If tc.GetType() IsNot GetType(DataGridViewTextBoxCell) Then
                                InvalidateView()
                                Return
                            End If
                        End If
                        tc.Value = If(j = 0, GroupText(g), "")
                        tc.ReadOnly = True
                    Next
                    vr.DefaultCellStyle = rowStyle
                    Return
                End If
                ApplyApp(r.AppearanceIfSet, rowStyle)
                vr.DefaultCellStyle = rowStyle
                Dim editing As DataGridViewCell = If(View.IsCurrentCellInEditMode, View.CurrentCell, Nothing)
                For j As Integer = 0 To View.Columns.Count - 1
                    Dim col As UltraGridColumn = DirectCast(View.Columns(j).Tag, UltraGridColumn)
                    Dim cell As UltraGridCell = r.Cells(col)
                    Dim list As Infragistics.Win.ValueList = Nothing
                    Dim kind As CellKind = KindOf(cell, list)
                    Dim dcell As DataGridViewCell
                    If isNew Then
                        dcell = NewViewCell(kind)
                        vr.Cells.Add(dcell)
                    Else
                        dcell = vr.Cells(j)
                        If dcell Is editing Then Continue For
                        If Not KindMatches(dcell, kind) Then
                            InvalidateView()
                            Return
                        End If
                    End If
                    Select Case kind
                        Case CellKind.Check, CellKind.TriCheck
                            Dim v As Object = cell.Value
                            Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
                            Dim isOn As Boolean = Not isNull AndAlso Convert.ToBoolean(v, Globalization.CultureInfo.InvariantCulture)
                            If kind = CellKind.TriCheck Then
                                dcell.Value = If(isNull, CheckState.Indeterminate, If(isOn, CheckState.Checked, CheckState.Unchecked))
                            Else
                                dcell.Value = isOn
                            End If
                        Case CellKind.Combo
                            Dim cc As DataGridViewComboBoxCell = DirectCast(dcell, DataGridViewComboBoxCell)
                            cc.Items.Clear()
                            For Each item As Infragistics.Win.ValueListItem In list.ValueListItems
                                If Not cc.Items.Contains(item.DisplayText) Then cc.Items.Add(item.DisplayText)
                            Next
                            Dim text As String = list.GetText(cell.Value)
                            If Not cc.Items.Contains(text) Then cc.Items.Add(text)
                            cc.Value = text
                        Case Else
                            dcell.Value = DisplayText(cell)
                    End Select
                    ' Only text is edited by the view; check boxes, lists and buttons are worked by the grid itself.
                    dcell.ReadOnly = kind <> CellKind.Text OrElse Not IsEditable(cell)
                    Dim app As Infragistics.Win.Appearance = cell.AppearanceIfSet
                    If app IsNot Nothing Then
                        Dim st As New DataGridViewCellStyle()
                        ApplyApp(app, st)
                        dcell.Style = st
                    End If
                Next
            Finally
                _settingView = False
            End Try
        End Sub

        Private Shared Function NewViewCell(kind As CellKind) As DataGridViewCell
            Select Case kind
                Case CellKind.Check : Return New DataGridViewCheckBoxCell(False)
                Case CellKind.TriCheck : Return New DataGridViewCheckBoxCell(True)
                Case CellKind.Combo : Return New DataGridViewComboBoxCell() With {.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton}
                Case CellKind.Button : Return New DataGridViewButtonCell()
                Case Else : Return New DataGridViewTextBoxCell()
            End Select
        End Function

        Private Shared Function KindMatches(c As DataGridViewCell, kind As CellKind) As Boolean
            Select Case kind
                Case CellKind.Check, CellKind.TriCheck
                    Return TypeOf c Is DataGridViewCheckBoxCell AndAlso DirectCast(c, DataGridViewCheckBoxCell).ThreeState = (kind = CellKind.TriCheck)
                Case CellKind.Combo : Return TypeOf c Is DataGridViewComboBoxCell
                Case CellKind.Button : Return TypeOf c Is DataGridViewButtonCell
                Case Else : Return c.GetType() Is GetType(DataGridViewTextBoxCell)
            End Select
        End Function

        Private Function GroupText(g As UltraGridGroupByRow) As String
            Dim depth As Integer = 0
            Dim p As UltraGridGroupByRow = g.ParentRow
            While p IsNot Nothing
                depth += 1
                p = p.ParentRow
            End While
            Return New String(" "c, depth * 4) & If(g.Expanded, "[-] ", "[+] ") & g.Description
        End Function

        ''' <summary>Group-by rows are painted across the whole row, not cut at the first column.</summary>
        Private Sub View_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
            If e.RowIndex < 0 OrElse e.RowIndex >= _viewList.Count OrElse Not _viewList(e.RowIndex).IsGroupByRow Then Return
            Dim g As UltraGridGroupByRow = DirectCast(_viewList(e.RowIndex), UltraGridGroupByRow)
            Dim st As DataGridViewCellStyle = View.Rows(e.RowIndex).DefaultCellStyle
            Dim left As Integer = If(View.RowHeadersVisible, View.RowHeadersWidth, 0)
            Dim rect As New Rectangle(e.RowBounds.Left + left, e.RowBounds.Top, Math.Max(0, View.ClientSize.Width - left), e.RowBounds.Height - 1)
            Using b As New SolidBrush(If(st.BackColor.IsEmpty, SystemColors.Control, st.BackColor))
                e.Graphics.FillRectangle(b, rect)
            End Using
            TextRenderer.DrawText(e.Graphics, GroupText(g), If(st.Font, View.DefaultCellStyle.Font), rect,
                                  If(st.ForeColor.IsEmpty, SystemColors.ControlText, st.ForeColor), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
        End Sub

        Private Sub ApplyApp(app As Infragistics.Win.Appearance, st As DataGridViewCellStyle)
            If app Is Nothing Then Return
            If Not app.BackColor.IsEmpty Then st.BackColor = app.BackColor
            If Not app.ForeColor.IsEmpty Then st.ForeColor = app.ForeColor
            Dim baseFont As Font = If(st.Font, If(View.DefaultCellStyle.Font, Font))
            Dim f As Font = FontFor(app, baseFont, False)
            If f IsNot baseFont Then st.Font = f
            Select Case app.TextHAlign
                Case HAlign.Left : st.Alignment = DataGridViewContentAlignment.MiddleLeft
                Case HAlign.Center : st.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case HAlign.Right : st.Alignment = DataGridViewContentAlignment.MiddleRight
            End Select
        End Sub

        ''' <summary>The font of an appearance on top of a base font (fonts are shared, not made per cell).</summary>
        Private Function FontFor(app As Infragistics.Win.Appearance, baseFont As Font, bold As Boolean) As Font
            Dim style As FontStyle = baseFont.Style
            Dim size As Single = baseFont.SizeInPoints
            Dim name As String = baseFont.FontFamily.Name
            If bold Then style = style Or FontStyle.Bold
            If app IsNot Nothing Then
                Dim fd As Infragistics.Win.FontData = app.FontData
                If fd.Bold = DefaultableBoolean.True Then style = style Or FontStyle.Bold
                If fd.Bold = DefaultableBoolean.False Then style = style And Not FontStyle.Bold
                If fd.Italic = DefaultableBoolean.True Then style = style Or FontStyle.Italic
                If fd.Italic = DefaultableBoolean.False Then style = style And Not FontStyle.Italic
                If fd.Underline = DefaultableBoolean.True Then style = style Or FontStyle.Underline
                If fd.Underline = DefaultableBoolean.False Then style = style And Not FontStyle.Underline
                If fd.SizeInPoints > 0 Then size = fd.SizeInPoints
                If Not String.IsNullOrEmpty(fd.Name) Then name = fd.Name
            End If
            If style = baseFont.Style AndAlso size = baseFont.SizeInPoints AndAlso name = baseFont.FontFamily.Name Then Return baseFont
            Dim key As String = name & "|" & size.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CInt(style).ToString()
            Dim f As Font = Nothing
            If Not _fonts.TryGetValue(key, f) Then
                f = New Font(name, size, style, GraphicsUnit.Point)
                _fonts(key) = f
            End If
            Return f
        End Function

        Friend Function MeasureColumn(col As UltraGridColumn, includeHeader As Boolean) As Integer
            Dim f As Font = If(View.DefaultCellStyle.Font, Font)
            Dim band As UltraGridBand = col.Band
            Dim rowFont As Font = FontFor(band.ResolveApp("Row"), f, False)
            Dim w As Integer = 20
            If includeHeader Then w = Math.Max(w, TextRenderer.MeasureText(col.Header.Caption, f).Width + 16)
            Dim n As Integer = 0
            For Each r As UltraGridRow In DataRows
                If r.Hidden OrElse r.IsFilteredOut Then Continue For
                Dim text As String = DisplayText(r.Cells(col))
                If text.Length > 0 Then w = Math.Max(w, TextRenderer.MeasureText(text, rowFont).Width + 10)
                n += 1
                If n >= 2000 Then Exit For
            Next
            Return w
        End Function

        Private Shared Function ToGrid(e As MouseEventArgs, offset As Point) As MouseEventArgs
            Return New MouseEventArgs(e.Button, e.Clicks, e.X + offset.X, e.Y + offset.Y, e.Delta)
        End Function

        Private Function ToGrid(e As MouseEventArgs) As MouseEventArgs
            Return ToGrid(e, View.Location)
        End Function

        Friend Function HitTest(point As Point, ByRef row As UltraGridRow, ByRef cell As UltraGridCell, ByRef rowRect As Rectangle, ByRef cellRect As Rectangle) As Boolean
            If _viewDirty Then Return False
            Dim p As New Point(point.X - View.Left, point.Y - View.Top)
            Dim h As DataGridView.HitTestInfo = View.HitTest(p.X, p.Y)
            If h.RowIndex < 0 OrElse h.RowIndex >= _viewList.Count Then Return False
            row = _viewList(h.RowIndex)
            rowRect = View.GetRowDisplayRectangle(h.RowIndex, False)
            rowRect.Offset(View.Location)
            If h.ColumnIndex >= 0 AndAlso Not row.IsGroupByRow Then
                cell = row.Cells(DirectCast(View.Columns(h.ColumnIndex).Tag, UltraGridColumn))
                cellRect = View.GetCellDisplayRectangle(h.ColumnIndex, h.RowIndex, False)
                cellRect.Offset(View.Location)
            End If
            Return True
        End Function

        Friend Function FirstDisplayedRow() As UltraGridRow
            If Not _viewDirty AndAlso IsHandleCreated AndAlso View.FirstDisplayedScrollingRowIndex >= 0 AndAlso View.FirstDisplayedScrollingRowIndex < _viewList.Count Then
                Return _viewList(View.FirstDisplayedScrollingRowIndex)
            End If
            For Each r As UltraGridRow In TopRows()
                If r.IsGroupByRow Then
                    If Not r.IsFilteredOut Then Return r
                ElseIf Not r.Hidden AndAlso Not r.IsFilteredOut Then
                    Return r
                End If
            Next
            Return Nothing
        End Function

        Friend Sub ScrollRowToTop(row As UltraGridRow)
            If _viewDirty Then DoUpdate()
            Dim i As Integer
            If row IsNot Nothing AndAlso _viewIndex.TryGetValue(row, i) Then View.FirstDisplayedScrollingRowIndex = i
        End Sub

        Friend Sub UpdateCaption()
            Dim app As Infragistics.Win.Appearance = _layout.CaptionAppearance
            _caption.Text = Text
            _caption.Font = FontFor(app, Font, False)
            If Not app.BackColor.IsEmpty Then _caption.BackColor = app.BackColor
            If Not app.ForeColor.IsEmpty Then _caption.ForeColor = app.ForeColor
            _caption.Height = _caption.Font.Height + 8
            _caption.Visible = _layout.CaptionVisible <> DefaultableBoolean.False AndAlso Not String.IsNullOrEmpty(Text)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            View.Focus()
        End Sub

#End Region

#Region "Active row and cell"

        Private Function ModelCell(rowIndex As Integer, columnIndex As Integer) As UltraGridCell
            If rowIndex < 0 OrElse rowIndex >= _viewList.Count OrElse columnIndex < 0 OrElse columnIndex >= View.Columns.Count Then Return Nothing
            Dim r As UltraGridRow = _viewList(rowIndex)
            If r.IsGroupByRow Then Return Nothing
            Return r.Cells(DirectCast(View.Columns(columnIndex).Tag, UltraGridColumn))
        End Function

        ''' <summary>Shows the active row/cell as the view's current cell (none while the view has no such row).</summary>
        Private Sub PushActiveToView()
            If _viewDirty OrElse Not IsHandleCreated Then Return
            _settingView = True
            Try
                Dim i As Integer
                If _activeRow IsNot Nothing AndAlso _viewIndex.TryGetValue(_activeRow, i) Then
                    Dim j As Integer = 0
                    If _activeCell IsNot Nothing Then
                        For k As Integer = 0 To View.Columns.Count - 1
                            If View.Columns(k).Tag Is _activeCell.Column Then j = k
                        Next
                    End If
                    If View.Columns.Count > 0 AndAlso (View.CurrentCell Is Nothing OrElse View.CurrentCell.RowIndex <> i OrElse View.CurrentCell.ColumnIndex <> j) Then
                        View.CurrentCell = View.Rows(i).Cells(j)
                    End If
                ElseIf View.CurrentCell IsNot Nothing Then
                    View.CurrentCell = Nothing
                    View.ClearSelection()
                End If
            Catch ex As InvalidOperationException
            Finally
                _settingView = False
            End Try
        End Sub

        Private Sub View_CurrentCellChanged(sender As Object, e As EventArgs)
            If _inBuild OrElse _settingView OrElse View.CurrentCell Is Nothing Then Return
            Dim i As Integer = View.CurrentCell.RowIndex
            If i < 0 OrElse i >= _viewList.Count Then Return
            Dim row As UltraGridRow = _viewList(i)
            _activeCell = ModelCell(i, View.CurrentCell.ColumnIndex)
            If row IsNot _activeRow Then
                _activeRow = row
                RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>As in the grid, the first row becomes active when the grid gets the focus with none active.</summary>
        Private Sub View_Enter(sender As Object, e As EventArgs)
            ' After the click that brought the focus has set its own cell.
            BeginInvoke(New MethodInvoker(Sub()
                                              If _activeRow Is Nothing AndAlso Not _viewDirty AndAlso _viewList.Count > 0 Then ActiveRow = _viewList(0)
                                          End Sub))
        End Sub

        ''' <summary>The cell being clicked or edited is the view's current cell: take it over without moving the view.</summary>
        Private Sub TakeActive(cell As UltraGridCell)
            _activeCell = cell
            If cell.Row IsNot _activeRow Then
                _activeRow = cell.Row
                RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
            End If
        End Sub

        Private Function SelectedOrActiveRows() As List(Of UltraGridRow)
            Dim rows As New List(Of UltraGridRow)
            If Not _viewDirty Then
                For Each c As DataGridViewCell In View.SelectedCells
                    If c.RowIndex >= 0 AndAlso c.RowIndex < _viewList.Count AndAlso Not rows.Contains(_viewList(c.RowIndex)) Then rows.Add(_viewList(c.RowIndex))
                Next
            End If
            If rows.Count = 0 AndAlso _activeRow IsNot Nothing Then rows.Add(_activeRow)
            Return rows
        End Function

        ''' <summary>The Delete key removes the selected rows when the layout allows deleting.</summary>
        Friend Function DeleteByKey() As Boolean
            Dim allow As DefaultableBoolean = _layout.Bands(0).Resolve(Function(o) o.AllowDelete)
            Dim uds As Infragistics.Win.UltraWinDataSource.UltraDataSource = TryCast(_dataSource, Infragistics.Win.UltraWinDataSource.UltraDataSource)
            If allow = DefaultableBoolean.Default AndAlso (_bindingList Is Nothing OrElse Not _bindingList.AllowRemove OrElse (uds IsNot Nothing AndAlso Not uds.AllowDelete)) Then allow = DefaultableBoolean.False
            If allow = DefaultableBoolean.False Then Return False
            Return DeleteRows(SelectedOrActiveRows(), True)
        End Function

#End Region

#Region "Editing"

        Private Sub View_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If _inBuild OrElse e.RowIndex < 0 OrElse e.RowIndex >= _viewList.Count OrElse e.Button <> MouseButtons.Left Then Return
            Dim r As UltraGridRow = _viewList(e.RowIndex)
            If r.IsGroupByRow Then
                r.Expanded = Not r.Expanded
                Return
            End If
            Dim cell As UltraGridCell = ModelCell(e.RowIndex, e.ColumnIndex)
            If cell Is Nothing Then Return
            Dim list As Infragistics.Win.ValueList = Nothing
            Select Case KindOf(cell, list)
                Case CellKind.Check, CellKind.TriCheck
                    If ClickEdits(cell) Then ToggleCheck(cell)
                Case CellKind.Combo
                    If ClickEdits(cell) Then ShowList(cell, list)
                Case CellKind.Button
                    RaiseEvent ClickCellButton(Me, New CellEventArgs(cell))
                Case Else
                    If ClickEdits(cell) AndAlso IsEditable(cell) AndAlso Not View.IsCurrentCellInEditMode Then View.BeginEdit(True)
            End Select
        End Sub

        ''' <summary>Space on a check box cell toggles it; Space or F2 on a list cell opens the list.</summary>
        Friend Function ToggleActiveCheck() As Boolean
            If _activeCell Is Nothing Then Return False
            Dim list As Infragistics.Win.ValueList = Nothing
            Select Case KindOf(_activeCell, list)
                Case CellKind.Check, CellKind.TriCheck
                    ToggleCheck(_activeCell)
                Case CellKind.Combo
                    ShowList(_activeCell, list)
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Private ReadOnly _listMenu As New ContextMenuStrip()

        ''' <summary>
        ''' A list cell is edited by picking from its value list under the cell: BeforeEnterEditMode
        ''' (may cancel), then the picked item's value to the data source, CellChange, AfterCellUpdate.
        ''' </summary>
        Private Sub ShowList(cell As UltraGridCell, list As Infragistics.Win.ValueList)
            If Not IsEditable(cell) OrElse _viewDirty OrElse Not _viewIndex.ContainsKey(cell.Row) Then Return
            If _activeCell IsNot cell Then TakeActive(cell)
            Dim ce As New CancelEventArgs()
            RaiseEvent BeforeEnterEditMode(Me, ce)
            If ce.Cancel Then Return
            Dim current As String = list.GetText(cell.Value)
            _listMenu.Items.Clear()
            For Each item As Infragistics.Win.ValueListItem In list.ValueListItems
                Dim picked As Infragistics.Win.ValueListItem = item
                Dim mi As New ToolStripMenuItem(If(item.DisplayText = "", " ", item.DisplayText)) With {.Checked = item.DisplayText = current}
                AddHandler mi.Click, Sub()
                                         WriteValue(cell, picked.DataValue, False)
                                         RaiseEvent CellChange(Me, New CellEventArgs(cell))
                                         RaiseEvent AfterCellUpdate(Me, New CellEventArgs(cell))
                                         RefreshRowView(cell.Row)
                                     End Sub
                _listMenu.Items.Add(mi)
            Next
            Dim j As Integer = 0
            For k As Integer = 0 To View.Columns.Count - 1
                If View.Columns(k).Tag Is cell.Column Then j = k
            Next
            Dim rect As Rectangle = View.GetCellDisplayRectangle(j, _viewIndex(cell.Row), False)
            _listMenu.MinimumSize = New Size(rect.Width, 0)
            ' The value list appears as a context menu under the cell, not as the library's
            ' drop-down editor. The cell's text cannot be typed, since list cells are read-only in
            ' the view.
            _listMenu.Show(View, New Point(rect.Left, rect.Bottom))
        End Sub

        ''' <summary>Checks/unchecks a cell as a person's click does: BeforeEnterEditMode (may cancel), the new value to the data source, CellChange, AfterCellUpdate. Three-state cells go unchecked, checked, indeterminate (DBNull).</summary>
        Private Sub ToggleCheck(cell As UltraGridCell)
            If Not IsEditable(cell) Then Return
            If _activeCell IsNot cell Then TakeActive(cell)
            Dim ce As New CancelEventArgs()
            RaiseEvent BeforeEnterEditMode(Me, ce)
            If ce.Cancel Then Return
            Dim list As Infragistics.Win.ValueList = Nothing
            Dim cur As Object = cell.Value
            Dim isNull As Boolean = cur Is Nothing OrElse TypeOf cur Is DBNull
            Dim isOn As Boolean = Not isNull AndAlso Convert.ToBoolean(cur, Globalization.CultureInfo.InvariantCulture)
            Dim nv As Object
            If KindOf(cell, list) = CellKind.TriCheck Then
                nv = If(isNull, CObj(False), If(isOn, CObj(DBNull.Value), CObj(True)))
            Else
                nv = Not isOn
            End If
            WriteValue(cell, nv, False)
            RaiseEvent CellChange(Me, New CellEventArgs(cell))
            RaiseEvent AfterCellUpdate(Me, New CellEventArgs(cell))
            RefreshRowView(cell.Row)
        End Sub

        Private Sub View_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            If _inBuild Then Return
            Dim cell As UltraGridCell = ModelCell(e.RowIndex, e.ColumnIndex)
            Dim list As Infragistics.Win.ValueList = Nothing
            If cell Is Nothing OrElse Not IsEditable(cell) Then
                e.Cancel = True
                Return
            End If
            If KindOf(cell, list) <> CellKind.Text Then
                e.Cancel = True
                Return
            End If
            If _activeCell IsNot cell Then TakeActive(cell)
            Dim ce As New CancelEventArgs()
            RaiseEvent BeforeEnterEditMode(Me, ce)
            If ce.Cancel Then
                e.Cancel = True
                Return
            End If
            _editCell = cell
            Dim ed As Infragistics.Win.EmbeddableEditorBase = cell.Editor
            If ed IsNot Nothing Then
                ed.IsInEditMode = True
                ed.ExitEditModeHandler = AddressOf ExitEditor
            End If
        End Sub

        Private Function ExitEditor(force As Boolean, apply As Boolean) As Boolean
            If Not View.IsCurrentCellInEditMode Then Return True
            If apply Then
                View.EndEdit()
            Else
                View.CancelEdit()
                View.EndEdit()
            End If
            Return Not View.IsCurrentCellInEditMode
        End Function

        Private Sub View_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            If _editCell Is Nothing Then Return
            _editControl = e.Control
            AddHandler _editControl.TextChanged, AddressOf EditControl_TextChanged
        End Sub

        Private Sub EditControl_TextChanged(sender As Object, e As EventArgs)
            If _editCell IsNot Nothing AndAlso Not _settingView Then RaiseEvent CellChange(Me, New CellEventArgs(_editCell))
        End Sub

        Private Sub View_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
            If _editControl IsNot Nothing Then RemoveHandler _editControl.TextChanged, AddressOf EditControl_TextChanged
            _editControl = Nothing
            If _editCell IsNot Nothing AndAlso _editCell.Editor IsNot Nothing Then
                _editCell.Editor.IsInEditMode = False
                _editCell.Editor.ExitEditModeHandler = Nothing
            End If
            ' BeforeExitEditMode and AfterExitEditMode are never raised when an edit ends here,
            ' unlike the library's grid, which raises both.
            _editCell = Nothing
            PostUpdate()
        End Sub

        ''' <summary>A text edit was committed in the view: the text goes to the data source.</summary>
        Private Sub View_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If _inBuild OrElse _settingView Then Return
            Dim cell As UltraGridCell = ModelCell(e.RowIndex, e.ColumnIndex)
            If cell Is Nothing Then Return
            Try
                WriteValue(cell, View.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, True)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is ArgumentException OrElse
                                       TypeOf ex Is OverflowException OrElse TypeOf ex Is NoNullAllowedException OrElse TypeOf ex Is ReadOnlyException
                ' Not a value for this field: the cell shows the stored value again.
                RefreshRowView(cell.Row)
            End Try
        End Sub

        Private Sub View_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.Button <> MouseButtons.Left OrElse e.ColumnIndex < 0 Then Return
            Dim col As UltraGridColumn = DirectCast(View.Columns(e.ColumnIndex).Tag, UltraGridColumn)
            Dim action As HeaderClickAction = col.Band.Resolve(Function(o) o.HeaderClickAction)
            If action <> HeaderClickAction.SortSingle AndAlso action <> HeaderClickAction.SortMulti Then Return
            Dim sorted As SortedColumnsCollection = col.Band.SortedColumns
            Dim descending As Boolean = col.SortIndicator = SortIndicator.Ascending
            If Not (action = HeaderClickAction.SortMulti AndAlso (ModifierKeys And Keys.Control) = Keys.Control) Then
                sorted.Entries.RemoveAll(Function(x) Not x.GroupBy AndAlso x.Column IsNot col)
            End If
            ' A header click sorts here without raising BeforeSortChange or AfterSortChange,
            ' unlike the library's grid, which raises both and lets the first one cancel the sort.
            sorted.Add(col, descending, col.IsGroupByColumn)
        End Sub

        Private Sub View_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
            If _inBuild Then Return
            Dim col As UltraGridColumn = TryCast(e.Column.Tag, UltraGridColumn)
            If col IsNot Nothing Then col.Width = e.Column.Width
        End Sub

        Private Sub View_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs)
            If _inBuild OrElse _viewDirty Then Return
            For Each dc As DataGridViewColumn In View.Columns
                Dim col As UltraGridColumn = TryCast(dc.Tag, UltraGridColumn)
                If col IsNot Nothing AndAlso col.Header.VisiblePosition <> dc.DisplayIndex Then col.Header.VisiblePosition = dc.DisplayIndex
            Next
        End Sub

#End Region

        Private Class RefComparer
            Implements IEqualityComparer(Of Object)
            Public Function SameObject(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
                Return x Is y
            End Function
            Public Function ObjectHash(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
                Return Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
            End Function
        End Class
    End Class

    ''' <summary>The inner view. Enter reaches the grid's KeyPress (it does not move to the next row), Space toggles check boxes, Delete deletes rows when allowed.</summary>
    Friend Class GridView
        Inherits DataGridView
        Private ReadOnly _grid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            _grid = grid
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            RowHeadersWidth = 22
            BorderStyle = BorderStyle.None
            BackgroundColor = SystemColors.Window
            StandardTab = True
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            If keyData = Keys.Enter AndAlso Not IsCurrentCellInEditMode Then Return True
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            If keyData = Keys.Enter Then
                ' Enter ends an edit and stays on the cell, as in the grid.
                If IsCurrentCellInEditMode Then EndEdit() Else Return False
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        ''' <summary>A click takes the keyboard focus, as in the grid (Mono's DataGridView leaves it where it was).</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If Not Focused AndAlso CanFocus Then Focus()
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>Text cells show their text as it is (Mono's text cell takes an ampersand for a mnemonic prefix).</summary>
        Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            Dim text As String = TryCast(e.FormattedValue, String)
            If e.Handled OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse text Is Nothing OrElse Not text.Contains("&") OrElse
               Not TypeOf Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewTextBoxCell OrElse Rows(e.RowIndex).Cells(e.ColumnIndex).IsInEditMode Then Return
            e.Paint(e.ClipBounds, e.PaintParts And Not DataGridViewPaintParts.ContentForeground)
            Dim a As Integer = e.CellStyle.Alignment
            Dim flags As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.TextBoxControl Or TextFormatFlags.NoPrefix Or
                If((a And &H444) <> 0, TextFormatFlags.Right, If((a And &H222) <> 0, TextFormatFlags.HorizontalCenter, TextFormatFlags.Left)) Or
                If(a >= &H100, TextFormatFlags.Bottom, If(a >= &H10, TextFormatFlags.VerticalCenter, TextFormatFlags.Top))
            Dim p As Padding = e.CellStyle.Padding
            Dim r As New Rectangle(e.CellBounds.X + p.Left, e.CellBounds.Y + p.Top + 1, e.CellBounds.Width - p.Horizontal - 3, e.CellBounds.Height - p.Vertical - 4)
            Dim selected As Boolean = (e.State And DataGridViewElementStates.Selected) <> 0
            TextRenderer.DrawText(e.Graphics, text, e.CellStyle.Font, r, If(selected, e.CellStyle.SelectionForeColor, e.CellStyle.ForeColor), flags)
            e.Handled = True
        End Sub

        Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
            If Not IsCurrentCellInEditMode AndAlso e.Modifiers = Keys.None Then
                Select Case e.KeyCode
                    Case Keys.Enter
                        Return False
                    Case Keys.Space, Keys.F2
                        If _grid.ToggleActiveCheck() Then Return True
                    Case Keys.Delete
                        If _grid.DeleteByKey() Then Return True
                End Select
            End If
            Return MyBase.ProcessDataGridViewKey(e)
        End Function
    End Class

End Namespace
