Imports System.Data.SqlClient

''' <summary>
''' Kommunikationsverlauf einer Mail aus dem cRM: die Kommunikationsdatensätze der abgelegten Mail
''' (Benutzereigenschaften "cRMSID...") und alle Datensätze ihrer Kontakte. Kontakte sind die
''' Personen und Firmen dieser Datensätze und die, deren Mail-Adresse Absender oder Empfänger der
''' Mail ist. Ein Doppelklick öffnet den Datensatz im cRM.
''' </summary>
Public Class frmJournal

    ''' <summary>
    ''' Die Mail, deren Verlauf angezeigt wird (vor dem Anzeigen zu setzen)
    ''' </summary>
    Public objMail As Outlook.MailItem = Nothing

    ''' <summary>
    ''' Holds the trimmed values of the mail's "cRMSID..." user properties. LoadJournal refills it
    ''' on every load, uses it in both queries and compares every result row against it to set the
    ''' hidden "Mail" flag that makes a row bold.
    ''' </summary>
    Private lstMailSIDs As New List(Of String)

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Language_Changed is called once right away so the captions are set before the form is
        ' shown. The handler is removed again in FormClosed, so the module-level event stops
        ' calling into a closed form.
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        Language_Changed()
    End Sub

    Private Sub Language_Changed()
        Me.Text = GetCultureString("001075")
        btnClose.Text = GetCultureString("000119")
    End Sub

    ''' <summary>
    ''' The position is restored under the same key "" that FormClosed uses to save it. Any
    ''' exception from LoadJournal is logged and not shown, so the form still opens, with the grid
    ''' in whatever state loading had reached.
    ''' </summary>
    Private Sub frmJournal_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing Then objConnector.Settings.Form_SetPosition(Me, "")
        Me.Cursor = Cursors.WaitCursor
        Try
            LoadJournal()
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub frmJournal_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        ' objMail is released here, so a reused instance needs a new mail set before it is shown
        ' again.
        If objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing Then objConnector.Settings.Form_SavePosition(Me, "")
        objMail = Nothing
    End Sub

    Private Sub btnClose_Click(sender As Object, e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#Region "Data"

    ''' <summary>
    ''' Liest die Datensätze und füllt die Liste, neueste zuerst.
    ''' </summary>
    Private Sub LoadJournal()
        ' Person and company SIDs come from two sources, the mail's stored records and the address
        ' lookups. AddDistinct keeps each SID only once, ignoring case.
        Dim lstPersons As New List(Of String)
        Dim lstCompanies As New List(Of String)
        Dim dtView As New DataTable

        ' The grid binds to these column names. "SID" and "Mail" are hidden after binding, the
        ' cell formatting reads "Mail" and the double-click reads "SID", so renaming a column
        ' breaks those places.
        With dtView.Columns
            .Add("Datum", GetType(Date))
            .Add("Art", GetType(String))
            .Add("Betreff", GetType(String))
            .Add("Kontakt", GetType(String))
            .Add("Mitarbeiter", GetType(String))
            .Add("SID", GetType(String))
            .Add("Mail", GetType(Boolean))
        End With

        ' The list is cleared before the early return, so SIDs from an earlier mail can never mark
        ' rows of this one.
        lstMailSIDs.Clear()
        ' Without a mail or a database the grid still gets the empty table, so its columns exist.
        If objMail Is Nothing OrElse objConnector Is Nothing OrElse objConnector.objDb Is Nothing Then
            grdJournal.DataSource = dtView
            Return
        End If

        lblInfo.Text = IsNullOrNothing(objMail.Subject, "").ToString

        ' SIDs der abgelegten Mail
        For intProp As Integer = 1 To objMail.UserProperties.Count
            ' Outlook collections start at 1. A property that can't be read is skipped and does
            ' not end the loop.
            Try
                Dim objProp As Outlook.UserProperty = objMail.UserProperties.Item(intProp)
                ' Every property whose name starts with "cRMSID" counts, so "cRMSID" and "cRMSID2"
                ' are both taken. Empty values are ignored.
                If objProp.Name.StartsWith("cRMSID") AndAlso IsNullOrNothing(objProp.Value, "").ToString.Trim.Length > 0 Then
                    lstMailSIDs.Add(objProp.Value.ToString.Trim)
                End If
            Catch
            End Try
        Next

        With objConnector.Settings
            ' Kontakte der abgelegten Datensätze
            If lstMailSIDs.Count > 0 Then
                Dim lstParams As New List(Of SqlParameter)
                ' The query reads the person and company SID of each stored record. It has one
                ' parameter per SID (@m0, @m1 ...). An unconfigured column comes back as NULL and
                ' then turns into an empty string, which AddDistinct drops.
                Dim strSQL As String = "SELECT " & FieldOrNull("k", .KOMM_SID_Pers) & " AS [SID_P], " & FieldOrNull("k", .KOMM_SID_Firma) & " AS [SID_C]" & vbNewLine &
                                       "  FROM " & ToTableBracket(.Table_KOMMUNIKATION) & " k" & vbNewLine &
                                       " WHERE (k." & ToFieldBracket(.KOMM_SID) & " IN (" & AddParams(lstParams, "m", lstMailSIDs, .Table_KOMMUNIKATION, .KOMM_SID) & "))"
                Dim dtContacts As DataTable = GetDataTable(strSQL, lstParams.ToArray)
                If dtContacts IsNot Nothing Then
                    For Each dr As DataRow In dtContacts.Rows
                        AddDistinct(lstPersons, dr("SID_P"))
                        AddDistinct(lstCompanies, dr("SID_C"))
                    Next
                End If
            End If

            ' Kontakte nach den Mail-Adressen von Absender und Empfängern
            Dim lstAddresses As List(Of String) = GetMailAddresses()
            ' Guards against an empty IN () list, which would be invalid SQL.
            If lstAddresses.Count > 0 Then
                ' Both the mail column and the SID column must be configured. LOWER on the column
                ' matches the lower-case addresses from GetMailAddresses, whatever case is stored
                ' in the database.
                If .PERS_Mail.Length > 0 AndAlso .PERS_SID.Length > 0 Then
                    Dim lstParams As New List(Of SqlParameter)
                    Dim dtFound As DataTable = GetDataTable("SELECT " & ToFieldBracket(.PERS_SID) & " FROM " & ToTableBracket(.Table_PERSONEN) &
                                                            " WHERE (LOWER(" & ToFieldBracket(.PERS_Mail) & ") IN (" & AddParams(lstParams, "a", lstAddresses, "", "") & "))", lstParams.ToArray)
                    If dtFound IsNot Nothing Then
                        For Each dr As DataRow In dtFound.Rows
                            AddDistinct(lstPersons, dr(0))
                        Next
                    End If
                End If
                ' Same lookup for companies. It uses its own parameter list, so the prefix "a" can
                ' be reused without name clashes.
                If .FIRM_Mail.Length > 0 AndAlso .FIRM_SID.Length > 0 Then
                    Dim lstParams As New List(Of SqlParameter)
                    Dim dtFound As DataTable = GetDataTable("SELECT " & ToFieldBracket(.FIRM_SID) & " FROM " & ToTableBracket(.Table_FIRMEN) &
                                                            " WHERE (LOWER(" & ToFieldBracket(.FIRM_Mail) & ") IN (" & AddParams(lstParams, "a", lstAddresses, "", "") & "))", lstParams.ToArray)
                    If dtFound IsNot Nothing Then
                        For Each dr As DataRow In dtFound.Rows
                            AddDistinct(lstCompanies, dr(0))
                        Next
                    End If
                End If
            End If

            ' Nothing was found to search by: the label gets a note and the grid stays empty, so
            ' no query with an empty WHERE is sent.
            If lstMailSIDs.Count + lstPersons.Count + lstCompanies.Count = 0 Then
                lblInfo.Text &= " - keine Kontakte im cRM gefunden"
                grdJournal.DataSource = dtView
                Return
            End If

            ' Alle Kommunikationsdatensätze der Mail und ihrer Kontakte
            Dim lstWhere As New List(Of String)
            Dim lstQueryParams As New List(Of SqlParameter)
            ' Each condition is added only for a list that has entries and, for contacts, a
            ' configured link column. The prefixes m, p and c keep the names in the shared
            ' parameter list unique (@m0, @p0, @c0). The conditions are joined with OR.
            If lstMailSIDs.Count > 0 Then lstWhere.Add("(k." & ToFieldBracket(.KOMM_SID) & " IN (" & AddParams(lstQueryParams, "m", lstMailSIDs, .Table_KOMMUNIKATION, .KOMM_SID) & "))")
            If lstPersons.Count > 0 AndAlso .KOMM_SID_Pers.Length > 0 Then lstWhere.Add("(k." & ToFieldBracket(.KOMM_SID_Pers) & " IN (" & AddParams(lstQueryParams, "p", lstPersons, .Table_KOMMUNIKATION, .KOMM_SID_Pers) & "))")
            If lstCompanies.Count > 0 AndAlso .KOMM_SID_Firma.Length > 0 Then lstWhere.Add("(k." & ToFieldBracket(.KOMM_SID_Firma) & " IN (" & AddParams(lstQueryParams, "c", lstCompanies, .Table_KOMMUNIKATION, .KOMM_SID_Firma) & "))")
            ' This case occurs, for example, when only persons were found but the person link
            ' column of the communication table is not configured.
            If lstWhere.Count = 0 Then
                grdJournal.DataSource = dtView
                Return
            End If

            ' Sorting and the date column use the start field; the creation date is used only when
            ' no start field is configured.
            Dim strDateField As String = IIf(.KOMM_Beginn.Length > 0, .KOMM_Beginn, .KOMM_ErfDat).ToString
            ' LEFT JOINs keep records that have no person, company or employee. The aliases k, p,
            ' f and m must match the ones passed to FieldOrNull. ORDER BY 2 sorts by the second
            ' column, DATUM, descending, so the newest record comes first.
            Dim strQuery As String = "SELECT k." & ToFieldBracket(.KOMM_SID) & " AS [SID]" & vbNewLine &
                                     "     , " & FieldOrNull("k", strDateField) & " AS [DATUM]" & vbNewLine &
                                     "     , " & FieldOrNull("k", .KOMM_Typ) & " AS [TYP]" & vbNewLine &
                                     "     , " & FieldOrNull("k", .KOMM_Betreff) & " AS [BETREFF]" & vbNewLine &
                                     "     , " & FieldOrNull("p", .PERS_Vorname) & " AS [VORNAME]" & vbNewLine &
                                     "     , " & FieldOrNull("p", .PERS_Name) & " AS [NAME]" & vbNewLine &
                                     "     , " & FieldOrNull("f", .FIRM_Firma1) & " AS [FIRMA]" & vbNewLine &
                                     "     , " & FieldOrNull("m", .EMP_UserName) & " AS [MITARBEITER]" & vbNewLine &
                                     "  FROM " & ToTableBracket(.Table_KOMMUNIKATION) & " k" & vbNewLine &
                                     "  LEFT JOIN " & ToTableBracket(.Table_PERSONEN) & " p ON p." & ToFieldBracket(.PERS_SID) & " = k." & ToFieldBracket(.KOMM_SID_Pers) & vbNewLine &
                                     "  LEFT JOIN " & ToTableBracket(.Table_FIRMEN) & " f ON f." & ToFieldBracket(.FIRM_SID) & " = k." & ToFieldBracket(.KOMM_SID_Firma) & vbNewLine &
                                     "  LEFT JOIN " & ToTableBracket(.Table_EMP) & " m ON m." & ToFieldBracket(GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp)) & " = k." & ToFieldBracket(.KOMM_REL_Emp) & vbNewLine &
                                     " WHERE " & String.Join(vbNewLine & "    OR ", lstWhere) & vbNewLine &
                                     " ORDER BY 2 DESC"

            Dim dtRecords As DataTable = GetDataTable(strQuery, lstQueryParams.ToArray)
            If dtRecords IsNot Nothing Then
                For Each dr As DataRow In dtRecords.Rows
                    Dim strSID As String = IsNullOrNothing(dr("SID"), "").ToString.Trim
                    ' Trimming the joined string removes the gap left by a missing first name.
                    ' With a company the result becomes "Anna Meier (Firma)", or just "Firma" when
                    ' there is no name.
                    Dim strContact As String = (IsNullOrNothing(dr("VORNAME"), "").ToString.Trim & " " & IsNullOrNothing(dr("NAME"), "").ToString.Trim).Trim
                    Dim strCompany As String = IsNullOrNothing(dr("FIRMA"), "").ToString.Trim
                    If strCompany.Length > 0 Then strContact = IIf(strContact.Length > 0, strContact & " (" & strCompany & ")", strCompany).ToString
                    Dim objDate As Object = DBNull.Value
                    ' Values that are not dates become DBNull, which the Date column accepts; such
                    ' rows are shown with an empty date cell.
                    If IsDate(dr("DATUM")) Then objDate = CDate(dr("DATUM"))
                    ' The last value is the "Mail" flag. It is true when this SID equals one of
                    ' the mail's SIDs, ignoring case and surrounding braces, so "{AB12}" matches
                    ' "ab12".
                    dtView.Rows.Add(objDate,
                                    GetTypeName(IsNullOrNothing(dr("TYP"), "").ToString.Trim),
                                    IsNullOrNothing(dr("BETREFF"), "").ToString.Trim,
                                    strContact,
                                    IsNullOrNothing(dr("MITARBEITER"), "").ToString.Trim,
                                    strSID,
                                    lstMailSIDs.Exists(Function(s) String.Compare(s.Trim("{"c, "}"c), strSID.Trim("{"c, "}"c), True) = 0))
                Next
            End If
        End With

        grdJournal.DataSource = dtView
        ' The columns only exist after the DataSource has been set, so hiding and formatting have
        ' to come after binding.
        For Each strHidden As String In {"SID", "Mail"}
            If grdJournal.Columns.Contains(strHidden) Then grdJournal.Columns(strHidden).Visible = False
        Next
        If grdJournal.Columns.Contains("Datum") Then grdJournal.Columns("Datum").DefaultCellStyle.Format = "dd.MM.yyyy"
        ' The row count is appended to the subject, for example "Angebot (12)".
        lblInfo.Text &= " (" & dtView.Rows.Count.ToString & ")"
    End Sub

    ''' <summary>
    ''' Absender- und Empfängeradressen der Mail (klein geschrieben, ohne doppelte)
    ''' </summary>
    Private Function GetMailAddresses() As List(Of String)
        ' There are two ways to read addresses, chosen by whether objCDO exists. If reading fails
        ' partway, the addresses collected so far are kept and the error is logged.
        Dim lstResult As New List(Of String)
        Try
            If objCDO IsNot Nothing Then
                Dim objItem As Object = objMail
                ' The Using block disposes the clsMailItem wrapper even when reading its addresses
                ' throws.
                Using objMailInfo As New clsMailItem(objItem)
                    AddDistinct(lstResult, objMailInfo.SenderAddress.ToLower)
                    If objMailInfo.Recipients IsNot Nothing Then
                        For Each strAddress As String In objMailInfo.Recipients
                            AddDistinct(lstResult, strAddress.ToLower)
                        Next
                    End If
                End Using
            Else
                AddDistinct(lstResult, IsNullOrNothing(objMail.SenderEmailAddress, "").ToString.ToLower)
                For intRecip As Integer = 1 To objMail.Recipients.Count
                    AddDistinct(lstResult, IsNullOrNothing(objMail.Recipients.Item(intRecip).Address, "").ToString.ToLower)
                Next
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        ' Only entries containing "@" are kept, so empty strings and addresses not in that form
        ' never reach the lookups.
        lstResult.RemoveAll(Function(s) Not s.Contains("@"))
        Return lstResult
    End Function

#End Region

#Region "Private Helper"

    ''' <summary>
    ''' "alias.[Feld]" oder NULL, wenn das Feld nicht konfiguriert ist
    ''' </summary>
    Private Function FieldOrNull(ByVal TableAlias As String, ByVal FieldName As String) As String
        ' A blank or missing field name gives the literal NULL, so the result column still exists
        ' under its alias and the query stays valid. Otherwise the result is the alias, a dot and
        ' the output of ToFieldBracket.
        If IsNullOrNothing(FieldName, "").ToString.Trim.Length = 0 Then Return "NULL"
        Return TableAlias & "." & ToFieldBracket(FieldName)
    End Function

    ''' <summary>
    ''' Fügt für jeden Wert einen Parameter an und liefert die Liste der Parameternamen (@m0, @m1 ...)
    ''' </summary>
    Private Function AddParams(ByVal Params As List(Of SqlParameter), ByVal Prefix As String, ByVal Values As List(Of String), ByVal TableName As String, ByVal FieldName As String) As String
        ' Names are built from the prefix and a zero-based index, so prefix "p" with three values
        ' gives "@p0, @p1, @p2". The parameters are appended to the caller's list. Callers that
        ' share one list must use different prefixes, and an empty Values list gives an empty
        ' string, which is why callers check counts first.
        Dim lstNames As New List(Of String)
        For intIndex As Integer = 0 To Values.Count - 1
            Dim strName As String = "@" & Prefix & intIndex.ToString
            lstNames.Add(strName)
            Params.Add(GetSQLParameter(strName, Values(intIndex), TableName, FieldName))
        Next
        Return String.Join(", ", lstNames)
    End Function

    Private Sub AddDistinct(ByVal List As List(Of String), ByVal Value As Object)
        ' The value is trimmed, and empty values are skipped. A duplicate check ignoring case
        ' keeps the first spelling that was added.
        Dim strValue As String = IsNullOrNothing(Value, "").ToString.Trim
        If strValue.Length > 0 AndAlso Not List.Exists(Function(s) String.Compare(s, strValue, True) = 0) Then List.Add(strValue)
    End Sub

    ''' <summary>
    ''' Anzeigename der Kommunikationsart für die bekannten Arten, sonst der gespeicherte Wert
    ''' </summary>
    Private Function GetTypeName(ByVal TypeID As String) As String
        ' The ID is compared case-sensitively against the four configured type IDs. A display text
        ' is used only when it is configured, and an unknown or empty ID is returned unchanged.
        With objConnector.Settings
            If TypeID.Length > 0 Then
                If TypeID = .TypeID_Mail AndAlso .TypeID_Mail_Disp.Length > 0 Then Return .TypeID_Mail_Disp
                If TypeID = .TypeID_Appt AndAlso .TypeID_Appt_Disp.Length > 0 Then Return .TypeID_Appt_Disp
                If TypeID = .TypeID_Task AndAlso .TypeID_Task_Disp.Length > 0 Then Return .TypeID_Task_Disp
                If TypeID = .TypeID_Contact AndAlso .TypeID_Contact_Disp.Length > 0 Then Return .TypeID_Contact_Disp
            End If
        End With
        Return TypeID
    End Function

#End Region

#Region "Grid"

    Private Sub grdJournal_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles grdJournal.CellFormatting
        ' Datensätze der Mail selbst fett
        Try
            ' Header cells have RowIndex -1 and are skipped. Any error, such as a missing "Mail"
            ' column, is swallowed so that formatting never interrupts painting.
            If e.RowIndex >= 0 AndAlso CBool(IsNullOrNothing(grdJournal.Rows(e.RowIndex).Cells("Mail").Value, False)) Then
                e.CellStyle.Font = New Font(grdJournal.Font, FontStyle.Bold)
            End If
        Catch
        End Try
    End Sub

    Private Sub grdJournal_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdJournal.CellDoubleClick
        ' A double-click on the header row (-1) does nothing.
        If e.RowIndex < 0 Then Return
        Try
            Dim strSID As String = IsNullOrNothing(grdJournal.Rows(e.RowIndex).Cells("SID").Value, "").ToString
            With objConnector.Settings
                ' The configured cRM view is preferred. The communication table is used when no
                ' view is set.
                Dim strView As String = IIf(.cRM_CommView.Trim.Length > 0, .cRM_CommView, .Table_KOMMUNIKATION).ToString
                If strSID.Length > 0 AndAlso strView.Length > 0 Then
                    ' GetcRXFile gets the current project, the view, the key field and the SID. An
                    ' empty result means no file was created, which is logged and shows nothing.
                    Dim strCRX As String = GetcRXFile(objConnector.Current_cRMProject_ID, strView, .KOMM_SID, strSID)
                    If strCRX.Length > 0 Then
                        ShowcRMRecord(strCRX)
                    Else
                        objLogger.Write("Corresponding record can't be shown in cRM (CRX file creation failed)", UNI_Logger.Log.UNILOG_MSGLEVEL.Error, "frmJournal", "grdJournal_CellDoubleClick", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End If
            End With
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

#End Region

#Region "Theme"
    Private Sub frmJournal_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The background is set to the add-in's theme color on every paint. When no add-in module
        ' is present, the designer color stays.
        If objOLAddinModule IsNot Nothing Then Me.BackColor = objOLAddinModule.ThemeBackColor
    End Sub
#End Region

End Class
