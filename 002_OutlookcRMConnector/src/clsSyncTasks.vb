Imports System.Data.SqlClient
Imports System.Threading

''' <summary>
''' Abgleich einer Outlook-Aufgabe mit ihrem cRM-Kommunikationsdatensatz (Art TypeID_Task), wie
''' clsSyncAppts für Termine. Eine Instanz bearbeitet ein Ereignis für eine Aufgabe: Aktionsart
''' setzen, Ordner prüfen, Element und Datensatz laden, eine Seite schreiben, abschließen.
''' Felder: Betreff, Beginn (StartDate), Ende (DueDate), Status, Fertigstellung/erledigt von
''' (DateCompleted), Priorität, Bemerkung (Body) und Kategorien. Ein Datensatz gehört zur Aufgabe
''' des Benutzers, wenn er ihm zugeordnet oder an ihn delegiert ist.
''' Die Werte der SQL-Befehle werden als Parameter übergeben (modDbHelper).
''' </summary>
Public Class clsSyncTasks
    Implements IDisposable

#Region "Declarations"

    ''' <summary>
    ''' Task the current event works on. It is loaded by OL_GetItemByEntryID or OL_GetItemBySID, or
    ''' created by OL_AddTask. After a delete it is set to Nothing, so OL_FinalizeItem and Dispose
    ''' leave it alone.
    ''' </summary>
    Private objTask As Outlook.TaskItem
    ''' <summary>
    ''' Reused for whichever user property was looked up last: cRMSID in OL_GetItemByEntryID, then
    ''' cRM and cRMSID in OL_FinalizeItem. Dispose releases only the last one held.
    ''' </summary>
    Private objProp As Outlook.UserProperty
    ''' <summary>
    ''' Rebuilt on every Check_Folder call for strSyncFolderID. Every setting is read through Val,
    ''' so a missing or non-numeric entry counts as 0. OL_ItemToSync, GetConfirmation, SyncTask and
    ''' Db_AddTask index it and need a Check_Folder call that succeeded first.
    ''' </summary>
    Private objFolderSettings As clsFolderSettings
    ''' <summary>
    ''' Set only by OL_GetDefaultFolder, which is reached from Db_New; OL_AddTask creates new tasks
    ''' in this folder.
    ''' </summary>
    Private objDefaultFolder As Outlook.MAPIFolder
    ''' <summary>
    ''' Der von Db_GetRecordBySID gelesene cRM-Datensatz
    ''' </summary>
    Private drRecord As DataRow = Nothing
    ''' <summary>
    ''' Folder whose settings apply. Check_Folder sets it on its first successful call, and
    ''' OL_GetItemBySID sets it to the folder where the task was found; later Check_Folder calls
    ''' keep it.
    ''' </summary>
    Private strSyncFolderID As String = String.Empty
    ''' <summary>
    ''' SID that OL_FinalizeItem writes into cRMSID: a fresh GUID from Db_AddTask, or the SID that
    ''' Db_GetRecordBySID found. While it is empty, cRMSID is left untouched.
    ''' </summary>
    Private strNewSID As String = String.Empty
    ''' <summary>
    ''' SID the task already carried in cRMSID, or the SID searched for by OL_GetItemBySID.
    ''' Db_GetRecordBySID uses it as its default, and Db_AddTask deletes its record after inserting
    ''' a record under a different SID.
    ''' </summary>
    Private strOldSID As String = String.Empty
    ''' <summary>
    ''' Mitarbeiterwert des Outlook-Benutzers, unformatiert (Wert der Spalte KOMM_REL_Emp)
    ''' </summary>
    Private strUserID As String = String.Empty
    ''' <summary>
    ''' "no action" wird in OL_FinalizeItem wörtlich verglichen; jeder andere Wert wird in die
    ''' Benutzereigenschaft "cRM" geschrieben und die Aufgabe gespeichert.
    ''' </summary>
    Private strProcessResult As String = "no action"
    ''' <summary>
    ''' Set from the integer ActionType at each public entry point. UserRequest forces syncing and
    ''' the result message; UserRequest and BasicSync never prompt for confirmation.
    ''' </summary>
    Private enumActionType As modConnector.EventActionType
    ''' <summary>
    ''' Makes GetConfirmation ask at most once per instance.
    ''' </summary>
    Private bolIsConfirmed As Boolean = False
    ''' <summary>
    ''' True when the task has a "cRM" user property, whatever its value.
    ''' </summary>
    Private bolIsProcessed As Boolean = False
    ''' <summary>
    ''' True when the task has a non-blank cRMSID, meaning it is linked to a record.
    ''' </summary>
    Private bolIsDumped As Boolean = False
    ''' <summary>
    ''' Starts True, so Db_AddTask writes the record when no prompt is shown.
    ''' </summary>
    Private bolSaveTask As Boolean = True
    ''' <summary>
    ''' Set when the user answers No. Every public method then returns True, so a declined save is
    ''' not reported as a failure.
    ''' </summary>
    Private bolDenied As Boolean = False
    ''' <summary>
    ''' Set by OL_FinalizeItem, so Dispose finalizes only when no event method has done it.
    ''' </summary>
    Private bolFinalized As Boolean = False
    ''' <summary>
    ''' Set for read-only folders, so OL_FinalizeItem neither marks nor saves the task.
    ''' </summary>
    Private bolSkipFinalize As Boolean = False
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

#End Region

#Region "IDisposable"

    ''' <summary>
    ''' Runs the shared cleanup and suppresses finalization, since nothing remains to release
    ''' afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Cleanup runs once, guarded by disposedValue. The disposing flag does not change what is
    ''' released.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Wie bei den Terminen: ein geladenes Element erhält seinen Zustand auch dann, wenn der
            ' Ablauf OL_FinalizeItem nicht selbst aufgerufen hat.
            If Not bolFinalized Then OL_FinalizeItem()
            drRecord = Nothing
            ' Release comes after the finalize call above, because OL_FinalizeItem still writes
            ' through objTask and objProp.
            If objDefaultFolder IsNot Nothing Then DisposeObject(objDefaultFolder)
            objFolderSettings = Nothing
            If objProp IsNot Nothing Then DisposeObject(objProp)
            If objTask IsNot Nothing Then DisposeObject(objTask)
        End If
        ' Set outside the If, so repeated calls are no-ops.
        Me.disposedValue = True
    End Sub

#End Region

#Region "Outlook events"

    ''' <summary>
    ''' Handles a task created in Outlook. If the task has neither marker, a record is inserted. A
    ''' linked task is checked against its record and gets a new one when the record is gone. A task
    ''' that has "cRM" but no SID is left as it is. Returns False only when the folder check,
    ''' loading, inserting or saving fails.
    ''' </summary>
    Public Function OL_New(ByVal EntryID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean
        Dim bolResult As Boolean = False

        ' Must come before Check_Folder, because OL_ItemToSync and GetConfirmation branch on the
        ' action type.
        Me.enumActionType = CType(ActionType, modConnector.EventActionType)

        ' Check_Folder runs first because it loads objFolderSettings and strUserID, which
        ' OL_ItemToSync and Db_AddTask need.
        If Me.Check_Folder(FolderID) AndAlso Me.OL_GetItemByEntryID(EntryID, FolderID) Then
            If Me.OL_ItemToSync Then
                ' A folder setting of 0 means records may be written; any other value takes the
                ' read-only branch.
                If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
                    ' Neither a "cRM" marker nor a SID: the task has never been handled.
                    If Not (Me.bolIsProcessed OrElse Me.bolIsDumped) Then
                        ' neue Aufgabe
                        bolResult = Me.Db_AddTask
                    ElseIf Me.strOldSID.Length > 0 Then
                        ' Without arguments the lookup uses strOldSID. On success strNewSID
                        ' becomes that SID, so finalize writes the same cRMSID back.
                        If Me.Db_GetRecordBySID Then
                            ' Datensatz vorhanden
                            bolResult = True
                        Else
                            ' Datensatz im cRM gelöscht -> neu anlegen
                            bolResult = Me.Db_AddTask
                        End If
                    Else
                        ' Marked as processed but without a SID. A save declined earlier leaves
                        ' exactly this state (result 000399, no cRMSID), so the user is not asked
                        ' again.
                        bolResult = True
                    End If
                Else
                    ' Read-only folder: success, and the task is not marked.
                    bolResult = True
                    Me.bolSkipFinalize = True
                End If
            Else
                ' Not selected by OL_ItemToSync. strProcessResult is still "no action", so
                ' finalize changes nothing.
                bolResult = True
            End If
        End If

        ' Runs on every path. After a failed folder check or load, objTask is Nothing, so the
        ' failure text is never written to a task.
        If Not OL_FinalizeItem() Then bolResult = False
        ' A declined confirmation wins over any failure above.
        If Me.bolDenied Then bolResult = True

        Return bolResult
    End Function

    ''' <summary>
    ''' Handles a change made in Outlook. A task whose record exists and belongs to the user is
    ''' synced field by field. A record of another employee is left untouched. When no record is
    ''' found, including for tasks without a cRMSID, a new one is inserted.
    ''' </summary>
    Public Function OL_Updated(ByVal EntryID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean
        Dim bolResult As Boolean = False

        Me.enumActionType = CType(ActionType, modConnector.EventActionType)

        If Me.Check_Folder(FolderID) AndAlso Me.OL_GetItemByEntryID(EntryID, FolderID) Then
            If Me.OL_ItemToSync Then
                If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
                    ' On failure the lookup sets strProcessResult to 000398. Db_AddTask in the
                    ' Else branch overwrites that with its own result.
                    If Me.Db_GetRecordBySID Then
                        ' Ownership uses strUserID from Check_Folder and covers both the assigned
                        ' and the delegated employee.
                        If Me.IsOwnRecord Then
                            ' "Outlook" matters only when the modification times cannot be
                            ' compared: Outlook is then treated as newer.
                            bolResult = Me.SyncTask("Outlook")
                        Else
                            ' Datensatz gehört einem anderen Mitarbeiter
                            bolResult = True
                            ' The task is not marked, because strProcessResult stays "no action".
                            objLogger.Write("Task record belongs to another employee", UNI_Logger.Log.UNILOG_MSGLEVEL.Info, "clsSyncTasks", "OL_Updated", Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    Else
                        ' Verweis auf einen nicht (mehr) vorhandenen Datensatz -> neu anlegen
                        bolResult = Me.Db_AddTask
                    End If
                Else
                    ' Read-only folder: Outlook changes are dropped and the task keeps its
                    ' markers.
                    bolResult = True
                    Me.bolSkipFinalize = True
                End If
            Else
                ' Task not selected for syncing: success without any change.
                bolResult = True
            End If
        End If

        ' Saves the task when SyncTask or Db_AddTask set a result text; with "no action" nothing
        ' is saved.
        If Not OL_FinalizeItem() Then bolResult = False
        ' A declined prompt in Db_AddTask is reported as success.
        If Me.bolDenied Then bolResult = True

        Return bolResult
    End Function

    ''' <summary>
    ''' Die Aufgabe existiert nicht mehr, daher kommt die SID mit dem Ereignis. Gelöscht wird nur,
    ''' wenn der Ordner es erlaubt (DeleteTocRM) und der Datensatz dem Benutzer gehört.
    ''' </summary>
    Public Function OL_Deleted(ByVal SID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean
        ' The Outlook item is gone, so no task is loaded and there is nothing to finalize; objTask
        ' stays Nothing and Dispose saves nothing. The DELETE matches on KOMM_REL_Emp only, so a
        ' record that is only delegated to the user is not deleted here.
        Dim bolResult As Boolean = False

        Me.enumActionType = CType(ActionType, modConnector.EventActionType)

        If Me.Check_Folder(FolderID) Then
            If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
                ' Any non-zero DeleteTocRM allows deleting in the cRM; 0 keeps the record and
                ' still reports success.
                If Val(Me.objFolderSettings("DeleteTocRM")) <> 0 Then
                    With objConnector.Settings
                        ' Table and column names come from the settings in brackets; SID and
                        ' employee value are passed as parameters.
                        Dim strSQL As String = "DELETE FROM " & ToTableBracket(.Table_KOMMUNIKATION) & vbNewLine &
                                               " WHERE (" & ToFieldBracket(.KOMM_SID) & " = @sid)" & vbNewLine &
                                               "   AND (" & ToFieldBracket(.KOMM_REL_Emp) & " = @emp)"
                        bolResult = ExecuteSQL(strSQL,
                                               GetSQLParameter("@sid", SID, .Table_KOMMUNIKATION, .KOMM_SID),
                                               GetSQLParameter("@emp", Me.strUserID, .Table_KOMMUNIKATION, .KOMM_REL_Emp))
                    End With
                Else
                    ' Deleting is not allowed for this folder; keeping the record counts as
                    ' success.
                    bolResult = True
                End If
            Else
                bolResult = True
                ' This flag has no visible effect here, because no task is loaded in this method.
                Me.bolSkipFinalize = True
            End If
        End If

        ' bolDenied is set only by GetConfirmation, which this method never calls.
        If Me.bolDenied Then bolResult = True

        Return bolResult
    End Function

#End Region

#Region "Database events"

    ''' <summary>
    ''' Neuer cRM-Datensatz: die Aufgabe wird im Standard-Aufgabenordner angelegt, wenn der
    ''' Datensatz dem Benutzer gehört. Ohne Standardordner geschieht nichts.
    ''' </summary>
    Public Function Db_New(ByVal SID As String, ByVal TableName As String, ByVal Ownername As String, ByVal ActionType As Integer) As Boolean
        ' Everything happens in the default task folder, whose EntryID selects the folder
        ' settings. The record is read from TableName, which falls back to the KOMMUNIKATION table
        ' when empty. The final OL_FinalizeItem saves the new task and writes cRM and cRMSID;
        ' strNewSID was set by Db_GetRecordBySID.
        Dim bolResult As Boolean = False

        Me.enumActionType = CType(ActionType, modConnector.EventActionType)

        If Me.OL_GetDefaultFolder Then
            ' When Db_Updated already set strSyncFolderID, Check_Folder keeps that folder and
            ' ignores this EntryID.
            If Me.Check_Folder(Me.objDefaultFolder.EntryID) Then
                If Me.Db_GetRecordBySID(TableName, SID) Then
                    If Me.IsOwnRecord Then
                        ' OL_GetItemBySID searches all synced task folders, so a linked task in
                        ' any of them prevents a duplicate. It also loads objTask and marks it as
                        ' linked.
                        If Not Me.OL_GetItemBySID(SID) Then
                            bolResult = Me.OL_AddTask
                        Else
                            ' The task already exists. strProcessResult is still "no action", so
                            ' finalize leaves it as it is.
                            bolResult = True
                        End If
                    Else
                        bolResult = True
                        ' objTask is Nothing on this path, so finalize writes nothing.
                        Me.strProcessResult = "no action"
                        objLogger.Write("New record with SID '" & SID & "' doesn't belong to current Outlook user", UNI_Logger.Log.UNILOG_MSGLEVEL.Info, "clsSyncTasks", "Db_New", Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                Else
                    ' bolResult stays False. The 000398 result set by the lookup has no task to be
                    ' written to.
                    objLogger.Write("New record with SID '" & SID & "' not found in database", UNI_Logger.Log.UNILOG_MSGLEVEL.Info, "clsSyncTasks", "Db_New", Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End If

            ' Speichert die neue Aufgabe mit "cRM" und "cRMSID"
            If Not OL_FinalizeItem() Then bolResult = False
        Else
            bolResult = True
        End If

        ' bolDenied is never set on this path, because GetConfirmation runs only from Db_AddTask.
        If Me.bolDenied Then bolResult = True

        Return bolResult
    End Function

    ''' <summary>
    ''' Handles a change made in the cRM. The linked task is found by SID in any synced folder. If
    ''' the record still belongs to the user, the two sides are synced with the cRM as event source;
    ''' otherwise only the Outlook copy is deleted. A record without a task is handled like a new
    ''' one.
    ''' </summary>
    Public Function Db_Updated(ByVal SID As String, ByVal TableName As String, ByVal Ownername As String, ByVal ActionType As Integer) As Boolean
        Dim bolResult As Boolean = False

        Me.enumActionType = CType(ActionType, modConnector.EventActionType)

        If Me.OL_GetItemBySID(SID) Then
            ' OL_GetItemBySID has already set strSyncFolderID to the folder where the task was
            ' found, so Check_Folder uses that folder; the parent EntryID only keeps the argument
            ' non-empty.
            If Me.Check_Folder(Me.objTask.Parent.EntryID) Then
                If Me.Db_GetRecordBySID(TableName, SID) Then
                    If Me.IsOwnRecord Then
                        ' With equal times the cRM side wins, so cRM-triggered changes normally
                        ' reach the task.
                        bolResult = Me.SyncTask("cRM")
                    Else
                        ' Der Datensatz gehört nicht mehr dem Benutzer: nur die Outlook-Kopie entfernen
                        Try
                            ' The reference is cleared after the delete, so finalize and Dispose
                            ' do not touch the deleted item.
                            Me.objTask.Delete()
                            Me.objTask = Nothing
                            bolResult = True
                            objLogger.Write("Task with SID '" & SID & "' removed, because of owner change", UNI_Logger.Log.UNILOG_MSGLEVEL.Info, "clsSyncTasks", "Db_Updated", Thread.CurrentThread.ManagedThreadId.ToString)
                        Catch ex As Exception
                            ' bolResult stays False, and the task keeps whatever it had.
                            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                    End If
                Else
                    ' The lookup has set 000398 and objTask is loaded, so the finalize below
                    ' writes 000398 into "cRM" and saves. cRMSID is left unchanged because
                    ' strNewSID is empty.
                    objLogger.Write("Updated record with SID '" & SID & "' not found in database", UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsSyncTasks", "Db_Updated", Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End If
        Else
            ' Aufgabe in Outlook nicht (mehr) vorhanden -> wie ein neuer Datensatz
            bolResult = Me.Db_New(SID, TableName, Ownername, ActionType)
        End If

        ' Writes the result into "cRM" and saves, unless the task was deleted above.
        If Not OL_FinalizeItem() Then bolResult = False
        ' Only a prompt declined inside Db_New can set bolDenied here.
        If Me.bolDenied Then bolResult = True

        Return bolResult
    End Function

    ''' <summary>
    ''' Entfernt die verknüpfte Aufgabe; eine nicht gefundene gilt als erledigt.
    ''' </summary>
    Public Function Db_Deleted(ByVal SID As String, ByVal ActionType As Integer) As Boolean
        ' A failing Delete returns False; a task that cannot be found is logged at detail level
        ' and counts as done. This method does not finalize, and with strProcessResult at "no
        ' action" the finalize run by Dispose saves nothing.
        Dim bolResult As Boolean = False

        Me.enumActionType = CType(ActionType, modConnector.EventActionType)

        If Me.OL_GetItemBySID(SID) Then
            Try
                ' Deleting removes the item from Outlook; clearing the reference keeps Dispose
                ' from saving it.
                Me.objTask.Delete()
                Me.objTask = Nothing
                bolResult = True
            Catch ex As Exception
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        Else
            ' Nothing to remove counts as success.
            bolResult = True
            objLogger.Write("Outlook task not found", UNI_Logger.Log.UNILOG_MSGLEVEL.Detail, "clsSyncTasks", "Db_Deleted", Thread.CurrentThread.ManagedThreadId.ToString)
        End If
        ' Nichts mehr zu kennzeichnen
        Me.strProcessResult = "no action"

        ' bolDenied is never set on this path.
        If Me.bolDenied Then bolResult = True

        Return bolResult
    End Function

#End Region

#Region "Add"

    ''' <summary>
    ''' Legt den cRM-Datensatz der Aufgabe unter einer neuen SID an. Eine Spalte wird nur
    ''' geschrieben, wenn sie konfiguriert ist und einen Wert hat.
    ''' </summary>
    Private Function Db_AddTask() As Boolean
        ' Asks for confirmation if needed, then builds one parameterised INSERT from the values
        ' that exist. After a successful insert it removes the record of a different old SID and
        ' fills the category assignment table. Returns True on success or when the user declined;
        ' strProcessResult gets 000397, 000398 or 000399 for OL_FinalizeItem.
        Dim bolResult As Boolean = False

        ' May show a Yes/No dialog in folder mode 2 and sets bolSaveTask and bolDenied.
        Me.GetConfirmation()

        If Me.bolSaveTask Then
            ' Each insert gets a new SID. For a task whose record was deleted, cRMSID changes to
            ' this value when the task is finalized.
            Me.strNewSID = objConnector.objDb.New_RowGUID

            With objConnector.Settings
                ' Keyed by column name: a repeated column keeps the last value. AddValue skips
                ' columns without a name and empty values, so the statement lists only real data.
                Dim dctValues As New Dictionary(Of String, Object)
                dctValues(.KOMM_SID) = Me.strNewSID
                AddValue(dctValues, .KOMM_REL_Emp, Me.strUserID)
                ' The contact display name that OL_AddTask and SyncTask add to the Outlook subject
                ' is removed, so the record keeps the bare subject.
                AddValue(dctValues, .KOMM_Betreff, RemoveContactDisplayName(IsNullOrNothing(objTask.Subject, "").ToString.Trim))
                ' Start and due dates go through OLDate2cRMTime, the same conversion SyncDate uses
                ' for updates.
                AddValue(dctValues, .KOMM_Beginn, OLDate2cRMTime(objTask.StartDate))
                AddValue(dctValues, .KOMM_Ende, OLDate2cRMTime(objTask.DueDate))
                ' The fixed type ID is what marks this KOMMUNIKATION row as a task.
                AddValue(dctValues, .KOMM_Typ, .TypeID_Task)
                AddValue(dctValues, .KOMM_ErfDat, objTask.CreationTime)
                AddValue(dctValues, .KOMM_ErfUser, objConnector.Current_cRMUser_Name)
                AddValue(dctValues, .KOMM_LastDat, objTask.LastModificationTime)
                AddValue(dctValues, .KOMM_LastUser, objConnector.Current_cRMUser_Name)
                ' Outlook importance and status enums are turned into cRM values by GetcRMPrio and
                ' GetcRMState.
                AddValue(dctValues, .KOMM_Prio, GetcRMPrio(CInt(objTask.Importance)))
                AddValue(dctValues, .KOMM_Status, GetcRMState(CInt(objTask.Status)))
                ' Completion date and completing user are stored only for completed tasks;
                ' otherwise these columns are left out of the INSERT.
                If objTask.Status = Outlook.OlTaskStatus.olTaskComplete Then
                    AddValue(dctValues, .KOMM_Fertig, OLDate2cRMTime(objTask.DateCompleted, True))
                    AddValue(dctValues, .KOMM_ErledigtVon, objConnector.Current_cRMUser_Name)
                End If
                ' Einzelkategorie, wenn Kategorien nicht über die Zuordnungstabelle abgeglichen werden
                If .CategoryModel = 0 OrElse Val(Me.objFolderSettings("UseCategories")) = 0 Then
                    Dim objCategories As New clsCategories
                    objCategories.FromString(IsNullOrNothing(objTask.Categories, "").ToString)
                    ' Only the first custom category of the Outlook list fits the single column.
                    AddValue(dctValues, .KOMM_Kategorie, objCategories.FirstCustomCategory)
                End If
                ' Rich text is reduced to plain text before storing.
                AddValue(dctValues, .KOMM_Bemerkung, GetPlainText(IsNullOrNothing(objTask.Body, "")).Trim)

                Dim lstFields As New List(Of String)
                Dim lstNames As New List(Of String)
                Dim lstParams As New List(Of SqlParameter)
                For Each kvp As KeyValuePair(Of String, Object) In dctValues
                    ' Parameter names are numbered from the list size, so they stay aligned with
                    ' the columns. Example: three values give "(c1, c2, c3) VALUES (@v0, @v1,
                    ' @v2)".
                    Dim strParam As String = "@v" & lstParams.Count.ToString
                    lstFields.Add(ToFieldBracket(kvp.Key))
                    lstNames.Add(strParam)
                    ' Table and column are passed along with the value, so GetSQLParameter can
                    ' build the parameter for that column.
                    lstParams.Add(GetSQLParameter(strParam, kvp.Value, .Table_KOMMUNIKATION, kvp.Key))
                Next
                Dim strSQL As String = "INSERT INTO " & ToTableBracket(.Table_KOMMUNIKATION) & " (" & String.Join(", ", lstFields) & ")" & vbNewLine &
                                       "VALUES (" & String.Join(", ", lstNames) & ")"

                If ExecuteSQL(strSQL, lstParams.ToArray) Then
                    bolResult = True
                    ' 000397 is the success text; finalize writes it into "cRM" and the new SID
                    ' into "cRMSID".
                    Me.strProcessResult = GetCultureString("000397")
                    ' Datensatz der alten SID entfernen
                    If Me.strOldSID.Length > 0 AndAlso Not SameID(Me.strOldSID, Me.strNewSID) Then
                        ' The result is ignored: a leftover old record does not make the insert
                        ' fail.
                        ExecuteSQL("DELETE FROM " & ToTableBracket(.Table_KOMMUNIKATION) & " WHERE (" & ToFieldBracket(.KOMM_SID) & " = @sid)",
                                   GetSQLParameter("@sid", Me.strOldSID, .Table_KOMMUNIKATION, .KOMM_SID))
                    End If
                    ' Kategorien (Zuordnungstabelle)
                    If Val(objFolderSettings("UseCategories")) <> 0 AndAlso .CategoryModel = 1 AndAlso
                       IsNullOrNothing(objTask.Categories, "").ToString.Length > 0 Then
                        Try
                            ' Mode 1 builds the cRM category list from the Outlook categories; the
                            ' new record's SIDs are then stored for the "Task" type.
                            Dim objCategorySyncer As New clsCategorySyncer(IsNullOrNothing(objTask.Categories, ""), Nothing, 1, CategoryType.Task, True)
                            SetcRMCategorySIDsByItem(Me.strNewSID, "Task", objCategorySyncer.cRMCategories_new)
                        Catch ex As Exception
                            ' Category errors are logged only; the insert still counts as
                            ' successful.
                            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                    End If
                Else
                    ' 000398 is the failure text; strNewSID stays set, so finalize still writes
                    ' the new SID into the task.
                    Me.strProcessResult = GetCultureString("000398")
                End If
            End With

            ' Ergebnis bei Benutzeranforderung und im Modus "automatisch mit Nachfrage" melden
            If Me.enumActionType = EventActionType.UserRequest OrElse Val(objFolderSettings("Mode")) = 2 Then
                MyMsgBox("Aufgabe '" & RemoveContactDisplayName(IsNullOrNothing(objTask.Subject, "").ToString) & "': " &
                         IIf(bolResult, "im cRM gespeichert.", "Speichern im cRM fehlgeschlagen.").ToString,
                         MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, "cRM Aufgaben-Abgleich")
            End If
        Else
            ' Speichern abgelehnt: als bearbeitet kennzeichnen
            bolResult = True
            ' 000399 marks the task as handled. strNewSID is empty, so no cRMSID is written, and a
            ' later OL_New takes the "processed, no SID" branch without asking again.
            Me.strProcessResult = GetCultureString("000399")
        End If

        Return bolResult
    End Function

    ''' <summary>
    ''' Legt die Aufgabe zum gelesenen Datensatz im Standardordner an. Gespeichert und mit "cRM" und
    ''' "cRMSID" gekennzeichnet wird sie in OL_FinalizeItem.
    ''' </summary>
    Private Function OL_AddTask() As Boolean
        ' Needs the default folder and drRecord, both loaded by Db_New. Items.Add only creates the
        ' item in memory. OL_FinalizeItem saves it, and only because strProcessResult is set to
        ' 000397 here.
        Dim bolResult As Boolean = False

        Try
            If objDefaultFolder IsNot Nothing AndAlso drRecord IsNot Nothing Then
                Me.objTask = CType(objDefaultFolder.Items.Add(Outlook.OlItemType.olTaskItem), Outlook.TaskItem)
                If Me.objTask IsNot Nothing Then
                    With objConnector.Settings
                        ' "Aufgabe" is the subject only when no subject column is configured; a
                        ' configured but empty column gives an empty subject.
                        Dim strSubject As String = "Aufgabe"
                        If .KOMM_Betreff.Length > 0 Then strSubject = IsNullOrNothing(GetField(.KOMM_Betreff), "").ToString.Trim
                        ' The display name comes from the record's person and company SIDs and is
                        ' added to the subject for Outlook only.
                        Dim strContact As String = GetContactInfoString(IsNullOrNothing(GetField(.KOMM_SID_Pers), "").ToString.Trim, IsNullOrNothing(GetField(.KOMM_SID_Firma), "").ToString.Trim, modConnector.ContactInfo_Format.DisplayName)
                        objTask.Subject = AddContactDisplayName(strSubject, strContact)
                        ' GetDate gives Nothing for a missing, NULL or non-date value; cRMDate2OL
                        ' does the conversion.
                        objTask.StartDate = cRMDate2OL(GetDate(.KOMM_Beginn), False)
                        objTask.DueDate = cRMDate2OL(GetDate(.KOMM_Ende), False)
                        If .KOMM_Bemerkung.Length > 0 Then objTask.Body = GetPlainText(GetField(.KOMM_Bemerkung))
                        If .KOMM_Prio.Length > 0 Then objTask.Importance = CType(GetOLPrio(IsNullOrNothing(GetField(.KOMM_Prio), "").ToString), Outlook.OlImportance)
                        ' SetTaskStatus also sets PercentComplete and, for completed tasks,
                        ' DateCompleted from KOMM_Fertig.
                        If .KOMM_Status.Length > 0 Then SetTaskStatus(GetOLState(IsNullOrNothing(GetField(.KOMM_Status), "").ToString.Trim))

                        If Val(Me.objFolderSettings("UseCategories")) <> 0 Then
                            If .CategoryModel = 1 Then
                                Try
                                    ' Mode 2 takes the categories from the assignment table stored
                                    ' under strNewSID, which Db_GetRecordBySID set to the record's
                                    ' SID.
                                    Dim objCategorySyncer As New clsCategorySyncer("", GetcRMCategorySIDsByItem(Me.strNewSID, "Task"), 2, CategoryType.Task, True)
                                    objTask.Categories = objCategorySyncer.OLCategories_new
                                Catch ex As Exception
                                    objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                                End Try
                            Else
                                Dim objCategories As New clsCategories
                                ' Without a category column the task gets the text of an empty
                                ' category list.
                                If .KOMM_Kategorie.Length > 0 Then objCategories.Add(IsNullOrNothing(GetField(.KOMM_Kategorie), "").ToString.Trim, 1)
                                objTask.Categories = objCategories.ToString
                            End If
                        End If
                    End With
                    ' The new task appears unread, so the user sees it came from the cRM.
                    objTask.UnRead = True
                    bolResult = True
                    ' 000397 is needed: with "no action" OL_FinalizeItem would never save the new
                    ' item.
                    Me.strProcessResult = GetCultureString("000397")
                End If
            Else
                ' bolResult stays False; Db_New still returns that value.
                objLogger.Write("No default task folder specified", UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsSyncTasks", "OL_AddTask", Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            ' Any COM or conversion error leaves bolResult False and is logged.
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return bolResult
    End Function

#End Region

#Region "Sync"

    ''' <summary>
    ''' Vergleicht Feld für Feld; die neuere Seite (Änderungszeit der Aufgabe gegen KOMM_LastDat)
    ''' gewinnt. Änderungen am Datensatz gehen als ein UPDATE mit Parametern, Änderungen an der
    ''' Aufgabe speichert OL_FinalizeItem.
    ''' </summary>
    Private Function SyncTask(ByVal EventSrc As String) As Boolean
        ' Returns True unless the UPDATE fails or an unexpected error occurs. Outlook-side changes
        ' only set bolSaveNeeded; saving happens later through strProcessResult in
        ' OL_FinalizeItem.
        Dim bolResult As Boolean = False
        Dim bolSaveNeeded As Boolean = False
        Dim bolOlNewer As Boolean = False
        Dim dctUpdates As New Dictionary(Of String, Object)
        Dim objCategorySyncer As clsCategorySyncer = Nothing
        Dim bolCategoriesToOL As Boolean = False
        Dim bolCategoriesTocRM As Boolean = False

        Try
            ' Example: task modified at 10:05 and KOMM_LastDat converted to 10:00 make Outlook
            ' newer, so differing fields go into the record; at 10:00 against 10:00 the record's
            ' values overwrite the task.
            Dim datModOutlook As Date = objTask.LastModificationTime
            Dim datModDatabase As Date = cRMDate2OL(GetDate(objConnector.Settings.KOMM_LastDat), True)
            ' Gleiche Zeiten: das cRM gewinnt (wie bei den Terminen)
            bolOlNewer = datModOutlook > datModDatabase
        Catch ex As Exception
            ' When the times cannot be read, an Outlook event still pushes Outlook's values and a
            ' cRM event keeps the cRM as winner.
            If EventSrc = "Outlook" Then bolOlNewer = True
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        ' Db_Updated reaches here without its own read-only check, so Outlook-newer data stops
        ' here for read-only folders.
        If bolOlNewer AndAlso Val(Me.objFolderSettings("cRMReadOnly")) <> 0 Then
            ' Schreibgeschützter Ordner: Outlook-Änderungen gehen nicht ins cRM
            Return True
        End If

        Try
            With objConnector.Settings
                ' Betreff
                If .KOMM_Betreff.Length > 0 Then
                    ' The subject is compared without the contact display name, matching what
                    ' Db_AddTask stores.
                    Dim strOL As String = RemoveContactDisplayName(IsNullOrNothing(objTask.Subject, "").ToString.Trim)
                    Dim strDb As String = IsNullOrNothing(GetField(.KOMM_Betreff), "").ToString.Trim
                    ' The column size is passed along, so SyncStringsDiffer can compare against
                    ' the stored column size.
                    If SyncStringsDiffer(strOL, strDb, objConnector.objDb.FieldSize(.Table_KOMMUNIKATION, .KOMM_Betreff)) Then
                        If bolOlNewer Then
                            dctUpdates(.KOMM_Betreff) = strOL
                        Else
                            Dim strContact As String = GetContactInfoString(IsNullOrNothing(GetField(.KOMM_SID_Pers), "").ToString.Trim, IsNullOrNothing(GetField(.KOMM_SID_Firma), "").ToString.Trim, modConnector.ContactInfo_Format.DisplayName)
                            ' Outlook gets the record's subject with the current contact display
                            ' name added.
                            objTask.Subject = AddContactDisplayName(strDb, strContact)
                            bolSaveNeeded = True
                        End If
                    End If
                End If

                ' Beginn und Fälligkeit (nur Datum)
                SyncDate(.KOMM_Beginn, "StartDate", bolOlNewer, dctUpdates, bolSaveNeeded)
                SyncDate(.KOMM_Ende, "DueDate", bolOlNewer, dctUpdates, bolSaveNeeded)

                ' Status mit Fertigstellung
                If .KOMM_Status.Length > 0 Then
                    Dim enumDbState As Outlook.OlTaskStatus = GetOLState(IsNullOrNothing(GetField(.KOMM_Status), "").ToString.Trim)
                    ' The record state is first mapped to an Outlook status, so both sides are
                    ' compared as enum values.
                    If enumDbState <> objTask.Status Then
                        If bolOlNewer Then
                            dctUpdates(.KOMM_Status) = GetcRMState(CInt(objTask.Status))
                            ' Example: task completed in Outlook while the record is open: status,
                            ' completion date and completing user are all updated.
                            If objTask.Status = Outlook.OlTaskStatus.olTaskComplete Then
                                If .KOMM_Fertig.Length > 0 Then dctUpdates(.KOMM_Fertig) = OLDate2cRMTime(objTask.DateCompleted, True)
                                If .KOMM_ErledigtVon.Length > 0 Then dctUpdates(.KOMM_ErledigtVon) = objConnector.Current_cRMUser_Name
                            ElseIf enumDbState = Outlook.OlTaskStatus.olTaskComplete Then
                                If .KOMM_Fertig.Length > 0 Then dctUpdates(.KOMM_Fertig) = Nothing
                                If .KOMM_ErledigtVon.Length > 0 Then dctUpdates(.KOMM_ErledigtVon) = Nothing
                            End If
                        Else
                            ' SetTaskStatus also adjusts PercentComplete and DateCompleted.
                            SetTaskStatus(enumDbState)
                            bolSaveNeeded = True
                        End If
                    End If
                End If

                ' Priorität
                If .KOMM_Prio.Length > 0 AndAlso CInt(objTask.Importance) <> GetOLPrio(IsNullOrNothing(GetField(.KOMM_Prio), "").ToString) Then
                    If bolOlNewer Then
                        dctUpdates(.KOMM_Prio) = GetcRMPrio(CInt(objTask.Importance))
                    Else
                        objTask.Importance = CType(GetOLPrio(IsNullOrNothing(GetField(.KOMM_Prio), "").ToString), Outlook.OlImportance)
                        bolSaveNeeded = True
                    End If
                End If

                ' Bemerkung
                If .KOMM_Bemerkung.Length > 0 Then
                    ' Both sides are reduced to plain text before comparing, so formatting alone
                    ' is not a change.
                    Dim strOL As String = GetPlainText(IsNullOrNothing(objTask.Body, ""))
                    Dim strDb As String = GetPlainText(GetField(.KOMM_Bemerkung))
                    If SyncStringsDiffer(strOL, strDb, objConnector.objDb.FieldSize(.Table_KOMMUNIKATION, .KOMM_Bemerkung)) Then
                        If bolOlNewer Then
                            dctUpdates(.KOMM_Bemerkung) = strOL
                        Else
                            ' The task receives the plain-text version of the record's remark.
                            objTask.Body = strDb
                            bolSaveNeeded = True
                        End If
                    End If
                End If

                ' Kategorien
                If Val(Me.objFolderSettings("UseCategories")) <> 0 Then
                    If .CategoryModel = 1 Then
                        Try
                            ' Mode 1 derives the cRM categories from Outlook; mode 2 derives the
                            ' Outlook categories from the cRM.
                            objCategorySyncer = New clsCategorySyncer(IsNullOrNothing(objTask.Categories, ""),
                                                                      GetcRMCategorySIDsByItem(IsNullOrNothing(GetField(.KOMM_SID), "").ToString, "Task"),
                                                                      If(bolOlNewer, 1, 2), CategoryType.Task, True)
                            ' A difference is detected by comparing the current Outlook string
                            ' with the syncer's new Outlook string; the winning side sets the
                            ' direction flag.
                            If IsNullOrNothing(objTask.Categories, "").ToString <> objCategorySyncer.OLCategories_new Then
                                If bolOlNewer Then bolCategoriesTocRM = True Else bolCategoriesToOL = True
                            End If
                        Catch ex As Exception
                            ' On error the syncer is dropped and categories are skipped for this
                            ' run.
                            objCategorySyncer = Nothing
                            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                    ElseIf .KOMM_Kategorie.Length > 0 Then
                        Dim objCategoriesOL As New clsCategories
                        Dim objCategoriesDb As New clsCategories
                        objCategoriesOL.FromString(IsNullOrNothing(objTask.Categories, "").ToString)
                        objCategoriesDb.Add(IsNullOrNothing(GetField(.KOMM_Kategorie), "").ToString.Trim, 1)
                        If SyncStringsDiffer(objCategoriesOL.FirstCustomCategory, objCategoriesDb.FirstCustomCategory, objConnector.objDb.FieldSize(.Table_KOMMUNIKATION, .KOMM_Kategorie)) Then
                            If bolOlNewer Then
                                dctUpdates(.KOMM_Kategorie) = objCategoriesOL.FirstCustomCategory
                            Else
                                ' The record's category is added to the existing Outlook list
                                ' instead of replacing it, so other Outlook categories stay.
                                objCategoriesOL.Add(objCategoriesDb.FirstCustomCategory, 1)
                                objTask.Categories = objCategoriesOL.ToString
                                bolSaveNeeded = True
                            End If
                        End If
                    End If
                End If

                ' Datensatz aktualisieren
                Dim bolDbFailed As Boolean = False
                ' Read-only is checked again here, so dctUpdates can fill without being written.
                If dctUpdates.Count > 0 AndAlso Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
                    ' Änderungszeit der Aufgabe übernehmen, damit beide Seiten danach gleich alt sind
                    If .KOMM_LastDat.Length > 0 Then dctUpdates(.KOMM_LastDat) = objTask.LastModificationTime
                    ' The current cRM user is recorded as last editor.
                    If .KOMM_LastUser.Length > 0 Then dctUpdates(.KOMM_LastUser) = objConnector.Current_cRMUser_Name

                    Dim lstSet As New List(Of String)
                    Dim lstParams As New List(Of SqlParameter)
                    For Each kvp As KeyValuePair(Of String, Object) In dctUpdates
                        ' Parameters @v0, @v1, … follow the dictionary order; @sid is added last,
                        ' so the numbered names stay unique.
                        Dim strParam As String = "@v" & lstParams.Count.ToString
                        lstSet.Add(ToFieldBracket(kvp.Key) & " = " & strParam)
                        lstParams.Add(GetSQLParameter(strParam, kvp.Value, .Table_KOMMUNIKATION, kvp.Key))
                    Next
                    ' The WHERE clause uses the SID stored in the loaded record, not the Outlook
                    ' property.
                    lstParams.Add(GetSQLParameter("@sid", GetField(.KOMM_SID), .Table_KOMMUNIKATION, .KOMM_SID))
                    Dim strSQL As String = "UPDATE " & ToTableBracket(.Table_KOMMUNIKATION) & vbNewLine &
                                           "   SET " & String.Join(", ", lstSet) & vbNewLine &
                                           " WHERE (" & ToFieldBracket(.KOMM_SID) & " = @sid)"
                    ' Only a failed UPDATE makes the sync fail; an empty dctUpdates counts as
                    ' success.
                    bolDbFailed = Not ExecuteSQL(strSQL, lstParams.ToArray)
                End If

                ' Kategorien in der gewählten Richtung übernehmen
                If objCategorySyncer IsNot Nothing Then
                    If bolCategoriesToOL Then
                        objTask.Categories = objCategorySyncer.OLCategories_new
                        bolSaveNeeded = True
                    End If
                    If bolCategoriesTocRM AndAlso Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
                        ' Writing the assignment table is also blocked on read-only folders.
                        SetcRMCategorySIDsByItem(IsNullOrNothing(GetField(.KOMM_SID), "").ToString, "Task", objCategorySyncer.cRMCategories_new)
                    End If
                End If

                ' On an exception above, this line is skipped and the result stays False.
                bolResult = Not bolDbFailed
                ' A result text is set only when something changed. Otherwise strProcessResult
                ' keeps its value, and an untouched task is not saved.
                If bolSaveNeeded OrElse dctUpdates.Count > 0 OrElse bolCategoriesTocRM Then
                    Me.strProcessResult = GetCultureString(IIf(bolResult, "000397", "000398").ToString)
                End If
            End With
        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return bolResult
    End Function

    ''' <summary>
    ''' Gleicht ein Datumsfeld (ohne Uhrzeit) zwischen Aufgabe und Datensatz ab.
    ''' </summary>
    Private Sub SyncDate(ByVal FieldName As String, ByVal TaskProperty As String, ByVal OlNewer As Boolean, ByVal Updates As Dictionary(Of String, Object), ByRef SaveNeeded As Boolean)
        ' A column without a name is not synced.
        If FieldName.Length = 0 Then Return

        ' IIf evaluates both properties; only the one named is used, and its time part is dropped.
        Dim datOL As Date = CDate(IIf(TaskProperty = "StartDate", objTask.StartDate, objTask.DueDate)).Date
        ' The False argument is passed the same way as for other date-only values in OL_AddTask.
        Dim datDb As Date = cRMDate2OL(GetDate(FieldName), False)
        If datOL <> datDb Then
            If OlNewer Then
                ' Outlook's date is converted back with OLDate2cRMTime, as Db_AddTask does.
                Updates(FieldName) = OLDate2cRMTime(datOL)
            Else
                ' Only the named property is set; the task is saved later through finalize.
                If TaskProperty = "StartDate" Then objTask.StartDate = datDb Else objTask.DueDate = datDb
                SaveNeeded = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setzt den Status; "erledigt" setzt auch 100 % und das Erledigungsdatum (aus KOMM_Fertig,
    ''' sonst heute), ein anderer Status nimmt die 100 % zurück.
    ''' </summary>
    Private Sub SetTaskStatus(ByVal Status As Outlook.OlTaskStatus)
        ' Completing sets 100 % together with the status.
        If Status = Outlook.OlTaskStatus.olTaskComplete Then
            objTask.Status = Status
            objTask.PercentComplete = 100
            Dim datDone As Date = cRMDate2OL(GetDate(objConnector.Settings.KOMM_Fertig), False)
            ' A converted completion date in year 4501 is replaced by today's date.
            objTask.DateCompleted = IIf(datDone.Year = 4501, Today, datDone)
        Else
            objTask.Status = Status
            ' Only exactly 100 % is reset; example: 50 % stays 50 % when a task goes back to in
            ' progress.
            If objTask.PercentComplete = 100 Then objTask.PercentComplete = 0
        End If
    End Sub

#End Region

#Region "Helper"

    ''' <summary>
    ''' strSyncFolderID wird nur einmal gesetzt; die Ordnereinstellungen werden bei jedem Aufruf
    ''' neu gelesen und strUserID nur für abgeglichene Ordner ermittelt.
    ''' </summary>
    Private Function Check_Folder(ByVal FolderID As String) As Boolean
        ' The first call with a configured folder fixes strSyncFolderID. Every call reloads the
        ' folder settings. strUserID is read only when IncludeFolder is non-zero. Failure sets
        ' strProcessResult to 000398 for the finalize step.
        Dim bolResult As Boolean = False

        ' OLFolderExists checks the folder against the configuration before it is adopted.
        If Me.strSyncFolderID.Length = 0 AndAlso FolderID.Length > 0 AndAlso objConnector.Settings.OLFolderExists(FolderID, "") Then
            strSyncFolderID = FolderID
        End If

        If strSyncFolderID.Length > 0 Then
            Me.objFolderSettings = New clsFolderSettings(Me.strSyncFolderID)
            ' A folder known to the configuration but with IncludeFolder 0 fails the check.
            If Val(Me.objFolderSettings("IncludeFolder")) <> 0 Then
                ' strUserID holds the raw value of the employee column; IsOwnRecord and the DELETE
                ' in OL_Deleted compare against it.
                Me.strUserID = modConnector.GetEmpRelValue(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, "", "", True)
                bolResult = True
            Else
                objLogger.Write("Belonging Outlook folder not activated for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsSyncTasks", "Check_Folder", Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        End If

        If Not bolResult Then
            Me.strProcessResult = GetCultureString("000398")
            ' This line is also written after the "not activated" warning above, so an inactive
            ' folder logs twice.
            objLogger.Write("Belonging Outlook folder not defined in current configuration", UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsSyncTasks", "Check_Folder", Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return bolResult
    End Function

    ''' <summary>
    ''' "cRM" kennzeichnet eine bearbeitete, ein nicht leeres "cRMSID" eine verknüpfte Aufgabe.
    ''' </summary>
    Private Function OL_GetItemByEntryID(ByVal EntryID As String, ByVal FolderID As String) As Boolean
        ' Loads the task through GetFolderItem and reads both markers. Returns True whenever a
        ' task item is loaded, even if reading its properties fails. Only a failed load sets
        ' strProcessResult to 000398.
        Dim bolResult As Boolean = False

        Try
            ' A failed lookup and a non-task item (the cast throws) both leave objTask Nothing.
            Me.objTask = CType(modConnector.GetFolderItem(EntryID, FolderID, "Task", False), Outlook.TaskItem)
        Catch
            Me.objTask = Nothing
        End Try

        If objTask IsNot Nothing Then
            ' Any "cRM" property counts, including a failure or decline result.
            Me.bolIsProcessed = objTask.UserProperties.Find("cRM") IsNot Nothing
            Try
                Me.objProp = objTask.UserProperties.Find("cRMSID")
                If Me.objProp IsNot Nothing Then
                    Me.strOldSID = IsNullOrNothing(Me.objProp.Value, "").ToString
                    ' The SID is checked after trimming, but strOldSID keeps its original text.
                    Me.bolIsDumped = Me.strOldSID.Trim.Length > 0
                End If
            Catch
            End Try
            ' A property read error is ignored; the flags keep their defaults.
            bolResult = True
        Else
            objLogger.Write("Failed to load Outlook task object or object is not a task", UNI_Logger.Log.UNILOG_MSGLEVEL.Error, "clsSyncTasks", "OL_GetItemByEntryID", Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        If Not bolResult Then Me.strProcessResult = GetCultureString("000398")

        Return bolResult
    End Function

    ''' <summary>
    ''' Sucht die Aufgabe mit der cRMSID in den abgeglichenen Aufgabenordnern; die erste gewinnt.
    ''' </summary>
    Private Function OL_GetItemBySID(ByVal SID As String) As Boolean
        ' Returns True when a task carrying this cRMSID is found in any synced task folder.
        Dim bolResult As Boolean = False
        ' Only task folders from the configuration are searched.
        Dim objFolders As Dictionary(Of String, String) = objConnector.Settings.GetOLFolders("Task", "", True)

        For Each KVP As KeyValuePair(Of String, String) In objFolders
            Dim objFolder As Outlook.MAPIFolder = modConnector.GetFolderObject(KVP.Key)
            If objFolder IsNot Nothing Then
                Try
                    ' Restrict filters on the cRMSID user property, with the SID placed inside
                    ' double quotes.
                    Dim objItems As Outlook.Items = objFolder.Items.Restrict("[cRMSID]=""" & SID & """")
                    If objItems IsNot Nothing AndAlso objItems.Count > 0 Then
                        ' When several tasks carry the same SID, the first match in folder order
                        ' is used.
                        Me.objTask = CType(objItems.Item(1), Outlook.TaskItem)
                        ' Later Check_Folder calls then use the folder where the task was found.
                        Me.strSyncFolderID = KVP.Key
                        Exit For
                    End If
                Catch
                End Try
            End If
        Next

        If objTask IsNot Nothing Then
            ' A task found by SID is treated as processed and linked to this SID, like one loaded
            ' by EntryID with that cRMSID.
            bolIsProcessed = True
            strOldSID = SID
            bolIsDumped = strOldSID.Trim.Length > 0
            bolResult = True
        Else
            objLogger.Write("Outlook task not found", UNI_Logger.Log.UNILOG_MSGLEVEL.Detail, "clsSyncTasks", "OL_GetItemBySID", Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return bolResult
    End Function

    Private Function OL_GetDefaultFolder() As Boolean
        ' GetDefaultFolder is asked for the "Task" default folder; a missing folder is only logged
        ' here.
        Me.objDefaultFolder = GetDefaultFolder("Task")
        If Me.objDefaultFolder Is Nothing Then
            objLogger.Write("Failed to detect default Outlook task folder for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsSyncTasks", "OL_GetDefaultFolder", Thread.CurrentThread.ManagedThreadId.ToString)
        End If
        Return Me.objDefaultFolder IsNot Nothing
    End Function

    ''' <summary>
    ''' Verknüpfte Aufgaben und Benutzeranforderungen werden immer abgeglichen; sonst überspringt
    ''' SyncMode 2 private Aufgaben und SyncMode 3 verlangt die Kategorie "cRM".
    ''' </summary>
    Private Function OL_ItemToSync() As Boolean
        ' Linked tasks and explicit user requests skip the SyncMode filter.
        If Me.bolIsDumped OrElse Me.enumActionType = EventActionType.UserRequest Then Return True

        ' Mode 2 takes every non-private task; mode 3 needs the cRM category. Any other mode value
        ' selects no unlinked task.
        Select Case CInt(Val(Me.objFolderSettings("SyncMode")))
            Case 2
                Return Me.objTask.Sensitivity <> Outlook.OlSensitivity.olPrivate
            Case 3
                Return HascRMCategory(IsNullOrNothing(Me.objTask.Categories, "").ToString)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Schreibt das Ergebnis in "cRM" und die SID in "cRMSID" und speichert die Aufgabe.
    ''' </summary>
    Private Function OL_FinalizeItem() As Boolean
        ' Writes and saves only when a result text other than "no action" exists and a task is
        ' loaded; a failed save returns False. bolFinalized is set even when nothing is written,
        ' but not while bolSkipFinalize holds.
        Dim bolResult As Boolean = True

        If Not bolSkipFinalize Then
            ' "no action" is compared literally, so any result text, including a failure, is
            ' written.
            If Me.strProcessResult <> "no action" AndAlso objTask IsNot Nothing Then
                Try
                    With objTask
                        Me.objProp = .UserProperties.Find("cRM")
                        If Me.objProp Is Nothing Then Me.objProp = .UserProperties.Add("cRM", Outlook.OlUserPropertyType.olText)
                        ' The property is written only when it differs.
                        If IsNullOrNothing(Me.objProp.Value, "").ToString <> Me.strProcessResult Then Me.objProp.Value = Me.strProcessResult

                        ' Without a SID, as after a declined save, only "cRM" is written.
                        If Me.strNewSID.Trim.Length > 0 Then
                            Me.objProp = .UserProperties.Find("cRMSID")
                            If Me.objProp Is Nothing Then Me.objProp = .UserProperties.Add("cRMSID", Outlook.OlUserPropertyType.olText)
                            If IsNullOrNothing(Me.objProp.Value, "").ToString <> Me.strNewSID Then Me.objProp.Value = Me.strNewSID
                        End If

                        ' The task is saved whenever a result text exists, even if both properties
                        ' already held these values.
                        .Save()
                    End With
                    objLogger.Write("Task updated", UNI_Logger.Log.UNILOG_MSGLEVEL.Info, "clsSyncTasks", "OL_FinalizeItem", Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    ' Save and property errors make the calling event method report failure.
                    bolResult = False
                    objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
            End If
            ' Dispose checks this flag, so a finalized instance is not finalized twice.
            bolFinalized = True
        End If

        Return bolResult
    End Function

    ''' <summary>
    ''' Liest den Datensatz (ohne SID: strOldSID) nach drRecord; bei Erfolg wird strNewSID die SID.
    ''' </summary>
    Private Function Db_GetRecordBySID(Optional ByVal Tablename As String = "", Optional ByVal SID As String = "") As Boolean
        ' Reads the first row with this SID into drRecord. The table defaults to KOMMUNIKATION,
        ' and the SID to strOldSID. On success strNewSID becomes the SID; on failure
        ' strProcessResult gets 000398, which Db_AddTask may overwrite later.
        Dim bolResult As Boolean = False

        If Tablename.Trim.Length = 0 Then Tablename = objConnector.Settings.Table_KOMMUNIKATION
        If SID.Trim.Length = 0 Then SID = Me.strOldSID

        ' A blank SID, as for an unlinked task, fails without querying.
        If SID.Trim.Length > 0 Then
            With objConnector.Settings
                ' All columns are read; GetField later skips columns that are not configured or
                ' not returned.
                Dim dtRecord As DataTable = GetDataTable("SELECT * FROM " & ToTableBracket(Tablename) & " WHERE (" & ToFieldBracket(.KOMM_SID) & " = @sid)",
                                                         GetSQLParameter("@sid", SID, Tablename, .KOMM_SID))
                If dtRecord IsNot Nothing AndAlso dtRecord.Rows.Count > 0 Then
                    ' With several matching rows only the first is used.
                    drRecord = dtRecord.Rows(0)
                    Me.strNewSID = SID
                    bolResult = True
                Else
                    objLogger.Write("Task record with SID '" & SID & "' not found", UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsSyncTasks", "Db_GetRecordBySID", Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End With
        End If

        If Not bolResult Then Me.strProcessResult = GetCultureString("000398")

        Return bolResult
    End Function

    ''' <summary>
    ''' Der Datensatz ist dem Benutzer zugeordnet oder an ihn delegiert.
    ''' </summary>
    Private Function IsOwnRecord() As Boolean
        ' An empty strUserID matches a record whose employee column is empty or NULL, because
        ' GetField returns Nothing and both sides become "".
        With objConnector.Settings
            If SameID(IsNullOrNothing(GetField(.KOMM_REL_Emp), "").ToString, Me.strUserID) Then Return True
            ' The delegate column counts only when it is configured.
            If .KOMM_REL_Deleg.Length > 0 AndAlso SameID(IsNullOrNothing(GetField(.KOMM_REL_Deleg), "").ToString, Me.strUserID) Then Return True
        End With
        Return False
    End Function

    ''' <summary>
    ''' Fragt höchstens einmal je Instanz, und nur im Modus 2 für neue Aufgaben aus automatischen Ereignissen.
    ''' </summary>
    Private Sub GetConfirmation()
        ' Only unlinked tasks in folder mode 2 and from automatic events (neither UserRequest nor
        ' BasicSync) get the prompt; every other case saves without asking.
        If Not Me.bolIsConfirmed Then
            If Not Me.bolIsDumped AndAlso
               Val(Me.objFolderSettings("Mode")) = 2 AndAlso
               Me.enumActionType <> EventActionType.UserRequest AndAlso
               Me.enumActionType <> EventActionType.BasicSync Then
                Dim strFolder As String = String.Empty
                Try
                    ' The folder name is only for the message; if it cannot be read, the text
                    ' shows empty quotes.
                    strFolder = IsNullOrNothing(objTask.Parent.Name, "").ToString
                Catch
                End Try
                Dim enumResult As DialogResult = MyMsgBox("Soll die Aufgabe '" & RemoveContactDisplayName(IsNullOrNothing(objTask.Subject, "").ToString) & "' aus dem Ordner '" & strFolder & "' im cRM gespeichert werden?",
                                                          MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "cRM Aufgaben-Abgleich")
                ' Any answer other than Yes declines the save.
                Me.bolSaveTask = (enumResult = DialogResult.Yes)
                Me.bolDenied = Not Me.bolSaveTask
            Else
                Me.bolSaveTask = True
            End If
            ' Set on both paths, so a later call keeps the first decision.
            Me.bolIsConfirmed = True
        End If
    End Sub

    ''' <summary>
    ''' Wert einer Spalte des gelesenen Datensatzes; Nothing, wenn das Feld nicht konfiguriert ist,
    ''' fehlt oder NULL ist.
    ''' </summary>
    Private Function GetField(ByVal FieldName As String) As Object
        ' Returns Nothing when no record is loaded, no column is configured or the column is
        ' missing, so callers need no separate checks.
        If drRecord Is Nothing OrElse FieldName.Length = 0 OrElse Not drRecord.Table.Columns.Contains(FieldName) Then Return Nothing
        If drRecord(FieldName) Is DBNull.Value Then Return Nothing
        Return drRecord(FieldName)
    End Function

    Private Function GetDate(ByVal FieldName As String) As Date?
        ' Gives Nothing for missing, NULL or non-date values; otherwise the value converted with
        ' CDate.
        Dim objValue As Object = GetField(FieldName)
        If objValue IsNot Nothing AndAlso IsDate(objValue) Then Return CDate(objValue)
        Return Nothing
    End Function

    Private Sub AddValue(ByVal Values As Dictionary(Of String, Object), ByVal FieldName As String, ByVal Value As Object)
        ' Example: an empty column name, Nothing or "" add nothing; 0 or a date is added.
        If FieldName.Length = 0 OrElse Value Is Nothing Then Return
        If TypeOf Value Is String AndAlso CStr(Value).Length = 0 Then Return
        Values(FieldName) = Value
    End Sub

    Private Shared Function SameID(ByVal ID1 As String, ByVal ID2 As String) As Boolean
        ' Compares case-insensitively after trimming spaces and then braces, so "{ABC}" and " abc
        ' " are equal; ID1 and ID2 must not be Nothing.
        Return String.Compare(ID1.Trim.Trim("{"c, "}"c), ID2.Trim.Trim("{"c, "}"c), True) = 0
    End Function

#End Region

End Class
