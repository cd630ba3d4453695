' Checks and, where needed, builds the SQL Server side of the connector's data model. It finds or
' creates the control, system, sync-log and subscription tables, stores their actual names in
' module fields, and installs change-tracking triggers on the configured CRM tables.
' CheckUNITables is the only entry point: it puts the given connection into objDbTemp, which every
' helper then uses, and runs its steps in a fixed order because each later step reads table names
' that an earlier step found. Table and column lookups go through Fill_TableList/GetTableName and
' Fill_FieldList/GetFieldName. CheckSyncTriggers then generates the triggers, which write into the
' sync-log table found earlier, and records each outcome in the six bolTriggerOK flags and in the
' per-object states of the connector settings.
Option Explicit On
Option Infer Off

Imports Infragistics.Win
Imports UNI_Logger.Log.UNILOG_MSGLEVEL

''' <summary>
''' All fields below are module-level, so their values persist between calls of CheckUNITables and
''' are shared by every routine in the module.
''' </summary>
Module modDb_UNIModel
  ' Variablen für tatsächliche Tabellennamen
  Public strTABLE_UNIDSGVOLOG As String = String.Empty                                  ' Name der DSGVO-Logtabelle
  ''' <summary>
  ''' Looked up only when the ABOS_OL object is not set to Skip. While it is empty, the drop pass in
  ''' CheckSyncTriggers skips the subscription slot, and the TrAbo block records state Unknown
  ''' without building a trigger.
  ''' </summary>
  Public strTABLE_ABOS As String = String.Empty                                         ' Name der Outlook-Abo-Tabelle
  ''' <summary>
  ''' Holds the first accepted firm-reference column that the subscription table really has. A
  ''' non-empty value is what marks ABOS_OL as Found. The TrAbo trigger SQL does not read this
  ''' value; it names RECID_FIRMEN directly.
  ''' </summary>
  Public strABOS_SID_Firma As String = String.Empty                                     ' RECID-Feld für Firmen in Abo-Tabelle
  ''' <summary>
  ''' Every generated contact, company, communication, distribution and subscription trigger inserts
  ''' into this table. If it is empty, CheckUNITables returns False, and each of those trigger
  ''' blocks records Unknown instead of building SQL.
  ''' </summary>
  Public strTABLE_SYNCLOG As String = String.Empty                                      ' Name der Sync-Log-Tabelle
  ''' <summary>
  ''' Resolved from two candidate names in priority order. Only its SID column name is read back,
  ''' into strLIC_SID.
  ''' </summary>
  Public strTABLE_LIC As String = String.Empty                                          ' Name der System-Tabelle
  ''' <summary>
  ''' Must be known before CreateCtrlEntry, which reads and writes this table. Its name is also
  ''' embedded in every trigger's DISABLE_TRIGGER lookup.
  ''' </summary>
  Public strTABLE_Ctrl As String = String.Empty                                         ' Name der Control-Tabelle
  ''' <summary>
  ''' Found by GetFieldName from three candidates. An empty result does not stop the later steps,
  ''' but it makes CheckUNITables return False.
  ''' </summary>
  Public strLIC_SID As String = String.Empty                                            ' Name des SID-Felds in der System-Tabelle

  ' temporäres Objekt für den Zugriff auf die Datenbank
  Private objDbTemp As clsDb_SQL = Nothing

  ''' <summary>
  ''' Set by CreateCtrlEntry to the SECTION value of the control row. The person, company and
  ''' communication triggers include their DISABLE_TRIGGER test only when this is non-empty. It is
  ''' cleared again when inserting a new control row fails.
  ''' </summary>
  Private strOLCTriggerSectionName As String = String.Empty

  ''' <summary>
  ''' The six flags start False, are set only inside CheckSyncTriggers and are never reset, and
  ''' CheckUNITables requires all of them to be True. A flag is also set True when its trigger does
  ''' not apply (incomplete settings, state Skip, or a user-confirmed custom trigger). So True means
  ''' nothing is left to do for that object, not that a trigger exists.
  ''' </summary>
  Private bolTriggerOK_1 As Boolean = False     ' Sync. Contacts
  Private bolTriggerOK_2 As Boolean = False     ' Sync. Companies
  Private bolTriggerOK_3 As Boolean = False     ' Sync. Communications
  Private bolTriggerOK_4 As Boolean = False     ' Sync. Verteiler
  Private bolTriggerOK_5 As Boolean = False     ' Sync. Abos
  Private bolTriggerOK_6 As Boolean = False     ' Sync. Kategorien

  ''' <summary>
  ''' Prüft und stellt das cRM-seitige Datenmodell für den Outlook-Connector sicher.
  ''' Sowohl die Struktur der benötigten Tabellen als auch die Einträge in der Control-Tabelle.
  ''' Insert-/Update-Trigger an den Kern-Tabellen, flankiert die Logtabelle mit Daten. 
  ''' </summary>
  ''' <param name="objDbTarget">
  ''' Ziel-Datenbank
  ''' </param>
  ''' <param name="Forced">
  ''' Erzwingt die Prüfung und Neuanlage der Sync-Trigger ohne Rückfrage.
  ''' </param>
  ''' <returns>
  ''' True, wenn das Datenmodell korrekt ist.
  ''' </returns>
  Friend Function CheckUNITables(ByRef objDbTarget As clsDb_SQL, _
                                 Optional ByVal Forced As Boolean = False) As Boolean
    ' Stays False when no connection is given or when CheckFields reports legacy text columns.
    ' Otherwise it is computed from the module fields and flags at the end.
    Dim bolRet As Boolean = False
    ' Once set, every later step is skipped. The steps run strictly in order because each one
    ' needs the table names found before it.
    Dim bolCancel As Boolean = False
    Dim vl As ValueList

    ' Without a connection nothing is checked; an error is logged and False is returned.
    If (Not objDbTarget Is Nothing) Then
      ' Every helper below reads objDbTemp, so it has to be assigned before CheckFields or any
      ' lookup runs. It stays assigned after this call returns.
      objDbTemp = objDbTarget

      ' zunächst die Feldtypen checken ...
      If CheckFields() Then
        ' One list serves every GetTableName call. It is refilled after each CREATE so that a
        ' freshly created table can be found.
        vl = New ValueList

        ' Prüft, ob die benötigten Tabellen existieren bzw. erzeugt sie
        Fill_TableList(vl)                                      ' zunächst die Tabellenliste ermitteln

        ' Controllliste
        strTABLE_Ctrl = GetTableName("selratec_WELROTRA_DbCtrl,uni_DbCtrl", vl)
        ' A missing control table is created under the first candidate name only. CreateCtrlTable
        ' adds no rows; CreateCtrlEntry does that below.
        If (strTABLE_Ctrl.Length = 0) Then
          CreateCtrlTable()                                               ' Tabelle fehlt ... (wird auch diskret abgefangen)
          ' The list is rebuilt from the database so the new table shows up. If creation failed,
          ' the second lookup stays empty and the run is cancelled below.
          Fill_TableList(vl)                                              ' die Tabellenliste aktualisieren
          strTABLE_Ctrl = GetTableName("selratec_WELROTRA_DbCtrl,uni_DbCtrl", vl)
        End If
        ' CreateCtrlEntry must run before CheckSyncTriggers, because it sets
        ' strOLCTriggerSectionName, which the triggers embed.
        If (strTABLE_Ctrl.Length > 0) Then
          CreateCtrlEntry()
        Else
          ' Without a control table every later step is skipped, and since strTABLE_Ctrl is part
          ' of the final test, the result is False.
          bolCancel = True
        End If

        ' Systemliste
        If Not bolCancel Then
          strTABLE_LIC = GetTableName("selratec_WELROTRA_DbSys,uni_DbSys", vl)     ' hier wird versucht, die immer gleiche Tabelle zu finden
          ' Same find, create, refind pattern as for the control table, here for the system table.
          If (strTABLE_LIC.Length = 0) Then
            CreateSysTable()
            Fill_TableList(vl)
            strTABLE_LIC = GetTableName("selratec_WELROTRA_DbSys,uni_DbSys", vl)
          End If

          ' The Else branch cancels only when the system table could be neither found nor created.
          If (strTABLE_LIC.Length > 0) Then
            ' ... existiert, TClient-kompatibel?
            Dim vl2 As ValueList = New ValueList

            ' die SID ermitteln ...
            Fill_FieldList(strTABLE_LIC, vl2)
            ' Candidates are tried in order: a column named after the prefixed table, then the
            ' shorter variant, then plain SID. An empty result does not cancel the run but leaves
            ' strLIC_SID empty, so CheckUNITables returns False.
            strLIC_SID = GetFieldName(vl2, "SID_selratec_WELROTRA_DbSys,SID_uni_DbSys,SID")
          Else
            bolCancel = True
          End If
        End If

        ' Sync-Logeinträge ex?
        If Not bolCancel Then
          ' zeitlos-orientierte Tabelle
          strTABLE_SYNCLOG = GetTableName("selratec_WELROTRA_DbLog,uni_DbLOG", vl)     ' hier wird versucht, die immer gleiche Tabelle zu finden
          ' CreateSyncLogTables also creates the archive table, the indexes on both tables and the
          ' two archiving triggers.
          If (strTABLE_SYNCLOG.Length = 0) Then
            CreateSyncLogTables()                                                 ' Tabelle fehlt ... (wird auch diskret abgefangen)
            Fill_TableList(vl)                                                    ' die Tabellenliste aktualisieren
            strTABLE_SYNCLOG = GetTableName("selratec_WELROTRA_DbLog,uni_DbLOG", vl)

            ' Reached only in the creation branch. When the table is found straight away,
            ' bolCancel keeps its value.
            bolCancel = (strTABLE_SYNCLOG.Length = 0)
          End If
        End If

        ' DSGVO-Logtabelle ermitteln
        If Not bolCancel Then
          ' uni_DSGVO_Log passes the Fill_TableList filter through its uni_ prefix, and
          ' PERSONENÄNDERUNGEN through an explicit exception there. The second is used only when
          ' the first is absent.
          strTABLE_UNIDSGVOLOG = GetTableName("uni_DSGVO_Log", vl)     ' Immer diese Tabelle nutzen, wenn vorhanden ...
          ' ... wenn nicht, dann die Änderungstabelle
          If (strTABLE_UNIDSGVOLOG.Length = 0) Then
            ' Neither lookup can cancel the run or affect the return value. When both fail the
            ' name simply stays empty.
            strTABLE_UNIDSGVOLOG = GetTableName("PERSONENÄNDERUNGEN", vl)
          End If

          ' Info an die Protokollierung ausgeben ...
          If (strTABLE_UNIDSGVOLOG.Length > 0) Then
            ' Only reports which table was chosen, at debug level.
            objLogger.Write("DSGVO Log-Tabelle erkannt: [dbo].[" & strTABLE_UNIDSGVOLOG & "]", _
                            UNILOG_DEBUG, _
                            System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, _
                            System.Reflection.MethodBase.GetCurrentMethod().Name, _
                            Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          End If
        End If

        ' Abos analysieren / anlegen ...
        If Not bolCancel Then
          ' Key under which the subscription object's state is kept in the connector settings.
          Dim strSyncAbos As String = "ABOS_OL"                               ' Name des Datenobjekts

          ' möchte der Anwender Abos verwenden ?
          If (modConnector.objConnector.Settings.Db_ObjectState(strSyncAbos) <> DbObjectState.Skip) Then

            ' SYNC_ABOS is preferred over the prefixed variant when both exist.
            strTABLE_ABOS = GetTableName("SYNC_ABOS,uni_ABOS_OL", vl)
            If (strTABLE_ABOS.Length = 0) Then
              ' A missing subscription table is created only after the user answers Yes in
              ' IsCreationAllowed. The argument is a localized label for the object.
              If (IsCreationAllowed(GetCultureString("001067"))) Then
                CreateAboTable()
                Fill_TableList(vl)
                ' die Tabellenliste aktualisieren
                strTABLE_ABOS = GetTableName("SYNC_ABOS,uni_ABOS_OL", vl)
              Else
                ' Storing Skip means the next CheckUNITables does not look for a subscription
                ' table at all. Setting bolCancel means CheckSyncTriggers is not called in this
                ' run.
                modConnector.objConnector.Settings.Db_ObjectState(strSyncAbos) = DbObjectState.Skip
                bolCancel = True
                ' DB-Check wird mit Datenmodell-Fehler abgebrochen
                ' ... beim nächsten Connector-Start wird das Datenmodell erneut geprüft
              End If
            End If

            ' SID der Firma ermitteln
            If (strTABLE_ABOS.Length > 0) Then
              ' A separate list is used, so vl still holds the table list.
              Dim vl2 As ValueList = New ValueList

              ' dann das SID-Feld der Firmen ermitteln ...
              Fill_FieldList(strTABLE_ABOS, vl2)
              ' Four accepted names, tried in this order; the first column the table actually has
              ' wins.
              strABOS_SID_Firma = GetFieldName(vl2, "RECID_ADRESSEN,RECID_FIRMEN,RECID_ORGANISATIONEN,RECID_INSTITUTIONEN")

              ' Found is recorded only when a firm-reference column exists. Otherwise the stored
              ' state is left unchanged.
              If (strABOS_SID_Firma.Length > 0) Then
                modConnector.objConnector.Settings.Db_ObjectState(strSyncAbos) = DbObjectState.Found
              End If
            End If
          End If
        End If

        ' alle Sync-Trigger
        If Not bolCancel Then
          ' Runs only after every table name above is known, because each generated trigger embeds
          ' strTABLE_Ctrl, strTABLE_SYNCLOG and, for subscriptions, strTABLE_ABOS.
          CheckSyncTriggers(Forced)
        End If

        ' Alles supi?
        bolRet = (strTABLE_SYNCLOG.Length > 0) AndAlso _
                 (strTABLE_LIC.Length > 0) AndAlso _
                  (strLIC_SID.Length > 0) AndAlso _
                   (strTABLE_Ctrl.Length > 0) AndAlso _
                    (bolTriggerOK_1) AndAlso _
                     (bolTriggerOK_2) AndAlso _
                      (bolTriggerOK_3) AndAlso _
                       (bolTriggerOK_4) AndAlso _
                        (bolTriggerOK_5) AndAlso _
                         (bolTriggerOK_6)

      End If
    Else
      ' Only logged. The caller learns of the problem solely through the False result.
      objLogger.Write("No Db connection available", _
                      UNILOG_ERROR, _
                      System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, _
                      System.Reflection.MethodBase.GetCurrentMethod().Name, _
                      Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End If

    ' Single exit point for all paths.
    Return bolRet
  End Function

#Region "Eigenschaften"

  ''' <summary>
  ''' Prüft, ob Textfelder der Quelltabellen noch vom Typ text bzw. ntext sind.
  ''' </summary>
  ''' <returns>
  ''' True, wenn keine solchen Felder gefunden wurden.
  ''' </returns>
  Private Function CheckFields() As Boolean
    ' Defaults to True, so a model that was already checked passes without any database query.
    Dim bolReturn As Boolean = True

    ' The scan runs once per settings object: a clean result sets DataModelChecked below, and
    ' after that this function returns True immediately.
    If Not (modConnector.objConnector.Settings.DataModelChecked) Then
      ' Collects one line per offending column, each preceded by a line feed, for the warning
      ' text.
      Dim strErrorSuspects As String = String.Empty

      ' zunächst die zu prüfenden Felder festlegen ...
      Dim strChecklist(1, 44) As String     ' Maximal müssen 45 Felder geprüft werden
      ' strField carries the table name for the current group of checklist entries.
      Dim strField As String = String.Empty
      ' idx is the next free column of strChecklist. Row 0 receives the table name and row 1 the
      ' column name of the same entry.
      Dim idx As Integer = 0

      With modConnector.objConnector.Settings
        ' Firmen
        strField = .Table_FIRMEN
        ' The company remark fills slot 0, and the seven communication columns fill slots 1 to 7.
        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .FIRM_Bemerkung
        idx += 1

        ' Kommunikation
        strField = .Table_KOMMUNIKATION
        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_Bemerkung
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_Betreff
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_BLOB
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_Datei
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_Kategorie
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_Tn_Erf
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .KOMM_Tn_Opt
        idx += 1

        ' Personen
        strField = .Table_PERSONEN
        ' The seven person columns fill slots 8 to 14.
        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .PERS_Bemerkung
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .PERS_Foto
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .PERS_Kategorie
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .PERS_Userfield1
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .PERS_Userfield2
        idx += 1

        strChecklist(0, idx) = strField
        strChecklist(1, idx) = .PERS_Userfield3
        idx += 1

        strChecklist(0, idx) = strField
        ' There is no increment after slot 14, because the link loop below increments before each
        ' write. Ten links with three info columns each therefore fill slots 15 to 44, exactly the
        ' 45 columns the array holds.
        strChecklist(1, idx) = .PERS_Userfield4

        ' Verknüpfungen (1...10)
        For i As Integer = 1 To 10
          ' Each link's main table is paired with its three info columns.
          strField = .LINK_Main_Table(i)

          ' Pre-increment: the first pass writes slot 15, the last pass ends at slot 44.
          idx += 1
          strChecklist(0, idx) = strField
          strChecklist(1, idx) = .LINK_Info1(i)

          idx += 1
          strChecklist(0, idx) = strField
          strChecklist(1, idx) = .LINK_Info2(i)

          idx += 1
          strChecklist(0, idx) = strField
          strChecklist(1, idx) = .LINK_Info3(i)
        Next i
      End With

      ' ... und prüfen
      For i As Integer = 0 To 44
        ' The Try sits inside the loop, but Exit For in the handler still stops the scan at the
        ' first exception, so later slots go unchecked.
        Try
          ' Slots whose column name is blank after trimming are skipped, so unconfigured optional
          ' fields cause no query.
          Dim strFieldName As String = strChecklist(1, i).Trim
          If (strFieldName.Length > 0) Then
            strField = strChecklist(0, i)

            ' FieldType returns the column's database type name, and only the two legacy
            ' large-text types are collected. Example: if the company remark column reports ntext,
            ' the list gets a line feed followed by table.column.
            Select Case objDbTemp.FieldType(strField, strFieldName)
              Case "ntext", "text"
                strErrorSuspects &= vbLf & strField & "." & strFieldName
            End Select

          End If

        Catch ex As Exception
          ' Appending this text ensures strErrorSuspects is non-empty, so an exception also ends
          ' in the warning box and a False result.
          strErrorSuspects &= GetCultureString("001085")

          ' The exception goes to the log; only the localized hint reaches the user.
          objLogger.Write(ex, "", _
                          Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          Exit For
        End Try
      Next i

      ' Mönsch! Was für'n Feldchen!
      If (strErrorSuspects.Length > 0) Then
        ' False stops CheckUNITables before any table or trigger is touched.
        bolReturn = False

        ' Message layout: a localized header, the collected table.column lines, then a localized
        ' footer.
        strErrorSuspects = GetCultureString("001082") & strErrorSuspects & vbLf & GetCultureString("001083")
        MyMsgBox(strErrorSuspects, _
                 MsgBoxStyle.Exclamation, _
                 GetCultureString("001084"))
      Else
        ' Set only when nothing was found, so a failing model is checked again on every call until
        ' its columns are changed.
        modConnector.objConnector.Settings.DataModelChecked = True
      End If
    End If

    Return bolReturn
  End Function

#End Region
#Region "Helper für die Datenstrukturen"

  ''' <summary>
  ''' Ermittelt die Tabellen in der Datenbank.
  ''' </summary>
  ''' <param name="vl">
  ''' ValueList-Instanz, die die Tabellen aufnimmt.
  ''' </param>
  Private Sub Fill_TableList(ByRef vl As ValueList)
    ' Receives the raw table names from the connection before filtering.
    Dim TableList() As String

    ' Cleared first, so the repeated calls after each CREATE do not add duplicate entries.
    vl.ValueListItems.Clear()
    ' The raw list of every table in the database, filtered below.
    TableList = objDbTemp.ListTables()
    If TableList.Length > 0 Then
      For Each Item As String In TableList
        ' These exact names are never offered as candidates, even though most of them carry one of
        ' the accepted prefixes.
        Select Case Item
          Case "dtproperties", _
               "uni_DataLOG", _
               "uni_DataLOG_Archive", _
               "uni_ABOS_MOBILE", _
               "uni_ABOS_TOBIT", _
               "uni_PS_Macros", _
               "uni_PS_zMacros", _
               "uni_PS_Queries", _
               "uni_TDC_Index", _
               "selratec_WELROTRA_DataLog", _
               "selratec_WELROTRA_DataLogArchive", _
               "selratec_WELROTRA_PS_Macros", _
               "selratec_WELROTRA_PS_zMacros", _
               "selratec_WELROTRA_PS_Queries", _
               "selratec_WELROTRA_TDC_Index"
            ' überspringen ...

          Case Else
            ' Any other table is kept only if it has one of the two prefixes or, compared in upper
            ' case, equals one of two fixed names. Every other table is invisible to GetTableName.
            If (Item.StartsWith("selratec_WELROTRA_") OrElse _
                Item.StartsWith("uni_") OrElse _
                (Item.ToUpper = "SYNC_ABOS") OrElse _
                (Item.ToUpper = "PERSONENÄNDERUNGEN")) Then
              ' Items keep their original spelling, and GetTableName compares against that
              ' spelling.
              vl.ValueListItems.Add(Item)
            End If
        End Select
      Next Item

      ' GetTableName's outer loop runs over the candidate names, so this sort order does not
      ' change which table is chosen.
      vl.SortStyle = ValueListSortStyle.Ascending
    End If
  End Sub

  ''' <summary>
  ''' Ermittelt die Felder / Spalten einer Tabelle.
  ''' </summary>
  ''' <param name="TableName">
  ''' Der Name der Tabelle.
  ''' </param>
  ''' <param name="vl">
  ''' Die Valuelist-Instanz, die die Felder / Spalten aufnimmt.
  ''' </param>
  Private Sub Fill_FieldList(ByVal TableName As String, ByRef vl As ValueList)
    ' Receives the column names of the given table.
    Dim FieldList() As String

    ' Cleared even when TableName is blank, so a blank name yields an empty list and GetFieldName
    ' then returns an empty string.
    vl.ValueListItems.Clear()
    ' No query is sent for a blank table name.
    If (TableName.Trim.Length > 0) Then
      ' The result is used as returned. Nothing or an empty array leaves vl empty.
      FieldList = objDbTemp.ListFields(TableName, clsDb_SQL.SQL_FieldInfo.NoInfo)
      If Not (FieldList Is Nothing) Then
        If FieldList.Length > 0 Then
          Dim strFieldItem As String = String.Empty

          For Each strFieldItem In FieldList
            ' Unlike the table list, columns are added without any filtering.
            vl.ValueListItems.Add(strFieldItem)
          Next

          ' Sorting does not affect GetFieldName, which looks for each candidate across the whole
          ' list.
          vl.SortStyle = ValueListSortStyle.Ascending
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Ermittelt welche Tabelle aus einer Liste möglicher Tabellen in der Datenbank existiert.
  ''' </summary>
  ''' <param name="PossibleNames">
  ''' Kommaseparierter Tabellenname(n), in der Reihenfolge der gewünschten Priorität.
  ''' </param>
  ''' <param name="vl">
  ''' Liste der Tabellen der Datenbank.
  ''' </param>
  ''' <returns>
  ''' Den gefundenen Tabellennamen
  ''' </returns>
  Private Function GetTableName(ByVal PossibleNames As String, _
                                ByRef vl As ValueList) As String
    Dim strName As String = String.Empty
    ' Split on commas without trimming, so a candidate list must not contain spaces around the
    ' commas.
    Dim Names() As String = Split(PossibleNames, ",")

    ' The outer loop runs over candidates in priority order and the inner loop over the database
    ' list, so the first candidate that exists wins no matter how the list is ordered.
    For i As Integer = Names.GetLowerBound(0) To Names.GetUpperBound(0)
      For Counter As Integer = 0 To vl.ValueListItems.Count - 1
        ' Compares against each item's display text, which holds the table name added by
        ' Fill_TableList.
        If (vl.ValueListItems(Counter).DisplayText = Names(i)) Then
          strName = Names(i)
          Exit For
        End If
      Next Counter

      ' Leaves the outer loop once a candidate has matched. The inner Exit For alone would only
      ' end the scan for that one candidate.
      If (strName.Length > 0) Then
        Exit For
      End If
    Next
    ' Example: "selratec_WELROTRA_DbCtrl,uni_DbCtrl" returns "uni_DbCtrl" when only that one
    ' exists, the first name when both exist, and an empty string when neither does.
    Return strName
  End Function

  ''' <summary>
  ''' Ermittelt welches Feld aus einer Liste möglicher Feldnamen in den Feldnamen(n) einer Tabelle enthalten ist.
  ''' </summary>
  ''' <param name="vl">
  ''' Liste der Felder der zu untersuchenden Tabelle.
  ''' </param>
  ''' <param name="PossibleNames">
  ''' Kommaseparierter Feldname(n), in der Reihenfolge der gewünschten Priorität.
  ''' </param>
  ''' <returns>
  '''     Den gefundenen Feldnamen
  ''' </returns>
  Private Function GetFieldName(ByVal vl As ValueList, _
                                ByVal PossibleNames As String) As String
    ' Same priority search as GetTableName, but over a column list and with the parameters in the
    ' opposite order. Example: for a control table that has SID_uni_DbCtrl but no SID, the list
    ' "SID,SID_uni_DbCtrl" returns SID_uni_DbCtrl.
    Dim strName As String = String.Empty
    ' Also split without trimming, so candidates must be written without surrounding spaces.
    Dim Names() As String = Split(PossibleNames, ",")

    For i As Integer = Names.GetLowerBound(0) To Names.GetUpperBound(0)
      For Counter As Integer = 0 To vl.ValueListItems.Count - 1
        If (vl.ValueListItems(Counter).DisplayText = Names(i)) Then
          strName = Names(i)
          Exit For
        End If
      Next Counter

      If (strName.Length > 0) Then
        Exit For
      End If
    Next
    ' An empty string means none of the candidates exists, and callers test for that by its
    ' length.
    Return strName
  End Function

#End Region
#Region "Create Tables"

  ''' <summary>
  ''' Erzeugt die Tabelle SYNC_ABOS
  ''' </summary>
  Private Sub CreateAboTable()
    ' Holds each DDL batch in turn.
    Dim SQLCommand As String

    ' The column names match those the TrAbo trigger addresses literally: SID, RECID_FIRMEN,
    ' RECID_PERSONEN, CRMUSERNAME and LASTUSER. SID defaults to newsequentialid(), so inserts need
    ' not supply it.
    SQLCommand = "SET ANSI_NULLS ON;
SET QUOTED_IDENTIFIER ON;
SET ANSI_PADDING ON;
CREATE TABLE [dbo].[SYNC_ABOS](
	[SID] [uniqueidentifier] ROWGUIDCOL  NOT NULL,
	[ERFDAT] [datetime] NULL,
	[ERFUSER] [varchar](30) NULL,
	[LASTDAT] [datetime] NULL,
	[LASTUSER] [varchar](30) NULL,
	[RECID_FIRMEN] [uniqueidentifier] NULL,
	[RECID_PERSONEN] [uniqueidentifier] NULL,
	[CRMUSERNAME] [varchar](20) NULL,
 CONSTRAINT [PK_SYNC_ABOS] PRIMARY KEY CLUSTERED 
(
	[SID] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]; 
SET ANSI_PADDING OFF; 
ALTER TABLE [dbo].[SYNC_ABOS] ADD  CONSTRAINT [DF_SID_SYNC_ABOS]  DEFAULT (newsequentialid()) FOR [SID];"

    ' The return value is not checked. CheckUNITables decides whether the table exists by
    ' refilling the table list and looking it up again.
    objDbTemp.Execute_Command(SQLCommand)

    ' Index over the firm, person and user columns, which are the columns the TrAbo trigger's
    ' duplicate checks filter on.
    SQLCommand = "CREATE NONCLUSTERED INDEX [IX_SYNC_ABOS] ON [dbo].[SYNC_ABOS] (
  [RECID_FIRMEN] ASC,
  [RECID_PERSONEN] ASC,
  [CRMUSERNAME] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = ON, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];"

    objDbTemp.Execute_Command(SQLCommand)
  End Sub

  ''' <summary>
  ''' Erzeugt die Tabellen selratec_WELROTRA_DbLog und selratec_WELROTRA_DbLogArchive
  ''' </summary>
  Private Sub CreateSyncLogTables()
    ' Reused for each of the six batches below, which run in sequence.
    Dim SQLCommand As String

    ' Log table with a GUID SID as its nonclustered primary key. UNI_ID is an identity column, so
    ' the generated triggers list the other columns and never write it.
    SQLCommand = "SET ANSI_NULLS ON;
SET QUOTED_IDENTIFIER ON;
SET ANSI_PADDING ON;
CREATE TABLE [dbo].[selratec_WELROTRA_DbLog](
	[SID] [uniqueidentifier] ROWGUIDCOL  NOT NULL,
	[EventSerial] [float] NULL,
	[EventDate] [datetime] NULL,
	[DataType] [varchar](100) NULL,
	[ActionType] [int] NULL,
	[TableName] [varchar](100) NULL,
	[SID_TblRec] [uniqueidentifier] NULL,
	[Owner] [varchar](20) NULL,
	[Last_User] [varchar](50) NULL,
	[UNI_ID] [int] IDENTITY(1,1) NOT NULL,
 CONSTRAINT [PK_selratec_WELROTRA_DbLog] PRIMARY KEY NONCLUSTERED 
(
	[SID] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] 
) ON [PRIMARY]; 
SET ANSI_PADDING OFF; 
ALTER TABLE [dbo].[selratec_WELROTRA_DbLog] ADD  CONSTRAINT [DF_selratec_WELROTRA_DbLog_ID]  DEFAULT (newid()) FOR [SID];"

    ' The table must exist before the triggers below can be created on it.
    objDbTemp.Execute_Command(SQLCommand)

    ' The archive has the same column layout, so the archiving trigger can copy nine columns with
    ' a plain INSERT ... SELECT while the archive's own identity fills UNI_ID.
    SQLCommand = "SET ANSI_NULLS ON;
SET QUOTED_IDENTIFIER ON;
SET ANSI_PADDING ON;
CREATE TABLE [dbo].[selratec_WELROTRA_DbLogArchive](
	[SID] [uniqueidentifier] ROWGUIDCOL  NOT NULL,
	[EventSerial] [float] NULL,
	[EventDate] [datetime] NULL,
	[DataType] [varchar](100) NULL,
	[ActionType] [int] NULL,
	[TableName] [varchar](100) NULL,
	[SID_TblRec] [uniqueidentifier] NULL,
	[Owner] [varchar](20) NULL,
	[Last_User] [varchar](50) NULL,
	[UNI_ID] [int] IDENTITY(1,1) NOT NULL,
 CONSTRAINT [PK_selratec_WELROTRA_DbLogArchive] PRIMARY KEY NONCLUSTERED 
(
	[SID] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] 
) ON [PRIMARY]; 
SET ANSI_PADDING OFF; 
ALTER TABLE [dbo].[selratec_WELROTRA_DbLogArchive] ADD  CONSTRAINT [DF_selratec_WELROTRA_DbLogArchive_ID]  DEFAULT (newid()) FOR [SID];"

    objDbTemp.Execute_Command(SQLCommand)

    ' Both tables are indexed on EventDate, the column both archiving triggers filter on.
    SQLCommand = "CREATE NONCLUSTERED INDEX [IX_selratec_WELROTRA_DbLog] ON [dbo].[selratec_WELROTRA_DbLog] (
  [EventDate] ASC
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];"

    objDbTemp.Execute_Command(SQLCommand)

    SQLCommand = "CREATE NONCLUSTERED INDEX [IX_selratec_WELROTRA_DbLogArchive] ON [dbo].[selratec_WELROTRA_DbLogArchive] (
  [EventDate] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];"

    ' The indexes are created before the triggers that rely on EventDate filters.
    objDbTemp.Execute_Command(SQLCommand)

    ' Log-Trigger
    SQLCommand = "CREATE TRIGGER [dbo].[unisync_Archive]
  ON [dbo].[selratec_WELROTRA_DbLog]
  AFTER INSERT
AS
  SET NOCOUNT ON;

  INSERT INTO [dbo].[selratec_WELROTRA_DbLogArchive]
  SELECT [SID]
        ,[EventSerial]
        ,[EventDate]
        ,[DataType]
        ,[ActionType]
        ,[TableName]
        ,[SID_TblRec]
        ,[Owner]
        ,[Last_User]
    FROM [dbo].[selratec_WELROTRA_DbLog]
   WHERE [EventDate] < DATEADD(month, -3, GETDATE());

  DELETE
    FROM [dbo].[selratec_WELROTRA_DbLog]
   WHERE [EventDate] < DATEADD(month, -3, GETDATE());"

    ' The trigger just created fires after each insert into the log table. It moves every row
    ' older than three months by EventDate into the archive and then deletes those rows from the
    ' log, so archiving happens only while something keeps writing to the log.
    objDbTemp.Execute_Command(SQLCommand)

    ' Log-Truncate
    SQLCommand = "CREATE TRIGGER [dbo].[unisync_Archive_Truncate]
  ON [dbo].[selratec_WELROTRA_DbLogArchive]
  AFTER INSERT
AS
  SET NOCOUNT ON;

  DELETE
	  FROM [dbo].[selratec_WELROTRA_DbLogArchive]
   WHERE [EventDate] < DATEADD(month, -6, GETDATE());"

    ' This trigger fires on inserts into the archive, which the trigger above performs, and
    ' deletes archive rows older than six months. Old archive rows are therefore purged only when
    ' something new is archived.
    objDbTemp.Execute_Command(SQLCommand)

  End Sub

  ''' <summary>
  ''' Erzeugt die Tabelle für die Systeminformationen
  ''' </summary>
  Private Sub CreateSysTable()
    ' Two batches: the table, then its index.
    Dim SQLCommand As String

    ' SID defaults to newid(). Nothing else in this module writes to this table; only its SID
    ' column name is read back.
    SQLCommand = "SET ANSI_NULLS ON;
SET QUOTED_IDENTIFIER ON;
SET ANSI_PADDING ON;
CREATE TABLE [dbo].[selratec_WELROTRA_DbSys](
	[SID] [uniqueidentifier] ROWGUIDCOL  NOT NULL,
	[Product] [varchar](50) NULL,
	[EntryType] [varchar](50) NULL,
	[Info] [varchar](100) NULL,
	[TimeStamp] [datetime] NULL,
 CONSTRAINT [PK_selratec_WELROTRA_DbSys] PRIMARY KEY CLUSTERED 
(
	[SID] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] 
) ON [PRIMARY]; 
SET ANSI_PADDING OFF; 
ALTER TABLE [dbo].[selratec_WELROTRA_DbSys] ADD  CONSTRAINT [DF_SID_selratec_WELROTRA_DbSys]  DEFAULT (newid()) FOR [SID];"

    objDbTemp.Execute_Command(SQLCommand)

    ' Composite nonclustered index over the four descriptive columns plus SID.
    SQLCommand = "CREATE NONCLUSTERED INDEX [IX_selratec_WELROTRA_DbSys] ON [dbo].[selratec_WELROTRA_DbSys] (
  [Product] ASC,
  [EntryType] ASC,
  [Info] ASC,
  [TimeStamp] ASC,
	[SID] ASC 
) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];"

    ' The result is ignored here as well. The caller's refilled lookup decides whether the table
    ' exists.
    objDbTemp.Execute_Command(SQLCommand)

  End Sub

  ''' <summary>
  ''' Erzeugt die Trägertabelle für die Einstellungsdaten
  ''' </summary>
  Private Sub CreateCtrlTable()
    ' A single batch with no index.
    Dim SQLCommand As String

    ' SID has no default, and DISABLE_TRIGGER and LOG_ACTIVITY are NOT NULL without defaults. That
    ' is why CreateCtrlEntry supplies newid() and 0 for them explicitly.
    SQLCommand = "SET ANSI_NULLS ON;
SET QUOTED_IDENTIFIER ON;
SET ANSI_PADDING ON;
CREATE TABLE [dbo].[selratec_WELROTRA_DbCtrl](
	[SECTION] [varchar](50) NULL,
	[DISABLE_TRIGGER] [bit] NOT NULL,
	[LOG_ACTIVITY] [bit] NOT NULL,
	[LOG_FILEPATH] [varchar](255) NULL,
	[LOG_SERVERPATH] [varchar](255) NULL,
	[ERFDAT] [datetime] NULL,
	[ERFUSER] [varchar](30) NULL,
	[LASTDAT] [datetime] NULL,
	[LASTUSER] [varchar](30) NULL,
	[SID] [uniqueidentifier] ROWGUIDCOL  NOT NULL,
	[DESCRIPTION] [varchar](250) NULL,
 CONSTRAINT [PK_selratec_WELROTRA_DbCtrl] PRIMARY KEY CLUSTERED
(
        [SID] ASC
) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]
) ON [PRIMARY]"

    ' The result is ignored. CheckUNITables detects a failure because the name lookup stays empty.
    objDbTemp.Execute_Command(SQLCommand)
  End Sub
#End Region
#Region "CtrlEntry"

  ''' <summary>
  ''' Makes sure the control table has a row whose SECTION the triggers can consult, and records
  ''' that SECTION in strOLCTriggerSectionName. It requires strTABLE_Ctrl and objDbTemp to be set,
  ''' which CheckUNITables does before calling it.
  ''' </summary>
  Private Sub CreateCtrlEntry()
    ' Column list of the control table, used to adapt the INSERT to this variant of the table.
    Dim vl As ValueList = New ValueList
    Dim SQLCommand As String = String.Empty
    Dim fieldSID As String = String.Empty
    Dim fieldDESCRIPTION As String = String.Empty

    ' die für diese Datenbank richtigen Feldnamen ermitteln ...
    Fill_FieldList(strTABLE_Ctrl, vl)
    ' The SID column name differs between table variants. The first of the two names that exists
    ' is used, or an empty string if neither does.
    fieldSID = GetFieldName(vl, "SID,SID_uni_DbCtrl")
    ' DESCRIPTION is optional; when it is absent, the INSERT leaves out both the column and its
    ' value.
    fieldDESCRIPTION = GetFieldName(vl, "DESCRIPTION")

    ' die Triggerbezeichnungen für die Zieldatenbank ermitteln ...
    SQLCommand = "SELECT TOP 1" & vbLf & _
                 "       IsNULL([SECTION], '')" & vbLf & _
                 "  FROM [dbo].[" & strTABLE_Ctrl & "]" & vbLf & _
                 " WHERE ([SECTION] IN ('Sync. extern','Outlook_Sync'))"
    ' Accepts either of the two SECTION values. IsNULL turns a NULL SECTION into an empty string,
    ' and the second argument passes '' as the fallback, so both lead to creating a row below.
    strOLCTriggerSectionName = CStr(objDbTemp.GetSingleValue(SQLCommand, ""))

    ' Control-Sektion anlegen?
    If (strOLCTriggerSectionName.Trim.Length = 0) Then
      ' New rows always get the second of the two accepted values. The distribution, category and
      ' subscription triggers look up both values anyway.
      strOLCTriggerSectionName = "Outlook_Sync"

      ' The trigger switch and activity logging start at 0. Creation and change stamps get the
      ' server time, and the SID gets newid() because the table has no default for it.
      SQLCommand = "INSERT INTO [dbo].[" & strTABLE_Ctrl & "]" & vbCrLf & _
                   "      ([SECTION]" & vbCrLf & _
                   "      ,[DISABLE_TRIGGER]" & vbCrLf & _
                   "      ,[LOG_ACTIVITY]" & vbCrLf & _
                   "      ,[ERFDAT]" & vbCrLf & _
                   "      ,[ERFUSER]" & vbCrLf & _
                   "      ,[LASTDAT]" & vbCrLf & _
                   "      ,[LASTUSER]" & vbCrLf & _
                   "      ,[" & fieldSID & "]" & vbCrLf & _
                   IIf(fieldDESCRIPTION.Length > 0, _
                          "      ,[DESCRIPTION]" & vbCrLf, _
                          "") & _
                   ")" & vbCrLf & _
                   "  VALUES" & vbCrLf & _
                   "      (" & objDbTemp.GetSQLString(strOLCTriggerSectionName) & vbCrLf & _
                   "      ,0" & vbCrLf & _
                   "      ,0" & vbCrLf & _
                   "      ,GETDATE()" & vbCrLf & _
                   "      ,'Administrator'" & vbCrLf & _
                   "      ,GETDATE()" & vbCrLf & _
                   "      ,'Administrator'" & vbCrLf & _
                   "      ,newid()" & _
                   IIf(fieldDESCRIPTION.Length > 0, _
                          vbCrLf & "      ,'Schaltet die cRM-seitige Outlook-Synchronisation an oder aus'", _
                          "") & _
                   ")"
      ' On failure the section name is cleared, so the person, company and communication triggers
      ' are generated without the DISABLE_TRIGGER test.
      If Not objDbTemp.Execute_Command(SQLCommand) Then
        strOLCTriggerSectionName = String.Empty
      End If
    End If
  End Sub

#End Region
#Region "Create Triggers"

  ''' <summary>
  ''' prüft die Synchronisations-Trigger und aktualisiert sie bzw. legt sie neu an.
  ''' </summary>
  ''' <param name="Forced">
  ''' Die Prüfung wird unabhängig erzwungen.
  ''' </param>
  Private Sub CheckSyncTriggers(ByVal Forced As Boolean)
    ' Abbruch-Kennzeichen
    Dim bCancel As Boolean = False

    ' Name des aktuellen Datenobjekts.
    Dim strName As String = String.Empty

    ' Status-Referenz für das aktuelle Objekt.
    Dim obs As DbObjectState = DbObjectState.Unknown

    ' vorzugsweise auf Settings zugreifen.
    If Not (modConnector.objConnector Is Nothing) Then
      ' Every block below reads the connector settings through this With. When no connector exists
      ' nothing runs and all six flags keep their values.
      With modConnector.objConnector.Settings
        ' nur migrieren, wenn noch nötig oder erzwungen.
        If (Forced) OrElse (Not .DataModelChecked) Then
          ' zunächst einmal die alten Trigger raus ...
          For idx As Integer = 1 To 5
            ' For each of five tables (person, company, communication, distribution,
            ' subscription), the existing trigger is found and dropped, so the creation pass below
            ' finds none and rebuilds it. The category table is not part of this loop. When called
            ' from CheckUNITables, CheckFields has already set DataModelChecked, so on that path
            ' this pass runs only when Forced.
            Dim strTrigger As String = String.Empty
            Dim strTriggerName As String = String.Empty

            ' Maps the slot number to the table and to the settings key of its object state.
            Select Case idx
              Case 1
                strTrigger = modConnector.objConnector.Settings.Table_PERSONEN
                strName = "TrPers"
              Case 2
                strTrigger = modConnector.objConnector.Settings.Table_FIRMEN
                strName = "TrComp"
              Case 3
                strTrigger = modConnector.objConnector.Settings.Table_KOMMUNIKATION
                strName = "TrComm"
              Case 4
                strTrigger = modConnector.objConnector.Settings.Table_zVERTEILER
                strName = "TrDist"
              Case 5
                ' strTABLE_ABOS may be empty when subscriptions are skipped; the length test below
                ' then leaves this slot out.
                strTrigger = strTABLE_ABOS
                strName = "TrAbo"
            End Select

            If (strTrigger.Length > 0) Then
              ' Abfrage der Metadaten ... Name des Triggers
              If (Forced) OrElse _
                 (modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found) Then
                ' Finds a trigger whose parent object has the table's name and whose own name
                ' starts with unisync_ or unilog_. TOP 1 with ORDER BY name DESC picks the
                ' alphabetically last such name, so at most one trigger per table is dropped per
                ' call.
                strTriggerName = CStr(objDbTemp.GetSingleValue("SELECT TOP 1 s.[name]" & _
                                                               " FROM [dbo].[sysobjects] s" & _
                                                               " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                               " WHERE (s.[xtype] = 'TR')" & _
                                                               " AND (p.[name] = '" & strTrigger & "')" & _
                                                               " AND ((s.[name] LIKE 'unisync_%')" & _
                                                               " OR (s.[name] LIKE 'unilog_%'))" & _
                                                               " ORDER BY s.[name] DESC", ""))
                ' An empty name means the table has no matching trigger, so there is nothing to
                ' drop.
                If (strTriggerName.Length > 0) Then
                  ' ... und dann: Ab mit dir!
                  If Not objDbTemp.Execute_Command("DROP TRIGGER [dbo].[" & strTriggerName & "]") Then
                    ' A failed DROP is only reported and the loop continues. Whenever the creation
                    ' pass checks this table, it then finds the old trigger still present and
                    ' keeps it.
                    MyMsgBox(Replace(GetCultureString("001099"), _
                                     "@trigger", _
                                     strTriggerName), _
                             MsgBoxStyle.Critical, _
                             GetCultureString("001098"))
                  End If
                End If
              Else
                MyMsgBox(Replace(GetCultureString("001099"), _
                                 "@trigger", _
                                 strTriggerName), _
                         MsgBoxStyle.Critical, _
                         GetCultureString("001098"))
              End If
            End If
          Next idx
        End If

        ' -----------------------------------------------------------
        ' In Microsoft Outlook dargestellte Objekte neu anlegen ...
        ' ... hierfür jeweils Konfiguration prüfen ...
        Dim strEmp_AddSID As String
        ' strEmp_AddSID is the employee-table column used in the employee joins.
        ' strEmp_AddSID_Value is the NULL substitute for the delegate comparison. Each block
        ' assigns them before use.
        Dim strEmp_AddSID_Value As String
        ' Each block assembles its whole CREATE TRIGGER batch in this variable before running it
        ' once.
        Dim SQLCommand As String = String.Empty

        ' den Triggernamen ermitteln ...
        strEmp_AddSID = String.Empty
        strEmp_AddSID_Value = String.Empty
        ' strName serves as the settings key for the object state and also as the label
        ' HasCustomTrigger shows.
        strName = "TrPers"
        ' All these settings must be non-empty. Otherwise the person trigger does not apply, and
        ' the final Else sets state Unknown and the flag True.
        If (strTABLE_Ctrl.Length > 0) AndAlso _
           (strTABLE_SYNCLOG.Length > 0) AndAlso _
           (.Table_PERSONEN.Length > 0) AndAlso _
           (.PERS_SID.Length > 0) AndAlso _
           (.PERS_LastUser.Length > 0) AndAlso _
           (.PERS_Name.Length > 0) AndAlso _
           (.PERS_Vorname.Length > 0) AndAlso _
           (.PERS_Mail.Length > 0) AndAlso _
           (.PERS_SID_Firma.Length > 0) Then
          ' ist die Personentabelle verbunden?
          obs = CType(modConnector.objConnector.Settings.Db_ObjectState(strName), DbObjectState)
          ' Skip is honoured unless Forced; with Skip this block only sets the flag.
          If (Forced) OrElse _
             (obs <> DbObjectState.Skip) Then
            ' Selects -1 for each matching trigger, with 0 passed as the fallback. CBool maps -1
            ' to True and 0 to False, so the flag is True exactly when a unisync_ or unilog_
            ' trigger sits on the table.
            bolTriggerOK_1 = CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                            " FROM [dbo].[sysobjects] s" & _
                                                            " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                            " WHERE (s.[xtype] = 'TR')" & _
                                                            " AND (p.[name] = '" & .Table_PERSONEN & "')" & _
                                                            " AND ((s.[name] LIKE 'unisync_%')" & _
                                                            " OR (s.[name] LIKE 'unilog_%'))", _
                                                             0))
            ' Only a missing trigger leads to the create-or-ask path.
            If Not (bolTriggerOK_1) Then
              ' Forced creates without asking; otherwise the user must confirm.
              If (Forced) OrElse _
                 (IsCreationAllowed(GetCultureString("001068"))) Then
                ' Employees are joined on the column named by EMP_SID when the person's employee
                ' reference is a GUID column, and otherwise on the user-name column. Example: a
                ' uniqueidentifier reference produces im.[EMP_SID column] = i.[PERS_REL_Emp
                ' column].
                If (objDbTemp.FieldType(.Table_PERSONEN, .PERS_REL_Emp).ToLower = "uniqueidentifier") Then
                  strEmp_AddSID = .EMP_SID
                Else
                  strEmp_AddSID = .EMP_UserName
                End If

                ' The trigger is named unisync_ plus the table name, which matches the pattern the
                ' existence checks search for, and fires on insert, update and delete. The
                ' @@ROWCOUNT test returns at once when the firing statement touched no rows.
                SQLCommand = "CREATE TRIGGER [dbo].[unisync_" & .Table_PERSONEN & "]" & vbCrLf & _
                             "ON [dbo].[" & .Table_PERSONEN & "] " & vbCrLf & _
                             "AFTER INSERT, UPDATE, DELETE " & vbCrLf & _
                             "AS " & vbCrLf & _
                             "BEGIN" & vbCrLf & _
                             "	IF (@@ROWCOUNT = 0)" & vbCrLf & _
                             "		RETURN;" & vbCrLf & _
                             vbCrLf & _
                             "	SET NOCOUNT ON;" & vbCrLf & _
                             vbCrLf

                ' falls die Control-Tabelle bekannt ist, kann über den Eintrag [DisableTrigger] das Auslösen des Triggers verhindert werden ...
                If (strOLCTriggerSectionName.Length > 0) Then
                  ' Returns without logging when the control row for this section has
                  ' DISABLE_TRIGGER set to 1. A missing row or a NULL value counts as enabled.
                  SQLCommand &= "	IF (IsNULL((SELECT TOP 1" & vbCrLf & _
                                "					   IsNULL([DISABLE_TRIGGER], 0)" & vbCrLf & _
                                "				  FROM [dbo].[" & strTABLE_Ctrl & "]" & vbCrLf & _
                                "				 WHERE ([SECTION] = " & objDbTemp.GetSQLString(strOLCTriggerSectionName) & ")" & vbCrLf & _
                                "			   ), 0) = 1)" & vbCrLf & _
                                "		RETURN;" & vbCrLf & _
                                vbCrLf
                End If

                ' @EmptyGuid is a fresh random GUID and @EmptyDate a fixed date. Each replaces
                ' NULL on both sides of a comparison, so NULL against NULL compares equal while
                ' NULL against a value compares unequal. The cursor reads three unioned sets, each
                ' giving record SID, action code, the employee user name for the new and the old
                ' row, and last user.
                SQLCommand &= "	DECLARE @EmptyGuid uniqueidentifier;" & vbCrLf & _
                             "	DECLARE @EmptyDate datetime;" & vbCrLf & _
                             "	DECLARE @Now datetime;" & vbCrLf & _
                             "	DECLARE @Serial float;" & vbCrLf & _
                             "	DECLARE @Action int;" & vbCrLf & _
                             "	DECLARE @SID_P uniqueidentifier;" & vbCrLf & _
                             "	DECLARE @iUser nvarchar(20);" & vbCrLf & _
                             "	DECLARE @dUser nvarchar(20);" & vbCrLf & _
                             "	DECLARE @LastUser nvarchar(20);" & vbCrLf & _
                             vbCrLf & _
                             "	SET @EmptyGuid = newid();" & vbCrLf & _
                             "	SET @EmptyDate = CAST('45010101' AS datetime);" & vbCrLf & _
                             vbCrLf & _
                             "	DECLARE curOLCPERS CURSOR LOCAL FAST_FORWARD FOR" & vbCrLf & _
                             "     SELECT i.[" & .PERS_SID & "]" & vbCrLf & _
                             "          , 1 AS [ACTION]" & vbCrLf & _
                             "          , " & IIf(.PERS_REL_Emp.Length > 0, "im.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_i]" & vbCrLf & _
                             "          , CAST(NULL  AS nvarchar(20)) AS [CRMUSERNAME_d]" & vbCrLf & _
                             "          , i.[" & .PERS_LastUser & "]" & vbCrLf & _
                             "       FROM inserted i" & vbCrLf & _
                             "         LEFT JOIN deleted d ON d.[" & .PERS_SID & "] = i.[" & .PERS_SID & "]" & vbCrLf
                ' Without an employee relation, the user-name columns are NULL casts and no
                ' employee join is added.
                If (.PERS_REL_Emp.Length > 0) Then
                  SQLCommand &= "         LEFT JOIN [dbo].[" & .Table_EMP & "] im ON im.[" & strEmp_AddSID & "] = i.[" & .PERS_REL_Emp & "]" & vbCrLf
                End If
                ' First set: rows in inserted with no partner in deleted get action 1. The second
                ' set, starting here, pairs inserted with deleted, which is what an UPDATE
                ' produces.
                SQLCommand &= "      WHERE (d.[" & .PERS_SID & "] IS NULL)" & vbCrLf & _
                              "     UNION ALL" & vbCrLf & _
                              "     SELECT i.[" & .PERS_SID & "]" & vbCrLf
                ' With a deletion-flag column configured, an update that leaves the flag non-zero
                ' is logged as action 3 instead of 2. Example: setting the flag from 0 to 1 yields
                ' action 3 for that record.
                If (.PERS_LOESCH_CHECK.Length > 0) Then
                  SQLCommand &= "          , CASE IsNULL(i.[" & .PERS_LOESCH_CHECK & "], 0)" & vbCrLf & _
                                "              WHEN 0 THEN 2" & vbCrLf & _
                                "              ELSE 3" & vbCrLf & _
                                "            END AS [ACTION]" & vbCrLf
                Else
                  ' Without a deletion flag, every qualifying update is action 2.
                  SQLCommand &= "          , 2 AS [ACTION]" & vbCrLf
                End If
                ' Updates carry both user names, so a change of responsible employee is visible to
                ' the log owner logic.
                SQLCommand &= "          , " & IIf(.PERS_REL_Emp.Length > 0, "im.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_i]" & vbCrLf & _
                              "          , " & IIf(.PERS_REL_Emp.Length > 0, "dm.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_d]" & vbCrLf & _
                              "          , i.[" & .PERS_LastUser & "]" & vbCrLf & _
                              "       FROM inserted i" & vbCrLf & _
                              "         INNER JOIN deleted d ON d.[" & .PERS_SID & "] = i.[" & .PERS_SID & "]" & vbCrLf
                If (.PERS_REL_Emp.Length > 0) Then
                  SQLCommand &= "         LEFT JOIN [dbo].[" & .Table_EMP & "] im ON im.[" & strEmp_AddSID & "] = i.[" & .PERS_REL_Emp & "]" & vbCrLf & _
                                "         LEFT JOIN [dbo].[" & .Table_EMP & "] dm ON dm.[" & strEmp_AddSID & "] = d.[" & .PERS_REL_Emp & "]" & vbCrLf
                End If
                ' An update is logged only when a tracked column differs. Name, first name, mail
                ' and company reference are always compared; the optional columns below only when
                ' configured. A statement that changes only untracked columns therefore produces
                ' no log row.
                SQLCommand &= "      WHERE (IsNULL(i.[" & .PERS_Name & "], '') <> IsNULL(d.[" & .PERS_Name & "], ''))" & vbCrLf & _
                              "         OR (IsNULL(i.[" & .PERS_Vorname & "], '') <> IsNULL(d.[" & .PERS_Vorname & "], ''))" & vbCrLf & _
                              "         OR (IsNULL(i.[" & .PERS_Mail & "], '') <> IsNULL(d.[" & .PERS_Mail & "], ''))" & vbCrLf & _
                              "         OR (IsNULL(i.[" & .PERS_SID_Firma & "], @EmptyGuid) <> IsNULL(d.[" & .PERS_SID_Firma & "], @EmptyGuid))" & vbCrLf

                ' Each optional column adds one OR condition, using an empty string as its NULL
                ' substitute unless noted otherwise.
                If (.PERS_Anrede.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Anrede & "], '') <> IsNULL(d.[" & .PERS_Anrede & "], ''))" & vbCrLf
                End If
                If (.PERS_Titel.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Titel & "], '') <> IsNULL(d.[" & .PERS_Titel & "], ''))" & vbCrLf
                End If
                If (.PERS_Grade.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Grade & "], '') <> IsNULL(d.[" & .PERS_Grade & "], ''))" & vbCrLf
                End If
                If (.PERS_Namenszusatz.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Namenszusatz & "], '') <> IsNULL(d.[" & .PERS_Namenszusatz & "], ''))" & vbCrLf
                End If
                If (.PERS_Briefanrede.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Briefanrede & "], '') <> IsNULL(d.[" & .PERS_Briefanrede & "], ''))" & vbCrLf
                End If
                If (.PERS_Grad.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Grad & "], '') <> IsNULL(d.[" & .PERS_Grad & "], ''))" & vbCrLf
                End If
                If (.PERS_Position.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Position & "], '') <> IsNULL(d.[" & .PERS_Position & "], ''))" & vbCrLf
                End If
                If (.PERS_Abteilung.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Abteilung & "], '') <> IsNULL(d.[" & .PERS_Abteilung & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Strasse.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Strasse & "], '') <> IsNULL(d.[" & .PERS_PRIV_Strasse & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Postfach.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Postfach & "], '') <> IsNULL(d.[" & .PERS_PRIV_Postfach & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_PLZ.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_PLZ & "], '') <> IsNULL(d.[" & .PERS_PRIV_PLZ & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Ort.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Ort & "], '') <> IsNULL(d.[" & .PERS_PRIV_Ort & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Bundesland.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Bundesland & "], '') <> IsNULL(d.[" & .PERS_PRIV_Bundesland & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Land.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Land & "], '') <> IsNULL(d.[" & .PERS_PRIV_Land & "], ''))" & vbCrLf
                End If
                If (.PERS_SONST_Strasse.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_SONST_Strasse & "], '') <> IsNULL(d.[" & .PERS_SONST_Strasse & "], ''))" & vbCrLf
                End If
                If (.PERS_SONST_Postfach.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_SONST_Postfach & "], '') <> IsNULL(d.[" & .PERS_SONST_Postfach & "], ''))" & vbCrLf
                End If
                If (.PERS_SONST_PLZ.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_SONST_PLZ & "], '') <> IsNULL(d.[" & .PERS_SONST_PLZ & "], ''))" & vbCrLf
                End If
                If (.PERS_SONST_Ort.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_SONST_Ort & "], '') <> IsNULL(d.[" & .PERS_SONST_Ort & "], ''))" & vbCrLf
                End If
                If (.PERS_SONST_Bundesland.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_SONST_Bundesland & "], '') <> IsNULL(d.[" & .PERS_SONST_Bundesland & "], ''))" & vbCrLf
                End If
                If (.PERS_SONST_Land.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_SONST_Land & "], '') <> IsNULL(d.[" & .PERS_SONST_Land & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Telefon.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Telefon & "], '') <> IsNULL(d.[" & .PERS_PRIV_Telefon & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Telefax.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Telefax & "], '') <> IsNULL(d.[" & .PERS_PRIV_Telefax & "], ''))" & vbCrLf
                End If
                If (.PERS_Telefon.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Telefon & "], '') <> IsNULL(d.[" & .PERS_Telefon & "], ''))" & vbCrLf
                End If
                If (.PERS_Telefax.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Telefax & "], '') <> IsNULL(d.[" & .PERS_Telefax & "], ''))" & vbCrLf
                End If
                If (.PERS_Mobil.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Mobil & "], '') <> IsNULL(d.[" & .PERS_Mobil & "], ''))" & vbCrLf
                End If
                If (.PERS_HauptTelefon.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_HauptTelefon & "], '') <> IsNULL(d.[" & .PERS_HauptTelefon & "], ''))" & vbCrLf
                End If
                If (.PERS_AutoTelefon.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_AutoTelefon & "], '') <> IsNULL(d.[" & .PERS_AutoTelefon & "], ''))" & vbCrLf
                End If
                If (.PERS_FunkTelefon.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_FunkTelefon & "], '') <> IsNULL(d.[" & .PERS_FunkTelefon & "], ''))" & vbCrLf
                End If
                If (.PERS_PRIV_Web.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_PRIV_Web & "], '') <> IsNULL(d.[" & .PERS_PRIV_Web & "], ''))" & vbCrLf
                End If
                ' Date columns use @EmptyDate as their NULL substitute, GUID columns @EmptyGuid,
                ' and all other columns an empty string.
                If (.PERS_Geburtstag.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Geburtstag & "], @EmptyDate) <> IsNULL(d.[" & .PERS_Geburtstag & "], @EmptyDate))" & vbCrLf
                End If
                If (.PERS_Jahrestag.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Jahrestag & "], @EmptyDate) <> IsNULL(d.[" & .PERS_Jahrestag & "], @EmptyDate))" & vbCrLf
                End If
                If (.PERS_Sprache.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Sprache & "], '') <> IsNULL(d.[" & .PERS_Sprache & "], ''))" & vbCrLf
                End If
                If (.PERS_Foto.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Foto & "], '') <> IsNULL(d.[" & .PERS_Foto & "], ''))" & vbCrLf
                End If
                If (.PERS_Bemerkung.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Bemerkung & "], '') <> IsNULL(d.[" & .PERS_Bemerkung & "], ''))" & vbCrLf
                End If
                If (.PERS_Kategorie.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Kategorie & "], '') <> IsNULL(d.[" & .PERS_Kategorie & "], ''))" & vbCrLf
                End If
                If (.PERS_AssistentName.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_AssistentName & "], '') <> IsNULL(d.[" & .PERS_AssistentName & "], ''))" & vbCrLf
                End If
                If (.PERS_AssistentTel.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_AssistentTel & "], '') <> IsNULL(d.[" & .PERS_AssistentTel & "], ''))" & vbCrLf
                End If
                If (.PERS_Userfield1.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Userfield1 & "], '') <> IsNULL(d.[" & .PERS_Userfield1 & "], ''))" & vbCrLf
                End If
                If (.PERS_Userfield2.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Userfield2 & "], '') <> IsNULL(d.[" & .PERS_Userfield2 & "], ''))" & vbCrLf
                End If
                If (.PERS_Userfield3.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Userfield3 & "], '') <> IsNULL(d.[" & .PERS_Userfield3 & "], ''))" & vbCrLf
                End If
                If (.PERS_Userfield4.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_Userfield4 & "], '') <> IsNULL(d.[" & .PERS_Userfield4 & "], ''))" & vbCrLf
                End If
                ' The deletion flag itself is compared too, so toggling it counts as a change even
                ' when nothing else differs.
                If (.PERS_LOESCH_CHECK.Length > 0) Then
                  SQLCommand &= "         OR (IsNULL(i.[" & .PERS_LOESCH_CHECK & "], '') <> IsNULL(d.[" & .PERS_LOESCH_CHECK & "], ''))" & vbCrLf
                End If
                ' Third set: rows only in deleted get action 3, with the old row's employee user
                ' name and last user.
                SQLCommand &= "     UNION ALL" & vbCrLf & _
                              "     SELECT d.[" & .PERS_SID & "]" & vbCrLf & _
                              "          , 3 AS [ACTION]" & vbCrLf & _
                              "          , CAST(NULL  AS nvarchar(20)) AS [CRMUSERNAME_i]" & vbCrLf & _
                              "          , " & IIf(.PERS_REL_Emp.Length > 0, "dm.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_d]" & vbCrLf & _
                              "          , d.[" & .PERS_LastUser & "]" & vbCrLf & _
                              "       FROM deleted d" & vbCrLf & _
                              "         LEFT JOIN inserted i ON i.[" & .PERS_SID & "] = d.[" & .PERS_SID & "]" & vbCrLf
                ' Only the old row's employee is joined, because the new one does not exist.
                If (.PERS_REL_Emp.Length > 0) Then
                  SQLCommand &= "         LEFT JOIN [dbo].[" & .Table_EMP & "] dm ON dm.[" & strEmp_AddSID & "] = d.[" & .PERS_REL_Emp & "]" & vbCrLf
                End If
                ' All rows of one firing share @Now and @Serial, the float form of the same
                ' timestamp. Each cursor row yields one log row with DataType 'Contact', TableName
                ' set to the person table, and Owner set to the new employee user name or, when
                ' that is NULL, the old one.
                SQLCommand &= "      WHERE (i.[" & .PERS_SID & "] IS NULL);" & vbCrLf & _
                              vbCrLf & _
                              " SET @Now = getdate();" & vbCrLf & _
                              " SET @Serial = CAST(@Now as float);" & vbCrLf & _
                              vbCrLf & _
                              " OPEN curOLCPERS;" & vbCrLf & _
                              vbCrLf & _
                              " WHILE (1 = 1)" & vbCrLf & _
                              "     BEGIN" & vbCrLf & _
                              "         FETCH NEXT FROM curOLCPERS INTO @SID_P, @Action, @iUser, @dUser, @LastUser;" & vbCrLf & _
                              vbCrLf & _
                              "         IF (@@FETCH_STATUS <> 0)" & vbCrLf & _
                              "             BREAK;" & vbCrLf & _
                              vbCrLf & _
                              "         INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                              "             ( [SID]" & vbCrLf & _
                              "             , [EventSerial]" & vbCrLf & _
                              "             , [EventDate]" & vbCrLf & _
                              "             , [DataType]" & vbCrLf & _
                              "             , [ActionType]" & vbCrLf & _
                              "             , [TableName]" & vbCrLf & _
                              "             , [SID_TblRec]" & vbCrLf & _
                              "             , [Owner]" & vbCrLf & _
                              "             , [Last_User])" & vbCrLf & _
                              "         VALUES ( newid()" & vbCrLf & _
                              "             , @Serial" & vbCrLf & _
                              "             , @Now" & vbCrLf & _
                              "             , 'Contact'" & vbCrLf & _
                              "             , @Action" & vbCrLf & _
                              "             , " & objDbTemp.GetSQLString(.Table_PERSONEN, 100) & vbCrLf & _
                              "             , @SID_P" & vbCrLf & _
                              "             , IsNULL(@iUser, @dUser)" & vbCrLf & _
                              "             , @LastUser);" & vbCrLf & _
                              "     END" & vbCrLf & _
                              vbCrLf & _
                              "	CLOSE curOLCPERS;" & vbCrLf & _
                              " DEALLOCATE curOLCPERS;" & vbCrLf & _
                              "END"

                ' SQLCommand erzeugt
                objDbTemp.Execute_Command(SQLCommand)

                ' nachprüfen
                If (CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                   " FROM [dbo].[sysobjects] s" & _
                                                   " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                   " WHERE (s.[xtype] = 'TR')" & _
                                                   " AND (p.[name] = '" & .Table_PERSONEN & "')" & _
                                                   " AND ((s.[name] LIKE 'unisync_%')" & _
                                                   " OR (s.[name] LIKE 'unilog_%'))", _
                                                   0))) Then
                  ' Success is judged by querying sysobjects again, not by the return value of
                  ' Execute_Command.
                  modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                  bolTriggerOK_1 = True
                Else
                  ' hat nicht funktioniert — hier ist Ende im Gelände...
                  modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                  ' bolTriggerOK_1 is still False from the existence check, so CheckUNITables
                  ' returns False. All later blocks are skipped.
                  bCancel = True
                End If
              Else
                ' When the user declines creation, a second question decides: a confirmed custom
                ' trigger stores Skip, which later non-forced runs honour by not checking this
                ' table again.
                If (HasCustomTrigger(strName)) Then
                  modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Skip
                  bolTriggerOK_1 = True
                Else
                  ' Missing plus cancel: the person table has neither a generated nor a confirmed
                  ' custom trigger.
                  modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                  bCancel = True
                End If
              End If
            Else
              ' An existing trigger is kept as it is; only the drop pass above removes it.
              modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
              bolTriggerOK_1 = True
            End If
          Else
            ' State Skip and not Forced: nothing is checked and the object counts as done.
            bolTriggerOK_1 = True
          End If
        Else
          ' The required settings are incomplete, so no trigger is expected; the state is reset to
          ' Unknown and the flag set True.
          modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
          bolTriggerOK_1 = True
        End If

        ' Firmen
        ' =================================
        If Not (bCancel) Then
          ' Company block. It has the same structure as the person block and runs only when no
          ' earlier block cancelled.
          strName = "TrComp"
          ' Company SID, last user, first name line and mail are required, as are the control and
          ' sync-log tables.
          If (strTABLE_Ctrl.Length > 0) AndAlso _
             (strTABLE_SYNCLOG.Length > 0) AndAlso _
             (.Table_FIRMEN.Length > 0) AndAlso _
             (.FIRM_SID.Length > 0) AndAlso _
             (.FIRM_LastUser.Length > 0) AndAlso _
             (.FIRM_Firma1.Length > 0) AndAlso _
             (.FIRM_Mail.Length > 0) Then
            ' Read the same way as for persons; Skip bypasses the check unless Forced.
            obs = CType(modConnector.objConnector.Settings.Db_ObjectState(strName), DbObjectState)
            If (Forced) OrElse _
               (obs <> DbObjectState.Skip) Then
              ' Same existence query as for persons, pointed at the company table.
              bolTriggerOK_2 = CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                              " FROM [dbo].[sysobjects] s" & _
                                                              " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                              " WHERE (s.[xtype] = 'TR')" & _
                                                              " AND (p.[name] = '" & .Table_FIRMEN & "')" & _
                                                              " AND ((s.[name] LIKE 'unisync_%')" & _
                                                              " OR (s.[name] LIKE 'unilog_%'))", _
                                                               0))
              ' A missing trigger leads to the create-or-ask path, confirmed with the company
              ' label.
              If Not (bolTriggerOK_2) Then
                If (Forced) OrElse _
                   (IsCreationAllowed(GetCultureString("001069"))) Then
                  ' The join column is chosen from the type of the company's employee reference,
                  ' independently of the choice made in the person block.
                  If (objDbTemp.FieldType(.Table_FIRMEN, .FIRM_REL_Emp).ToLower = "uniqueidentifier") Then
                    strEmp_AddSID = .EMP_SID
                  Else
                    strEmp_AddSID = .EMP_UserName
                  End If

                  ' Differs from the person trigger only in its columns, cursor name and compared
                  ' fields. Its header, @@ROWCOUNT test and DISABLE_TRIGGER test follow the same
                  ' rules.
                  SQLCommand = "CREATE TRIGGER [dbo].[unisync_" & .Table_FIRMEN & "]" & vbCrLf & _
                               "ON [dbo].[" & .Table_FIRMEN & "]" & vbCrLf & _
                               "AFTER INSERT, UPDATE, DELETE " & vbCrLf & _
                               "AS " & vbCrLf & _
                               "BEGIN" & vbCrLf & _
                               "	IF (@@ROWCOUNT = 0)" & vbCrLf & _
                               "		RETURN;" & vbCrLf & _
                               vbCrLf & _
                               "	SET NOCOUNT ON;" & vbCrLf & _
                               vbCrLf

                  ' falls die Control-Tabelle bekannt ist, kann über den Eintrag [DisableTrigger] das Auslösen des Triggers verhindert werden ...
                  If (strOLCTriggerSectionName.Length > 0) Then
                    ' Emitted only when CreateCtrlEntry produced a section name.
                    SQLCommand &= "	IF (IsNULL((SELECT TOP 1" & vbCrLf & _
                                  "					   IsNULL([DISABLE_TRIGGER], 0)" & vbCrLf & _
                                  "				  FROM [dbo].[" & strTABLE_Ctrl & "]" & vbCrLf & _
                                  "				 WHERE ([SECTION] = " & objDbTemp.GetSQLString(strOLCTriggerSectionName) & ")" & vbCrLf & _
                                  "			   ), 0) = 1)" & vbCrLf & _
                                  "		RETURN;" & vbCrLf & _
                                  vbCrLf
                  End If

                  ' Same variables and NULL substitutes as in the person trigger.
                  SQLCommand &= "	DECLARE @EmptyGuid uniqueidentifier;" & vbCrLf & _
                                "	DECLARE @EmptyDate datetime;" & vbCrLf & _
                                "	DECLARE @Now datetime;" & vbCrLf & _
                                "	DECLARE @Serial float;" & vbCrLf & _
                                "	DECLARE @Action int;" & vbCrLf & _
                                "	DECLARE @SID_F uniqueidentifier;" & vbCrLf & _
                                "	DECLARE @iUser nvarchar(20);" & vbCrLf & _
                                "	DECLARE @dUser nvarchar(20);" & vbCrLf & _
                                "	DECLARE @LastUser nvarchar(20);" & vbCrLf & _
                                vbCrLf & _
                                "	SET @EmptyGuid = newid();" & vbCrLf & _
                                "	SET @EmptyDate = CAST('45010101' AS datetime);" & vbCrLf & _
                                vbCrLf & _
                                "	DECLARE curOLCFIRM CURSOR LOCAL FAST_FORWARD FOR" & vbCrLf & _
                                "     SELECT i.[" & .FIRM_SID & "]" & vbCrLf & _
                                "          , 1 AS [ACTION]" & vbCrLf & _
                                "          , " & IIf(.FIRM_REL_Emp.Length > 0, "im.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_i]" & vbCrLf & _
                                "          , CAST(NULL  AS nvarchar(20)) AS [CRMUSERNAME_d]" & vbCrLf & _
                                "          , i.[" & .FIRM_LastUser & "]" & vbCrLf & _
                                "       FROM inserted i" & vbCrLf & _
                                "         LEFT JOIN deleted d ON d.[" & .FIRM_SID & "] = i.[" & .FIRM_SID & "]" & vbCrLf
                  ' The employee join is added only when a company-to-employee relation is
                  ' configured.
                  If (.FIRM_REL_Emp.Length > 0) Then
                    SQLCommand &= "         LEFT JOIN [dbo].[" & .Table_EMP & "] im ON im.[" & strEmp_AddSID & "] = i.[" & .FIRM_REL_Emp & "]" & vbCrLf
                  End If
                  ' New companies get action 1; the update set starts here.
                  SQLCommand &= "      WHERE (d.[" & .FIRM_SID & "] IS NULL)" & vbCrLf & _
                                "     UNION ALL" & vbCrLf & _
                                "     SELECT i.[" & .FIRM_SID & "]" & vbCrLf
                  ' Same deletion-flag rule as for persons: non-zero after the update means action
                  ' 3.
                  If (.FIRM_LOESCH_CHECK.Length > 0) Then
                    SQLCommand &= "          , CASE IsNULL(i.[" & .FIRM_LOESCH_CHECK & "], 0)" & vbCrLf & _
                                  "              WHEN 0 THEN 2" & vbCrLf & _
                                  "              ELSE 3" & vbCrLf & _
                                  "            END AS [ACTION]" & vbCrLf
                  Else
                    SQLCommand &= "          , 2 AS [ACTION]" & vbCrLf
                  End If
                  ' Both new and old user names are carried so Owner can fall back to the old one.
                  SQLCommand &= "          , " & IIf(.FIRM_REL_Emp.Length > 0, "im.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_i]" & vbCrLf & _
                                "          , " & IIf(.FIRM_REL_Emp.Length > 0, "dm.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_d]" & vbCrLf & _
                                "          , i.[" & .FIRM_LastUser & "]" & vbCrLf & _
                                "       FROM inserted i" & vbCrLf & _
                                "         INNER JOIN deleted d ON d.[" & .FIRM_SID & "] = i.[" & .FIRM_SID & "]" & vbCrLf
                  If (.FIRM_REL_Emp.Length > 0) Then
                    SQLCommand &= "         LEFT JOIN [dbo].[" & .Table_EMP & "] im ON im.[" & strEmp_AddSID & "] = i.[" & .FIRM_REL_Emp & "]" & vbCrLf & _
                                  "         LEFT JOIN [dbo].[" & .Table_EMP & "] dm ON dm.[" & strEmp_AddSID & "] = d.[" & .FIRM_REL_Emp & "]" & vbCrLf
                  End If
                  ' Company name 1 and mail are always compared; the optional address, phone, web
                  ' and remark columns below only when configured.
                  SQLCommand &= "      WHERE (IsNULL(i.[" & .FIRM_Firma1 & "], '') <> IsNULL(d.[" & .FIRM_Firma1 & "], ''))" & vbCrLf & _
                                "         OR (IsNULL(i.[" & .FIRM_Mail & "], '') <> IsNULL(d.[" & .FIRM_Mail & "], ''))" & vbCrLf

                  If (.FIRM_Firma2.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Firma2 & "], '') <> IsNULL(d.[" & .FIRM_Firma2 & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Firma3.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Firma3 & "], '') <> IsNULL(d.[" & .FIRM_Firma3 & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Strasse.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Strasse & "], '') <> IsNULL(d.[" & .FIRM_Strasse & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Postfach.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Postfach & "], '') <> IsNULL(d.[" & .FIRM_Postfach & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_PLZ.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_PLZ & "], '') <> IsNULL(d.[" & .FIRM_PLZ & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Ort.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Ort & "], '') <> IsNULL(d.[" & .FIRM_Ort & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Bundesland.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Bundesland & "], '') <> IsNULL(d.[" & .FIRM_Bundesland & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Land.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Land & "], '') <> IsNULL(d.[" & .FIRM_Land & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Telefon1.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Telefon1 & "], '') <> IsNULL(d.[" & .FIRM_Telefon1 & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Telefon2.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Telefon2 & "], '') <> IsNULL(d.[" & .FIRM_Telefon2 & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Telefax1.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Telefax1 & "], '') <> IsNULL(d.[" & .FIRM_Telefax1 & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Web.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Web & "], '') <> IsNULL(d.[" & .FIRM_Web & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_Bemerkung.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_Bemerkung & "], '') <> IsNULL(d.[" & .FIRM_Bemerkung & "], ''))" & vbCrLf
                  End If
                  If (.FIRM_LOESCH_CHECK.Length > 0) Then
                    SQLCommand &= "         OR (IsNULL(i.[" & .FIRM_LOESCH_CHECK & "], '') <> IsNULL(d.[" & .FIRM_LOESCH_CHECK & "], ''))" & vbCrLf
                  End If
                  ' Deleted companies get action 3 with the old row's user name and last user.
                  SQLCommand &= "     UNION ALL" & vbCrLf & _
                                "     SELECT d.[" & .FIRM_SID & "]" & vbCrLf & _
                                "          , 3 AS [ACTION]" & vbCrLf & _
                                "          , CAST(NULL  AS nvarchar(20)) AS [CRMUSERNAME_i]" & vbCrLf & _
                                "          , " & IIf(.FIRM_REL_Emp.Length > 0, "dm.[" & .EMP_UserName & "]", "CAST(NULL  AS nvarchar(20))") & " AS [CRMUSERNAME_d]" & vbCrLf & _
                                "          , d.[" & .FIRM_LastUser & "]" & vbCrLf & _
                                "       FROM deleted d" & vbCrLf & _
                                "         LEFT JOIN inserted i ON i.[" & .FIRM_SID & "] = d.[" & .FIRM_SID & "]" & vbCrLf
                  If (.FIRM_REL_Emp.Length > 0) Then
                    SQLCommand &= "         LEFT JOIN [dbo].[" & .Table_EMP & "] dm ON dm.[" & strEmp_AddSID & "] = d.[" & .FIRM_REL_Emp & "]" & vbCrLf
                  End If
                  ' Company entries are logged with DataType 'Contact' too. They are told apart
                  ' from person entries by TableName, which holds the company table name.
                  SQLCommand &= "      WHERE (i.[" & .FIRM_SID & "] IS NULL);" & vbCrLf & _
                                vbCrLf & _
                                " SET @Now = getdate();" & vbCrLf & _
                                " SET @Serial = CAST(@Now as float);" & vbCrLf & _
                                vbCrLf & _
                                " OPEN curOLCFIRM;" & vbCrLf & _
                                vbCrLf & _
                                " WHILE (1 = 1)" & vbCrLf & _
                                "     BEGIN" & vbCrLf & _
                                "         FETCH NEXT FROM curOLCFIRM INTO @SID_F, @Action, @iUser, @dUser, @LastUser;" & vbCrLf & _
                                vbCrLf & _
                                "         IF (@@FETCH_STATUS <> 0)" & vbCrLf & _
                                "             BREAK;" & vbCrLf & _
                                vbCrLf & _
                                "         INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                                "             ( [SID]" & vbCrLf & _
                                "             , [EventSerial]" & vbCrLf & _
                                "             , [EventDate]" & vbCrLf & _
                                "             , [DataType]" & vbCrLf & _
                                "             , [ActionType]" & vbCrLf & _
                                "             , [TableName]" & vbCrLf & _
                                "             , [SID_TblRec]" & vbCrLf & _
                                "             , [Owner]" & vbCrLf & _
                                "             , [Last_User])" & vbCrLf & _
                                "         VALUES ( newid()" & vbCrLf & _
                                "             , @Serial" & vbCrLf & _
                                "             , @Now" & vbCrLf & _
                                "             , 'Contact'" & vbCrLf & _
                                "             , @Action" & vbCrLf & _
                                "             , " & objDbTemp.GetSQLString(.Table_FIRMEN, 100) & vbCrLf & _
                                "             , @SID_F" & vbCrLf & _
                                "             , IsNULL(@iUser, @dUser)" & vbCrLf & _
                                "             , @LastUser);" & vbCrLf & _
                                "     END" & vbCrLf & _
                                vbCrLf & _
                                "	CLOSE curOLCFIRM;" & vbCrLf & _
                                " DEALLOCATE curOLCFIRM;" & vbCrLf & _
                                "END"

                  ' SQLCommand erzeugt
                  objDbTemp.Execute_Command(SQLCommand)

                  ' nachprüfen
                  If (CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                     " FROM [dbo].[sysobjects] s" & _
                                                     " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                     " WHERE (s.[xtype] = 'TR')" & _
                                                     " AND (p.[name] = '" & .Table_FIRMEN & "')" & _
                                                     " AND ((s.[name] LIKE 'unisync_%')" & _
                                                     " OR (s.[name] LIKE 'unilog_%'))", _
                                                     0))) Then
                    ' Recorded only after the new trigger is confirmed to exist.
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                    bolTriggerOK_2 = True
                  Else
                    ' hat nicht funktioniert — hier ist Ende im Gelände...
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                    ' Cancels all later blocks; bolTriggerOK_2 is still False, so the overall
                    ' result is False.
                    bCancel = True
                  End If
                Else
                  ' Same custom-trigger question as for persons.
                  If (HasCustomTrigger(strName)) Then
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Skip
                    bolTriggerOK_2 = True
                  Else
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                    bCancel = True
                  End If
                End If
              Else
                ' An existing company trigger is kept.
                modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                bolTriggerOK_2 = True
              End If
            Else
              ' State Skip and not Forced: nothing is checked.
              bolTriggerOK_2 = True
            End If
          Else
            ' Incomplete company settings: no trigger is expected.
            modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
            bolTriggerOK_2 = True
          End If
        End If

        ' Communications (incl. TaPrc)
        ' ========================================
        If Not (bCancel) Then
          ' Communication block. Besides the listed columns it needs DumpIsConfigured, and unlike
          ' the contact blocks it requires an employee relation.
          strName = "TrComm"
          ' Type, direction, priority and status columns are required as well as both SID
          ' references.
          If (strTABLE_Ctrl.Length > 0) AndAlso _
             (strTABLE_SYNCLOG.Length > 0) AndAlso _
             (.Table_KOMMUNIKATION.Length > 0) AndAlso _
             (.KOMM_SID.Length > 0) AndAlso _
             (.KOMM_LastUser.Length > 0) AndAlso _
             (.KOMM_Beginn.Length > 0) AndAlso _
             (.KOMM_Betreff.Length > 0) AndAlso _
             (.KOMM_Typ.Length > 0) AndAlso _
             (.KOMM_Dir.Length > 0) AndAlso _
             (.KOMM_Prio.Length > 0) AndAlso _
             (.KOMM_Status.Length > 0) AndAlso _
             (DumpIsConfigured()) AndAlso _
             (.KOMM_SID_Firma.Length > 0) AndAlso _
             (.KOMM_SID_Pers.Length > 0) AndAlso _
             (.KOMM_REL_Emp.Length > 0) Then

            ' Skip bypasses the check unless Forced, as in the contact blocks.
            obs = CType(modConnector.objConnector.Settings.Db_ObjectState(strName), DbObjectState)
            If (Forced) OrElse _
               (obs <> DbObjectState.Skip) Then

              ' Existence check on the communication table.
              bolTriggerOK_3 = CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                              " FROM [dbo].[sysobjects] s" & _
                                                              " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                              " WHERE (s.[xtype] = 'TR')" & _
                                                              " AND (p.[name] = '" & .Table_KOMMUNIKATION & "')" & _
                                                              " AND ((s.[name] LIKE 'unisync_%')" & _
                                                              " OR (s.[name] LIKE 'unilog_%'))", _
                                                               0))
              ' A missing trigger leads to the create-or-ask path.
              If Not (bolTriggerOK_3) Then
                ' Confirmation uses the communication label.
                If (Forced) OrElse _
                   (IsCreationAllowed(GetCultureString("001070"))) Then
                  ' The employee join column is chosen from the type of the communication's
                  ' employee reference, as in the person block.
                  If (objDbTemp.FieldType(.Table_KOMMUNIKATION, .KOMM_REL_Emp).ToLower = "uniqueidentifier") Then
                    strEmp_AddSID = .EMP_SID
                  Else
                    strEmp_AddSID = .EMP_UserName
                  End If

                  ' The NULL substitute in the delegate comparison must match that column's type:
                  ' @EmptyGuid for GUID columns, an empty string literal otherwise.
                  If (objDbTemp.FieldType(.Table_KOMMUNIKATION, .KOMM_REL_Deleg).ToLower = "uniqueidentifier") Then
                    ' The substitute is inserted into the SQL as the variable name, not as a
                    ' value.
                    strEmp_AddSID_Value = "@EmptyGuid"
                  Else
                    ' An empty string literal for text-typed delegate columns.
                    strEmp_AddSID_Value = "''"
                  End If

                  ' Unlike the contact triggers, this one logs only records whose type matches the
                  ' configured appointment or task type. The type comes from KOMM_Typ itself when
                  ' TypDirModel is 1, and otherwise from the type table's name column joined on
                  ' the type ID. Both sides are compared in upper case against the upper-cased
                  ' configured values.
                  SQLCommand = "CREATE TRIGGER [dbo].[unisync_" & .Table_KOMMUNIKATION & "]" & vbCrLf & _
                               "ON [dbo].[" & .Table_KOMMUNIKATION & "]" & vbCrLf & _
                               "AFTER INSERT, UPDATE, DELETE" & vbCrLf & _
                               "AS" & vbCrLf & _
                               "BEGIN" & vbCrLf & _
                               "    IF (@@ROWCOUNT = 0)" & vbCrLf & _
                               "        RETURN" & vbCrLf & _
                               vbCrLf & _
                               "	SET NOCOUNT ON;" & vbCrLf & _
                               vbCrLf

                  ' falls die Control-Tabelle bekannt ist, kann über den Eintrag [DisableTrigger] das Auslösen des Triggers verhindert werden ...
                  If (strOLCTriggerSectionName.Length > 0) Then
                    ' The same DISABLE_TRIGGER test as in the contact triggers, again only with a
                    ' known section name.
                    SQLCommand &= "	IF (IsNULL((SELECT TOP 1" & vbCrLf & _
                                  "					   IsNULL([DISABLE_TRIGGER], 0)" & vbCrLf & _
                                  "				  FROM [dbo].[" & strTABLE_Ctrl & "]" & vbCrLf & _
                                  "				 WHERE ([SECTION] = " & objDbTemp.GetSQLString(strOLCTriggerSectionName) & ")" & vbCrLf & _
                                  "			   ), 0) = 1)" & vbCrLf & _
                                  "		RETURN;" & vbCrLf & _
                                  vbCrLf
                  End If

                  ' @iTyp and @dTyp hold 'Appointment', 'Task' or an empty string for the new and
                  ' old row. Per cursor row, actions 1 and 3 and any update with unchanged type
                  ' and user give one log row. Every other update, including one where a user name
                  ' is NULL (the comparison is then not true), gives action 3 for the old type and
                  ' user and action 1 for the new one, each only when that type is appointment or
                  ' task. Example: a task moved from user A to user B logs action 3 owned by A and
                  ' action 1 owned by B.
                  SQLCommand &= "	DECLARE @EmptyGuid uniqueidentifier;" & vbCrLf & _
                                "	DECLARE @EmptyDate datetime;" & vbCrLf & _
                                "	DECLARE @Now datetime;" & vbCrLf & _
                                "	DECLARE @Serial float;" & vbCrLf & _
                                "	DECLARE @Action int;" & vbCrLf & _
                                "	DECLARE @SID_K uniqueidentifier;" & vbCrLf & _
                                "	DECLARE @iTyp nvarchar(100);" & vbCrLf & _
                                "	DECLARE @dTyp nvarchar(100);" & vbCrLf & _
                                "	DECLARE @iUser nvarchar(20);" & vbCrLf & _
                                "	DECLARE @dUser nvarchar(20);" & vbCrLf & _
                                "	DECLARE @LastUser nvarchar(20);" & vbCrLf & _
                                vbCrLf & _
                                "	SET @EmptyGuid = newid();" & vbCrLf & _
                                "	SET @EmptyDate = CAST('45010101' AS datetime);" & vbCrLf & _
                                vbCrLf & _
                                "	DECLARE curOLCKOMM CURSOR LOCAL FAST_FORWARD FOR" & vbCrLf & _
                                "		SELECT i.[" & .KOMM_SID & "]" & vbCrLf & _
                                "			 , 1 AS [ACTION]" & vbCrLf & _
                                "			 , CASE UPPER(" & IIf((.TypDirModel = 1), "i.[" & .KOMM_Typ & "]", "it.[" & .Type_Name & "]") & ")" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & " THEN 'Appointment'" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & " THEN 'Task'" & vbCrLf & _
                                "				 ELSE ''" & vbCrLf & _
                                "			   END AS [TYP_i]" & vbCrLf & _
                                "			 , NULL AS [TYP_d]" & vbCrLf & _
                                "			 , im.[" & .EMP_UserName & "] AS [CRMUSERNAME_i]" & vbCrLf & _
                                "			 , CAST(NULL AS nvarchar(20)) AS [CRMUSERNAME_d]" & vbCrLf & _
                                "			 , i.[" & .KOMM_LastUser & "]" & vbCrLf & _
                                "		  FROM inserted i" & vbCrLf
                  ' For new records the type table is inner-joined, so inserts whose type ID has
                  ' no row in the type table are not logged. The update set below uses left joins
                  ' instead.
                  If (.TypDirModel <> 1) Then
                    SQLCommand &= "			INNER JOIN [dbo].[" & .Table_TYP & "] it ON it.[" & .Type_ID & "] = i.[" & .KOMM_Typ & "]" & vbCrLf
                  End If
                  ' New records are logged only when their type is appointment or task and they
                  ' have no partner in deleted.
                  SQLCommand &= "			LEFT JOIN deleted d ON d.[" & .KOMM_SID & "] = i.[" & .KOMM_SID & "]" & vbCrLf & _
                                "			LEFT JOIN [dbo].[" & .Table_EMP & "] im ON im.[" & strEmp_AddSID & "] = i.[" & .KOMM_REL_Emp & "]" & vbCrLf & _
                                "		 WHERE (IsNULL(UPPER(" & IIf((.TypDirModel = 1), "i.[" & .KOMM_Typ & "]", "it.[" & .Type_Name & "]") & "), '') IN (" & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & ", " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & "))" & vbCrLf & _
                                "		   AND (d.[" & .KOMM_SID & "] IS NULL)" & vbCrLf & _
                                "		UNION ALL" & vbCrLf & _
                                "		SELECT i.[" & .KOMM_SID & "]" & vbCrLf & _
                                "			 , 2 AS [ACTION]" & vbCrLf & _
                                "			 , CASE IsNULL(UPPER(" & IIf((.TypDirModel = 1), "i.[" & .KOMM_Typ & "]", "it.[" & .Type_Name & "]") & "), '')" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & " THEN 'Appointment'" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & " THEN 'Task'" & vbCrLf & _
                                "				 ELSE ''" & vbCrLf & _
                                "			   END AS [TYP_i]" & vbCrLf & _
                                "			 , CASE IsNULL(UPPER(" & IIf((.TypDirModel = 1), "d.[" & .KOMM_Typ & "]", "dt.[" & .Type_Name & "]") & "), '')" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & " THEN 'Appointment'" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & " THEN 'Task'" & vbCrLf & _
                                "				 ELSE ''" & vbCrLf & _
                                "			   END AS [TYP_d]" & vbCrLf & _
                                "			 , im.[" & .EMP_UserName & "] AS [CRMUSERNAME_i]" & vbCrLf & _
                                "			 , dm.[" & .EMP_UserName & "] AS [CRMUSERNAME_d]" & vbCrLf & _
                                "			 , i.[" & .KOMM_LastUser & "]" & vbCrLf & _
                                "		  FROM inserted i" & vbCrLf & _
                                "			INNER JOIN deleted d ON d.[" & .KOMM_SID & "] = i.[" & .KOMM_SID & "]" & vbCrLf
                  ' Two joins to the type table, one for the new and one for the old type.
                  If (.TypDirModel <> 1) Then
                    SQLCommand &= "			LEFT JOIN [dbo].[" & .Table_TYP & "] it ON it.[" & .Type_ID & "] = i.[" & .KOMM_Typ & "]" & vbCrLf & _
                                  "			LEFT JOIN [dbo].[" & .Table_TYP & "] dt ON dt.[" & .Type_ID & "] = d.[" & .KOMM_Typ & "]" & vbCrLf
                  End If
                  ' An update qualifies when either the old or the new type is appointment or
                  ' task, and then only when the type changed or one of the listed columns
                  ' differs.
                  SQLCommand &= "			LEFT JOIN [dbo].[" & .Table_EMP & "] im ON im.[" & strEmp_AddSID & "] = i.[" & .KOMM_REL_Emp & "]" & vbCrLf & _
                                "			LEFT JOIN [dbo].[" & .Table_EMP & "] dm ON dm.[" & strEmp_AddSID & "] = d.[" & .KOMM_REL_Emp & "]" & vbCrLf & _
                                "		 WHERE ((IsNULL(UPPER(" & IIf((.TypDirModel = 1), "i.[" & .KOMM_Typ & "]", "it.[" & .Type_Name & "]") & "), '') IN (" & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & ", " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & "))" & vbCrLf & _
                                "		    OR (IsNULL(UPPER(" & IIf((.TypDirModel = 1), "d.[" & .KOMM_Typ & "]", "dt.[" & .Type_Name & "]") & "), '') IN (" & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & ", " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & ")))" & vbCrLf & _
                                "		   AND ((IsNULL(UPPER(" & IIf((.TypDirModel = 1), "i.[" & .KOMM_Typ & "]", "it.[" & .Type_Name & "]") & "), '')" & " <> IsNULL(UPPER(" & IIf((.TypDirModel = 1), "d.[" & .KOMM_Typ & "]", "dt.[" & .Type_Name & "]") & "), ''))" & vbCrLf

                  ' wenn das Feld leer ist, bitte nicht beachten.
                  If (.KOMM_Betreff.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Betreff & "], '') <> IsNULL(d.[" & .KOMM_Betreff & "], ''))" & vbCrLf
                  ' Each optional column adds an OR condition only when its setting is non-blank
                  ' after trimming.
                  If (.KOMM_Prio.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Prio & "], '') <> IsNULL(d.[" & .KOMM_Prio & "], ''))" & vbCrLf
                  If (.KOMM_Status.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Status & "], '') <> IsNULL(d.[" & .KOMM_Status & "], ''))" & vbCrLf
                  ' The responsible employee's user name is always compared, so reassigning a
                  ' record always qualifies.
                  SQLCommand &= "			OR (IsNULL(im.[" & .EMP_UserName & "], '') <> IsNULL(dm.[" & .EMP_UserName & "], ''))" & vbCrLf
                  ' Uses the type-matched substitute chosen above, so a NULL delegate compares
                  ' correctly against either column type.
                  If (.KOMM_REL_Deleg.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_REL_Deleg & "], " & strEmp_AddSID_Value & ") <> IsNULL(d.[" & .KOMM_REL_Deleg & "], " & strEmp_AddSID_Value & "))" & vbCrLf
                  ' Company and person references use @EmptyGuid.
                  If (.KOMM_SID_Firma.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_SID_Firma & "], @EmptyGuid) <> IsNULL(d.[" & .KOMM_SID_Firma & "], @EmptyGuid))" & vbCrLf
                  If (.KOMM_SID_Pers.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_SID_Pers & "], @EmptyGuid) <> IsNULL(d.[" & .KOMM_SID_Pers & "], @EmptyGuid))" & vbCrLf
                  ' Start, end and completion dates use @EmptyDate, while their hour columns use
                  ' an empty string.
                  If (.KOMM_Beginn.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Beginn & "], @EmptyDate) <> IsNULL(d.[" & .KOMM_Beginn & "], @EmptyDate))" & vbCrLf
                  If (.KOMM_BeginnStd.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_BeginnStd & "], '') <> IsNULL(d.[" & .KOMM_BeginnStd & "], ''))" & vbCrLf
                  If (.KOMM_Ende.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Ende & "], @EmptyDate) <> IsNULL(d.[" & .KOMM_Ende & "], @EmptyDate))" & vbCrLf
                  If (.KOMM_EndeStd.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_EndeStd & "], '') <> IsNULL(d.[" & .KOMM_EndeStd & "], ''))" & vbCrLf
                  If (.KOMM_Fertig.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Fertig & "], @EmptyDate) <> IsNULL(d.[" & .KOMM_Fertig & "], @EmptyDate))" & vbCrLf
                  If (.KOMM_ErledigtVon.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_ErledigtVon & "], '') <> IsNULL(d.[" & .KOMM_ErledigtVon & "], ''))" & vbCrLf
                  If (.KOMM_Bemerkung.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Bemerkung & "], '') <> IsNULL(d.[" & .KOMM_Bemerkung & "], ''))" & vbCrLf
                  If (.KOMM_Tn_Erf.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Tn_Erf & "], '') <> IsNULL(d.[" & .KOMM_Tn_Erf & "], ''))" & vbCrLf
                  If (.KOMM_Tn_Opt.Trim.Length > 0) Then SQLCommand &= "			OR (IsNULL(i.[" & .KOMM_Tn_Opt & "], '') <> IsNULL(d.[" & .KOMM_Tn_Opt & "], ''))" & vbCrLf
                  ' This parenthesis closes the OR chain that started with the type comparison.
                  ' Deleted records are then logged with action 3 only if their old type was
                  ' appointment or task; when TypDirModel is not 1 the type table is inner-joined
                  ' here too.
                  SQLCommand &= ")" & vbCrLf & _
                                "		UNION ALL" & vbCrLf & _
                                "		SELECT d.[" & .KOMM_SID & "]" & vbCrLf & _
                                "			 , 3 AS [ACTION]" & vbCrLf & _
                                "			 , NULL AS [TYP_i]" & vbCrLf & _
                                "			 , CASE UPPER(" & IIf((.TypDirModel = 1), "d.[" & .KOMM_Typ & "]", "dt.[" & .Type_Name & "]") & ")" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & " THEN 'Appointment'" & vbCrLf & _
                                "				 WHEN " & objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & " THEN 'Task'" & vbCrLf & _
                                "				 ELSE ''" & vbCrLf & _
                                "			   END AS [TYP_d]" & vbCrLf & _
                                "			 , CAST(NULL AS nvarchar(20)) AS [CRMUSERNAME_i]" & vbCrLf & _
                                "			 , dm.[" & .EMP_UserName & "] AS [CRMUSERNAME_d]" & vbCrLf & _
                                "			 , d.[" & .KOMM_LastUser & "]" & vbCrLf & _
                                "		  FROM deleted d" & vbCrLf & _
                                IIf((.TypDirModel <> 1), "			INNER JOIN [dbo].[" & .Table_TYP & "] dt ON dt.[" & .Type_ID & "] = d.[" & .KOMM_Typ & "]" & vbCrLf, "") & _
                                "			LEFT JOIN inserted i ON i.[" & .KOMM_SID & "] = d.[" & .KOMM_SID & "]" & vbCrLf & _
                                "			LEFT JOIN [dbo].[" & .Table_EMP & "] dm ON dm.[" & strEmp_AddSID & "] = d.[" & .KOMM_REL_Emp & "]" & vbCrLf & _
                                "		 WHERE (IsNULL(UPPER(" & IIf((.TypDirModel = 1), "d.[" & .KOMM_Typ & "]", "dt.[" & .Type_Name & "]") & "), '') IN (" & _
                                                  objDbTemp.GetSQLString(.TypeID_Appt_Disp.ToUpper) & ", " & _
                                                  objDbTemp.GetSQLString(.TypeID_Task_Disp.ToUpper) & "))" & vbCrLf & _
                                "		   AND (i.[" & .KOMM_SID & "] IS NULL);" & vbCrLf & _
                                vbCrLf & _
                                "	SET @Now = getdate();" & vbCrLf & _
                                "	SET @Serial = CAST(@Now as float);" & vbCrLf & _
                                vbCrLf & _
                                "	OPEN curOLCKOMM;" & vbCrLf & _
                                vbCrLf & _
                                "	WHILE (1 = 1)" & vbCrLf & _
                                "		BEGIN" & vbCrLf & _
                                "			FETCH NEXT FROM curOLCKOMM INTO @SID_K, @Action, @iTyp, @dTyp, @iUser, @dUser, @LastUser;" & vbCrLf & _
                                vbCrLf & _
                                "			IF (@@FETCH_STATUS <> 0)" & vbCrLf & _
                                "				BREAK;" & vbCrLf & _
                                vbCrLf & _
                                "			IF (@Action IN (1,3)) OR ((@Action = 2) AND (@iTyp = @dTyp) AND (@iUser = @dUser))" & vbCrLf & _
                                "				INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                                "					( [SID]" & vbCrLf & _
                                "					, [EventSerial]" & vbCrLf & _
                                "					, [EventDate]" & vbCrLf & _
                                "					, [DataType]" & vbCrLf & _
                                "					, [ActionType]" & vbCrLf & _
                                "					, [TableName]" & vbCrLf & _
                                "					, [SID_TblRec]" & vbCrLf & _
                                "					, [Owner]" & vbCrLf & _
                                "					, [Last_User])" & vbCrLf & _
                                "			 VALUES ( newid()" & vbCrLf & _
                                "					, @Serial" & vbCrLf & _
                                "					, @Now" & vbCrLf & _
                                "					, IsNULL(@iTyp, @dTyp)" & vbCrLf & _
                                "					, @Action" & vbCrLf & _
                                "					, " & objDbTemp.GetSQLString(.Table_KOMMUNIKATION, 100) & vbCrLf & _
                                "					, @SID_K" & vbCrLf & _
                                "					, IsNULL(@iUser, @dUser)" & vbCrLf & _
                                "					, @LastUser);" & vbCrLf & _
                                "			ELSE" & vbCrLf & _
                                "				BEGIN" & vbCrLf & _
                                "					IF (@dTyp IN ('Appointment', 'Task'))" & vbCrLf & _
                                "						INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                                "							( [SID]" & vbCrLf & _
                                "							, [EventSerial]" & vbCrLf & _
                                "							, [EventDate]" & vbCrLf & _
                                "							, [DataType]" & vbCrLf & _
                                "							, [ActionType]" & vbCrLf & _
                                "							, [TableName]" & vbCrLf & _
                                "							, [SID_TblRec]" & vbCrLf & _
                                "							, [Owner]" & vbCrLf & _
                                "							, [Last_User])" & vbCrLf & _
                                "						VALUES ( newid()" & vbCrLf & _
                                "							, @Serial" & vbCrLf & _
                                "							, @Now" & vbCrLf & _
                                "							, @dTyp" & vbCrLf & _
                                "							, 3" & vbCrLf & _
                                "							, " & objDbTemp.GetSQLString(.Table_KOMMUNIKATION, 100) & vbCrLf & _
                                "							, @SID_K" & vbCrLf & _
                                "							, @dUser" & vbCrLf & _
                                "							, @LastUser);" & vbCrLf & _
                                vbCrLf & _
                                "					IF (@iTyp IN ('Appointment', 'Task'))" & vbCrLf & _
                                "						INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                                "							( [SID]" & vbCrLf & _
                                "							, [EventSerial]" & vbCrLf & _
                                "							, [EventDate]" & vbCrLf & _
                                "							, [DataType]" & vbCrLf & _
                                "							, [ActionType]" & vbCrLf & _
                                "							, [TableName]" & vbCrLf & _
                                "							, [SID_TblRec]" & vbCrLf & _
                                "							, [Owner]" & vbCrLf & _
                                "							, [Last_User])" & vbCrLf & _
                                "						VALUES ( newid()" & vbCrLf & _
                                "							, @Serial" & vbCrLf & _
                                "							, @Now" & vbCrLf & _
                                "							, @iTyp" & vbCrLf & _
                                "							, 1" & vbCrLf & _
                                "							, " & objDbTemp.GetSQLString(.Table_KOMMUNIKATION, 100) & vbCrLf & _
                                "							, @SID_K" & vbCrLf & _
                                "							, @iUser" & vbCrLf & _
                                "							, @LastUser);" & vbCrLf & _
                                "				END" & vbCrLf & _
                                "		END" & vbCrLf & _
                                vbCrLf & _
                                "	CLOSE curOLCKOMM;" & vbCrLf & _
                                "	DEALLOCATE curOLCKOMM;" & vbCrLf & _
                                "END"

                  ' SQLCommand erzeugt
                  objDbTemp.Execute_Command(SQLCommand)

                  ' nachprüfen
                  If (CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                     " FROM [dbo].[sysobjects] s" & _
                                                     " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                     " WHERE (s.[xtype] = 'TR')" & _
                                                     " AND (p.[name] = '" & .Table_KOMMUNIKATION & "')" & _
                                                     " AND ((s.[name] LIKE 'unisync_%')" & _
                                                     " OR (s.[name] LIKE 'unilog_%'))", _
                                                     0))) Then
                    ' Recorded only after the communication trigger is confirmed to exist.
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                    bolTriggerOK_3 = True
                  Else
                    ' hat nicht funktioniert — hier ist Ende im Gelände...
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                    ' Cancels the category, distribution and subscription blocks; bolTriggerOK_3
                    ' stays False.
                    bCancel = True
                  End If
                Else
                  ' Same custom-trigger question as in the other blocks.
                  If (HasCustomTrigger(strName)) Then
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Skip
                    bolTriggerOK_3 = True
                  Else
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                    bCancel = True
                  End If
                End If
              Else
                ' An existing communication trigger is kept.
                modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                bolTriggerOK_3 = True
              End If
            Else
              ' State Skip and not Forced: nothing is checked.
              bolTriggerOK_3 = True
            End If
          Else
            ' Incomplete settings or an unconfigured dump mode: no trigger is expected.
            modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
            bolTriggerOK_3 = True
          End If
        End If

        ' CategoryAssigns
        ' ============================================
        If Not (bCancel) Then
          ' Category assignment block. It applies only when CategoryModel is 1; otherwise the
          ' outer Else sets Unknown and the flag True.
          strName = "TrCat"
          If (modConnector.objConnector.Settings.CategoryModel = 1) Then
            ' No sync-log table is needed here, because this trigger writes no log rows; it only
            ' stamps the referenced records.
            If (strTABLE_Ctrl.Length > 0) AndAlso _
               (.Table_CategoryAss.Length > 0) AndAlso _
               (.Table_KOMMUNIKATION.Length > 0) AndAlso _
               (.CategoryAssRECID_Comm.Length > 0) AndAlso _
               (.CategoryAssRECID_A.Length > 0) AndAlso _
               (.CategoryAssRECID_P.Length > 0) AndAlso _
               (.CategoryAssEditor.Length > 0) AndAlso _
               (.KOMM_SID.Length > 0) AndAlso _
               (.KOMM_LastCat.Length > 0) AndAlso _
               (.KOMM_LastDat.Length > 0) AndAlso _
               (.KOMM_LastUser.Length > 0) AndAlso _
               (.Table_FIRMEN.Length > 0) AndAlso _
               (.FIRM_SID.Length > 0) AndAlso _
               (.FIRM_LastCat.Length > 0) AndAlso _
               (.FIRM_LastDat.Length > 0) AndAlso _
               (.FIRM_LastUser.Length > 0) AndAlso _
               (.Table_PERSONEN.Length > 0) AndAlso _
               (.PERS_SID.Length > 0) AndAlso _
               (.PERS_LastCat.Length > 0) AndAlso _
               (.PERS_LastDat.Length > 0) AndAlso _
               (.PERS_LastUser.Length > 0) AndAlso _
               (DumpIsConfigured()) Then

              ' Skip bypasses the check unless Forced.
              obs = CType(modConnector.objConnector.Settings.Db_ObjectState(strName), DbObjectState)
              ' Forced rechecks even objects set to Skip.
              If (Forced) OrElse _
                     (obs <> DbObjectState.Skip) Then

                ' ist die Kategorie-Zuordnungstabelle verbunden?
                bolTriggerOK_6 = CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                                " FROM [dbo].[sysobjects] s" & _
                                                                " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                                " WHERE (s.[xtype] = 'TR')" & _
                                                                " AND (p.[name] = '" & .Table_CategoryAss & "')" & _
                                                                " AND ((s.[name] LIKE 'unisync_%')" & _
                                                                " OR (s.[name] LIKE 'unilog_%'))", _
                                                                 0))
                ' Existence of a generated or logging trigger on the assignment table decides
                ' whether anything is built.
                If Not (bolTriggerOK_6) Then
                  ' Confirmation uses the category label.
                  If (Forced) OrElse _
                         (IsCreationAllowed(GetCultureString("001106"))) Then
                    ' The disable test reads any control row with either accepted SECTION value
                    ' and does not depend on strOLCTriggerSectionName. #Temp collects distinct
                    ' tuples of communication, company, person and editor from inserted and
                    ' deleted. Each referenced communication, company and person then gets
                    ' category date and change date set to now and last user set to the
                    ' assignment's editor. Whether such a stamp reaches the sync log depends on
                    ' the triggers of those tables.
                    SQLCommand = "CREATE TRIGGER [dbo].[unisync_" & .Table_CategoryAss & "]" & vbCrLf & _
                                 "   ON  [dbo].[" & .Table_CategoryAss & "]" & vbCrLf & _
                                 "   AFTER INSERT,UPDATE,DELETE " & vbCrLf & _
                                 "AS " & vbCrLf & _
                                 "BEGIN" & vbCrLf & _
                                 "    IF (@@ROWCOUNT = 0)" & vbCrLf & _
                                 "        RETURN;" & vbCrLf & _
                                 vbCrLf & _
                                 "   SET NOCOUNT ON;" & vbCrLf & _
                                 "   DECLARE @Now datetime;" & vbCrLf & _
                                 "   DECLARE @Inactive bit;" & vbCrLf & _
                                 vbCrLf & _
                                 "   SET @Inactive = 0;" & vbCrLf & _
                                 "   SELECT @Inactive = IsNULL([DISABLE_TRIGGER], 0)" & vbCrLf & _
                                 "     FROM [dbo].[" & strTABLE_Ctrl & "]" & vbCrLf & _
                                 "    WHERE ([SECTION] IN ('Sync. extern','Outlook_Sync'));" & vbCrLf & _
                                 vbCrLf & _
                                 "   IF IsNULL(@Inactive, 0) = 0" & vbCrLf & _
                                 "      BEGIN" & vbCrLf & _
                                 "         SET @Now = getdate();" & vbCrLf & _
                                 vbCrLf & _
                                 "         SELECT c.[" & .CategoryAssRECID_Comm & "], c.[" & .CategoryAssRECID_A & "], c.[" & .CategoryAssRECID_P & "], c.[" & .CategoryAssEditor & "]" & vbCrLf & _
                                 "           INTO #Temp" & vbCrLf & _
                                 "           FROM (SELECT DISTINCT [" & .CategoryAssRECID_Comm & "], [" & .CategoryAssRECID_A & "], [" & .CategoryAssRECID_P & "], [" & .CategoryAssEditor & "]" & vbCrLf & _
                                 "                   FROM inserted" & vbCrLf & _
                                 "                  UNION" & vbCrLf & _
                                 "                 SELECT [" & .CategoryAssRECID_Comm & "], [" & .CategoryAssRECID_A & "], [" & .CategoryAssRECID_P & "], [" & .CategoryAssEditor & "]" & vbCrLf & _
                                 "                   FROM deleted) c;" & vbCrLf & _
                                 vbCrLf & _
                                 "         UPDATE k" & vbCrLf & _
                                 "            SET k.[" & .KOMM_LastCat & "] = @Now" & vbCrLf & _
                                 "              , k.[" & .KOMM_LastDat & "] = @Now" & vbCrLf & _
                                 "              , k.[" & .KOMM_LastUser & "] = t.[" & .CategoryAssEditor & "]" & vbCrLf & _
                                 "           FROM #Temp t" & vbCrLf & _
                                 "             INNER JOIN [dbo].[" & .Table_KOMMUNIKATION & "] k ON k.[" & .KOMM_SID & "] = t.[" & .CategoryAssRECID_Comm & "]" & vbCrLf & _
                                 "          WHERE (t.[" & .CategoryAssRECID_Comm & "] IS NOT NULL);" & vbCrLf & _
                                 vbCrLf & _
                                 "         UPDATE f" & vbCrLf & _
                                 "            SET f.[" & .FIRM_LastCat & "] = @Now" & vbCrLf & _
                                 "              , f.[" & .FIRM_LastDat & "] = @Now" & vbCrLf & _
                                 "              , f.[" & .FIRM_LastUser & "] = t.[" & .CategoryAssEditor & "]" & vbCrLf & _
                                 "           FROM #Temp t" & vbCrLf & _
                                 "             INNER JOIN [dbo].[" & .Table_FIRMEN & "] f ON f.[" & .FIRM_SID & "] = t.[" & .CategoryAssRECID_A & "]" & vbCrLf & _
                                 "          WHERE (t.[" & .CategoryAssRECID_A & "] IS NOT NULL);" & vbCrLf & _
                                 vbCrLf & _
                                 "         UPDATE p" & vbCrLf & _
                                 "            SET p.[" & .PERS_LastCat & "] = @Now" & vbCrLf & _
                                 "              , p.[" & .PERS_LastDat & "] = @Now" & vbCrLf & _
                                 "              , p.[" & .PERS_LastUser & "] = t.[" & .CategoryAssEditor & "]" & vbCrLf & _
                                 "           FROM #Temp t" & vbCrLf & _
                                 "             INNER JOIN [dbo].[" & .Table_PERSONEN & "] p ON p.[" & .PERS_SID & "] = t.[" & .CategoryAssRECID_P & "]" & vbCrLf & _
                                 "          WHERE (t.[" & .CategoryAssRECID_P & "] IS NOT NULL);" & vbCrLf & _
                                 vbCrLf & _
                                 "         DROP TABLE #Temp;" & vbCrLf & _
                                 "      END " & vbCrLf & _
                                 "END"

                    ' SQLCommand erzeugt
                    objDbTemp.Execute_Command(SQLCommand)

                    ' nachprüfen
                    If (CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                       " FROM [dbo].[sysobjects] s" & _
                                                       " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                       " WHERE (s.[xtype] = 'TR')" & _
                                                       " AND (p.[name] = '" & .Table_CategoryAss & "')" & _
                                                       " AND ((s.[name] LIKE 'unisync_%')" & _
                                                       " OR (s.[name] LIKE 'unilog_%'))", _
                                                        0))) Then
                      ' Recorded only after the category trigger is confirmed to exist.
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                      bolTriggerOK_6 = True
                    Else
                      ' hat nicht funktioniert — hier ist Ende im Gelände...
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                      ' Cancels the distribution and subscription blocks; bolTriggerOK_6 stays
                      ' False.
                      bCancel = True
                    End If
                  Else
                    ' Same custom-trigger question as in the other blocks.
                    If (HasCustomTrigger(strName)) Then
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Skip
                      bolTriggerOK_6 = True
                    Else
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                      bCancel = True
                    End If
                  End If
                Else
                  ' An existing category trigger is kept.
                  modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                  bolTriggerOK_6 = True
                End If
              Else
                ' State Skip and not Forced: nothing is checked.
                bolTriggerOK_6 = True
              End If
            Else
              ' Incomplete settings or an unconfigured dump mode: no trigger is expected.
              modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
              bolTriggerOK_6 = True
            End If
          Else
            ' CategoryModel is not 1, so category assignments are not tracked by trigger.
            modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
            bolTriggerOK_6 = True
          End If
        End If

        ' Verteiler-History
        ' =================================
        If Not (bCancel) Then
          ' Distribution history block. Its trigger fires only on insert and delete, not on
          ' update.
          strName = "TrDist"
          ' Besides its own columns, the block needs the company and person table names, which the
          ' trigger writes into TableName.
          If (strTABLE_Ctrl.Length > 0) AndAlso _
             (strTABLE_SYNCLOG.Length > 0) AndAlso _
             (.Table_zVERTEILER.Length > 0) AndAlso _
             (.zVERT_SID.Length > 0) AndAlso _
             (.zVERT_LastUser.Length > 0) AndAlso _
             (.zVERT_SID_Firma.Length > 0) AndAlso _
             (.zVERT_SID_Pers.Length > 0) AndAlso _
             (.zVERT_RECID_Vert.Length > 0) AndAlso _
             (.Table_FIRMEN.Length > 0) AndAlso _
             (.Table_PERSONEN.Length > 0) Then

            ' Skip bypasses the check unless Forced.
            obs = CType(modConnector.objConnector.Settings.Db_ObjectState(strName), DbObjectState)
            ' Forced rechecks even objects set to Skip.
            If (Forced) OrElse _
               (obs <> DbObjectState.Skip) Then
              ' Existence check on the distribution table.
              bolTriggerOK_4 = CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                              " FROM [dbo].[sysobjects] s" & _
                                                              " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                              " WHERE (s.[xtype] = 'TR')" & _
                                                              " AND (p.[name] = '" & .Table_zVERTEILER & "')" & _
                                                              " AND ((s.[name] LIKE 'unisync_%')" & _
                                                              " OR (s.[name] LIKE 'unilog_%'))", _
                                                               0))
              ' A missing trigger leads to the create-or-ask path.
              If Not (bolTriggerOK_4) Then
                If (Forced) OrElse _
                         (IsCreationAllowed(GetCultureString("001071"))) Then

                  ' Inserted rows with a company but no person log action 1 for the company;
                  ' inserted rows with a person log action 1 for the person. Deleted rows log
                  ' action 7 the same way, except that TableName holds the distribution-list
                  ' reference cast to text instead of a table name. Rows whose SID appears in both
                  ' inserted and deleted are left out, and Owner is always NULL. The disable test
                  ' reads either accepted SECTION value.
                  SQLCommand = "CREATE TRIGGER [dbo].[unisync_" & .Table_zVERTEILER & "]" & vbCrLf & _
                               "   ON  [dbo].[" & .Table_zVERTEILER & "]" & vbCrLf & _
                               "   AFTER INSERT,DELETE " & vbCrLf & _
                               "AS " & vbCrLf & _
                               "BEGIN" & vbCrLf & _
                               "    IF (@@ROWCOUNT = 0)" & vbCrLf & _
                               "        RETURN;" & vbCrLf & _
                               vbCrLf & _
                               "    SET NOCOUNT ON;" & vbCrLf & _
                               "	DECLARE @Now datetime;" & vbCrLf & _
                               "	DECLARE @Serial float;" & vbCrLf & _
                               "	DECLARE @InActive bit;" & vbCrLf & _
                               " " & vbCrLf & _
                               "   SET @Inactive = 0;" & vbCrLf & _
                               "   SELECT @Inactive = IsNULL([DISABLE_TRIGGER], 0)" & vbCrLf & _
                               "     FROM [dbo].[" & strTABLE_Ctrl & "]" & vbCrLf & _
                               "    WHERE ([SECTION] IN ('Sync. extern','Outlook_Sync'));" & vbCrLf & _
                               " " & vbCrLf & _
                               "	IF IsNULL(@InActive,0) = 0" & vbCrLf & _
                               "		BEGIN" & vbCrLf & _
                               "			SET @Now = getdate();" & vbCrLf & _
                               "			SET @Serial = CAST(@Now as float);" & vbCrLf & _
                               " " & vbCrLf & _
                               "            INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "                 ( [SID]" & vbCrLf & _
                               "                 , [EventSerial]" & vbCrLf & _
                               "                 , [EventDate]" & vbCrLf & _
                               "                 , [DataType]" & vbCrLf & _
                               "                 , [ActionType]" & vbCrLf & _
                               "                 , [TableName]" & vbCrLf & _
                               "                 , [SID_TblRec]" & vbCrLf & _
                               "                 , [Owner]" & vbCrLf & _
                               "                 , [Last_User])" & vbCrLf & _
                               "            SELECT newid()" & vbCrLf & _
                               "                 , @Serial" & vbCrLf & _
                               "                 , @Now" & vbCrLf & _
                               "                 , 'Contact'" & vbCrLf & _
                               "                 , 1" & vbCrLf & _
                               "                 , '" & .Table_FIRMEN & "'" & vbCrLf & _
                               "                 , i.[" & .zVERT_SID_Firma & "]" & vbCrLf & _
                               "                 , NULL" & vbCrLf & _
                               "                 , i.[" & .zVERT_LastUser & "]" & vbCrLf & _
                               "              FROM inserted i" & vbCrLf & _
                               "             WHERE (i.[" & .zVERT_SID_Firma & "] IS NOT NULL)" & vbCrLf & _
                               "			   AND (i.[" & .zVERT_SID_Pers & "] IS NULL)" & vbCrLf & _
                               "               AND (i.[" & .zVERT_SID & "] NOT IN (SELECT DISTINCT d.[" & .zVERT_SID & "] FROM deleted d));" & vbCrLf & _
                               " " & vbCrLf & _
                               "            INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "                 ( [SID]" & vbCrLf & _
                               "                 , [EventSerial]" & vbCrLf & _
                               "                 , [EventDate]" & vbCrLf & _
                               "                 , [DataType]" & vbCrLf & _
                               "                 , [ActionType]" & vbCrLf & _
                               "                 , [TableName]" & vbCrLf & _
                               "                 , [SID_TblRec]" & vbCrLf & _
                               "                 , [Owner]" & vbCrLf & _
                               "                 , [Last_User])" & vbCrLf & _
                               "            SELECT newid()" & vbCrLf & _
                               "                 , @Serial" & vbCrLf & _
                               "                 , @Now" & vbCrLf & _
                               "                 , 'Contact'" & vbCrLf & _
                               "                 , 1" & vbCrLf & _
                               "                 , '" & .Table_PERSONEN & "'" & vbCrLf & _
                               "                 , i.[" & .zVERT_SID_Pers & "]" & vbCrLf & _
                               "                 , NULL" & vbCrLf & _
                               "                 , i.[" & .zVERT_LastUser & "]" & vbCrLf & _
                               "              FROM inserted i" & vbCrLf & _
                               "             WHERE (i.[" & .zVERT_SID_Pers & "] IS NOT NULL)" & vbCrLf & _
                               "               AND (i.[" & .zVERT_SID & "] NOT IN (SELECT DISTINCT d.[" & .zVERT_SID & "] FROM deleted d));" & vbCrLf & _
                               " " & vbCrLf & _
                               "            INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "                 ( [SID]" & vbCrLf & _
                               "                 , [EventSerial]" & vbCrLf & _
                               "                 , [EventDate]" & vbCrLf & _
                               "                 , [DataType]" & vbCrLf & _
                               "                 , [ActionType]" & vbCrLf & _
                               "                 , [TableName]" & vbCrLf & _
                               "                 , [SID_TblRec]" & vbCrLf & _
                               "                 , [Owner]" & vbCrLf & _
                               "                 , [Last_User])" & vbCrLf & _
                               "            SELECT newid()" & vbCrLf & _
                               "                 , @Serial" & vbCrLf & _
                               "                 , @Now" & vbCrLf & _
                               "                 , 'Contact'" & vbCrLf & _
                               "                 , 7" & vbCrLf & _
                               "                 , CAST(d.[" & .zVERT_RECID_Vert & "] AS varchar(100))" & vbCrLf & _
                               "                 , d.[" & .zVERT_SID_Firma & "]" & vbCrLf & _
                               "                 , NULL" & vbCrLf & _
                               "                 , d.[" & .zVERT_LastUser & "]" & vbCrLf & _
                               "              FROM deleted d" & vbCrLf & _
                               "             WHERE (d.[" & .zVERT_SID_Firma & "] IS NOT NULL)" & vbCrLf & _
                               "			   AND (d.[" & .zVERT_SID_Pers & "] IS NULL)" & vbCrLf & _
                               "               AND (d.[" & .zVERT_SID & "] NOT IN (SELECT DISTINCT i.[" & .zVERT_SID & "] FROM inserted i));" & vbCrLf & _
                               " " & vbCrLf & _
                               "            INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "                 ( [SID]" & vbCrLf & _
                               "                 , [EventSerial]" & vbCrLf & _
                               "                 , [EventDate]" & vbCrLf & _
                               "                 , [DataType]" & vbCrLf & _
                               "                 , [ActionType]" & vbCrLf & _
                               "                 , [TableName]" & vbCrLf & _
                               "                 , [SID_TblRec]" & vbCrLf & _
                               "                 , [Owner]" & vbCrLf & _
                               "                 , [Last_User])" & vbCrLf & _
                               "            SELECT newid()" & vbCrLf & _
                               "                 , @Serial" & vbCrLf & _
                               "                 , @Now" & vbCrLf & _
                               "                 , 'Contact'" & vbCrLf & _
                               "                 , 7" & vbCrLf & _
                               "                 , CAST(d.[" & .zVERT_RECID_Vert & "] AS varchar(100))" & vbCrLf & _
                               "                 , d.[" & .zVERT_SID_Pers & "]" & vbCrLf & _
                               "                 , NULL" & vbCrLf & _
                               "                 , d.[" & .zVERT_LastUser & "]" & vbCrLf & _
                               "              FROM deleted d" & vbCrLf & _
                               "             WHERE (d.[" & .zVERT_SID_Pers & "] IS NOT NULL)" & vbCrLf & _
                               "               AND (d.[" & .zVERT_SID & "] NOT IN (SELECT DISTINCT i.[" & .zVERT_SID & "] FROM inserted i));" & vbCrLf & _
                               "		END " & vbCrLf & _
                               "END"

                    ' SQLCommand erzeugt
                    objDbTemp.Execute_Command(SQLCommand)

                    ' nachprüfen
                    If (CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                       " FROM [dbo].[sysobjects] s" & _
                                                       " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                       " WHERE (s.[xtype] = 'TR')" & _
                                                       " AND (p.[name] = '" & .Table_zVERTEILER & "')" & _
                                                       " AND ((s.[name] LIKE 'unisync_%')" & _
                                                       " OR (s.[name] LIKE 'unilog_%'))", _
                                                        0))) Then
                      ' Recorded only after the distribution trigger is confirmed to exist.
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                      bolTriggerOK_4 = True
                    Else
                      ' hat nicht funktioniert — hier ist Ende im Gelände...
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                      ' Cancels the subscription block; bolTriggerOK_4 stays False.
                      bCancel = True
                    End If
                  Else
                    ' Same custom-trigger question as in the other blocks.
                    If (HasCustomTrigger(strName)) Then
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Skip
                      bolTriggerOK_4 = True
                    Else
                      modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                      bCancel = True
                    End If
                  End If
                Else
                  ' An existing distribution trigger is kept.
                  modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                  bolTriggerOK_4 = True
                End If
              Else
                ' State Skip and not Forced: nothing is checked.
                bolTriggerOK_4 = True
              End If
            Else
              ' Incomplete settings: no trigger is expected.
              modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
              bolTriggerOK_4 = True
            End If
        End If

        ' Synchronisationsgruppen/-abos
        ' =============================================
        If Not (bCancel) Then
          ' Subscription block. It needs a known subscription table, so it records Unknown
          ' whenever the subscription lookup was skipped in CheckUNITables.
          strName = "TrAbo"

          ' The company and person table names are required because the trigger writes them into
          ' TableName.
          If (strTABLE_Ctrl.Length > 0) AndAlso _
             (strTABLE_SYNCLOG.Length > 0) AndAlso _
             (strTABLE_ABOS.Length > 0) AndAlso _
             (.Table_FIRMEN.Length > 0) AndAlso _
             (.Table_PERSONEN.Length > 0) Then

            ' Skip bypasses the check unless Forced.
            obs = CType(modConnector.objConnector.Settings.Db_ObjectState(strName), DbObjectState)
            If (Forced) OrElse _
               (obs <> DbObjectState.Skip) Then
              ' Existence check on the subscription table.
              bolTriggerOK_5 = CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                              " FROM [dbo].[sysobjects] s" & _
                                                              " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                              " WHERE (s.[xtype] = 'TR')" & _
                                                              " AND (p.[name] = '" & strTABLE_ABOS & "')" & _
                                                              " AND ((s.[name] LIKE 'unisync_%')" & _
                                                              " OR (s.[name] LIKE 'unilog_%'))", _
                                                               0))
              ' A missing trigger leads to the create-or-ask path.
              If Not (bolTriggerOK_5) Then
                If (Forced) OrElse _
                    (IsCreationAllowed(GetCultureString("001095"))) Then

                  ' Uses fixed column names, independent of strABOS_SID_Firma. New subscriptions
                  ' log action 1 and removed ones action 6, each for the referenced company and
                  ' person, with the subscriber's user name as Owner. A row is skipped when
                  ' another row (different SID) has the same record and user. Example: adding a
                  ' second subscription of user X on company C logs nothing, deleting one of the
                  ' two logs nothing, and deleting the last one logs action 6.
                  SQLCommand = "CREATE TRIGGER [dbo].[unisync_" & strTABLE_ABOS & "] " & _
                               "ON [dbo].[" & strTABLE_ABOS & "] " & vbCrLf & _
                               "AFTER INSERT, DELETE " & vbCrLf & _
                               "AS " & vbCrLf & _
                               "BEGIN" & vbCrLf & _
                               "    IF (@@ROWCOUNT = 0)" & vbCrLf & _
                               "        RETURN;" & vbCrLf & _
                               vbCrLf & _
                               "   SET NOCOUNT ON;" & vbCrLf & _
                               "   DECLARE @Now datetime;" & vbCrLf & _
                               "   DECLARE @Serial float;" & vbCrLf & _
                               "   DECLARE @InActive bit;" & vbCrLf & _
                               vbCrLf & _
                               "   SET @InActive = 0;" & vbCrLf & _
                               "   SELECT @InActive = [DISABLE_TRIGGER] FROM [dbo].[" & strTABLE_Ctrl & "] WHERE ([SECTION] IN ('Sync. extern','Outlook_Sync'));" & vbCrLf & _
                               vbCrLf & _
                               "   IF IsNULL(@InActive,0) = 0" & vbCrLf & _
                               "      BEGIN" & vbCrLf & _
                               "         SET @Now = getdate();" & vbCrLf & _
                               "         SET @Serial = CAST(@Now as float);" & vbCrLf & _
                               vbCrLf & _
                               "         INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "              ( [SID]" & vbCrLf & _
                               "              , [EventSerial]" & vbCrLf & _
                               "              , [EventDate]" & vbCrLf & _
                               "              , [DataType]" & vbCrLf & _
                               "              , [ActionType]" & vbCrLf & _
                               "              , [TableName]" & vbCrLf & _
                               "              , [SID_TblRec]" & vbCrLf & _
                               "              , [Owner]" & vbCrLf & _
                               "              , [Last_User])" & vbCrLf & _
                               "         SELECT newid()" & vbCrLf & _
                               "              , @Serial" & vbCrLf & _
                               "              , @Now" & vbCrLf & _
                               "              , 'Contact'" & vbCrLf & _
                               "              , 1" & vbCrLf & _
                               "              , '" & modConnector.objConnector.Settings.Table_FIRMEN & "'" & vbCrLf & _
                               "              , i.[RECID_FIRMEN]" & vbCrLf & _
                               "              , i.[CRMUSERNAME]" & vbCrLf & _
                               "              , i.[LASTUSER]" & vbCrLf & _
                               "           FROM inserted i" & vbCrLf & _
                               "          WHERE (i.[RECID_FIRMEN] IS NOT NULL)" & vbCrLf & _
                               "            AND (IsNULL(CAST(i.[RECID_FIRMEN] as varchar(36)), '') + IsNULL(i.[CRMUSERNAME], '') NOT IN (SELECT DISTINCT (IsNULL(CAST(d.[RECID_FIRMEN] as varchar(36)), '') + IsNULL(d.[CRMUSERNAME], '')) FROM [dbo].[" & strTABLE_ABOS & "] d WHERE (d.[RECID_FIRMEN] = i.[RECID_FIRMEN]) AND (IsNULL(d.[CRMUSERNAME], '') = IsNULL(i.[CRMUSERNAME], '')) AND (d.[SID] <> i.[SID])));" & vbCrLf & _
                               vbCrLf & _
                               "      INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "           ( [SID]" & vbCrLf & _
                               "           , [EventSerial]" & vbCrLf & _
                               "           , [EventDate]" & vbCrLf & _
                               "           , [DataType]" & vbCrLf & _
                               "           , [ActionType]" & vbCrLf & _
                               "           , [TableName]" & vbCrLf & _
                               "           , [SID_TblRec]" & vbCrLf & _
                               "           , [Owner]" & vbCrLf & _
                               "           , [Last_User])" & vbCrLf & _
                               "      SELECT newid()" & vbCrLf & _
                               "           , @Serial" & vbCrLf & _
                               "           , @Now" & vbCrLf & _
                               "           , 'Contact'" & vbCrLf & _
                               "           , 1" & vbCrLf & _
                               "           , '" & modConnector.objConnector.Settings.Table_PERSONEN & "'" & vbCrLf & _
                               "           , i.[RECID_PERSONEN]" & vbCrLf & _
                               "           , i.[CRMUSERNAME]" & vbCrLf & _
                               "           , i.[LASTUSER]" & vbCrLf & _
                               "        FROM inserted i" & vbCrLf & _
                               "       WHERE (i.[RECID_PERSONEN] IS NOT NULL)" & vbCrLf & _
                               "         AND (IsNULL(CAST(i.[RECID_PERSONEN] as varchar(36)), '') + IsNULL(i.[CRMUSERNAME], '') NOT IN (SELECT DISTINCT (IsNULL(CAST(d.[RECID_PERSONEN] as varchar(36)), '') + IsNULL(d.[CRMUSERNAME], '')) FROM [dbo].[" & strTABLE_ABOS & "] d WHERE (d.[RECID_PERSONEN] = i.[RECID_PERSONEN]) AND (IsNULL(d.[CRMUSERNAME], '') = IsNULL(i.[CRMUSERNAME], '')) AND (d.[SID] <> i.[SID])));" & vbCrLf & _
                               vbCrLf & _
                               "      INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "           ( [SID]" & vbCrLf & _
                               "           , [EventSerial]" & vbCrLf & _
                               "           , [EventDate]" & vbCrLf & _
                               "           , [DataType]" & vbCrLf & _
                               "           , [ActionType]" & vbCrLf & _
                               "           , [TableName]" & vbCrLf & _
                               "           , [SID_TblRec]" & vbCrLf & _
                               "           , [Owner]" & vbCrLf & _
                               "           , [Last_User])" & vbCrLf & _
                               "      SELECT newid()" & vbCrLf & _
                               "           , @Serial" & vbCrLf & _
                               "           , @Now" & vbCrLf & _
                               "           , 'Contact'" & vbCrLf & _
                               "           , 6" & vbCrLf & _
                               "           , '" & modConnector.objConnector.Settings.Table_FIRMEN & "'" & vbCrLf & _
                               "           , d.[RECID_FIRMEN]" & vbCrLf & _
                               "           , d.[CRMUSERNAME]" & vbCrLf & _
                               "           , d.[LASTUSER]" & vbCrLf & _
                               "        FROM deleted d" & vbCrLf & _
                               "       WHERE (d.[RECID_FIRMEN] IS NOT NULL)" & vbCrLf & _
                               "         AND (IsNULL(CAST(d.[RECID_FIRMEN] as varchar(36)), '') + IsNULL(d.[CRMUSERNAME], '') NOT IN (SELECT DISTINCT (IsNULL(CAST(i.[RECID_FIRMEN] as varchar(36)), '') + IsNULL(i.[CRMUSERNAME], '')) FROM [dbo].[" & strTABLE_ABOS & "] i WHERE (i.[RECID_FIRMEN] = d.[RECID_FIRMEN]) AND (IsNULL(i.[CRMUSERNAME], '') = IsNULL(d.[CRMUSERNAME], '')) AND (i.[SID] <> d.[SID])));" & vbCrLf & _
                               vbCrLf & _
                               "      INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "]" & vbCrLf & _
                               "           ( [SID]" & vbCrLf & _
                               "           , [EventSerial]" & vbCrLf & _
                               "           , [EventDate]" & vbCrLf & _
                               "           , [DataType]" & vbCrLf & _
                               "           , [ActionType]" & vbCrLf & _
                               "           , [TableName]" & vbCrLf & _
                               "           , [SID_TblRec]" & vbCrLf & _
                               "           , [Owner]" & vbCrLf & _
                               "           , [Last_User])" & vbCrLf & _
                               "      SELECT newid()" & vbCrLf & _
                               "           , @Serial" & vbCrLf & _
                               "           , @Now" & vbCrLf & _
                               "           , 'Contact'" & vbCrLf & _
                               "           , 6" & vbCrLf & _
                               "           , '" & modConnector.objConnector.Settings.Table_PERSONEN & "'" & vbCrLf & _
                               "           , d.[RECID_PERSONEN]" & vbCrLf & _
                               "           , d.[CRMUSERNAME]" & vbCrLf & _
                               "           , d.[LASTUSER]" & vbCrLf & _
                               "        FROM deleted d" & vbCrLf & _
                               "       WHERE d.[RECID_PERSONEN] IS NOT NULL" & vbCrLf & _
                               "         AND (IsNULL(CAST(d.[RECID_PERSONEN] as varchar(36)), '') + IsNULL(d.[CRMUSERNAME], '') NOT IN (SELECT DISTINCT (IsNULL(CAST(i.[RECID_PERSONEN] as varchar(36)), '') + IsNULL(i.[CRMUSERNAME], '')) FROM [dbo].[" & strTABLE_ABOS & "] i WHERE (i.[RECID_PERSONEN] = d.[RECID_PERSONEN]) AND (IsNULL(i.[CRMUSERNAME], '') = IsNULL(d.[CRMUSERNAME], '')) AND (i.[SID] <> d.[SID])))" & vbCrLf & _
                               "   END " & vbCrLf & _
                               "END"

                  ' SQLCommand erzeugt
                  objDbTemp.Execute_Command(SQLCommand)

                  ' nachprüfen
                  If (CBool(objDbTemp.GetSingleValue("SELECT -1" & _
                                                     " FROM [dbo].[sysobjects] s" & _
                                                     " LEFT JOIN [dbo].[sysobjects] p ON p.[id] = s.[parent_obj]" & _
                                                     " WHERE (s.[xtype] = 'TR')" & _
                                                     " AND (p.[name] = '" & strTABLE_ABOS & "')" & _
                                                     " AND ((s.[name] LIKE 'unisync_%')" & _
                                                     " OR (s.[name] LIKE 'unilog_%'))", _
                                                      0))) Then
                    ' Recorded only after the subscription trigger is confirmed to exist.
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                    bolTriggerOK_5 = True
                  Else
                    ' hat nicht funktioniert — hier ist Ende im Gelände...
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                    ' bolTriggerOK_5 stays False, so CheckUNITables returns False.
                    bCancel = True
                  End If
                Else
                  ' Same custom-trigger question as in the other blocks.
                  If (HasCustomTrigger(strName)) Then
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Skip
                    bolTriggerOK_5 = True
                  Else
                    modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Missing
                    bCancel = True
                  End If
                End If
              Else
                ' An existing subscription trigger is kept.
                modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Found
                bolTriggerOK_5 = True
              End If
            Else
              ' State Skip and not Forced: nothing is checked.
              bolTriggerOK_5 = True
            End If
          Else
            ' No subscription table known or incomplete table settings: no trigger is expected.
            modConnector.objConnector.Settings.Db_ObjectState(strName) = DbObjectState.Unknown
            bolTriggerOK_5 = True
          End If
        End If

      End With
    End If
  End Sub

  ''' <summary>
  ''' Prüft die Verfügbarkeit der Dump-Felder bzw. -tabellen.
  ''' </summary>
  ''' <returns>
  ''' True, wenn nötigen Ressourcen vorhanden sind.
  ''' </returns>
  Private Function DumpIsConfigured() As Boolean
    ' Stays False for any dump mode other than 0, 1 or 2.
    Dim bolReturn As Boolean = False

    With modConnector.objConnector.Settings
      ' LocalOnly uses the local dump mode; every other connector mode uses the network one.
      Select Case .AllowedModes
        Case clsConnector.ConnectorModes.LocalOnly
          Select Case .DumpMode_Local
            ' Mode 0 requires no columns.
            Case 0
              bolReturn = True

            ' Mode 1 requires the path column.
            Case 1
              bolReturn = (.KOMM_Pfad.Length > 0)

            ' Mode 2 requires both the file-name and the BLOB column. Example: with mode 2 and an
            ' empty KOMM_BLOB, the result is False, and the communication and category blocks
            ' record Unknown instead of building triggers.
            Case 2
              bolReturn = (.KOMM_Datei.Length > 0) AndAlso (.KOMM_BLOB.Length > 0)

          End Select

        Case Else
          ' The network branch uses the same three cases as the local one.
          Select Case .DumpMode_Net
            Case 0
              bolReturn = True

            Case 1
              bolReturn = (.KOMM_Pfad.Length > 0)

            Case 2
              bolReturn = (.KOMM_Datei.Length > 0) AndAlso (.KOMM_BLOB.Length > 0)

          End Select

      End Select
    End With

    Return bolReturn
  End Function

  ''' <summary>
  ''' Abfrage ob ein Objekt einschließlich einer Freigabe neu angelegt werden soll.
  ''' </summary>
  ''' <param name="ObjectName">
  ''' Bezeichnung des Objekts.
  ''' </param>
  ''' <returns>
  ''' True, wenn das Objekt angelegt werden darf.
  ''' </returns>
  Private Function IsCreationAllowed(ByVal ObjectName As String) As Boolean
    Dim bolReturn As Boolean

    Dim dlgMsg As Windows.Forms.DialogResult

    ' The object label replaces @objectname in the first localized line. The dialog offers Yes and
    ' No.
    dlgMsg = MyMsgBox(GetCultureString("000511").Replace("@objectname", ObjectName) & vbCrLf & _
                      GetCultureString("000512") & vbCrLf & _
                      vbCrLf & _
                      GetCultureString("000513"), _
                      MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                      GetCultureString("000514"))

    ' Any result other than Yes counts as refusal.
    If dlgMsg = Windows.Forms.DialogResult.Yes Then
      bolReturn = True
    Else
      bolReturn = False
    End If

    Return bolReturn
  End Function

  ''' <summary>
  ''' Abfrage ob für Änderungsevents ein Custom-Trigger verwendet wird.
  ''' </summary>
  ''' <param name="ObjectName">
  ''' Bezeichnung des Objekts.
  ''' </param>
  ''' <returns>
  ''' True, wenn ein Custom-Trigger verwendet werden soll.
  ''' </returns>
  Private Function HasCustomTrigger(ByVal ObjectName As String) As Boolean
    Dim bolReturn As Boolean

    Dim dlgMsg As Windows.Forms.DialogResult

    ' Receives the short object key, such as TrPers, not a localized label. Yes means the table is
    ' served by a custom trigger, and the caller then stores Skip.
    dlgMsg = MyMsgBox(GetCultureString("001065").Replace("@objectname", ObjectName) & vbCrLf & _
                      GetCultureString("001066"), _
                      MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                      GetCultureString("000514"))

    ' Any result other than Yes makes the caller record Missing and cancel the remaining blocks.
    If dlgMsg = Windows.Forms.DialogResult.Yes Then
      bolReturn = True
    Else
      bolReturn = False
    End If

    Return bolReturn
  End Function

  ''' <summary>
  ''' Hilfstypenstruktur für die Prüfung des Datenmodells.
  ''' </summary>
  Private Enum DbObjectState
    ''' <summary>
    ''' Set when creation failed or was refused without a custom trigger; the current run is then
    ''' cancelled.
    ''' </summary>
    Missing = -2
    ''' <summary>
    ''' Set for a confirmed custom trigger or a refused subscription table. Non-forced runs then
    ''' skip checking the object.
    ''' </summary>
    Skip = -1
    ''' <summary>
    ''' Set when the required settings are incomplete or categories are not tracked by trigger.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' Set when the trigger exists or, for ABOS_OL, when the firm-reference column was found.
    ''' </summary>
    Found = 1
  End Enum

#End Region

End Module
