Imports System.Data.SqlClient
Imports AddinExpress.OL

''' <summary>
''' Inspector-Bereich eines Termins: der cRM-Kommunikationsdatensatz des Elements (Benutzer-
''' eigenschaft "cRMSID"), seine Person, Firma, der zuständige Mitarbeiter, die Mail, aus der er
''' erstellt wurde, und seine Verknüpfungen. Ein Klick öffnet den Datensatz im cRM. Ohne
''' cRM-Datensatz bleibt der Bereich verborgen. ADXOlForm_TaskDetails nutzt ihn für Aufgaben.
''' </summary>
Public Class ADXOlForm_ApptDetails

    ' TypeName des Elements, für das der Bereich gilt (klein geschrieben)
    Private ReadOnly strItemType As String

    ''' <summary>
    ''' Passes the appointment type name, while the protected constructor lets a subclass bind the
    ''' same pane to another Outlook item type.
    ''' </summary>
    Public Sub New()
        Me.New("appointmentitem")
    End Sub

    Protected Sub New(ByVal ItemTypeName As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Stored in lower case because ConnectItem compares it with the lower-cased TypeName of
        ' the current item, so "TaskItem" and "taskitem" both match; "taskitem" also picks the
        ' caption of the first row.
        strItemType = ItemTypeName.ToLower
        ' Each instance subscribes on its own, so every open pane rebuilds its rows when the
        ' language changes.
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub

    Private Sub Language_Changed()
        ' Die Zeilentexte hängen von der Sprache ab.
        ConnectItem()
    End Sub

#Region "Form Events"

    Private Sub ADXOlForm_ApptDetails_ADXBeforeFormShow() Handles Me.ADXBeforeFormShow
        ' The theme colour is applied on each show, before any data is loaded.
        Me.BackColor = objOLAddinModule.ThemeBackColor
        ' Verborgen, bis ConnectItem einen cRM-Datensatz findet
        Me.RegionState = ADXRegionState.Hidden
        ' ConnectItem raises the state to Minimized only after adding rows, so an item without a
        ' cRM record keeps the pane hidden.
        ConnectItem()
    End Sub

    Private Sub grdcRMLinks_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdcRMLinks.CellClick
        ' A click on the header row gives RowIndex -1 and is ignored.
        If e.RowIndex < 0 Then Return
        Try
            ' The cells Art, Table and SID hold the view, table and SID that AddRow stored in its
            ' second to fourth values; any error reading them is swallowed, so a click never
            ' raises.
            With grdcRMLinks.Rows(e.RowIndex)
                ShowcRMEntry(CStr(.Cells("Art").Value), CStr(.Cells("Table").Value), CStr(.Cells("SID").Value))
            End With
        Catch
        End Try
    End Sub

#End Region

#Region "Data"

    ''' <summary>
    ''' Liest den cRM-Datensatz des angezeigten Elements und füllt die Liste.
    ''' </summary>
    Private Sub ConnectItem()
        ' Rows are cleared before the connector checks, so an inactive connector or a language
        ' change never leaves stale rows behind.
        grdcRMLinks.Rows.Clear()
        If objConnector Is Nothing OrElse objConnector.objDb Is Nothing OrElse objConnector.CurrentMode = clsConnector.ConnectorMode.InActive Then Return

        Dim strSID As String = String.Empty
        Try
            Dim objInspector As Outlook.Inspector = TryCast(Me.InspectorObj, Outlook.Inspector)
            ' Only an item whose type matches strItemType is read, so any other item in the
            ' inspector yields no SID; a COM error is swallowed and also leaves strSID empty.
            If objInspector IsNot Nothing AndAlso objInspector.CurrentItem IsNot Nothing AndAlso TypeName(objInspector.CurrentItem).ToLower = strItemType Then
                Dim objProp As Object = objInspector.CurrentItem.UserProperties.Find("cRMSID")
                If objProp IsNot Nothing Then strSID = IsNullOrNothing(objProp.Value, "").ToString.Trim
            End If
        Catch
        End Try
        ' Without a SID the method returns, and the pane stays hidden.
        If strSID.Length = 0 Then Return

        Try
            With objConnector.Settings
                ' The mail subject needs the self-join "o", which is added below only when
                ' KOMM_RECID_KOMM is configured; otherwise the column is the literal NULL.
                Dim strMailName As String = IIf(.KOMM_RECID_KOMM.Length > 0, FieldOrNull("o", .KOMM_Betreff), "NULL").ToString
                ' FieldOrNull turns an unconfigured field into NULL, so every alias used below
                ' exists in the result even when a setting is blank, and dr("SID_P") and the
                ' others can be read without checking columns.
                Dim strSQL As String = "SELECT k." & ToFieldBracket(.KOMM_SID) & " AS [SID]" & vbNewLine &
                                       "     , " & FieldOrNull("k", .KOMM_SID_Pers) & " AS [SID_P]" & vbNewLine &
                                       "     , " & FieldOrNull("k", .KOMM_SID_Firma) & " AS [SID_C]" & vbNewLine &
                                       "     , " & FieldOrNull("k", .KOMM_REL_Emp) & " AS [SID_M]" & vbNewLine &
                                       "     , " & FieldOrNull("k", .KOMM_RECID_KOMM) & " AS [SID_MAIL]" & vbNewLine &
                                       "     , LTRIM(RTRIM(IsNULL(" & FieldOrNull("p", .PERS_Vorname) & ", '') + ' ' + IsNULL(" & FieldOrNull("p", .PERS_Name) & ", ''))) AS [NAME_PERSON]" & vbNewLine &
                                       "     , IsNULL(" & FieldOrNull("f", .FIRM_Firma1) & ", '') AS [NAME_FIRMA]" & vbNewLine &
                                       "     , " & FieldOrNull("m", .EMP_UserName) & " AS [NAME_USER]" & vbNewLine &
                                       "     , " & strMailName & " AS [NAME_MAIL]"
                ' LINKn columns are added only for slots with both a link column and a main ID.
                ' For example, if only slots 2 and 5 are set, the result has LINK2 and LINK5,
                ' which is why the read loop checks Columns.Contains.
                For i As Integer = 1 To 10
                    If .KOMM_SID_Link(i).Trim.Length > 0 AndAlso .LINK_Main_ID(i).Trim.Length > 0 Then
                        strSQL &= vbNewLine & "     , k." & ToFieldBracket(.KOMM_SID_Link(i)) & " AS [LINK" & i.ToString & "]"
                    End If
                Next
                ' LEFT JOINs keep the record when its person, company or employee is missing; the
                ' names then come back empty or NULL. The employee key column comes from
                ' GetEmpRelField for the record's employee field.
                strSQL &= vbNewLine &
                          "  FROM " & ToTableBracket(.Table_KOMMUNIKATION) & " k" & vbNewLine &
                          "  LEFT JOIN " & ToTableBracket(.Table_PERSONEN) & " p ON p." & ToFieldBracket(.PERS_SID) & " = k." & ToFieldBracket(.KOMM_SID_Pers) & vbNewLine &
                          "  LEFT JOIN " & ToTableBracket(.Table_FIRMEN) & " f ON f." & ToFieldBracket(.FIRM_SID) & " = k." & ToFieldBracket(.KOMM_SID_Firma) & vbNewLine &
                          "  LEFT JOIN " & ToTableBracket(.Table_EMP) & " m ON m." & ToFieldBracket(GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp)) & " = k." & ToFieldBracket(.KOMM_REL_Emp)
                If .KOMM_RECID_KOMM.Length > 0 Then
                    strSQL &= vbNewLine & "  LEFT JOIN " & ToTableBracket(.Table_KOMMUNIKATION) & " o ON o." & ToFieldBracket(.KOMM_SID) & " = k." & ToFieldBracket(.KOMM_RECID_KOMM)
                End If
                strSQL &= vbNewLine & " WHERE (k." & ToFieldBracket(.KOMM_SID) & " = @sid)"

                ' The SID goes in as parameter @sid, typed by GetSQLParameter after the record's
                ' SID column, instead of being concatenated into the text.
                Dim dtRecord As DataTable = GetDataTable(strSQL, GetSQLParameter("@sid", strSID, .Table_KOMMUNIKATION, .KOMM_SID))
                ' No matching record also leaves the pane hidden.
                If dtRecord Is Nothing OrElse dtRecord.Rows.Count = 0 Then Return

                Dim dr As DataRow = dtRecord.Rows(0)
                ' The record itself comes first, captioned with 001184 for tasks and 001183
                ' otherwise. AddRow drops any row whose SID is empty, so a record without a
                ' company, for example, gets no company row.
                AddRow(GetCultureString(If(strItemType = "taskitem", "001184", "001183")), ViewOf(.cRM_CommView, .Table_KOMMUNIKATION), .Table_KOMMUNIKATION, dr("SID"))
                AddRow(GetCultureString("000278").Replace("@target", IsNullOrNothing(dr("NAME_PERSON"), "").ToString), ViewOf(.cRM_PersonView, .Table_PERSONEN), .Table_PERSONEN, dr("SID_P"))
                AddRow(GetCultureString("000278").Replace("@target", IsNullOrNothing(dr("NAME_FIRMA"), "").ToString), ViewOf(.cRM_CompanyView, .Table_FIRMEN), .Table_FIRMEN, dr("SID_C"))
                AddRow(GetCultureString("000279").Replace("@target", IsNullOrNothing(dr("NAME_USER"), "").ToString), ViewOf(.cRM_EmployeeView, .Table_EMP), .Table_EMP, dr("SID_M"))
                ' This row opens the communication record the item was created from, in the same
                ' view as the record itself.
                AddRow("Mail: " & IsNullOrNothing(dr("NAME_MAIL"), "").ToString, ViewOf(.cRM_CommView, .Table_KOMMUNIKATION), .Table_KOMMUNIKATION, dr("SID_MAIL"))

                For i As Integer = 1 To 10
                    If dtRecord.Columns.Contains("LINK" & i.ToString) Then
                        Dim strLinkSID As String = IsNullOrNothing(dr("LINK" & i.ToString), "").ToString.Trim
                        If strLinkSID.Length > 0 Then
                            ' Model 0 links open the main table and other models the sub table.
                            ' The view follows the same choice, and ViewOf falls back to the table
                            ' name when the view is blank.
                            Dim strTable As String = IIf(.LINK_Model(i) = 0, .LINK_Main_Table(i), .LINK_Sub_Table(i)).ToString
                            Dim strView As String = IIf(.LINK_Model(i) = 0, .cRM_LinkView(i), .cRM_LinkSubView(i)).ToString
                            AddRow(GetCultureString("000284") & " " & .LINK_Name_Singular(i) & ": " & GetLinkName(i, strLinkSID), ViewOf(strView, strTable), strTable, strLinkSID)
                        End If
                    End If
                Next
            End With

            ' Any row makes the pane visible but collapsed; an empty list keeps it hidden.
            If grdcRMLinks.Rows.Count > 0 Then
                Me.RegionState = ADXRegionState.Minimized
            End If
        Catch ex As Exception
            ' On an error the rows added so far stay in the list, but the state is not changed
            ' from Hidden.
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Bezeichnung eines verknüpften Datensatzes (Kennung und Info 1 der Haupttabelle)
    ''' </summary>
    Private Function GetLinkName(ByVal Index As Integer, ByVal LinkSID As String) As String
        Dim strName As String = String.Empty
        With objConnector.Settings
            ' Without an identifier column no query is run, and the caption ends with ": ".
            If .LINK_Identifier(Index).Length = 0 Then Return strName
            Dim strFields As String = "lm." & ToFieldBracket(.LINK_Identifier(Index))
            If .LINK_Info1(Index).Length > 0 Then strFields &= ", lm." & ToFieldBracket(.LINK_Info1(Index))
            Dim strSQL As String
            ' Model 0 reads the main record by its ID. Other models find the sub record by its ID
            ' and join its main record, so the name always comes from main-table columns.
            If .LINK_Model(Index) = 0 Then
                strSQL = "SELECT " & strFields & " FROM " & ToTableBracket(.LINK_Main_Table(Index)) & " lm WHERE (lm." & ToFieldBracket(.LINK_Main_ID(Index)) & " = @sid)"
            Else
                strSQL = "SELECT " & strFields & " FROM " & ToTableBracket(.LINK_Sub_Table(Index)) & " ls" &
                         " INNER JOIN " & ToTableBracket(.LINK_Main_Table(Index)) & " lm ON lm." & ToFieldBracket(.LINK_Main_ID(Index)) & " = ls." & ToFieldBracket(.LINK_Sub_MAINID(Index)) &
                         " WHERE (ls." & ToFieldBracket(.LINK_Sub_ID(Index)) & " = @sid)"
            End If
            ' The parameter is typed like this slot's link column in the communication table,
            ' since the SID was read from there.
            Dim dtName As DataTable = GetDataTable(strSQL, GetSQLParameter("@sid", LinkSID, .Table_KOMMUNIKATION, .KOMM_SID_Link(Index)))
            If dtName IsNot Nothing AndAlso dtName.Rows.Count > 0 Then
                ' All selected values are joined with spaces, and the result is trimmed. For
                ' example, "P-17" and a NULL info give " P-17 ", which becomes "P-17".
                For Each objValue As Object In dtName.Rows(0).ItemArray
                    strName &= " " & IsNullOrNothing(objValue, "").ToString.Trim
                Next
            End If
        End With
        Return strName.Trim
    End Function

    Private Sub AddRow(ByVal Text As String, ByVal ViewName As String, ByVal TableName As String, ByVal SID As Object)
        ' Rows whose SID is NULL or blank are never added, so every listed row carries a SID that
        ' ShowcRMEntry can use.
        Dim strSID As String = IsNullOrNothing(SID, "").ToString.Trim
        If strSID.Length > 0 Then grdcRMLinks.Rows.Add(Text.Trim, ViewName, TableName, strSID)
    End Sub

    Private Function ViewOf(ByVal ViewName As String, ByVal TableName As String) As String
        ' A blank or whitespace-only view name falls back to the table name; for example, "" with
        ' table "Firmen" gives "Firmen".
        Return IIf(ViewName.Trim.Length > 0, ViewName, TableName).ToString
    End Function

    Private Function FieldOrNull(ByVal TableAlias As String, ByVal FieldName As String) As String
        ' For example, ("p", "Name") gives p. followed by the bracketed field name, while an empty
        ' or Nothing field gives NULL, which keeps the SELECT valid.
        If IsNullOrNothing(FieldName, "").ToString.Trim.Length = 0 Then Return "NULL"
        Return TableAlias & "." & ToFieldBracket(FieldName)
    End Function

    ''' <summary>
    ''' Öffnet den Datensatz im cRM (wie ADXOlForm_MailDetails).
    ''' </summary>
    Private Sub ShowcRMEntry(ByVal ViewName As String, ByVal TableName As String, ByVal SID As String)
        Try
            Dim strIDFieldName As String = String.Empty
            With objConnector.Settings
                ' The key column is chosen by table. Each Case is a settings value compared with
                ' the table name, and the first match wins; for employees the key column is
                ' derived from the SID itself.
                Select Case TableName
                    Case .Table_FIRMEN : strIDFieldName = .FIRM_SID
                    Case .Table_PERSONEN : strIDFieldName = .PERS_SID
                    Case .Table_KOMMUNIKATION : strIDFieldName = .KOMM_SID
                    Case .Table_EMP : strIDFieldName = GetEmpRelFieldByValue(SID)
                    Case Else
                        ' Other tables are searched in link slots 1 to 10, checking main then sub
                        ' table; the first match decides the ID column.
                        For i As Integer = 1 To 10
                            If TableName = .LINK_Main_Table(i) Then
                                strIDFieldName = .LINK_Main_ID(i)
                                Exit For
                            ElseIf TableName = .LINK_Sub_Table(i) Then
                                strIDFieldName = .LINK_Sub_ID(i)
                                Exit For
                            End If
                        Next
                End Select
            End With

            ' An unknown table leaves the ID column empty, so nothing opens and only an error
            ' entry is logged.
            If ViewName.Length > 0 AndAlso strIDFieldName.Length > 0 AndAlso SID.Length > 0 Then
                ' GetcRXFile builds a file for the current project, view, key column and SID; an
                ' empty path means it could not be created.
                Dim crxFile As String = GetcRXFile(objConnector.Current_cRMProject_ID, ViewName, strIDFieldName, SID)
                If crxFile.Length > 0 Then
                    ShowcRMRecord(crxFile)
                Else
                    objLogger.Write("Corresponding record can't be shown in cRM (CRX file creation failed)", UNI_Logger.Log.UNILOG_MSGLEVEL.Error, Me.GetType.Name, "ShowcRMEntry", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            Else
                objLogger.Write("Corresponding record can't be shown in cRM (insufficient parameters)", UNI_Logger.Log.UNILOG_MSGLEVEL.Error, Me.GetType.Name, "ShowcRMEntry", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Catch ex As Exception
            ' Exceptions are only logged, so a failed open shows nothing to the user.
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

#End Region

End Class
