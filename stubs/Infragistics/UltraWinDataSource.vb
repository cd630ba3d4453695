' Stand-in for the third-party WinForms control library, namespace Infragistics.Win.UltraWinDataSource:
' UltraDataSource, an in-memory table of rows and columns that a grid shows and the code reads back.
'
' How a grid reads it: UltraDataSource implements IListSource; GetList() returns the DataView
' (DefaultView) of its DataTable, so a grid binds it like any list source and gets the columns from
' the view's ITypedList: named by the UltraDataColumn keys, typed by DataType, IsReadOnly where the
' column (or, for a column left at Default, the whole source) is ReadOnly. The view's AllowNew and
' AllowDelete follow the source's AllowAdd/AllowDelete. Rows(i) is the table's row i (insertion
' order, not the grid's sort order). The source's own Rows.Add and SetCellValue also fill read-only
' columns, as the code does.

Namespace Infragistics.Win.UltraWinDataSource

    Public Class UltraDataColumn
        Private _dataType As Type = GetType(String)
        Private _defaultValue As Object = DBNull.Value
        Private _allowDBNull As DefaultableBoolean

        Public Sub New(key As String)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As String

        Private _readOnly As DefaultableBoolean
        Friend Band As UltraDataBand

        Public Property [ReadOnly] As DefaultableBoolean
            Get
                Return _readOnly
            End Get
            Set(value As DefaultableBoolean)
                _readOnly = value
                If Band IsNot Nothing Then Band.ApplyReadOnly()
            End Set
        End Property

        ''' <summary>The table column once the column belongs to a data source.</summary>
        Friend Property DataColumn As DataColumn

        Public Property DataType As Type
            Get
                Return _dataType
            End Get
            Set(value As Type)
                _dataType = value
                If DataColumn IsNot Nothing Then DataColumn.DataType = value
            End Set
        End Property

        Public Property DefaultValue As Object
            Get
                Return _defaultValue
            End Get
            Set(value As Object)
                _defaultValue = If(value, DBNull.Value)
                If DataColumn IsNot Nothing Then DataColumn.DefaultValue = _defaultValue
            End Set
        End Property

        Public Property AllowDBNull As DefaultableBoolean
            Get
                Return _allowDBNull
            End Get
            Set(value As DefaultableBoolean)
                _allowDBNull = value
                If DataColumn IsNot Nothing Then DataColumn.AllowDBNull = (value <> DefaultableBoolean.False)
            End Set
        End Property

        Friend Sub Attach(column As DataColumn)
            DataColumn = column
            column.DataType = _dataType
            column.DefaultValue = _defaultValue
            column.AllowDBNull = (_allowDBNull <> DefaultableBoolean.False)
        End Sub
    End Class

    Public Class UltraDataColumnsCollection
        Implements IEnumerable(Of UltraDataColumn)

        Private ReadOnly _band As UltraDataBand
        Private ReadOnly _list As New List(Of UltraDataColumn)

        Friend Sub New(band As UltraDataBand)
            _band = band
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraDataColumn
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As UltraDataColumn
            Get
                For Each c As UltraDataColumn In _list
                    If String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Throw New ArgumentException("No column with key " & key)
            End Get
        End Property

        Public Function Add(key As String, dataType As Type) As UltraDataColumn
            Dim c As New UltraDataColumn(key) With {.DataType = dataType}
            AddColumn(c)
            Return c
        End Function

        ''' <summary>Removes all columns (and so the rows' values).</summary>
        Public Sub Clear()
            _list.Clear()
            _band.Table.Rows.Clear()
            _band.Table.Columns.Clear()
        End Sub

        Public Sub AddRange(columns As Object())
            For Each c As UltraDataColumn In columns
                AddColumn(c)
            Next
        End Sub

        Private Sub AddColumn(c As UltraDataColumn)
            _list.Add(c)
            c.Band = _band
            c.Attach(_band.Table.Columns.Add(c.Key))
            _band.ApplyReadOnly()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of UltraDataColumn) Implements IEnumerable(Of UltraDataColumn).GetEnumerator
            Return _list.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ''' <summary>The data source's one band: its column set and the add/delete switches.</summary>
    Public Class UltraDataBand
        Friend Sub New(table As DataTable)
            Me.Table = table
            Columns = New UltraDataColumnsCollection(Me)
        End Sub

        Friend ReadOnly Property Table As DataTable
        Public ReadOnly Property Columns As UltraDataColumnsCollection
        Public Property AllowAdd As DefaultableBoolean
        Public Property AllowDelete As DefaultableBoolean

        ''' <summary>Read-only state of the whole source, for columns left at Default.</summary>
        Friend SourceReadOnly As Boolean

        Friend Sub ApplyReadOnly()
            For Each c As UltraDataColumn In Columns
                If c.DataColumn Is Nothing Then Continue For
                c.DataColumn.ReadOnly = If(c.ReadOnly = DefaultableBoolean.Default, SourceReadOnly, c.ReadOnly = DefaultableBoolean.True)
            Next
        End Sub

        ''' <summary>Runs a change with the read-only columns opened (code may fill them; the grid may not).</summary>
        Friend Sub Writable(change As Action)
            Dim locked As New List(Of DataColumn)
            For Each dc As DataColumn In Table.Columns
                If dc.ReadOnly Then
                    locked.Add(dc)
                    dc.ReadOnly = False
                End If
            Next
            Try
                change()
            Finally
                For Each dc As DataColumn In locked
                    dc.ReadOnly = True
                Next
            End Try
        End Sub
    End Class

    ''' <summary>One row of the data source (wraps the table's DataRow).</summary>
    Public Class UltraDataRow
        Private ReadOnly _band As UltraDataBand
        Private ReadOnly _row As DataRow

        Friend Sub New(band As UltraDataBand, row As DataRow)
            _band = band
            _row = row
        End Sub

        Public Function GetCellValue(columnKey As String) As Object
            Return _row(columnKey)
        End Function

        Public Sub SetCellValue(columnKey As String, value As Object)
            _band.Writable(Sub() _row(columnKey) = If(value, DBNull.Value))
        End Sub
    End Class

    Public Class UltraDataRowsCollection

        Private ReadOnly _band As UltraDataBand
        Private ReadOnly _table As DataTable

        Friend Sub New(band As UltraDataBand)
            _band = band
            _table = band.Table
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _table.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraDataRow
            Get
                Return New UltraDataRow(_band, _table.Rows(index))
            End Get
        End Property

        ''' <summary>Adds a row with the cell values in column order (missing ones take the column defaults).</summary>
        Public Function Add(ParamArray cellValues As Object()) As UltraDataRow
            Dim row As DataRow = _table.NewRow()
            _band.Writable(Sub()
                               If cellValues IsNot Nothing Then
                                   For i As Integer = 0 To Math.Min(cellValues.Length, _table.Columns.Count) - 1
                                       If cellValues(i) IsNot Nothing Then row(i) = cellValues(i)
                                   Next
                               End If
                               _table.Rows.Add(row)
                           End Sub)
            Return New UltraDataRow(_band, row)
        End Function

        Public Sub Clear()
            _table.Rows.Clear()
        End Sub
    End Class

    ''' <summary>Component holding a table of rows for a grid.</summary>
    Public Class UltraDataSource
        Inherits Component
        Implements IListSource, ISupportInitialize

        Public Sub New()
            Table = New DataTable("Band 0")
            Band = New UltraDataBand(Table)
            Rows = New UltraDataRowsCollection(Band)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Private ReadOnly Property Table As DataTable
        Public ReadOnly Property Band As UltraDataBand
        Public ReadOnly Property Rows As UltraDataRowsCollection

        Public Property AllowAdd As Boolean
            Get
                Return Table.DefaultView.AllowNew
            End Get
            Set(value As Boolean)
                Table.DefaultView.AllowNew = value
            End Set
        End Property

        Public Property AllowDelete As Boolean
            Get
                Return Table.DefaultView.AllowDelete
            End Get
            Set(value As Boolean)
                Table.DefaultView.AllowDelete = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return Band.SourceReadOnly
            End Get
            Set(value As Boolean)
                Band.SourceReadOnly = value
                Band.ApplyReadOnly()
            End Set
        End Property

        Public ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
            Get
                Return False
            End Get
        End Property

        Public Function GetList() As IList Implements IListSource.GetList
            Return Table.DefaultView
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
