' Shows database records in an Infragistics grid and lets the user pick one record or several,
' skip, or cancel; the caller reads the outcome from DialogResult and the public fields after the
' form hides itself. The caller sets the public fields and the AllowSkip and SilentMode
' properties, then calls LoadData with a select command. That overload loads a clsSQL_Table and
' hands its table to the DataTable overload, which binds it, may auto-select a row, and restores
' the settings saved for the search range. Typing while the form has focus builds a search term
' that filters the chosen search column, and a timer ends the term after a pause. The show-all
' checkbox reloads with the alternate command, and Reset runs when the form closes: it saves sort,
' search options and window position under the current range and disposes the table.
Imports Infragistics.Win.UltraWinGrid

Public Class frmSelectcRMRecord

    Public Sub New()

        InitializeComponent()

        ' LanguageChanged is raised outside this class; subscribing and then calling the handler
        ' once gives the controls their localized texts before the form is first shown.
        AddHandler LanguageChanged, AddressOf Language_Changed
        Language_Changed()

    End Sub

    Private Sub frmSelectcRMRecord_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Without this the event source would keep a reference to the disposed form and keep
        ' calling Language_Changed on its disposed controls.
        RemoveHandler LanguageChanged, AddressOf Language_Changed
    End Sub

    ''' <summary>
    ''' Result of single selection, set by Button1_Click, by the auto-selection paths in LoadData or
    ''' by the LastSID match; Nothing after cancel or skip.
    ''' </summary>
    Public SelectedRecord As UltraGridRow = Nothing
    ''' <summary>
    ''' Filled by Button1_Click in multi-select mode; SetDisplayFormat creates a new list each time
    ''' it runs with MultiSelect set, so the list exists only after data has been bound.
    ''' </summary>
    Public SelectedRecords As List(Of UltraGridRow)
    ''' <summary>
    ''' Must be set before LoadData, because SetDisplayFormat reads it to add the checkbox column
    ''' keyed Selected that Button1_Click and the Enter and double-click handlers use.
    ''' </summary>
    Public MultiSelect As Boolean = False
    ''' <summary>
    ''' Set to True once a non-empty table was bound to the grid; nothing in this class sets it back
    ''' to False.
    ''' </summary>
    Public DataFound As Boolean = False
    ''' <summary>
    ''' Name of a boolean column; when set, SetDisplayFormat shows it as a checkbox and filters the
    ''' grid to rows where it is False.
    ''' </summary>
    Public CompleteColName As String = String.Empty

    ''' <summary>
    ''' LastSID and LastSIDField work as a pair: when both are set, LoadData activates the row whose
    ''' LastSIDField cell matches LastSID as case-insensitive text, and a single-selection confirm
    ''' writes the chosen row's value back, so the next load reopens on the same record.
    ''' </summary>
    Public LastSID As Guid = Guid.Empty
    Public LastSIDField As String = String.Empty

    ''' <summary>
    ''' Owns the DataTable bound to the grid; it stays alive while the grid shows it and is disposed
    ''' when a new load replaces it or in Reset.
    ''' </summary>
    Private objTable As clsSQL_Table = Nothing
    Private lstHiddenColumns As List(Of String) = Nothing

    ''' <summary>
    ''' Key under which sort, search field, search mode and window position are saved and restored,
    ''' so each search range keeps its own settings.
    ''' </summary>
    Private strCurrentRange As String = String.Empty
    ''' <summary>
    ''' Characters typed since the last timer tick; Timer1_Tick empties it so that the next
    ''' keystroke starts a new term.
    ''' </summary>
    Private strCurrentSearchtext As String = String.Empty
    ''' <summary>
    ''' Column currently searched, taken from the search field combo box; empty until LoadData
    ''' restores or defaults the selection.
    ''' </summary>
    Private strCurrentSearchField As String = String.Empty

    Private bolAllowSkip As Boolean = False
    ''' <summary>
    ''' When True, error messages are suppressed, a single filtered result is picked without showing
    ''' the list, and the search timer stops after its next tick.
    ''' </summary>
    Private bolSilentMode As Boolean = False

    ''' <summary>
    ''' wird verwendet, wenn eine filtereinstellung dazu führt, dass alle daten angezeigt werden. Beim laden wird ja zuerst geprüft, ob der aktuelle benutzer irgendeine result hat. in dem falle wäre unser checkbox-state false.
    ''' </summary>
    ''' <remarks></remarks>
    Private bolIsAllRecords As Boolean = False

    ''' <summary>
    ''' Both commands are kept so chkShowAll can switch between the filtered and the full query at
    ''' any time; an empty select-all command hides the checkbox.
    ''' </summary>
    Private strSelectCommand As String = String.Empty
    Private strSelectAllCommand As String = String.Empty

    ''' <summary>
    ''' Default caption; a non-empty Title passed to LoadData replaces it for the lifetime of the
    ''' form, and the filtered row count is appended to it.
    ''' </summary>
    Private strTitle As String = "Bitte den gewünschten Datensatz wählen..."

    ''' <summary>
    ''' Persists the current view for strCurrentRange and releases the data. It runs on FormClosed,
    ''' while the selection buttons only hide the form, so the settings are saved when the caller
    ''' closes it.
    ''' </summary>
    Public Sub Reset()

        Dim strResult As String = ""

        ' Builds the sort string as caption;indicator pairs separated by pipes: sorted columns
        ' Name and City give |Name;a|City;b, where a and b are the integer values of their
        ' SortIndicator, and Substring(1) drops the leading pipe before saving.
        If grdRecords.DisplayLayout.Bands(0).SortedColumns.Count > 0 Then
            strResult = String.Empty
            For Each col As UltraGridColumn In grdRecords.DisplayLayout.Bands(0).SortedColumns
                Dim sortorder As SortIndicator = col.SortIndicator
                Dim colname As String = col.Header.Caption

                strResult &= "|" & colname & ";" & Val(col.SortIndicator).ToString
            Next

            'save settings
            If strResult.Length > 0 Then
                objConnector.Settings.LastSortOptions(strCurrentRange) = strResult.Substring(1)
            End If
        End If

        ' Search field and mode are saved only while a field is selected, so a form that never
        ' bound data does not overwrite the stored choice.
        If cmbSearchFields.SelectedIndex >= 0 Then
            objConnector.Settings.LastSearchField(strCurrentRange) = strCurrentSearchField
            objConnector.Settings.LastSearchMode(strCurrentRange) = cmbSearchMode.SelectedIndex
        End If
        objConnector.Settings.Form_SavePosition(Me, "_" & strCurrentRange)

        ' Releases the table the grid has been showing; a later LoadData creates a new one.
        If objTable IsNot Nothing Then objTable.Dispose() : objTable = Nothing

    End Sub

    ''' <summary>
    ''' Sets every visible text of the form from culture strings, refills the search mode list and
    ''' localizes the grid's filter UI.
    ''' </summary>
    Private Sub Language_Changed()

        Text = GetCultureString("000103")
        Label1.Text = GetCultureString("000104")
        ToolTip1.SetToolTip(cmbSearchFields, GetCultureString("000105"))
        ToolTip1.SetToolTip(cmbSearchMode, GetCultureString("000106"))
        lblSearch.Text = GetCultureString("000107")
        chkShowAll.Text = GetCultureString("001103")
        Button3.Text = GetCultureString("000108") 'überspringen
        Button1.Text = GetCultureString("000101")
        Button2.Text = GetCultureString("000102")
        ' The mode list is rebuilt in a fixed order because lblSearch_TextChanged maps index 0 to
        ' StartsWith and index 1 to Contains; clearing the items also clears the selected index,
        ' which LoadData later restores from settings.
        If True Then
            With cmbSearchMode.Items
                .Clear()
                .Add(GetCultureString("000139")) 'beginnt mit
                .Add(GetCultureString("000124")) 'enthält

            End With
        End If

        ' Customizer belongs to the grid library as a whole, so these strings apply to every
        ' UltraWinGrid in the application, not only grdRecords, and are set again on each language
        ' change.
        With Infragistics.Win.UltraWinGrid.Resources.Customizer
            .SetCustomizedString("FilterClearButtonToolTip_FilterCell", GetCultureString("000109")) : ' "Filter löschen"
            .SetCustomizedString("FilterClearButtonToolTip_RowSelector", GetCultureString("000110")) : ' "Alle Filter löschen"
            .SetCustomizedString("FilterDialogAllComboItem", GetCultureString("000111")) : ' "Alle Bedingungen erfüllen (UND)"
            .SetCustomizedString("FilterDialogAnyComboItem", GetCultureString("000112")) : ' "Mindestens eine Bedingung erfüllen (ODER)"
            .SetCustomizedString("FilterDialogApplyLabelText", GetCultureString("000113")) : ' "Filter ausführen, wenn:"
            .SetCustomizedString("FilterDialogCancelButtonText", GetCultureString("000114")) : ' "Abbrechen"
            .SetCustomizedString("FilterDialogConditionAddButtonText", GetCultureString("000115")) : ' "Bedingungs&ausdruck hinzufügen +"
            .SetCustomizedString("FilterDialogConditionDeleteButtonText", GetCultureString("000116")) : ' "&Löschen"
            .SetCustomizedString("FilterDialogDeleteButton_AccessibleDescription", GetCultureString("000117")) : ' "Bedingung löschen"
            .SetCustomizedString("FilterDialogOkButtonNoFiltersText", GetCultureString("000118")) : ' "Bedingungen löschen"
            .SetCustomizedString("FilterDialogOkButtonText", GetCultureString("000119")) : ' "OK"
            .SetCustomizedString("FilterDialogTitle", GetCultureString("000120")) : ' "Zeilen filtern..."
            .SetCustomizedString("RowFilterDialogBlanksItem", GetCultureString("000121")) : ' "(Leer)"
            .SetCustomizedString("RowFilterDialogDBNullItem", GetCultureString("000122")) : ' "(DBNull)"
            .SetCustomizedString("RowFilterDialogEmptyTextItem", GetCultureString("000123")) : ' "(Leerer Text)"
            .SetCustomizedString("RowFilterDropDown_Operator_Contains", GetCultureString("000124")) : ' "Enthält"
            .SetCustomizedString("RowFilterDropDown_Operator_DoesNotContain", GetCultureString("000125")) : ' "Enthält nicht"
            .SetCustomizedString("RowFilterDropDown_Operator_DoesNotEndWith", GetCultureString("000126")) : ' "Endet nicht mit"
            .SetCustomizedString("RowFilterDropDown_Operator_DoesNotMatch", GetCultureString("000127")) : ' "Keine Übereinstimmung für"
            .SetCustomizedString("RowFilterDropDown_Operator_DoesNotStartWith", GetCultureString("000128")) : ' "Beginnt nicht mit"
            .SetCustomizedString("RowFilterDropDown_Operator_EndsWith", GetCultureString("000129")) : ' "Endet mit"
            .SetCustomizedString("RowFilterDropDown_Operator_Equals", GetCultureString("000130")) : ' "Gleich"
            .SetCustomizedString("RowFilterDropDown_Operator_GreaterThan", GetCultureString("000131")) : ' "Größer als"
            .SetCustomizedString("RowFilterDropDown_Operator_GreaterThanOrEqualTo", GetCultureString("000132")) : ' "Größer oder gleich"
            .SetCustomizedString("RowFilterDropDown_Operator_LessThan", GetCultureString("000133")) : ' "Kleiner als"
            .SetCustomizedString("RowFilterDropDown_Operator_LessThanOrEqualTo", GetCultureString("000134")) : ' "Kleiner oder gleich"
            .SetCustomizedString("RowFilterDropDown_Operator_Like", GetCultureString("000135")) : ' "Is Like"
            .SetCustomizedString("RowFilterDropDown_Operator_Match", GetCultureString("000136")) : ' "Übereinstimmung für"
            .SetCustomizedString("RowFilterDropDown_Operator_NotEquals", GetCultureString("000137")) : ' "Ungleich"
            .SetCustomizedString("RowFilterDropDown_Operator_NotLike", GetCultureString("000138")) : ' "Is Not Like"
            .SetCustomizedString("RowFilterDropDown_Operator_StartsWith", GetCultureString("000139")) : ' "Beginnt mit"
            .SetCustomizedString("RowFilterDropDownAllItem", GetCultureString("000140")) : ' "Alle"
            .SetCustomizedString("RowFilterDropDownBlanksItem", GetCultureString("000141")) : ' "(Leer)"
            .SetCustomizedString("RowFilterDropDownCustomItem", GetCultureString("000142")) : ' "Benutzerdefiniert..."
            .SetCustomizedString("RowFilterDropDownEquals", GetCultureString("000143")) : ' "Gleich"
            .SetCustomizedString("RowFilterDropDownErrorsItem", GetCultureString("000144")) : ' "(Fehler)"
            .SetCustomizedString("RowFilterDropDownGreaterThan", GetCultureString("000145")) : ' "Größer als"
            .SetCustomizedString("RowFilterDropDownGreaterThanOrEqualTo", GetCultureString("000146")) : ' "Größer oder gleich"
            .SetCustomizedString("RowFilterDropDownLessThan", GetCultureString("000147")) : ' "Kleiner als"
            .SetCustomizedString("RowFilterDropDownLessThanOrEqualTo", GetCultureString("000148")) : ' "Kleiner oder gleich"
            .SetCustomizedString("RowFilterDropDownLike", GetCultureString("000135")) : ' "Is Like"
            .SetCustomizedString("RowFilterDropDownMatch", GetCultureString("000150")) : ' "Übereinstimmung für"
            .SetCustomizedString("RowFilterDropDownNonBlanksItem", GetCultureString("000151")) : ' "(Nicht leer)"
            .SetCustomizedString("RowFilterDropDownNonErrorsItem", GetCultureString("000152")) : ' "(Keine Fehler)"
            .SetCustomizedString("RowFilterDropDownNotEquals", GetCultureString("000153")) : ' "Ungleich"
            .SetCustomizedString("RowFilterLogicalOperator_And", GetCultureString("000154")) : ' "UND"
            .SetCustomizedString("RowFilterLogicalOperator_Or", GetCultureString("000155")) : ' "ODER"
            .SetCustomizedString("RowFilterPatternCaption", GetCultureString("000156")) : ' "Ungültiges Suchmuster"
            .SetCustomizedString("RowFilterPatternError", GetCultureString("000157")) : ' "Ungültige Syntax für den Filter (Suchmuster)"
            .SetCustomizedString("RowFilterPatternException", GetCultureString("000158"))
            .SetCustomizedString("RowFilterRegexError", GetCultureString("000159")) : ' "Ungültige Syntax für den regulären Ausdruck"
            .SetCustomizedString("RowFilterRegexErrorCaption", GetCultureString("000160")) : ' "Ungültiger Ausdruck"
            .SetCustomizedString("RowFilterRegexException", GetCultureString("000161"))
            .SetCustomizedString("SpecialFilterOperand_April", GetCultureString("000162")) : ' "April"
            .SetCustomizedString("SpecialFilterOperand_August", GetCultureString("000163")) : ' "August"
            .SetCustomizedString("SpecialFilterOperand_December", GetCultureString("000164")) : ' "Dezember"
            .SetCustomizedString("SpecialFilterOperand_February", GetCultureString("000165")) : ' "Februar"
            .SetCustomizedString("SpecialFilterOperand_January", GetCultureString("000166")) : ' "Januar"
            .SetCustomizedString("SpecialFilterOperand_July", GetCultureString("000167")) : ' "Juli"
            .SetCustomizedString("SpecialFilterOperand_June", GetCultureString("000168")) : ' "Juni"
            .SetCustomizedString("SpecialFilterOperand_LastMonth", GetCultureString("000169")) : ' "Letzter Monat"
            .SetCustomizedString("SpecialFilterOperand_LastQuarter", GetCultureString("000170")) : ' "Letztes Quartal"
            .SetCustomizedString("SpecialFilterOperand_LastWeek", GetCultureString("000171")) : ' "Vor einer Woche"
            .SetCustomizedString("SpecialFilterOperand_LastYear", GetCultureString("000172")) : ' "Letztes Jahr"
            .SetCustomizedString("SpecialFilterOperand_March", GetCultureString("000173")) : ' "März"
            .SetCustomizedString("SpecialFilterOperand_May", GetCultureString("000174")) : ' "Mai"
            .SetCustomizedString("SpecialFilterOperand_NextMonth", GetCultureString("000175")) : ' "Nächster Monat"
            .SetCustomizedString("SpecialFilterOperand_NextQuarter", GetCultureString("000176")) : ' "Nächstes Quartal"
            .SetCustomizedString("SpecialFilterOperand_NextWeek", GetCultureString("000177")) : ' "In einer Woche"
            .SetCustomizedString("SpecialFilterOperand_NextYear", GetCultureString("000178")) : ' "Nächstes Jahr"
            .SetCustomizedString("SpecialFilterOperand_November", GetCultureString("000179")) : ' "November"
            .SetCustomizedString("SpecialFilterOperand_October", GetCultureString("000180")) : ' "Oktober"
            .SetCustomizedString("SpecialFilterOperand_Quarter1", GetCultureString("000181")) : ' "Quartal 1"
            .SetCustomizedString("SpecialFilterOperand_Quarter2", GetCultureString("000182")) : ' "Quartal 2"
            .SetCustomizedString("SpecialFilterOperand_Quarter3", GetCultureString("000183")) : ' "Quartal 3"
            .SetCustomizedString("SpecialFilterOperand_Quarter4", GetCultureString("000184")) : ' "Quartal 4"
            .SetCustomizedString("SpecialFilterOperand_September", GetCultureString("000185")) : ' "September"
            .SetCustomizedString("SpecialFilterOperand_ThisMonth", GetCultureString("000186")) : ' "Dieser Monat"
            .SetCustomizedString("SpecialFilterOperand_ThisQuarter", GetCultureString("000187")) : ' "Dieses Quartal"
            .SetCustomizedString("SpecialFilterOperand_ThisWeek", GetCultureString("000188")) : ' "Aktuelle Woche"
            .SetCustomizedString("SpecialFilterOperand_ThisYear", GetCultureString("000189")) : ' "Dieses Jahr"
            .SetCustomizedString("SpecialFilterOperand_Today", GetCultureString("000190")) : ' "Heute"
            .SetCustomizedString("SpecialFilterOperand_Tomorrow", GetCultureString("000191")) : ' "Morgen"
            .SetCustomizedString("SpecialFilterOperand_YearToDate", GetCultureString("000192")) : ' "Year To Date"
            .SetCustomizedString("SpecialFilterOperand_Yesterday", GetCultureString("000193")) : ' "Gestern"
        End With

    End Sub

    ''' <summary>
    ''' Re-applies the add-in's theme color on every paint, so a theme change shows the next time
    ''' the form repaints.
    ''' </summary>
    Private Sub frmSelectcRMRecord_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If objOLAddinModule IsNot Nothing Then BackColor = objOLAddinModule.ThemeBackColor
    End Sub

    ''' <summary>
    ''' Reset saves settings and disposes the table; it does not run when the buttons merely hide
    ''' the form.
    ''' </summary>
    Private Sub frmSelectcRMRecord_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Reset()
    End Sub

    ''' <summary>
    ''' Collects printable keys into the search term; control characters such as Backspace and Enter
    ''' are skipped here and handled by KeyUp and the grid's KeyPress.
    ''' </summary>
    Private Sub frmSelectcRMRecord_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If Not Char.IsControl(e.KeyChar) Then

            'part of a searchterm has been typed
            Timer1.Enabled = False
            With lblSearch
                ' After a timer tick the buffer is empty, so the first new key replaces whatever
                ' the label still shows instead of appending to it: typing a, then b, pausing,
                ' then c leaves the label at c.
                If strCurrentSearchtext.Length = 0 Then
                    .Text = CStr(e.KeyChar)
                Else
                    .Text &= CStr(e.KeyChar)
                End If
            End With
            strCurrentSearchtext &= e.KeyChar
            Timer1.Enabled = True
        End If

    End Sub

    Private Sub frmSelectcRMRecord_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        ' Backspace removes the last buffered character; the shortened label text re-filters
        ' through lblSearch_TextChanged.
        If e.KeyCode = Keys.Back Then

            'delete part of a searchterm - decrement by one
            If strCurrentSearchtext.Length > 0 Then
                strCurrentSearchtext = strCurrentSearchtext.Substring(0, strCurrentSearchtext.Length - 1)
                lblSearch.Text = strCurrentSearchtext
            Else

                ' With an empty buffer, for example after the timer ended the term, Backspace
                ' drops the filter on the search column completely; the empty label set afterwards
                ' does not re-filter, because lblSearch_TextChanged ignores empty text.
                If strCurrentSearchField.Length > 0 Then
                    With grdRecords.DisplayLayout.Bands(0).ColumnFilters(strCurrentSearchField).FilterConditions
                        If .Count > 0 Then .Clear()
                    End With
                End If
                lblSearch.Text = ""
            End If

        End If

    End Sub

    ''' <summary>
    ''' Every change of the label text replaces the filter on the search column with one condition
    ''' built from the text and the chosen mode; the placeholder, the same culture string
    ''' Language_Changed puts in the label, is not treated as a term.
    ''' </summary>
    Private Sub lblSearch_TextChanged(sender As Object, e As System.EventArgs) Handles lblSearch.TextChanged

        'filter set
        If cmbSearchFields.SelectedIndex >= 0 Then
            If lblSearch.Text.Length > 0 AndAlso CStr(lblSearch.Text) <> GetCultureString("000107") Then  ' <suchtext>

                Dim intCurrentSearchMode As FilterComparisionOperator

                Try

                    ' Only the two indices filled by Language_Changed are mapped; with no mode
                    ' selected the operator keeps its default enum value.
                    Select Case cmbSearchMode.SelectedIndex
                        Case 0 'starts with
                            intCurrentSearchMode = FilterComparisionOperator.StartsWith
                        Case 1 'contains
                            intCurrentSearchMode = FilterComparisionOperator.Contains
                    End Select

                    ' Clearing first keeps exactly one condition on the column, so typing abc ends
                    ' with a single condition for abc rather than one per keystroke. Any
                    ' exception, for example when no column matches the field name, is swallowed.
                    With grdRecords.DisplayLayout.Bands(0).ColumnFilters(strCurrentSearchField).FilterConditions
                        .Clear()
                        .Add(intCurrentSearchMode, CStr(lblSearch.Text))
                    End With
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the filter from the old search column to the new one: clears the old column's
    ''' conditions, stores the new name, returns focus to the grid and re-applies the current label
    ''' text. Nothing happens while strCurrentSearchField is still empty, as when LoadData first
    ''' selects an index before setting the field itself.
    ''' </summary>
    Private Sub cmbSearchFields_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbSearchFields.SelectedIndexChanged

        If strCurrentSearchField.Length > 0 Then
            With grdRecords.DisplayLayout.Bands(0).ColumnFilters(strCurrentSearchField).FilterConditions
                If .Count > 0 Then .Clear()
            End With

            If cmbSearchFields.SelectedIndex >= 0 Then
                strCurrentSearchField = cmbSearchFields.SelectedItem.ToString
            Else
                strCurrentSearchField = ""
            End If

            grdRecords.Focus()

            lblSearch_TextChanged(lblSearch, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Re-applies the current term with the new mode; switching from StartsWith to Contains widens
    ''' what the same term matches.
    ''' </summary>
    Private Sub cmbSearchMode_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbSearchMode.SelectedIndexChanged
        grdRecords.Focus()
        lblSearch_TextChanged(lblSearch, New EventArgs)
    End Sub

    ''' <summary>
    ''' Ends the current search term after a typing pause. If the term's filter left no visible
    ''' rows, the filter is removed and the label returns to its placeholder, so a mistyped term
    ''' does not leave an empty list.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick

        'suchtext zurücksetzen
        strCurrentSearchtext = ""

        With grdRecords
            If .DisplayLayout.Bands(0).ColumnFilters(strCurrentSearchField).FilterConditions.Count > 0 Then
                If .Rows.FilteredInRowCount = 0 Then
                    .DisplayLayout.Bands(0).ColumnFilters(strCurrentSearchField).FilterConditions.Clear()
                    Me.lblSearch.Text = GetCultureString("000107")
                End If
            End If
        End With

        ' In silent mode the timer fires once and stays off; otherwise it keeps ticking until the
        ' next keystroke restarts it.
        If bolSilentMode Then Timer1.Enabled = False

    End Sub

    Private Sub grdRecords_AfterRowFilterChanged(sender As System.Object, e As Infragistics.Win.UltraWinGrid.AfterRowFilterChangedEventArgs) Handles grdRecords.AfterRowFilterChanged

        ' Keeps the caption's record count in step with every filter change; the custom format
        ' groups digits with the current culture's separator, so 1234 rows show as 1,234 in an
        ' English culture, followed by the literal word.
        Me.Text = strTitle & "             (" & grdRecords.DisplayLayout.Rows.FilteredInRowCount.ToString("#,## 'Datensätze'") & ")"

    End Sub


    ''' <summary>
    ''' Only the checkbox column that SetDisplayFormat adds in multi-select mode, found by its
    ''' localized caption, may be edited; every other cell stays read-only.
    ''' </summary>
    Private Sub grdRecords_BeforeEnterEditMode(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles grdRecords.BeforeEnterEditMode

        'allow only the selected cell
        If grdRecords.ActiveCell.Column.Header.Caption <> GetCultureString("000149") Then e.Cancel = True ' <> "Ausgewählt"

    End Sub

    ''' <summary>
    ''' Enter confirms the dialog; in multi-select mode it first ticks the active row, so the result
    ''' holds at least that row together with any rows ticked earlier.
    ''' </summary>
    Private Sub grdRecords_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles grdRecords.KeyPress

        Select Case (e.KeyChar)

            Case Chr(Keys.Enter)

                'select row via enter
                If MultiSelect = True AndAlso grdRecords.ActiveRow IsNot Nothing Then
                    grdRecords.ActiveRow.Cells("Selected").Value = True
                End If
                Button1_Click(Nothing, New EventArgs)


        End Select

    End Sub

    ''' <summary>
    ''' Double-click behaves like Enter: tick the active row when multi-selecting, then confirm.
    ''' </summary>
    Private Sub grdRecords_DoubleClick(sender As Object, e As EventArgs) Handles grdRecords.DoubleClick

        If MultiSelect = True AndAlso grdRecords.ActiveRow IsNot Nothing Then grdRecords.ActiveRow.Cells("Selected").Value = True

        Button1_Click(Nothing, New EventArgs)

    End Sub


    ''' <summary>
    ''' Runs the select command, falls back to the select-all command when nothing matches, and
    ''' passes the loaded table to the DataTable overload, which binds and shows it. A failed or
    ''' empty load ends with a message, unless suppressed, and the form hidden.
    ''' </summary>
    Public Sub LoadData(SearchRange As String, SelectCommand As String, SelectAllCommand As String, HiddenColumns As List(Of String), Optional Title As String = "", Optional AutoSelectFirstEntry As Boolean = False)

        Dim strError As String = String.Empty

        ' The trimmed commands are kept for chkShowAll to reload with later.
        strSelectCommand = SelectCommand.Trim
        strSelectAllCommand = SelectAllCommand.Trim

        ' Keeps chkShowAll_CheckedChanged from reloading when the fallback below ticks the
        ' checkbox.
        bolLoading = True
        Try

            ' A previous table is disposed before creating the new one, since the form can be
            ' loaded more than once.
            If objTable IsNot Nothing Then objTable.Dispose() : objTable = Nothing
            objTable = New clsSQL_Table(objConnector.objDb, SelectCommand, "Records")

            With objTable

                If .Load(LoadOption.OverwriteChanges) = True Then

                    'first check if we have results. if not, try to load everything
                    If .RowCount = 0 And Not AutoSelectFirstEntry Then

                        .Command_Select = SelectAllCommand
                        .Load(LoadOption.OverwriteChanges)
                        chkShowAll.Checked = True
                        ' Marking the result as all records stops the DataTable overload's silent
                        ' single-row pick from choosing a record the filtered command never
                        ' returned.
                        bolIsAllRecords = True

                    End If

                    If .RowCount > 0 Then
                        ' The table stays owned by objTable; the overload binds it to the grid
                        ' without taking ownership.
                        LoadData(SearchRange, objTable.Table, strSelectAllCommand, HiddenColumns, Title, AutoSelectFirstEntry)
                    Else
                        strError = GetCultureString("000194") ' "Es wurden keine Datensätze gefunden, die Ihren Suchkriterien entsprechen."
                    End If
                Else
                    strError = GetCultureString("000196") ' "Unbekannter Fehler beim Laden der Datensätze. Bitte versuchen Sie es erneut!"
                End If

            End With


        Catch exL As Exception
            strError = GetCultureString("000195") & " " & exL.Message ' "Beim Laden der Datensätze ist ein Fehler aufgetreten:"
            objLogger.Write(exL, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        'inform user
        If strError.Length > 0 Then
            ' Silent and auto-select callers get no message box; the form is hidden either way.
            If bolSilentMode = False And AutoSelectFirstEntry = False Then MyMsgBox(strError, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
            Me.Hide()
        End If

        bolLoading = False
    End Sub

    ''' <summary>
    ''' True only while the command-based LoadData runs; read only by chkShowAll_CheckedChanged.
    ''' </summary>
    Private bolLoading As Boolean = False

    ''' <summary>
    ''' Binds an already loaded table and decides the outcome: immediate selection for
    ''' AutoSelectFirstEntry or for a silent single row, otherwise a formatted grid is left for the
    ''' user. DialogResult is reset first so a result from an earlier call does not carry over.
    ''' </summary>
    Public Sub LoadData(SearchRange As String, DataTable As DataTable, SelectAllCommand As String, HiddenColumns As List(Of String), Optional Title As String = "", Optional AutoSelectFirstEntry As Boolean = False)

        Dim ok As Boolean = False
        Dim strError As String = String.Empty

        DialogResult = DialogResult.None

        Me.strCurrentRange = SearchRange
        strSelectAllCommand = SelectAllCommand.Trim
        lstHiddenColumns = HiddenColumns

        ' Restores the window position that Reset saved for the same range.
        objConnector.Settings.Form_SetPosition(Me, "_" & strCurrentRange)

        grdRecords.DataSource = Nothing
        If Title.Length > 0 Then strTitle = Title
        Me.Text = strTitle
        Button3.Visible = bolAllowSkip
        ' The checkbox is offered only when there is a select-all command to switch to.
        chkShowAll.Visible = strSelectAllCommand.Trim.Length > 0


        If DataTable IsNot Nothing AndAlso DataTable.Rows.Count > 0 Then

            'bind data to grid
            Try
                grdRecords.DataSource = DataTable

                DataFound = True
                ok = True
            Catch exL As Exception
                strError = GetCultureString("000195") & " " & exL.Message ' "Beim Laden der Datensätze ist ein Fehler aufgetreten:"
                objLogger.Write(exL, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try

            If ok = True Then

                ' Auto-select returns the first grid row as OK without formatting, sorting or
                ' showing the list.
                If AutoSelectFirstEntry Then
                    SelectedRecord = grdRecords.Rows(0)
                    DialogResult = DialogResult.OK
                    Me.Hide()
                    Exit Sub

                ElseIf DataTable.Rows.Count = 1 AndAlso bolSilentMode AndAlso bolIsAllRecords = False Then

                    With grdRecords
                        ' Same choice as Button1_Click: the first row of the scroll region if
                        ' exactly one row passes the filters, else row 0 if the grid holds one
                        ' row.
                        If .Rows.FilteredInRowCount = 1 Then
                            .ActiveRow = .ActiveRowScrollRegion.FirstRow
                        ElseIf .Rows.Count = 1 OrElse .DisplayLayout.Rows.Count = 1 Then
                            .ActiveRow = .Rows(0)
                        End If

                        If .ActiveRow IsNot Nothing Then SelectedRecord = .ActiveRow

                    End With

                    DialogResult = DialogResult.OK
                    Me.Hide()
                    Exit Sub
                Else

                    'format
                    SetDisplayFormat()

                    'restore last sort options
                    With grdRecords

                        ' Reads the string Reset writes, such as Name;a|City;b; each entry sets
                        ' that column's SortIndicator, and an entry whose column is missing or
                        ' malformed is skipped by the inner Try without stopping the rest.
                        Dim strLastSortOptions As String = objConnector.Settings.LastSortOptions(Me.strCurrentRange)
                        If strLastSortOptions.Length > 0 Then
                            Try
                                For Each col As String In strLastSortOptions.Split("|"c)

                                    Try
                                        Dim arr() As String = col.Split(";"c)
                                        .DisplayLayout.Bands(0).Columns(arr(0)).SortIndicator = CInt(Val(arr(1)))

                                    Catch ex As Exception

                                    End Try
                                Next
                            Catch ex As Exception

                            End Try
                        End If

                        'hightlight the desired recordID
                        If LastSID.Equals(Guid.Empty) = False And LastSIDField.Length > 0 Then
                            ' Activates the first row whose LastSIDField text equals LastSID
                            ' ignoring case, and preselects it as SelectedRecord.
                            For Each row As UltraGridRow In .Rows
                                If row.Cells(LastSIDField).Value.ToString.ToLower = LastSID.ToString.ToLower Then
                                    .ActiveRow = row
                                    SelectedRecord = .ActiveRow
                                    Exit For
                                End If
                            Next
                        End If

                    End With

                    'restore last searchfield options
                    With cmbSearchFields
                        If .Items.Count > 0 Then
                            'since we're about to restore(!) a previous setting, index won't be changed

                            Dim strSearchField As String = objConnector.Settings.LastSearchField(Me.strCurrentRange)
                            ' The stored field is selected only if the combo still lists it;
                            ' otherwise the first field is used, and strCurrentSearchField is then
                            ' taken from the actual selection.
                            If strSearchField.Length > 0 AndAlso .Items.Contains(strSearchField) Then
                                .SelectedIndex = .Items.IndexOf(strSearchField)
                            End If
                            If .SelectedIndex < 0 Then .SelectedIndex = 0 'if setting wasn't found or whatever...
                            strCurrentSearchField = .SelectedItem.ToString

                        End If
                    End With
                    ' The stored mode must be a valid index of the two-item mode list, or -1.
                    With cmbSearchMode
                        If .Items.Count > 0 Then
                            'since we're about to restore(!) a previous setting, index won't be changed
                            .SelectedIndex = objConnector.Settings.LastSearchMode(Me.strCurrentRange)
                        End If
                    End With

                End If
            Else

                If strError.Length = 0 Then strError = GetCultureString("000196") ' "Unbekannter Fehler beim Laden der Datensätze. Bitte versuchen Sie es erneut!"
            End If
        Else

            '"Es wurden keine Datensätze gefunden, die Ihren Suchkriterien übereinstimmen."
            strError = GetCultureString("000194")
        End If

        'inform user
        If strError.Length > 0 Then
            If bolSilentMode = False And AutoSelectFirstEntry = False Then MyMsgBox(strError, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
            Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' Read by LoadData to show or hide Button3, so it must be set before LoadData.
    ''' </summary>
    Public Property AllowSkip As Boolean
        Get
            Return bolAllowSkip
        End Get
        Set(value As Boolean)
            bolAllowSkip = value
        End Set
    End Property

    ''' <summary>
    ''' Read by both LoadData overloads and Timer1_Tick; set it before LoadData for the silent
    ''' single-row pick to apply.
    ''' </summary>
    Public Property SilentMode As Boolean
        Get
            Return bolSilentMode
        End Get
        Set(value As Boolean)
            bolSilentMode = value
        End Set
    End Property

    ''' <summary>
    ''' Row count of the table loaded by the command-based LoadData or by chkShowAll; objTable is
    ''' Nothing before the first such load and after Reset.
    ''' </summary>
    Public ReadOnly Property RowCount As Integer
        Get
            Return objTable.RowCount
        End Get
    End Property

    ''' <summary>
    ''' Cancel clears both selection results and hides the form, leaving the caller to read
    ''' DialogResult.Cancel.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click

        If SelectedRecords IsNot Nothing Then
            SelectedRecords.Clear()
        End If
        SelectedRecord = Nothing
        DialogResult = DialogResult.Cancel
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Confirms the selection and hides the form with DialogResult OK, even if no row ended up
    ''' selected.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        With grdRecords

            If MultiSelect = True Then

                'multiple records selected

                For intIndex As Integer = 0 To .Rows.Count - 1
                    ' Appends every grid row whose Selected cell is ticked, in grid row order, to
                    ' the list SetDisplayFormat created.
                    If .Rows(intIndex).Cells("Selected").Value = True Then
                        SelectedRecords.Add(.Rows(intIndex))
                    End If
                Next
            Else

                With grdRecords

                    'single record selected
                    If .Rows.FilteredInRowCount = 1 Then
                        .ActiveRow = .ActiveRowScrollRegion.FirstRow
                    ElseIf .Rows.Count = 1 OrElse .DisplayLayout.Rows.Count = 1 Then
                        .ActiveRow = .Rows(0)
                    End If

                    If .ActiveRow IsNot Nothing Then

                        SelectedRecord = .ActiveRow

                        If LastSIDField.Length > 0 Then
                            ' Stores the chosen row's key so the next LoadData with the same
                            ' LastSIDField reactivates it; the cell value is converted to Guid
                            ' implicitly.
                            Me.LastSID = SelectedRecord.Cells(LastSIDField).Value

                        End If

                    Else
                        SelectedRecord = Nothing
                    End If
                End With
            End If
        End With

        DialogResult = DialogResult.OK


        Me.Hide()

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        'skip

        If SelectedRecords IsNot Nothing Then
            ' Skip also clears LastSID so the next load preselects nothing, and returns
            ' DialogResult.Ignore so the caller can tell skip from cancel.
            SelectedRecords.Clear()
        End If
        SelectedRecord = Nothing
        LastSID = Guid.Empty
        DialogResult = DialogResult.Ignore
        Me.Hide()
    End Sub

    Private Sub chkShowAll_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkShowAll.CheckedChanged

        ' Switches the grid between the filtered and the full command and reloads from the
        ' database; skipped while LoadData itself ticks the box during its fallback.
        If bolLoading = False Then

            Cursor = Cursors.WaitCursor

            Dim strError As String = String.Empty
            Dim strSQL As String = String.Empty

            With grdRecords

                ' The grid is unbound before the old table is disposed, so it never shows a
                ' disposed table.
                .DataSource = Nothing
                .SuspendLayout()

                If chkShowAll.Checked Then
                    bolIsAllRecords = True
                    strSQL = strSelectAllCommand
                Else
                    bolIsAllRecords = False
                    strSQL = strSelectCommand
                End If

                Try
                    If objTable IsNot Nothing Then objTable.Dispose() : objTable = Nothing
                    objTable = New clsSQL_Table(objConnector.objDb, strSQL, "Records")
                    With objTable
                        'first check
                        If .Load(LoadOption.OverwriteChanges) Then
                            grdRecords.DataSource = .Table
                            ' SetDisplayFormat runs again for the new table, rebuilding hidden
                            ' columns, captions, search fields, the multi-select column and the
                            ' completion filter.
                            SetDisplayFormat()
                        Else
                            strError = GetCultureString("000194")  ' "Es wurden keine Datensätze gefunden, die Ihren Suchkriterien entsprechen."
                        End If

                    End With
                Catch exL As Exception
                    strError = GetCultureString("000195") & " " & exL.Message ' "Beim Laden der Datensätze ist ein Fehler aufgetreten:"
                    objLogger.Write(exL, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
                .ResumeLayout()
            End With

            Cursor = Cursors.Default

            'inform user
            If strError.Length > 0 Then
                MyMsgBox(strError, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Prepares the bound grid: hides columns, turns field names into display captions, fills the
    ''' search field list, adds the multi-select column, applies the completion filter and updates
    ''' the caption count. It requires lstHiddenColumns to be set, which LoadData does.
    ''' </summary>
    Private Sub SetDisplayFormat()

        With grdRecords
            If lstHiddenColumns.Count > 0 Then
                For Each strColumn As String In lstHiddenColumns
                    .DisplayLayout.Bands(0).Columns(strColumn).Hidden = True
                Next
            End If

            'aus dem feldnamen einen anzeigenamen machen
            'und nur unversteckte in die suchfeldliste übernehmen

            With .DisplayLayout.Bands(0).Columns.GetEnumerator

                Do While .MoveNext

                    With CType(.Current, UltraGridColumn)

                        If .Hidden = False Then

                            ' ProperCase capitalizes the first letter of each word and lowers the
                            ' rest, so order date becomes Order Date; the search list holds these
                            ' captions, and the Contains check keeps repeated runs from adding
                            ' duplicates.
                            .Header.Caption = StrConv(.Header.Caption, VbStrConv.ProperCase)
                            If Not cmbSearchFields.Items.Contains(.Header.Caption) Then cmbSearchFields.Items.Add(.Header.Caption)

                            'performance reasons
                            If grdRecords.DisplayLayout.Rows.FilteredInRowCount < 10000 Then
                                ' Auto-sizing runs only while fewer than 10000 rows pass the
                                ' filter, so large results load faster; columns of larger results
                                ' keep their current widths.
                                .PerformAutoResize(PerformAutoSizeType.VisibleRows)
                            End If
                        End If

                    End With

                Loop

            End With
        End With

        If MultiSelect = True Then

            'add a select column to the datatable!
            SelectedRecords = New List(Of UltraGridRow)
            ' An unbound boolean column at position 0 gives each row a checkbox;
            ' BeforeEnterEditMode lets only this column be edited, and Button1_Click reads it by
            ' key.
            With grdRecords.DisplayLayout.Bands(0).Columns.Insert(0, "Selected")
                .Header.Caption = GetCultureString("000149") ' "Ausgewählt"
                .DataType = GetType(Boolean)
            End With
        End If

        If CompleteColName.Length > 0 Then

            With grdRecords

                Dim intDebug1 As Integer = .DisplayLayout.Rows.FilteredInRowCount

                .DisplayLayout.Bands(0).Columns(CompleteColName).Style = ColumnStyle.CheckBox
                'filter completeflag to show only activities that are NOT completed
                .DisplayLayout.Bands(0).ColumnFilters(CompleteColName).FilterConditions.Add(New FilterCondition(FilterComparisionOperator.Equals, False))

                intDebug1 = .DisplayLayout.Rows.FilteredInRowCount

                ' If the completion filter hides every row, it is removed again so the user sees
                ' all records rather than an empty grid.
                If .DisplayLayout.Rows.FilteredInRowCount = 0 Then
                    .DisplayLayout.Bands(0).ColumnFilters(CompleteColName).FilterConditions.Clear()
                    intDebug1 = .DisplayLayout.Rows.FilteredInRowCount
                End If
            End With
        End If

        ' Shows the title with the number of rows left after the completion filter; later filter
        ' changes update it through AfterRowFilterChanged.
        Me.Text = strTitle & "             (" & grdRecords.DisplayLayout.Rows.FilteredInRowCount.ToString("#,## 'Datensätze'") & ")"

    End Sub

End Class
