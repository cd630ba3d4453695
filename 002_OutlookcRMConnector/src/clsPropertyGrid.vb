' Turns an Infragistics UltraGrid into a property editor. Callers build a list of
' PropertyGridEntry objects and pass it to LoadOptions, which copies them into a DataTable, binds
' the table to the grid grouped by Section, and hides every helper column so only Caption and
' Value show. When rows are bound, the InitializeRow handler picks an editor for each row from its
' Editor text through GetEditor, colours required captions and bolds values that differ from their
' default. The indexer, Required, GetValue, SetValue and SetValueList then read and write the same
' DataTable by ID. User edits of the Value column come back out through ValueChanged, which is
' suppressed while bolLoading is set.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Klasse zum Anzeigen einer infragistic Grid als PropertyGrid
''' </summary>
Public Class clsPropertyGrid
    Implements IDisposable
    ''' <summary>
    ''' Klasse für die Objekte in der PropertyGrid
    ''' </summary>
    Public Class PropertyGridEntry
        ''' <summary>
        ''' Every field is set only by the constructor and exposed read-only. LoadOptions copies
        ''' them column by column into the DataTable, and ID becomes the key that every lookup in
        ''' the outer class compares against.
        ''' </summary>
        Private _ID As String = String.Empty
        Private _Section As String = String.Empty
        Private _Caption As String = String.Empty
        Private _Value As Object = Nothing
        Private _ValueList As ValueList = Nothing
        Private _DefaultValue As Object = Nothing
        Private _InputMask As String = String.Empty
        ''' <summary>
        ''' Holds a name matched by GetEditor's Select Case. "CustomAction" is handled separately as
        ''' a button cell, and an empty name blocks editing in BeforeEnterEditMode.
        ''' </summary>
        Private _Editor As String = String.Empty
        Private _Description As String = String.Empty
        ''' <summary>
        ''' Hidden hides the grid row and also excludes the entry from MissingRequired.
        ''' </summary>
        Private _Hidden As Boolean = False
        Private _ButtonImage As Object = Nothing
        Private _Required As Boolean = False
        ''' <summary>
        ''' Only ID, Section, Caption, Value and Editor must be given; the rest default to Nothing,
        ''' an empty string or False. A Nothing passed here is stored as DBNull once the row is
        ''' added to the DataTable.
        ''' </summary>
        Public Sub New(ID As String, Section As String, Caption As String, _
                       Value As Object, Editor As String, _
                       Optional ByVal ValueList As ValueList = Nothing, _
                       Optional ByVal DefaultValue As Object = Nothing, _
                       Optional ByVal InputMask As String = "", _
                       Optional ByVal Description As String = "", _
                       Optional ByVal Hidden As Boolean = False, _
                       Optional ByVal ButtonImage As Object = Nothing, _
                       Optional ByVal Required As Boolean = False)
            _ID = ID
            _Section = Section
            _Caption = Caption
            _Value = Value
            _Editor = Editor
            _ValueList = ValueList
            _DefaultValue = DefaultValue
            _InputMask = InputMask
            _Description = Description
            _Hidden = Hidden
            _ButtonImage = ButtonImage
            _Required = Required
        End Sub
        Public ReadOnly Property ID As String
            Get
                Return _ID
            End Get
        End Property
        Public ReadOnly Property Section As String
            Get
                Return _Section
            End Get
        End Property
        Public ReadOnly Property Caption As String
            Get
                Return _Caption
            End Get
        End Property
        Public ReadOnly Property Value As Object
            Get
                Return _Value
            End Get
        End Property
        Public ReadOnly Property Editor As String
            Get
                Return _Editor
            End Get
        End Property
        Public ReadOnly Property ValueList As ValueList
            Get
                Return _ValueList
            End Get
        End Property
        Public ReadOnly Property DefaultValue As Object
            Get
                Return _DefaultValue
            End Get
        End Property
        Public ReadOnly Property Inputmask As String
            Get
                Return _InputMask
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return _Description
            End Get
        End Property
        Public ReadOnly Property Hidden As Boolean
            Get
                Return _Hidden
            End Get
        End Property
        Public ReadOnly Property ButtonImage As Object
            Get
                Return _ButtonImage
            End Get
        End Property
        Public ReadOnly Property Required As Boolean
            Get
                Return _Required
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Benutzerdefiniertes EditorenValueList Attribut
    ''' </summary>
    Private editorsValueList As Infragistics.Win.ValueList = Nothing
    ''' <summary>
    ''' Eigentliche Objekte für das Grid
    ''' </summary>
    Private frmParent As Form = Nothing
    ''' <summary>
    ''' Receives the Description text of whichever row becomes active.
    ''' </summary>
    Private lblDescription As Label = Nothing
    ''' <summary>
    ''' Backing store for all entries, replaced by each LoadOptions and scanned row by row by ID in
    ''' every accessor. Before the first LoadOptions it has no rows, so lookups simply return their
    ''' fallback values.
    ''' </summary>
    Private dtSettings As New DataTable
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever grid the constructor
    ''' assigns.
    ''' </summary>
    Private WithEvents grdProperties As UltraGrid = Nothing
    ''' <summary>
    ''' Ereignis wird beim Ändern eines Eintrags ausgelöst 
    ''' </summary>
    ''' <param name="ID">ID der Eigenschaft</param>
    ''' <param name="NewValue">Der neue Wert</param>
    Public Event ValueChanged(ByVal ID As String, NewValue As Object)
    ''' <summary>
    ''' Wird bei Klick auf einen benutzerdefinierten Wert ausgelöst
    ''' </summary>
    ''' <param name="ID">ID des Wertes</param>
    Public Event CustomButton_Clicked(ByVal ID As String)
    ''' <summary>
    ''' Read in InitializeGroupByRow to expand and shade each section header.
    ''' </summary>
    Private bolExpandAll As Boolean = False
    ''' <summary>
    ''' True only while LoadOptions runs, so cell updates caused by binding do not raise
    ''' ValueChanged.
    ''' </summary>
    Private bolLoading As Boolean = False
    ''' <summary>
    ''' Checked on every edit attempt in BeforeEnterEditMode.
    ''' </summary>
    Private bolButtonCellNotEditable As Boolean = False
    ''' <summary>
    ''' Only read by LoadOptions when it styles the Value column.
    ''' </summary>
    Private bolDropDownCellNotEditable As Boolean = False
    Private disposedValue As Boolean

    ''' <summary>
    ''' Objekt initialisieren 
    ''' </summary>
    ''' <param name="Grid">Handle zum Anzeigegrid</param>
    ''' <param name="DescriptionLabel">Handle zum Label, in das die Beschreibung eingetragen wird</param>
    Public Sub New(ByRef Grid As UltraGrid,
                   ByRef DescriptionLabel As Label,
                   Optional ExpandAll As Boolean = False)
        ' The grid and label must be set before LoadOptions, which uses both. FindForm returns
        ' Nothing if the grid is not yet placed on a form.
        Me.bolExpandAll = ExpandAll
        Me.lblDescription = DescriptionLabel
        Me.grdProperties = Grid
        Me.frmParent = Grid.FindForm
    End Sub


    ''' <summary>
    ''' Refresh direkt auf dem Grid ausführen
    ''' </summary>
    Public Sub Refresh()
        Me.grdProperties.Refresh()
    End Sub
    ''' <summary>
    ''' Einstellungen laden und anzeigen
    ''' </summary>
    Public Sub LoadOptions(ByVal Settings As List(Of PropertyGridEntry))
        ' Set first so the grid events fired by rebinding stay silent. It is cleared after the
        ' outer Try, so an exception does not leave it stuck.
        bolLoading = True
        Try
            ' A fresh table on each call discards earlier entries and any edits not read out
            ' beforehand.
            Me.dtSettings = New DataTable
            With Me.dtSettings
                ' Column order must match the argument order of Rows.Add below, because Rows.Add
                ' assigns the values by position.
                .Columns.Add("ID", GetType(String))
                .Columns.Add("Section", GetType(String))
                .Columns.Add("Caption", GetType(String))
                .Columns.Add("Value", GetType(Object))
                .Columns.Add("Editor", GetType(String))
                .Columns.Add("ValueList", GetType(ValueList))
                .Columns.Add("DefaultValue", GetType(Object))
                .Columns.Add("InputMask", GetType(String))
                .Columns.Add("Description", GetType(String))
                .Columns.Add("Hidden", GetType(Boolean))
                .Columns.Add("ButtonImage", GetType(Object))
                .Columns.Add("Required", GetType(Boolean))

                ' A Nothing list throws here. The outer Catch logs it, and the grid is then not
                ' rebound to the new table.
                For Each Setting As clsPropertyGrid.PropertyGridEntry In Settings
                    .Rows.Add(Setting.ID, Setting.Section, Setting.Caption, Setting.Value, Setting.Editor, Setting.ValueList, Setting.DefaultValue, Setting.Inputmask, Setting.Description, Setting.Hidden, Setting.ButtonImage, Setting.Required)
                Next
            End With

            With Me.grdProperties
                .Text = ""
                ' Binding raises the grid's InitializeLayout and InitializeRow events, which
                ' configure the Value column and each row's editor and styling.
                .DataSource = Me.dtSettings

                ' OutlookGroupBy together with grouping on Section gives one collapsible header
                ' row per section. The GroupBy box is hidden below, so users cannot regroup.
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy

                ' The second argument (False) sorts ascending; the third (True) makes Section a
                ' group-by column rather than only a sort key.
                .DisplayLayout.Bands(0).SortedColumns.Add("Section", False, True)
                .DisplayLayout.GroupByBox.Hidden = True
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False

                Try
                    ' Wrapped in its own Try so a failed auto-resize of Caption is logged and the
                    ' remaining layout setup still runs.
                    .DisplayLayout.Bands(0).Columns("Caption").PerformAutoResize(PerformAutoSizeType.VisibleRows, True)
                Catch ex As Exception
                    objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try

                ' Only Caption and Value stay visible, with Section used as the group header. The
                ' hidden columns still carry the data the event handlers read.
                .DisplayLayout.Bands(0).Columns("ID").Hidden = True
                .DisplayLayout.Bands(0).Columns("Editor").Hidden = True
                .DisplayLayout.Bands(0).Columns("ValueList").Hidden = True
                .DisplayLayout.Bands(0).Columns("DefaultValue").Hidden = True
                .DisplayLayout.Bands(0).Columns("InputMask").Hidden = True
                .DisplayLayout.Bands(0).Columns("Description").Hidden = True
                .DisplayLayout.Bands(0).Columns("Hidden").Hidden = True
                .DisplayLayout.Bands(0).Columns("ButtonImage").Hidden = True
                .DisplayLayout.Bands(0).Columns("Required").Hidden = True
                ' The last visible column, Value, stretches to fill the remaining width.
                .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                .DisplayLayout.Override.SelectTypeRow = SelectType.None

                ' Applied only here, so changing DropDownCellNotEditable after loading has no
                ' effect until the next LoadOptions.
                If bolDropDownCellNotEditable = True Then
                    .DisplayLayout.Bands(0).Columns("Value").Style = ColumnStyle.DropDownList
                End If
            End With
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        bolLoading = False
    End Sub
    ''' <summary>
    ''' Eigenschaft zur Steuerung, ob Werte vom Typ Button editiert werden können sollen 
    ''' </summary>
    Public Property ButtonCellNotEditable As Boolean
        Get
            ' Can be changed at any time, because BeforeEnterEditMode reads it on each edit
            ' attempt.
            Return Me.bolButtonCellNotEditable
        End Get
        Set(value As Boolean)
            Me.bolButtonCellNotEditable = value
        End Set
    End Property
    ''' <summary>
    ''' Eigenschaft zur Steuerung, ob Dropdown Listen editiert werden können sollen 
    ''' </summary>
    Public Property DropDownCellNotEditable As Boolean
        Get
            ' Only takes effect on the next LoadOptions call.
            Return Me.bolDropDownCellNotEditable
        End Get
        Set(value As Boolean)
            Me.bolDropDownCellNotEditable = value
        End Set
    End Property

    ''' <summary>
    ''' Default Value, ob ein Eintrag verborgen ist oder nicht 
    ''' </summary>
    ''' <param name="ID">ID der Eigenschaft</param>
    Default Public Property Item(ByVal ID As String) As Boolean
        Get
            ' Defaults to True, so an unknown ID reports as hidden. Only the first row with a
            ' matching ID is used.
            Dim bolReturn As Boolean = True
            For Each dtrRow As DataRow In Me.dtSettings.Rows
                If dtrRow("ID").ToString = ID Then
                    bolReturn = dtrRow("Hidden")
                    Exit For
                End If
            Next
            Return bolReturn
        End Get
        Set(value As Boolean)
            ' Only the Hidden column of the first matching row is written, and unknown IDs are
            ' ignored. The change also affects MissingRequired.
            For Each dtrRow As DataRow In Me.dtSettings.Rows
                If dtrRow("ID").ToString = ID Then
                    dtrRow("Hidden") = value
                    Exit For
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Liefert zurück bzw. legt fest, ob ein Eintrag ein Pflichtfeld ist 
    ''' </summary>
    ''' <param name="ID">ID der Eigenschaft</param>
    Public Property Required(ByVal ID As String) As Boolean
        Get
            ' An unknown ID reports False, meaning not required.
            Dim bolReturn As Boolean = False
            For Each dtrRow As DataRow In Me.dtSettings.Rows
                If dtrRow("ID").ToString = ID Then
                    bolReturn = dtrRow("Required")
                    Exit For
                End If
            Next
            Return bolReturn
        End Get
        Set(value As Boolean)
            ' The caption colour follows this column when InitializeRow or CellChange runs for the
            ' row.
            For Each dtrRow As DataRow In Me.dtSettings.Rows
                If dtrRow("ID").ToString = ID Then
                    dtrRow("Required") = value
                    Exit For
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Liefert zu einer ID ihren Wert zurück
    ''' </summary>
    ''' <param name="ID">ID der Eigenschaft</param>
    Public Function GetValue(ByVal ID As String) As Object
        ' Returns Nothing for an unknown ID, and DBNull for a known entry created without a value.
        Dim objReturn As Object = Nothing
        For Each dtrRow As DataRow In Me.dtSettings.Rows
            If dtrRow("ID").ToString = ID Then
                objReturn = dtrRow("Value")
                Exit For
            End If
        Next
        Return objReturn
    End Function
    ''' <summary>
    ''' Neuen Wert für eine Eigenschaft setzen 
    ''' </summary>
    ''' <param name="ID">ID der Eigenschaft</param>
    ''' <param name="NewValue">Neuer Wert</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1304")>
    Public Sub SetValue(ByVal ID As String, NewValue As Object)
        ' An entry in the active row is written through its grid cell, while other entries are
        ' written straight into the DataRow. The ID comparison is made on the cell's Object value
        ' with loose conversion instead of ToString.
        If Not Me.grdProperties.ActiveRow() Is Nothing AndAlso Not Me.grdProperties.ActiveRow.Cells Is Nothing AndAlso _
            Me.grdProperties.ActiveRow.Cells.Item("ID").Value = ID Then
            Me.grdProperties.ActiveRow.Cells.Item("Value").SetValue(NewValue, True)
        Else
            For Each dtrRow As DataRow In Me.dtSettings.Rows
                If dtrRow("ID").ToString = ID Then
                    dtrRow("Value") = NewValue
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Werteliste für ein Eigenschaft setzen 
    ''' </summary>
    ''' <param name="ID">ID der Eigenschaft</param>
    ''' <param name="NewValueList">Neue Liste</param>
    Public Sub SetValueList(ByVal ID As String, NewValueList As ValueList)
        ' Only the stored list changes. The Value editor is rebuilt from this column only when
        ' InitializeRow runs for the row.
        For Each dtrRow As DataRow In Me.dtSettings.Rows
            If dtrRow("ID").ToString = ID Then
                dtrRow("ValueList") = NewValueList
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Einträge ein- oder auklappen 
    ''' </summary>
    ''' <param name="Expand">Einblenden oder nicht</param>
    Public Sub ExpandCollaps_All(ByVal Expand As Boolean)
        ' In the grouped layout the top-level rows are the section header rows. ExpandAll and
        ' CollapseAll also act on the entry rows beneath them.
        For Each dtrRow As UltraGridRow In Me.grdProperties.DisplayLayout.Rows
            If Expand Then
                dtrRow.ExpandAll()
            Else
                dtrRow.CollapseAll()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Signalisiert, das die Eigentschaft geschlossen wird und noch aufzuräumen ist 
    ''' </summary>
    Public Sub ParentFormClosing()
        ' Should be called before the form closes so a pending edit is not lost. ExitEditMode with
        ' force and apply set to True writes the editor's text back into the cell.
        If Not Me.grdProperties Is Nothing Then
            If Not Me.grdProperties.ActiveCell Is Nothing Then
                If Not Me.grdProperties.ActiveCell.Editor Is Nothing Then
                    If Me.grdProperties.ActiveCell.Editor.IsInEditMode Then
                        Me.grdProperties.ActiveCell.Editor.ExitEditMode(True, True)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Liefert zurück, ob für mindestens eine Eigenschaft kein gültiger Wert gesetzt ist 
    ''' </summary>
    Public ReadOnly Property MissingRequired As Boolean
        Get
            ' Hidden rows are skipped. A visible required row counts as missing when its value is
            ' Nothing or text that is empty after trimming; for example, "  " trims to length 0
            ' and returns True.
            Dim bolReturn As Boolean = False
            For Each dtrRow As DataRow In Me.dtSettings.Rows
                If dtrRow("Hidden") = False AndAlso dtrRow("Required") = True Then
                    ' DBNull, the stored form of an unset value, converts to an empty string and
                    ' therefore also counts as missing.
                    If dtrRow("Value") Is Nothing OrElse dtrRow("Value").ToString.Trim.Length = 0 Then
                        bolReturn = True
                        Exit For
                    End If
                End If
            Next
            Return bolReturn
        End Get
    End Property

#Region "Ereignisbehandlung"
    Private Sub grdProperties_AfterCellUpdate(sender As Object, e As CellEventArgs) Handles grdProperties.AfterCellUpdate
        ' Only edits to the Value column are reported, and ValueChanged passes the row's ID with
        ' the new cell value.
        If Me.bolLoading = False And e.Cell.Column.Key = "Value" Then
            RaiseEvent ValueChanged(e.Cell.Row.Cells("ID").Value, e.Cell.Value)
        End If
    End Sub
    Private Sub grdProperties_AfterRowActivate(sender As Object, e As EventArgs) Handles grdProperties.AfterRowActivate
        Try
            ' Any failure, such as there being no active row, is swallowed, and the label keeps
            ' its previous text.
            Me.lblDescription.Text = Me.grdProperties.ActiveRow.Cells("Description").Value
        Catch

        End Try
    End Sub
    Private Sub grdProperties_BeforeEnterEditMode(sender As Object, e As CancelEventArgs) Handles grdProperties.BeforeEnterEditMode
        ' Caption is never editable. A Value cell is blocked when its row has no Editor name, and
        ' CustomAction rows are also blocked when ButtonCellNotEditable is set.
        If Me.grdProperties.ActiveCell.Column.Key.Equals("Caption") Then
            e.Cancel = True
        Else
            ' An Editor stored as DBNull also yields an empty string here and blocks editing.
            If Me.grdProperties.ActiveRow.Cells("Editor").Value.ToString.Trim.Length = 0 Then
                e.Cancel = True
            ElseIf Me.bolButtonCellNotEditable = True Then
                If Me.grdProperties.ActiveRow.Cells("Editor").Value = "CustomAction" Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub grdProperties_CellChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles grdProperties.CellChange
        ' Keeps row state in step with edits. Value edits recompute the bold default marker, while
        ' Hidden and Required apply the same visibility and caption colour rules as InitializeRow.
        Select Case e.Cell.Column.Key
            Case "Value"
                Call SetChangeState(e.Cell.Row)

            Case "Hidden"
                e.Cell.Row.Hidden = e.Cell.Row.Cells("Hidden").Value

            Case "Required"
                If e.Cell.Value = True Then
                    e.Cell.Row.Cells("Caption").Appearance.ForeColor = Color.Blue
                Else
                    e.Cell.Row.Cells("Caption").Appearance.ForeColor = Color.Black
                End If
        End Select
    End Sub
    Private Sub grdProperties_ClickCellButton(sender As Object, e As CellEventArgs) Handles grdProperties.ClickCellButton
        ' Only CustomAction rows raise CustomButton_Clicked, passing the row's ID. The caller
        ' decides what the button does.
        If e.Cell.Row.Cells("Editor").Value = "CustomAction" Then
            RaiseEvent CustomButton_Clicked(e.Cell.Row.Cells("ID").Value)
        End If
    End Sub
    Private Sub grdProperties_InitializeGroupByRow(sender As Object, e As InitializeGroupByRowEventArgs) _
            Handles grdProperties.InitializeGroupByRow
        ' The group row's value is the Section text, which becomes the header caption.
        e.Row.Description = e.Row.Value
        ' Sections are expanded and shaded only when ExpandAll was passed to the constructor;
        ' otherwise they keep the grid's default look.
        If Me.bolExpandAll = True Then
            e.Row.ExpandAll()
            e.Row.Appearance.BackColor = Color.LightGray
            e.Row.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        End If
    End Sub
    Private Sub grdProperties_InitializeLayout(sender As Object, e As InitializeLayoutEventArgs) Handles grdProperties.InitializeLayout
        ' These settings apply to the whole Value column. IncludeLiterals for data mode keeps mask
        ' literals, such as the dots of the IPAddress mask, in the stored value, while the display
        ' shows both literals and prompt characters.
        e.Layout.Bands(0).Columns("Value").ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
        e.Layout.Bands(0).Columns("Value").MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
        e.Layout.Bands(0).Columns("Value").MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
        ' Header labels are hidden so the grid reads as a caption/value list.
        e.Layout.Bands(0).ColHeadersVisible = False
    End Sub
    Private Sub grdProperties_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles grdProperties.InitializeRow
        'Editor festlegen
        If e.Row.Cells("Editor").Value = "CustomAction" Then
            ' CustomAction rows get an edit-button cell showing the entry's image instead of a
            ' typed editor.
            e.Row.Cells("Value").Style = ColumnStyle.EditButton
            e.Row.Cells("Value").ButtonAppearance.Image = e.Row.Cells("ButtonImage").Value
        Else
            ' Every other row gets its editor from GetEditor. A DBNull ValueList is turned into
            ' Nothing so GetEditor can build its fallback list. An Editor name that GetEditor does
            ' not know yields Nothing.
            e.Row.Cells("Value").Editor = GetEditor(e.Row.Cells("Editor").Value, e.Row.Cells("InputMask").Value, IIf(e.Row.Cells("ValueList").Value Is System.DBNull.Value, Nothing, e.Row.Cells("ValueList").Value))
        End If
        ' Required entries have blue captions; all others have black captions.
        If e.Row.Cells("Required").Value = True Then
            e.Row.Cells("Caption").Appearance.ForeColor = Color.Blue
        Else
            e.Row.Cells("Caption").Appearance.ForeColor = Color.Black
        End If

        e.Row.Cells("Caption").Appearance.BackColor = Color.LightGray
        ' Applies the entry's Hidden flag to the grid row on every initialization.
        e.Row.Hidden = e.Row.Cells("Hidden").Value

        ' Sets the initial bold state once per row; the CellChange handler keeps it current after
        ' later Value edits.
        Call SetChangeState(e.Row)
    End Sub
#End Region

#Region "Hilfsfunktionen"
    ''' <summary>
    ''' Editor aufgrund des Namens des Editors auf dem Wertefeld liefern 
    ''' </summary>
    ''' <param name="EditorName">Name des Editors</param>
    ''' <param name="InputMask">Die Inputmaske</param>
    ''' <param name="EditorValueList">Werteliste des Editors oder Nothing</param>
    Private Function GetEditor(ByVal EditorName As String, Optional InputMask As String = "", Optional ByVal EditorValueList As ValueList = Nothing) As EmbeddableEditorBase
        ' Each case sets the DataType the editor converts to. Masked types also get a default
        ' mask, which is used only when the caller supplied no mask.
        Dim theEditor As EmbeddableEditorBase = Nothing
        Dim theOwnerSettings As DefaultEditorOwnerSettings = New DefaultEditorOwnerSettings()

        ' EditorName must match exactly, including case and the space in "TriState Boolean". A
        ' name that is not listed falls through and the function returns Nothing.
        Select Case EditorName
            Case "String"
                theOwnerSettings.DataType = GetType(String)

                theEditor = New EditorWithText(New DefaultEditorOwner(theOwnerSettings))

            Case "IPAddress"
                If InputMask.Length = 0 Then
                    InputMask = "nnn\.nnn\.nnn\.nnn"
                End If
                theOwnerSettings.DataType = GetType(String)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New EditorWithMask(New DefaultEditorOwner(theOwnerSettings))
            Case "Phone"
                If InputMask.Length = 0 Then
                    InputMask = "\+nnn (nnnn) nnnnnnnnnn\-nnnn"
                End If
                theOwnerSettings.DataType = GetType(String)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New EditorWithMask(New DefaultEditorOwner(theOwnerSettings))
            Case "DropDown"
                ' Without a caller list, the combo gets a single item whose value is DBNull and
                ' whose text is blank.
                If EditorValueList Is Nothing Then
                    EditorValueList = New ValueList
                    EditorValueList.ValueListItems.Add(System.DBNull.Value, "")
                End If
                theOwnerSettings.DataType = GetType(Object)
                theOwnerSettings.ValueList = EditorValueList
                theEditor = New EditorWithCombo(New DefaultEditorOwner(theOwnerSettings))
            Case "OptionSet"
                ' Without a caller list, the option set gets a single item whose value is 0 and
                ' whose text is blank, matching the Integer data type.
                If EditorValueList Is Nothing Then
                    EditorValueList = New ValueList
                    EditorValueList.ValueListItems.Add(0, "")
                End If
                theOwnerSettings.DataType = GetType(Integer)
                theOwnerSettings.ValueList = EditorValueList
                theEditor = New OptionSetEditor(New DefaultEditorOwner(theOwnerSettings))
            Case "DateTime"
                If InputMask.Length = 0 Then
                    InputMask = "dd.mm.yyyy hh:mm:ss"
                End If

                theOwnerSettings.DataType = GetType(DateTime)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New DateTimeEditor(New DefaultEditorOwner(theOwnerSettings))
            Case "Date"
                If InputMask.Length = 0 Then
                    InputMask = "dd.mm.yyyy"
                End If

                theOwnerSettings.DataType = GetType(DateTime)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New DateTimeEditor(New DefaultEditorOwner(theOwnerSettings))
            Case "Time"
                If InputMask.Length = 0 Then
                    InputMask = "hh:mm:ss tt"
                End If

                theOwnerSettings.DataType = GetType(DateTime)
                theOwnerSettings.MaskInput = InputMask

                ' Time uses a plain mask editor with a DateTime data type rather than
                ' DateTimeEditor.
                theEditor = New EditorWithMask(New DefaultEditorOwner(theOwnerSettings))
            Case "Currency"
                If InputMask.Length = 0 Then
                    InputMask = "€ -nn,nnn,nnn.nn"
                End If

                theOwnerSettings.DataType = GetType(Decimal)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New EditorWithMask(New DefaultEditorOwner(theOwnerSettings))
            Case "Double"
                If InputMask.Length = 0 Then
                    InputMask = "-nnnnnnnn.nnnn"
                End If

                theOwnerSettings.DataType = GetType(Double)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New EditorWithMask(New DefaultEditorOwner(theOwnerSettings))

            Case "Integer"
                If InputMask.Length = 0 Then
                    InputMask = "-nnnnnnnn"
                End If

                theOwnerSettings.DataType = GetType(Integer)
                theOwnerSettings.MaskInput = InputMask

                theEditor = New EditorWithMask(New DefaultEditorOwner(theOwnerSettings))

            Case "Boolean"
                theOwnerSettings.DataType = GetType(Boolean)
                theEditor = New CheckEditor(New DefaultEditorOwner(theOwnerSettings))

            Case "TriState Boolean"
                theOwnerSettings.DataType = GetType(Boolean)
                Dim tstbEditor As CheckEditor = New CheckEditor(New DefaultEditorOwner(theOwnerSettings))
                ' ThreeState adds the indeterminate third state to the checkbox.
                tstbEditor.ThreeState = True

                theEditor = tstbEditor

            Case "Color"
                theOwnerSettings.DataType = GetType(System.Drawing.Color)
                theEditor = New ColorPickerEditor(New DefaultEditorOwner(theOwnerSettings))

            Case "Font"
                ' Without a caller list, every installed font family name is added in the order
                ' FontFamily.Families returns them.
                If EditorValueList Is Nothing Then
                    EditorValueList = New ValueList
                    For i As Integer = 0 To System.Drawing.FontFamily.Families.Length - 1
                        EditorValueList.ValueListItems.Add(System.Drawing.FontFamily.Families(i).Name)
                    Next
                End If
                theOwnerSettings.DataType = GetType(String)
                theOwnerSettings.ValueList = EditorValueList

                theEditor = New FontNameEditor(New DefaultEditorOwner(theOwnerSettings))

            Case "ProgressBar"
                ' The cell value is an Integer that the progress bar displays.
                theOwnerSettings.DataType = GetType(Integer)

                theEditor = New Infragistics.Win.UltraWinProgressBar.ProgressBarEditor(New DefaultEditorOwner(theOwnerSettings))

        End Select

        Return theEditor
    End Function
    ''' <summary>
    ''' Aussehen der Zeile anhand der Werte ändern, wenn Default und aktueller Wert unterschiedlich sind 
    ''' </summary>
    Private Sub SetChangeState(ByRef Row As UltraGridRow)
        ' An empty value is never bold, and a value with no default is always bold; otherwise bold
        ' marks a difference from the default. For example, with DefaultValue 5, a Value of 5
        ' stays normal and a Value of 6 turns bold.
        If Row.Cells("Value").Value Is System.DBNull.Value Then
            Row.Cells("Value").Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
        ElseIf Row.Cells("DefaultValue").Value Is System.DBNull.Value Then
            Row.Cells("Value").Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        ElseIf Row.Cells("Value").Value = Row.Cells("DefaultValue").Value Then
            Row.Cells("Value").Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
        Else
            Row.Cells("Value").Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        End If
    End Sub
#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Only drops the references and does not dispose the grid, label or form, which belong to the
    ''' caller. disposedValue is set even when the method is called with disposing False.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me.grdProperties Is Nothing Then
                    Me.grdProperties = Nothing
                End If

                If Not Me.lblDescription Is Nothing Then
                    Me.lblDescription = Nothing
                End If

                If Not Me.frmParent Is Nothing Then
                    Me.frmParent = Nothing
                End If
                If Not Me.editorsValueList Is Nothing Then
                    Me.editorsValueList = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the managed cleanup, and GC.SuppressFinalize skips finalization for this instance.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
