' Keeps Outlook appointments and records of the KOMMUNIKATION table (named in
' objConnector.Settings) in step in both directions, one event per call. OL_New, OL_Updated and
' OL_Deleted handle Outlook item events; Db_New, Db_Updated and Db_Deleted handle database events.
' Each one first resolves the folder (Check_Folder), the Outlook item (OL_GetItemByEntryID or
' OL_GetItemBySID) and the database row (Db_GetRecordBySID). It then either creates the missing
' side (Db_AddAppt, OL_AddAppt) or merges the two field by field (SyncAppt). State passes between
' these steps only through instance fields: the loaded appointment, the reader positioned on the
' row, the old and new SIDs, and strProcessResult. OL_FinalizeItem comes last: it stamps the "cRM"
' and "cRMSID" user properties onto the item and saves it, and Dispose calls it if no entry point
' did.
Imports System.Configuration
Imports AddinExpress.MSO
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms
Imports System.Threading

''' <summary>
''' One instance carries the state of a single sync event. Flags such as bolIsConfirmed and
''' bolFinalized are set but never cleared, so any later call on the same instance inherits them.
''' Dispose is where an unfinished item gets finalized and its COM references are released.
''' </summary>
Public Class clsSyncAppts
   Implements IDisposable

   ''' <summary>
   ''' The appointment being synced. OL_GetItemByEntryID, OL_GetItemBySID or OL_AddAppt set it.
   ''' SyncAppt and OL_AddAppt only change its properties; the Save call in OL_FinalizeItem is what
   ''' persists those changes.
   ''' </summary>
   Private objAppt As Outlook.AppointmentItem
   ''' <summary>
   ''' Scratch slot for user property lookups ("cRM", "cRMSID", "SIDDELEGATOR"). Several methods
   ''' reuse it in turn, so it never holds a value that must survive from one method to the next.
   ''' </summary>
   Private objProp As Outlook.UserProperty
   ''' <summary>
   ''' Created by Check_Folder for the sync folder and indexed by keys such as "cRMReadOnly",
   ''' "IncludeFolder", "SyncMode", "Mode", "UseCategories" and "DeleteTocRM". The values are read
   ''' through Val, so a non-numeric entry counts as 0. Every entry point calls Check_Folder before
   ''' any method that reads this field.
   ''' </summary>
   Private objFolderSettings As clsFolderSettings
   Private objDefaultFolder As Outlook.MAPIFolder
   ''' <summary>
   ''' Reader holding the database row of the current appointment. Db_GetRecordBySID positions it on
   ''' that row, and OL_AddAppt and SyncAppt then read columns by the names held in Settings. It is
   ''' built at construction time from objConnector.objDb, so objConnector must already be set up
   ''' before an instance is created.
   ''' </summary>
   Private objDbRecord As New clsSQL_Reader(objConnector.objDb, 0) ' As Data.SqlClient.SqlDataReader
   Private objDbRecord2 As New clsSQL_Reader(objConnector.objDb, 0) ' As Data.SqlClient.SqlDataReader
   Private objDbReader As New clsSQL_Reader(objConnector.objDb, 0) ' As Data.SqlClient.SqlDataReader
   ''' <summary>
   ''' Once Check_Folder or OL_GetItemBySID has set this, Check_Folder keeps it and ignores any
   ''' later FolderID argument.
   ''' </summary>
   Private strSyncFolderID As String = String.Empty
   ''' <summary>
   ''' The SID that OL_FinalizeItem writes into the item's "cRMSID" property. Db_AddAppt fills it
   ''' with a fresh GUID, and Db_GetRecordBySID fills it with the SID it found. While it stays
   ''' empty, no cRMSID is written.
   ''' </summary>
   Private strNewSID As String = String.Empty
   ''' <summary>
   ''' The SID the item already referred to, read from its "cRMSID" property or passed to
   ''' OL_GetItemBySID. It is the default filter for Db_GetRecordBySID and the row Db_AddAppt
   ''' deletes as a duplicate.
   ''' </summary>
   Private strOldSID As String = String.Empty
   ''' <summary>
   ''' The current user's employee relation value, as returned by GetEmpRelValue inside
   ''' Check_Folder. It is always compared case-insensitively with the KOMM_REL_Emp column to decide
   ''' who owns a record.
   ''' </summary>
   Private strUserID As String = String.Empty
   ''' <summary>
   ''' The literal "no action" is the only value OL_FinalizeItem treats as "nothing happened". Every
   ''' other value comes from GetCultureString and gets written into the item's "cRM" property.
   ''' </summary>
   Private strProcessResult As String = "no action"
   ''' <summary>
   ''' Set first thing by each entry point. UserRequest makes OL_ItemToSync pass the item and
   ''' suppresses the confirmation prompt; BasicSync also suppresses the prompt.
   ''' </summary>
   Private enumActionType As modConnector.EventActionType
   ''' <summary>
   ''' Makes GetConfirmation ask the user at most once per instance.
   ''' </summary>
   Private bolIsConfirmed As Boolean = False
   ''' <summary>
   ''' True when the item already carries a "cRM" property. OL_New only adds a new database record
   ''' when both this flag and bolIsDumped are False.
   ''' </summary>
   Private bolIsProcessed As Boolean = False
   ''' <summary>
   ''' True when a non-empty SID is known for the item. This counts as proof that it was synced
   ''' before: OL_ItemToSync passes such items and GetConfirmation does not prompt for them.
   ''' </summary>
   Private bolIsDumped As Boolean = False
   ''' <summary>
   ''' Stays True unless the user answers No in GetConfirmation; Db_AddAppt inserts only while it is
   ''' True.
   ''' </summary>
   Private bolSaveAppt As Boolean = True
   ''' <summary>
   ''' Set when the user declines the save prompt. Every entry point then returns True regardless of
   ''' the outcome, so the declined event still counts as handled.
   ''' </summary>
   Private bolDenied As Boolean = False
   ''' <summary>
   ''' Lets Dispose tell whether finalization already ran; it is set only when OL_FinalizeItem gets
   ''' past the bolSkipFinalize check.
   ''' </summary>
   Private bolFinalized As Boolean = False
   ''' <summary>
   ''' Set on read-only folder paths so that OL_FinalizeItem neither resets the state to "no action"
   ''' nor rewrites the item's properties. Because bolFinalized then stays False, Dispose calls
   ''' OL_FinalizeItem again, and that call is also a no-op.
   ''' </summary>
   Private bolSkipFinalize As Boolean = False
   Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

   ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
   Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

   ' IDisposable
   Protected Overridable Sub Dispose(disposing As Boolean)
      ' The disposing argument is not looked at, so cleanup is the same on every path.
      If Not Me.disposedValue Then
         ' Finalization needs objAppt and objProp still alive, so it must run before the COM
         ' objects below are released.
         If Not bolFinalized Then OL_FinalizeItem()
         If objDbRecord IsNot Nothing Then
            ' Errors from Close are swallowed so the rest of the cleanup still runs.
            Try
               objDbRecord.Close()
            Catch
            End Try
            objDbRecord = Nothing
         End If
         If objDbReader IsNot Nothing Then
            Try
               objDbReader.Close()
            Catch
            End Try
            objDbReader = Nothing
         End If
         ' The Outlook COM references are handed to DisposeObject in turn, with the appointment
         ' released last.
         If objDefaultFolder IsNot Nothing Then DisposeObject(objDefaultFolder)
         If objFolderSettings IsNot Nothing Then objFolderSettings = Nothing
         If objProp IsNot Nothing Then DisposeObject(objProp)
         If objAppt IsNot Nothing Then DisposeObject(objAppt)
      End If
      ' Set outside the If, so a second Dispose call does nothing.
      Me.disposedValue = True
   End Sub

   ''' <summary>
   ''' Handles an appointment added in Outlook. If the item passes the folder check, its load and
   ''' the sync filter, and the folder is writable, then an item with no "cRM" property and no SID
   ''' gets a new database record. An item carrying an old SID is matched to its record: if that
   ''' record belongs to someone else the owner may be moved to the current user, and if the record
   ''' is gone it is re-added. Every case that is skipped counts as success so that the event is
   ''' consumed.
   ''' </summary>
   Public Function OL_New(ByVal EntryID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean
      Dim bolResult As Boolean = False

      ' The integer is cast straight to the enum with no range check.
      Me.enumActionType = CType(ActionType, modConnector.EventActionType)

      ' AndAlso means the item is only loaded once the folder has been accepted. Check_Folder also
      ' fills objFolderSettings and strUserID, which the branches below rely on.
      If Me.Check_Folder(FolderID) AndAlso
            Me.OL_GetItemByEntryID(EntryID, FolderID) Then
         If Me.OL_ItemToSync Then
            ' A folder whose "cRMReadOnly" value is 0 may write to the database.
            If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
               ' Example: an item that has a "cRM" property but no "cRMSID" gives bolIsProcessed
               ' True, bolIsDumped False and strOldSID empty, so it falls through to the plain
               ' True below without touching the database.
               If Not (Me.bolIsProcessed OrElse Me.bolIsDumped) Then
                  ' add
                  bolResult = Me.Db_AddAppt
               ElseIf Me.strOldSID.Length > 0 Then
                  ' With no arguments this looks up strOldSID; on a hit it also copies that SID to
                  ' strNewSID, so finalization keeps the same link.
                  If Me.Db_GetRecordBySID Then
                     ' Two conditions must both hold: the record's owner differs from the current
                     ' user (compared case-insensitively) and the item is not a meeting. And does
                     ' not short-circuit, so MeetingStatus is read in every case.
                     If Me.objDbRecord.ResultSet(objConnector.Settings.KOMM_REL_Emp).ToString.ToLower <> Me.strUserID.ToLower _
                           And Not (Me.objAppt.MeetingStatus = Outlook.OlMeetingStatus.olMeeting) Then
                        ' change this item from employee 'strOldSID' to current Outlook user
                        ' allowed?
                        If objConnector.Settings.SupportApptDragDrop Then
                           ' Moves the record to the current Outlook user. The WHERE clause
                           ' matches only the old SID, so the move happens only when the
                           ' SupportApptDragDrop setting is switched on.
                           Dim strSQL As String = "UPDATE [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]" & ControlChars.NewLine &
                                 "   SET [" & objConnector.Settings.KOMM_REL_Emp & "] =  " & objConnector.objDb.GetSQLValue(strUserID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, False, "", False) & ControlChars.NewLine &
                                 " WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLGUID(Me.strOldSID) & ")"

                           ' A failed UPDATE leaves the result False and sets the state key 000398
                           ' for finalization.
                           If objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then bolResult = True Else strProcessResult = GetCultureString("000398")
                        End If
                     Else
                        ' ok
                        bolResult = True
                     End If
                  Else
                     ' Outlook item refers to a SID that not exists
                     ' cRM record might have been deleted
                     ' record not found - add it
                     bolResult = Me.Db_AddAppt
                  End If
               Else
                  ' The item was processed before but has no SID, so there is nothing to do.
                  bolResult = True
               End If
            Else
               ' Read-only folder: the event is consumed without a database write.
               bolResult = True
               ' otherwise the state would be reset to 'no action' and UserProperties would be deleted at finalization
               Me.bolSkipFinalize = True
            End If
         Else
            ' Items rejected by OL_ItemToSync (private, missing category, and so on) still report
            ' success.
            bolResult = True
         End If
      End If

      ' This runs even when the folder or item check failed: with objAppt still Nothing it only
      ' marks the instance finalized. A failed property write or save turns the result False.
      If Not OL_FinalizeItem() Then bolResult = False
      ' A declined prompt outranks every other outcome.
      If Me.bolDenied Then bolResult = True

      Return bolResult
   End Function

   ''' <summary>
   ''' Handles a change made in Outlook. The merge runs only when the linked record still belongs to
   ''' the current user; otherwise the result stays False. A record that is missing, including the
   ''' case where the item has no cRMSID at all, gets re-added through Db_AddAppt.
   ''' </summary>
   Public Function OL_Updated(ByVal EntryID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean

      Dim bolResult As Boolean = False

      ' Cast from the integer event code, as in OL_New.
      Me.enumActionType = CType(ActionType, modConnector.EventActionType)

      If Me.Check_Folder(FolderID) AndAlso
            Me.OL_GetItemByEntryID(EntryID, FolderID) Then
         If Me.OL_ItemToSync Then
            ' A read-only folder skips the whole update; see the branch at the bottom.
            If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
               ' Example: an item edited in Outlook that never received a cRMSID leaves strOldSID
               ' empty. The lookup therefore fails and the Else branch inserts a fresh record.
               If Me.Db_GetRecordBySID Then
                  ' "Outlook" is passed so that SyncAppt treats Outlook as the newer side when it
                  ' cannot read the timestamps.
                  If Me.objDbRecord.ResultSet(objConnector.Settings.KOMM_REL_Emp).ToString.ToLower = Me.strUserID.ToLower Then
                     bolResult = Me.SyncAppt("Outlook")
                  Else
                     ' item owner changed in Outlook
                  End If
               Else
                  ' Outlook item refers to a SID that doesn't exist
                  ' cRM record might have been deleted by another Outlook user
                  If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
                     ' add the record again if the folder is not defined as readonly
                     bolResult = Me.Db_AddAppt
                  Else
                     ' otherwise the state would be reset to 'no action' and UserProperties would be deleted at finalization
                     bolResult = True
                     Me.bolSkipFinalize = True
                  End If
               End If
            Else
               ' Read-only folder, handled as in OL_New.
               bolResult = True
               ' otherwise the state would be reset to 'no action' and UserProperties would be deleted at finalization
               Me.bolSkipFinalize = True
            End If
         Else
            ' Filtered out by OL_ItemToSync, which counts as done.
            bolResult = True
         End If
      End If

      ' Writes the state and SID into the item and saves it; a failure there overrides a
      ' successful merge.
      If Not OL_FinalizeItem() Then bolResult = False
      If Me.bolDenied Then bolResult = True

      Return bolResult
   End Function

   ''' <summary>
   ''' Handles an item deleted in Outlook. Because the item is gone, the caller passes its SID
   ''' instead of an entry id. The record is removed only when the folder is writable and
   ''' "DeleteTocRM" is non-zero. No item is loaded here and OL_FinalizeItem is not called.
   ''' </summary>
   Public Function OL_Deleted(ByVal SID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean

      Dim bolResult As Boolean = False

      Me.enumActionType = CType(ActionType, modConnector.EventActionType)

      ' FolderID is the folder the deleted item lived in; a folder that is not synced leaves the
      ' result False.
      If Me.Check_Folder(FolderID) Then
         If Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
            ' With "DeleteTocRM" at 0 the record is kept and the event still counts as done.
            If Val(Me.objFolderSettings("DeleteTocRM")) <> 0 Then
               ' remove record from KOMMUNIKATION
               Dim strSQL As String

               ' The WHERE clause matches both SID and owner, so a record that belongs to another
               ' employee is not deleted.
               strSQL = "DELETE FROM [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]" & ControlChars.NewLine &
                     " WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLValue(SID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False) & ")" & ControlChars.NewLine &
                     "   AND ([" & objConnector.Settings.KOMM_REL_Emp & "] = " & objConnector.objDb.GetSQLValue(Me.strUserID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, False, "", False) & ")"

               bolResult = objConnector.objDb.Execute_Command(strSQL, Nothing, 0)
            Else
               bolResult = True
            End If
         Else
            bolResult = True
            ' This stops the finalization that Dispose would otherwise run from doing anything.
            Me.bolSkipFinalize = True
         End If
      End If

      If Me.bolDenied Then bolResult = True

      Return bolResult
   End Function


   ''' <summary>
   ''' Handles a record added on the database side. The target is always the default Outlook
   ''' appointment folder, checked against its folder settings. An item is created only when the
   ''' record belongs to the current user and no item with that cRMSID exists yet in any sync
   ''' folder. Db_Updated also calls this method to re-create items that were deleted in Outlook.
   ''' </summary>
   Public Function Db_New(ByVal SID As String, ByVal TableName As String, ByVal Ownername As String, ByVal ActionType As Integer) As Boolean
      ' called on cRM database add event
      Dim bolResult As Boolean = False

      ' Stored for OL_ItemToSync, GetConfirmation and the message in Db_AddAppt.
      Me.enumActionType = CType(ActionType, modConnector.EventActionType)

      ' When there is no default folder, the method returns True at the bottom and finalization is
      ' left to Dispose.
      If Me.OL_GetDefaultFolder Then
         If Me.Check_Folder(Me.objDefaultFolder.EntryID) Then
            ' An empty TableName makes Db_GetRecordBySID fall back to the KOMMUNIKATION table. On
            ' a hit, strNewSID becomes this SID.
            If Me.Db_GetRecordBySID(TableName, SID) Then
               ' Only records owned by the current Outlook user get an appointment.
               If Me.objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_REL_Emp).ToString.ToLower = Me.strUserID.ToLower Then
                  ' check if item already exists
                  If Not Me.OL_GetItemBySID(SID) Then
                     ' OL_AddAppt fills the item but does not save it; the OL_FinalizeItem call
                     ' below writes cRMSID = strNewSID and saves it.
                     bolResult = Me.OL_AddAppt
                  Else
                     bolResult = True
                  End If
               Else
                  ' The state goes back to "no action" so that finalization stamps nothing. This
                  ' matters when Db_Updated comes through here after its own item search has
                  ' already set 000398.
                  bolResult = True
                  Me.strProcessResult = "no action"
                  objLogger.Write("New record with SID '" & SID & "' doesn't belong to current Outlook user", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
               End If
            Else
               ' A missing record leaves the result False.
               objLogger.Write("New record with SID '" & SID & "' not found in database", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
         End If

         ' This is where the new item is actually saved, together with its "cRM" and "cRMSID"
         ' properties.
         If Not OL_FinalizeItem() Then bolResult = False

      Else
         ' No default folder counts as handled.
         bolResult = True
      End If

      If Me.bolDenied Then bolResult = True

      Return bolResult
   End Function

   ''' <summary>
   ''' Handles a record changed on the database side. The item is found by SID across all sync
   ''' folders. If its owner is unchanged, SyncAppt merges the two sides with "cRM" as the event
   ''' source. If the owner changed, the Outlook item is deleted. If no item is found, the case is
   ''' passed to Db_New, which creates it again.
   ''' </summary>
   Public Function Db_Updated(ByVal SID As String, ByVal TableName As String, ByVal Ownername As String, ByVal ActionType As Integer) As Boolean
      '   called on cRM database insert/update event
      Dim bolResult As Boolean = False


      ' Cast as in the other entry points.
      Me.enumActionType = CType(ActionType, modConnector.EventActionType)

      ' A hit also sets strSyncFolderID, so the Check_Folder below uses the folder the item was
      ' found in.
      If Me.OL_GetItemBySID(SID) Then
         ' calendar item is member of current Userfolder
         If Me.Check_Folder(Me.objAppt.Parent.EntryID) Then
            ' On success the reader sits on the record that SyncAppt and the ownership test read.
            If Me.Db_GetRecordBySID(TableName, SID) Then
               If Me.objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_REL_Emp).ToString.ToLower = Me.strUserID.ToLower Then
                  ' record is still referred by current Outlook user
                  ' update item from database

                  bolResult = Me.SyncAppt("cRM")
               Else
                  ' record is no longer referred to the current Outlook user
                  ' -> remove from Outlook calendar
                  ' (the user still has full access to this entry in the database!)
                  Try
                     ' The item is deleted, but the record stays in the database for its new
                     ' owner.
                     Me.objAppt.Delete()
                     bolResult = True
                     objLogger.Write("Record with SID '" & SID & "' removed, because of owner change", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  Catch ex As Exception
                     ' A failed delete is only logged; the result stays False.
                     objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                  End Try
               End If
            Else
               ' The item exists but its record is gone: this is logged and the result stays
               ' False.
               objLogger.Write("Updated record with SID '" & SID & "' not found in database", modConnector.MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
         End If
      Else
         ' calendar item cannot be found - this only happens if the Outlook appointment has been deleted
         ' manually by the Outlook user
         ' -> add the item again if not readonly
         ' simulate db-add-event
         bolResult = Me.Db_New(SID, TableName, Ownername, ActionType)
      End If

      ' For an item just deleted above, the state is still "no action", so this only looks at the
      ' "cRM" property.
      If Not OL_FinalizeItem() Then bolResult = False


      ' A declined prompt reports success.
      If Me.bolDenied Then bolResult = True

      Return bolResult
   End Function

   ''' <summary>
   ''' Handles a record deleted on the database side by deleting the first Outlook item whose cRMSID
   ''' matches. There is no folder check and no finalization. If no item is found, the event is
   ''' still treated as done.
   ''' </summary>
   Public Function Db_Deleted(ByVal SID As String, ByVal ActionType As Integer) As Boolean
      Dim bolResult As Boolean = False

      ' Cast as in the other entry points.
      Me.enumActionType = CType(ActionType, modConnector.EventActionType)

      ' Searches every synced appointment folder; the first match is taken.
      If Me.OL_GetItemBySID(SID) Then
         ' calendar item (SID) could be physically deleted
         Try
            ' Physical delete of the Outlook item; a failure is only logged and the result stays
            ' False.
            Me.objAppt.Delete()
            bolResult = True
         Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
         End Try
      Else
         ' Nothing to delete still counts as success.
         bolResult = True
         objLogger.Write("Outlook item not found", modConnector.MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      If Me.bolDenied Then bolResult = True

      Return bolResult
   End Function

   ''' <summary>
   ''' Inserts objAppt as a new record owned by the current user. After the optional confirmation it
   ''' draws a new GUID and builds one INSERT from up to 19 optional columns. It then removes the
   ''' old record with the previous SID, links categories under category model 1, and may show a
   ''' result message. It returns True both on a successful insert and when the user declines.
   ''' </summary>
   Private Function Db_AddAppt() As Boolean
      ' add the calendar item refered to by 'SID', belonging to current Outlook user
      ' to the database 'NEW
      Dim bolResult As Boolean = False
      Dim strSQL As String
      Dim strInsertFields As String
      Dim strInsertValues As String
      Dim strFieldName As String
      Dim strValue As String
      Dim i As Integer
      Dim strTypID As String = objConnector.Settings.TypeID_Appt
      Dim strStatus As String = objConnector.Settings.State_NotStarted
      Dim datStart, datEnd As Date?

      ' Asks the user only under the conditions checked in GetConfirmation; the answer ends up in
      ' bolSaveAppt.
      Me.GetConfirmation()

      If Me.bolSaveAppt Then

         ' A new SID is drawn even when the item already had one. The old row is deleted after the
         ' insert, and OL_FinalizeItem then writes this new SID into the item.
         Me.strNewSID = objConnector.objDb.New_RowGUID

         ' Start and End are copied into nullable locals. A missing value is replaced by the
         ' year-4501 date that the rest of this class uses to mean "no date".
         datStart = objAppt.Start
         datEnd = objAppt.End
         If Not datStart.HasValue Then datStart = DateSerial(4501, 1, 1)
         If Not datEnd.HasValue Then datEnd = DateSerial(4501, 1, 1)

         ' check if date starts and ends have to be saved
         Dim bolSaveTimeCheck As Boolean = (objConnector.Settings.KOMM_BeginnStd.ToString.Length = 0 OrElse objConnector.Settings.KOMM_EndeStd.ToString.Length = 0) AndAlso ' start or end field have to be saved
                                             Not objAppt.AllDayEvent ' and appt must not be allday

         ' The SID column always comes first; each further column is appended with a leading
         ' comma. Example: with only KOMM_REL_Emp and KOMM_Betreff configured and filled, the
         ' result reads INSERT INTO [table] ([sid], [emp], [subject]) VALUES (sid, emp, subject).
         ' bolSaveTimeCheck is True only when one of the two time columns is not configured and
         ' the item is not all-day; it is passed to OLDate2SQL for the start and end date columns.
         strInsertFields = "INSERT INTO [" & objConnector.Settings.Table_KOMMUNIKATION & "] ([" & objConnector.Settings.KOMM_SID & "]"
         strInsertValues = ") VALUES (" & objConnector.objDb.GetSQLValue(Me.strNewSID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False)

         ' Each slot sets a column name and a formatted value. If either is blank after trimming,
         ' the column is left out. So a column the settings leave unconfigured, or an empty
         ' Outlook value, simply drops out of the INSERT.
         For i = 1 To 19
            strFieldName = String.Empty
            strValue = String.Empty
            Select Case i
            Case 1
               ' Mitarbeiter
               strFieldName = objConnector.Settings.KOMM_REL_Emp
               ' IIf evaluates both branches, so GetSQLValue runs even for an empty user id. The
               ' "" branch then keeps the owner column out of the statement.
               strValue = IIf(Me.strUserID.Length > 0, objConnector.objDb.GetSQLValue(Me.strUserID, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False), "").ToString
            Case 2
               ' Betreff
               strFieldName = objConnector.Settings.KOMM_Betreff
               ' The contact display name is stripped first, because OL_AddAppt and SyncAppt add
               ' it to the Outlook subject; the database keeps only the bare subject.
               strValue = RemoveContactDisplayName(IsNullOrNothing(objAppt.Subject, "").Trim)
               strValue = IIf(strValue.Length > 0, objConnector.objDb.GetSQLValue(strValue, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False), "")
            Case 3
               ' Beginn
               strFieldName = objConnector.Settings.KOMM_Beginn
               If strFieldName.Length > 0 Then
                  ' The start date column; whether its time part is written depends on
                  ' bolSaveTimeCheck inside OLDate2SQL.
                  strValue = OLDate2SQL(datStart.Value, bolSaveTimeCheck, False)
               End If
            Case 4
               ' BeginnStd
               strFieldName = objConnector.Settings.KOMM_BeginnStd
               If strFieldName.Length > 0 Then
                  ' For all-day items the literal NULL is written, so the time column is
                  ' explicitly emptied instead of being skipped.
                  If Not objAppt.AllDayEvent Then strValue = objConnector.objDb.GetSQLValue(datStart.Value, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_BeginnStd, False, "HH:mm", True) Else strValue = "NULL"
               End If
            Case 5
               ' Ende
               strFieldName = objConnector.Settings.KOMM_Ende
               If strFieldName.Length > 0 Then
                  ' Outlook ends an all-day event at midnight after its last day, so one day is
                  ' subtracted. Example: a one-day event ending at the next midnight is stored
                  ' with the same start and end date. Case 6 reads datEnd afterwards, but only
                  ' when the item is not all-day, so this shift never reaches the time column.
                  If objAppt.AllDayEvent Then datEnd = datEnd.Value.AddDays(-1)
                  strValue = OLDate2SQL(datEnd.Value, bolSaveTimeCheck, False)
               End If
            Case 6
               ' EndeStd
               strFieldName = objConnector.Settings.KOMM_EndeStd
               If strFieldName.Length > 0 Then
                  If Not objAppt.AllDayEvent Then strValue = objConnector.objDb.GetSQLValue(datEnd.Value, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_EndeStd, False, "HH:mm", True) Else strValue = "NULL"
               End If
            Case 7
               ' Typ
               strFieldName = objConnector.Settings.KOMM_Typ
               ' The type comes from Settings.TypeID_Appt; an empty setting leaves the column out.
               strValue = IIf(strTypID.Length > 0, objConnector.objDb.GetSQLValue(strTypID, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False), "").ToString
            Case 8
               ' Erfassungsdatum
               strFieldName = objConnector.Settings.KOMM_ErfDat
               ' The creation time is taken from Outlook rather than the current clock.
               strValue = objConnector.objDb.GetSQLDate(objAppt.CreationTime, True)
            Case 9
               ' Erfasser
               strFieldName = objConnector.Settings.KOMM_ErfUser
               ' Both the creating and the last-changing user are set to Current_cRMUser_Name.
               strValue = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
            Case 10
               ' letzte Änderung am
               strFieldName = objConnector.Settings.KOMM_LastDat
               ' The last-changed timestamp is the item's own LastModificationTime. SyncAppt later
               ' compares against this value to decide which side is newer.
               strValue = objConnector.objDb.GetSQLDate(objAppt.LastModificationTime, True)
            Case 11
               ' letzte Änderung von
               strFieldName = objConnector.Settings.KOMM_LastUser
               strValue = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
            Case 12
               ' Priorität
               strFieldName = objConnector.Settings.KOMM_Prio
               ' Outlook importance is mapped through GetcRMPrio; SyncAppt and OL_AddAppt use
               ' GetOLPrio for the opposite direction.
               strValue = objConnector.objDb.GetSQLValue(GetcRMPrio(CType(objAppt.Importance, Integer)), objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
            Case 13
               ' Status
               strFieldName = objConnector.Settings.KOMM_Status
               strValue = IIf(strStatus.Length > 0, objConnector.objDb.GetSQLValue(strStatus, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False), "")
            Case 14
               ' Beginn2
               strFieldName = objConnector.Settings.KOMM_Beginn2
               ' Always passes True to OLDate2SQL. If KOMM_Beginn2 is not configured, the empty
               ' field name keeps the column out.
               strValue = OLDate2SQL(datStart.Value, True, False)
            Case 15
               ' Teilnehmer erforderlich
               If objConnector.Settings.MeetingSupport > 0 Then
                  strFieldName = objConnector.Settings.KOMM_Tn_Erf
                  If strFieldName.Length > 0 Then
                     If objAppt.MeetingStatus = Outlook.OlMeetingStatus.olMeeting AndAlso
                           objConnector.Settings.MeetingSupport > 0 AndAlso
                           IsNullOrNothing(objAppt.RequiredAttendees, "").ToString.Length > 0 Then
                        strValue = objConnector.objDb.GetSQLValue(objAppt.RequiredAttendees.ToString.Trim, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
                     Else
                        strValue = ""
                     End If
                  End If
               End If
            Case 16
               ' Teilnehmer optional
               strFieldName = objConnector.Settings.KOMM_Tn_Opt
               If strFieldName.Length > 0 Then
                  If objAppt.MeetingStatus = Outlook.OlMeetingStatus.olMeeting AndAlso
                        objConnector.Settings.MeetingSupport > 0 AndAlso
                        IsNullOrNothing(objAppt.OptionalAttendees, "").ToString.Length > 0 Then
                     ' Optional attendees follow the same rules as required ones, trimmed before
                     ' formatting.
                     strValue = objConnector.objDb.GetSQLValue(objAppt.OptionalAttendees.ToString.Trim, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
                  Else
                     strValue = ""
                  End If
               End If
            Case 17
               ' Kategorie
               If objConnector.Settings.CategoryModel = 0 OrElse             ' Categorien nicht synchronisieren
                     Val(Me.objFolderSettings("UseCategories")) = 0 Then    ' Ordnereinstellung beachten
                  ' The single category column is written only when category sync is off globally
                  ' (model 0) or for this folder. Otherwise categories are linked after the insert
                  ' at the category-sync step. Only the first custom category of the item is
                  ' stored.
                  If objConnector.Settings.KOMM_Kategorie.ToString.Length > 0 Then
                     Dim objCategories As New clsCategories

                     objCategories.FromString(IsNullOrNothing(objAppt.Categories, ""))
                     strFieldName = objConnector.Settings.KOMM_Kategorie
                     strValue = objConnector.objDb.GetSQLValue(objCategories.FirstCustomCategory, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
                  End If
               End If
            Case 18
               ' Ort
               strFieldName = objConnector.Settings.KOMM_Ort
               If strFieldName.Length > 0 Then
                  ' A blank location leaves the column out.
                  If IsNullOrNothing(objAppt.Location, "").ToString.Length > 0 Then
                     strValue = objConnector.objDb.GetSQLValue(objAppt.Location.ToString.Trim, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
                  Else
                     strValue = ""
                  End If
               End If
            Case 19
               ' Bemerkung
               strFieldName = objConnector.Settings.KOMM_Bemerkung
               If strFieldName.Length > 0 Then
                  ' The body is reduced to plain text; a body that is empty after trimming stays
                  ' unformatted and is dropped by the check below.
                  strValue = GetPlainText(objAppt.Body)
                  If strValue.Trim.Length > 0 Then strValue = objConnector.objDb.GetSQLValue(strValue.Trim, objConnector.Settings.Table_KOMMUNIKATION, strFieldName, False, "", False)
               Else
                  strValue = ""
               End If
            End Select

            ' add field if necessary
            If strFieldName.Trim.Length > 0 AndAlso strValue.Trim.Length > 0 Then
               strInsertFields &= ", [" & strFieldName & "]"
               strInsertValues &= ", " & strValue
            End If
         Next

         ' Closes the VALUES list and logs the full statement.
         strSQL = strInsertFields & strInsertValues & ")"
         objLogger.Write("cRM record: " & strSQL, modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
         ' Only a successful insert counts as success and sets state 000397.
         If objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then
            bolResult = True
            Me.strProcessResult = GetCultureString("000397")
            ' remove dupes
            If Me.strOldSID.Length > 0 AndAlso Me.strOldSID <> Me.strNewSID Then
               strSQL = "DELETE FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "] WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLValue(Me.strOldSID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False) & ")"
               objConnector.objDb.Execute_Command(strSQL, Nothing, 0)
            End If
            ' sync categories (if category sync is activated)
            If Val(objFolderSettings("UseCategories")) <> 0 AndAlso
                  objConnector.Settings.CategoryModel = 1 AndAlso
                  IsNullOrNothing(objAppt.Categories, "").ToString.Length > 0 Then
               Try
                  Dim objCategorySyncer As New clsCategorySyncer(IsNullOrNothing(objAppt.Categories, ""), Nothing, 1, 2, True)
                  SetcRMCategorySIDsByItem(objConnector.objDb.GetSQLValue(Me.strNewSID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False), "Appointment", objCategorySyncer.cRMCategories_new)
               Catch ex As Exception
                  objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
               End Try
            End If
         Else
            Me.strProcessResult = GetCultureString("000398")
         End If

         ' The message appears for user requests and for every event in folders whose "Mode" is 2,
         ' with @subject and @success filled in from the culture strings.
         If Me.enumActionType = EventActionType.UserRequest OrElse
               (Val(objFolderSettings("Mode")) = 2 AndAlso
               Me.enumActionType <> EventActionType.UserRequest) Then
            MyMsgBox(GetCultureString("000412").Replace("@subject", RemoveContactDisplayName(IsNullOrNothing(objAppt.Subject, ""))).Replace("@success", IIf(bolResult = True, GetCultureString("000403"), GetCultureString("000404"))), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000411"))
         End If
      Else
         ' saving not approved
         ' set function to TRUE so Outlook item will be marked as 'READ'
         bolResult = True
         ' Declining is reported as success so the Outlook event is still marked as handled, with
         ' state 000399 instead of the insert result.
         Me.strProcessResult = GetCultureString("000399")
      End If

      Return bolResult
   End Function

   ''' <summary>
   ''' Creates a new appointment in the default folder from the record that objDbRecord is
   ''' positioned on. Start and end come from the date columns, with time columns applied when they
   ''' are configured and filled; without a start date no item is created. The item is filled but
   ''' not saved; OL_FinalizeItem saves it. Returns True only when the item was created.
   ''' </summary>
   Private Function OL_AddAppt() As Boolean
      Dim bolResult As Boolean = False
      Dim datStart As Date = #1/1/4501#
      Dim strStartTime As String = ""
      Dim datEnd As Date = #1/1/4501#
      Dim strEndTime As String = ""
      Dim strSubject As String = String.Empty
      Dim strContact As String = String.Empty
      Dim strContactLabel As String = String.Empty
      Dim strBody As String = String.Empty
      Dim bolNoStartTime As Boolean = False

      Try
         ' objDefaultFolder is set by OL_GetDefaultFolder, which Db_New calls before this method.
         If objDefaultFolder IsNot Nothing Then
            ' any default calendar folder found
            ' time relevant?
            bolNoStartTime = objConnector.Settings.KOMM_BeginnStd.ToString.Length = 0
            ' evaluate values
            If objConnector.Settings.KOMM_Beginn.ToString.Length > 0 Then
               Try
                  ' cRMDate2OL gets True as its second argument when no separate start-time column
                  ' exists. Any conversion error leaves the year-4501 value, which blocks item
                  ' creation further down.
                  datStart = cRMDate2OL(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Beginn), Nothing), bolNoStartTime)
               Catch
               End Try
            End If
            If objConnector.Settings.KOMM_BeginnStd.ToString.Length > 0 Then
               strStartTime = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_BeginnStd).ToString.Trim
               ' The time column is applied only when it holds text and a real date was read.
               If strStartTime.Length > 0 AndAlso datStart.ToString("dd.MM.yyyy") <> "01.01.4501" Then datStart = SetTimeFromString(datStart, GetFormattedTime(strStartTime))
            Else
               ' With no time column, the time is taken from the date itself; a date-only value
               ' gives "00:00".
               strStartTime = datStart.ToString("HH:mm")
            End If

            ' time relevant?
            bolNoStartTime = objConnector.Settings.KOMM_EndeStd.ToString.Length = 0
            ' evaluate values
            If objConnector.Settings.KOMM_Ende.ToString.Length > 0 Then
               Try
                  ' The end date is read the same way as the start; an error leaves the year-4501
                  ' value.
                  datEnd = cRMDate2OL(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Ende), Nothing), bolNoStartTime)
               Catch
               End Try
            End If
            If objConnector.Settings.KOMM_EndeStd.ToString.Length > 0 Then
               strEndTime = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_EndeStd).ToString.Trim
               ' The end time is applied only to a real end date.
               If strEndTime.Length > 0 AndAlso datEnd.ToString("dd.MM.yyyy") <> "01.01.4501" Then datEnd = SetTimeFromString(datEnd, GetFormattedTime(strEndTime))
            Else
               strEndTime = datEnd.ToString("HH:mm")
            End If

            ' start sync
            If datStart.ToString("dd.MM.yyyy") <> "01.01.4501" Then
               ' add a new item
               Me.objAppt = CType(objDefaultFolder.Items.Add(Outlook.OlItemType.olAppointmentItem), Outlook.AppointmentItem)
               With objAppt
                  If Not objAppt Is Nothing Then
                     ' set some characteristics of the item
                     ' 1. set start and end date
                     .Start = datStart
                     ' The item is all-day when both time strings are empty or both are "00:00".
                     ' Example: with no time columns and date-only values, both become "00:00".
                     ' The duration is then whole days including the last one, so a single-day
                     ' event gives (0 + 1) * 1440 = 1440 minutes.
                     .End = datEnd
                     ' 2. set allday attribute
                     .AllDayEvent = CBool(Len(strStartTime & strEndTime) = 0 OrElse (strStartTime = "00:00" AndAlso strEndTime = "00:00"))
                     ' 3. set duration
                     If .AllDayEvent Then
                        ' calculate duration
                        .Duration = CInt((DateDiff(DateInterval.Day, datStart, datEnd) + 1) * 1440)
                     End If

                     ' 4. subject
                     strSubject = GetCultureString("000413")
                     ' The contact display name is built from the person and company SIDs of the
                     ' record and appended to the subject.
                     strContact = GetContactInfoString(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Pers).ToString.Trim, objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Firma).ToString.Trim, modConnector.ContactInfo_Format.DisplayName)

                     ' Without a subject column, the generic subject text 000413 is used.
                     If objConnector.Settings.KOMM_Betreff.ToString.Length > 0 Then strSubject = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Betreff).ToString.Trim
                     .Subject = AddContactDisplayName(strSubject, strContact)
                     ' 5. location
                     If objConnector.Settings.KOMM_Ort.ToString.Length > 0 Then .Location = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Ort).ToString.Trim

                     ' 6. body text
                     If objConnector.Settings.KOMM_Bemerkung.ToString.Length > 0 Then strBody = GetPlainText(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Bemerkung))
                     ' The contact address label is put at the top of the body. If a body exists
                     ' it is skipped when the body already contains text 000264 followed by ":"
                     ' (case-insensitive); an empty body is replaced by the label.
                     If objConnector.Settings.ContactInfoInBody Then
                        ' customer info has to be saved inside body
                        If Me.strNewSID.Trim.Length > 0 Then strContactLabel = GetContactInfoString(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Pers).ToString.Trim, objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Firma).ToString.Trim, modConnector.ContactInfo_Format.AdressLabel)
                        If strContactLabel.Trim.Length > 0 Then
                           ' text to sync exists
                           If strBody.Length > 0 Then
                              ' append it - but only if text not exists
                              If Not strBody.ToLower.Contains((GetCultureString("000264") & ":").ToLower) Then strBody = Trim(strContactLabel & ControlChars.NewLine & ControlChars.NewLine & strBody)
                           Else
                              ' any other text not exists
                              strBody = strContactLabel
                           End If
                        End If
                     End If

                     ' The body is assigned even when empty.
                     .Body = strBody

                     ' 7. importancy
                     If objConnector.Settings.KOMM_Prio.ToString.Length > 0 Then
                        ' The database priority is mapped to Outlook importance; without a
                        ' priority column, importance is Normal.
                        .Importance = CType(GetOLPrio(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Prio).ToString), Outlook.OlImportance)
                     Else
                        .Importance = Outlook.OlImportance.olImportanceNormal
                     End If

                     ' always remove SenderID (delegation might change compare result and leads to unexpected updates)
                     Me.objProp = .UserProperties.Find("SIDDELEGATOR")
                     ' A new item normally has no SIDDELEGATOR property, so this usually finds
                     ' nothing.
                     If Me.objProp IsNot Nothing Then Me.objProp.Delete()

                     ' 11. Sensitivity
                     .Sensitivity = Outlook.OlSensitivity.olNormal

                     ' 10. Kategorie
                     If Val(Me.objFolderSettings("UseCategories")) <> 0 Then
                        ' Category model 1 reads the category links of the record through
                        ' clsCategorySyncer. Any other model takes the single KOMM_Kategorie
                        ' value. Both only apply when the folder has "UseCategories" switched on.
                        If objConnector.Settings.CategoryModel = 1 Then
                           ' sync MULTI-CATEGORIES
                           Try
                              Dim objCategorySyncer As New clsCategorySyncer("", GetcRMCategorySIDsByItem(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID).ToString, "Appointment"), 2, 2, True)
                              .Categories = objCategorySyncer.OLCategories_new
                           Catch ex As Exception
                              objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                           End Try
                        Else
                           Dim objCategories As New clsCategories

                           ' Only one category is added, matching the one column Db_AddAppt
                           ' writes.
                           If objConnector.Settings.KOMM_Kategorie.ToString.Length > 0 Then objCategories.Add(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Kategorie), "").ToString.Trim, 1)

                           .Categories = objCategories.ToString
                        End If
                     End If

                     ' 11. Participants
                     If objConnector.Settings.MeetingSupport = 2 Then
                        ' Only MeetingSupport 2 turns new items into meetings with attendees from
                        ' the record; mode 1 is handled only in SyncAppt.
                        .MeetingStatus = Outlook.OlMeetingStatus.olMeeting
                        .RequiredAttendees = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Tn_Erf).ToString.Trim
                        .OptionalAttendees = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Tn_Opt).ToString.Trim
                     End If

                     ' Marks the new item as unread.
                     .UnRead = True

                     ' Only appointments in the future get a reminder, fixed at 15 minutes.
                     If .Start > Now Then
                        ' only for not started events
                        .ReminderSet = True
                        .ReminderMinutesBeforeStart = 15
                     End If

                     ' Success is reported once all fields are set; saving happens later in
                     ' OL_FinalizeItem.
                     bolResult = True

                     Me.strProcessResult = GetCultureString("000397")

                  End If
               End With
            Else
               ' no startdate given
               objLogger.Write("Empty start date for appointment '" & objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Betreff).ToString & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
         Else
            ' No default folder: logged as an error and the result stays False.
            objLogger.Write("No default appointment folder specified", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
         End If
      Catch ex As Exception
         ' If an exception occurs after the item was added, it stays in objAppt, and
         ' OL_FinalizeItem then stamps and saves it with whatever state is current.
         objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
      End Try

      Return bolResult
   End Function

   ''' <summary>
   ''' Merges an existing item with its record. The side with the later modification time wins each
   ''' differing field. When Outlook wins, SET clauses collect in strUpdates and run as one UPDATE.
   ''' When the database wins, item properties are assigned, and OL_FinalizeItem saves them later.
   ''' Multi-category changes are applied only after the UPDATE. The result is False only when an
   ''' exception occurs or the UPDATE fails.
   ''' </summary>
   Private Function SyncAppt(ByVal EventSrc As String) As Boolean
      ' Durchführung einer Terminsynchronisation
      Dim bolResult As Boolean = False
      Dim bolSaveNeeded As Boolean = False
      Dim bolCRMRecordChanged As Boolean = False
      Dim bolSyncFailed As Boolean = False
      Dim bolRemoveItem As Boolean = False
      Dim bolTimeCheck As Boolean = False
      Dim bolAllDayEvent As Boolean = False
      Dim datStart As Date = #1/1/4501#
      Dim strStartTime As String = ""
      Dim datEnd As Date = #1/1/4501#
      Dim strEndTime As String = ""
      Dim datStart_KOMM, datEnd_KOMM As Date?
      Dim datStart_KOMM2 As Date = #1/1/4501#
      Dim strSQL As String = String.Empty
      Dim strUpdates As String = String.Empty
      Dim strTemp As String = String.Empty
      Dim strBody As String = String.Empty
      Dim strBodyNew As String
      Dim strContact As String = String.Empty
      Dim bolCategorySyncNeeded As Boolean
      Dim objCategorySyncer As clsCategorySyncer = Nothing
      Dim bolCRMCategorySyncNeeded As Boolean
      Dim bolCategorySyncDone As Boolean = False
      Dim datModOutlookItem As Date
      Dim datModDatabaseRecord As Date
      Dim bolOlNwTime As Boolean

      ' The database time is converted with cRMDate2OL so that both values can be compared as
      ' Outlook dates.
      Try
         ' compare the modification times to decide which item is the newer one
         datModOutlookItem = objAppt.LastModificationTime
         datModDatabaseRecord = cRMDate2OL(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_LastDat), Nothing), True)
         ' The comparison is strict, so equal times count as the database being newer. Example: an
         ' item last modified at 10:00:05 against a record stamped 10:00:05 takes the cRM values.
         bolOlNwTime = CBool(datModOutlookItem > datModDatabaseRecord)
         objLogger.Write("Comparing appointment '" & objAppt.Subject & "' (OL from " & datModOutlookItem.ToString("dd.MM.yyyy HH:mm:ss:fff") & " / cRM from " & datModDatabaseRecord.ToString("dd.MM.yyyy HH:mm:ss:fff") & "): " & IIf(bolOlNwTime, "Outlook is newer", "cRM is newer"), modConnector.MSGLEVEL_DETAILED, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      Catch ex As Exception
         ' If the timestamps cannot be read, an Outlook-triggered sync treats Outlook as newer; a
         ' database-triggered one keeps the database as newer.
         If EventSrc = "Outlook" Then bolOlNwTime = True
         objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
      End Try

      ' records have to be synced
      If Not bolOlNwTime Then
         ' The database is newer and now names another employee, so the Outlook item is deleted
         ' and no fields are merged.
         If objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_REL_Emp).ToString.ToLower() <> Me.strUserID.ToLower Then
            ' check if OUTLOOK-ITEM has to be deleted because of EmpChange
            bolRemoveItem = True
            Try
               Me.objAppt.Delete()
               bolResult = True
            Catch ex As Exception
               objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
               ' A failed delete sets state 000398 and leaves the result False.
               Me.strProcessResult = GetCultureString("000398")
            End Try
         End If
      Else
         ' outlook item might be newer but OL-item is readonly
         ' -> don't save the outlook item
         ' -> update the db-record
         ' -> this is usefull if the cRM database is marked as PERFECT and outlook user trie to change items or do a DragDrop
         If Val(Me.objFolderSettings("cRMReadOnly")) <> 0 Then
            ' Outlook is newer but the folder is read-only: the merge is skipped and reported as
            ' success.
            bolRemoveItem = True
            bolResult = True
         End If
      End If

      ' Every branch above that sets bolRemoveItem skips the whole field merge.
      If Not bolRemoveItem Then

         ' cRM-item has to be considered
         Try
            ' build base sql-command for cRM-record update
            strSQL = "UPDATE [" & objConnector.Settings.Table_KOMMUNIKATION & "]   SET @FIELDS" &
                                  " WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLValue(Me.objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID).ToString, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False) & ")"

            ' get datebased values
            If objConnector.Settings.KOMM_Beginn.ToString.Length > 0 Then
               ' The UPDATE template holds @FIELDS, which is replaced at the end by the collected
               ' SET clauses. The date is read with cRMDate2OL, which gets True when there is no
               ' separate start-time column.
               Try
                  datStart = cRMDate2OL(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Beginn), Nothing), CBool(IIf(objConnector.Settings.KOMM_BeginnStd.ToString.Length > 0, False, True)))
               Catch
               End Try
            End If
            ' time
            If objConnector.Settings.KOMM_BeginnStd.ToString.Length > 0 Then
               strStartTime = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_BeginnStd).ToString.Trim
               ' The start time is applied only to a real date with a non-empty time string.
               If datStart.ToString("dd.MM.yyyy") <> "01.01.4501" AndAlso strStartTime.Length > 0 Then datStart = SetTimeFromString(datStart, GetFormattedTime(strStartTime))
            Else
               ' With no time column, the date's own time is used, for example "00:00" for a
               ' date-only value.
               strStartTime = datStart.ToString("HH:mm")
            End If
            ' end
            If objConnector.Settings.KOMM_Ende.ToString.Length > 0 Then
               Try
                  ' The end date is converted like the start date; an error leaves the year-4501
                  ' value.
                  datEnd = cRMDate2OL(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Ende), Nothing), CBool(IIf(objConnector.Settings.KOMM_EndeStd.ToString.Length > 0, False, True)))
               Catch
               End Try
            End If
            ' time
            If objConnector.Settings.KOMM_EndeStd.ToString.Length > 0 Then
               strEndTime = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_EndeStd).ToString.Trim
               ' The end time is applied only to a real end date.
               If datEnd.ToString("dd.MM.yyyy") <> "01.01.4501" AndAlso strEndTime.Length > 0 Then datEnd = SetTimeFromString(datEnd, GetFormattedTime(strEndTime))
            Else
               ' As with the start time, the time comes from the end date itself when there is no
               ' time column.
               strEndTime = datEnd.ToString("HH:mm")
            End If

            ' building some base condition results
            bolAllDayEvent = CBool(Len(strStartTime & strEndTime) = 0 OrElse (strStartTime = "00:00" AndAlso strEndTime = "00:00"))
            ' if allday is set through the start date then adjust end date because ol needs date to be the day after allday-event end
            If bolAllDayEvent Then datEnd = datEnd.AddDays(1)
            ' time must not be synced if start or end time is skipped
            bolTimeCheck = (objConnector.Settings.KOMM_BeginnStd.ToString.Length = 0 OrElse objConnector.Settings.KOMM_EndeStd.ToString.Length = 0) AndAlso ' start or end field have to be saved
                                 Not objAppt.AllDayEvent ' and appt must not be allday

            ' does startdate changed?
            With objAppt
               ' Before this point, the database side was judged all-day (both time strings empty
               ' or both "00:00"), and its end was then moved one day later to match Outlook's
               ' exclusive end. Example: a record for a single day with "00:00" times gives an end
               ' at the next midnight, which is what an unchanged all-day item holds. bolTimeCheck
               ' is True when a time column is missing and the item is not all-day.
               datStart_KOMM = .Start
               datEnd_KOMM = .End
               If Not datStart_KOMM.HasValue Then datStart_KOMM = DateSerial(4501, 1, 1)
               If Not datEnd_KOMM.HasValue Then datEnd_KOMM = DateSerial(4501, 1, 1)
               ' Start, end and the all-day flag must all match for the dates to be left alone.
               If datStart_KOMM = datStart _
                     AndAlso datEnd_KOMM = datEnd _
                     AndAlso .AllDayEvent = bolAllDayEvent Then
                  ' do nothing
               Else
                  If bolOlNwTime Then
                     ' dates have to be saved
                     bolAllDayEvent = .AllDayEvent
                     ' Outlook wins: its values are taken, and for all-day items the end moves
                     ' back one day, the reverse of the shift applied to the database values
                     ' above.
                     datStart = datStart_KOMM
                     ' readjust end-value if outlook item is allday
                     If bolAllDayEvent Then datEnd = datEnd_KOMM.Value.AddDays(-1) Else datEnd = datEnd_KOMM
                     ' output SQL entries
                     If objConnector.Settings.KOMM_Beginn.ToString.Length > 0 Then strUpdates &= ", [" & objConnector.Settings.KOMM_Beginn.ToString & "] = " & OLDate2SQL(datStart, bolTimeCheck, False)
                     ' Time columns are written only when both are configured (bolTimeCheck
                     ' False); all-day items store NULL there.
                     If Not bolTimeCheck AndAlso objConnector.Settings.KOMM_BeginnStd.ToString.Length > 0 Then
                        ' time has to be synced
                        If Not bolAllDayEvent Then
                           strUpdates &= ", [" & objConnector.Settings.KOMM_BeginnStd.ToString & "] = " & objConnector.objDb.GetSQLValue(datStart, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_BeginnStd, False, "HH:mm", True)
                        Else
                           strUpdates &= ", [" & objConnector.Settings.KOMM_BeginnStd.ToString & "] = NULL"
                        End If

                     End If
                     ' The end date uses the same OLDate2SQL flag as the start date.
                     If objConnector.Settings.KOMM_Ende.ToString.Length > 0 Then strUpdates &= ", [" & objConnector.Settings.KOMM_Ende.ToString & "] = " & OLDate2SQL(datEnd, bolTimeCheck, False)
                     If Not bolTimeCheck AndAlso objConnector.Settings.KOMM_EndeStd.ToString.Length > 0 Then
                        ' time has to be synced
                        If Not bolAllDayEvent Then
                           strUpdates &= ", [" & objConnector.Settings.KOMM_EndeStd.ToString & "] = " & objConnector.objDb.GetSQLValue(datEnd, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_EndeStd, False, "HH:mm", True)
                        Else
                           strUpdates &= ", [" & objConnector.Settings.KOMM_EndeStd.ToString & "] = NULL"
                        End If
                     End If

                     ' The date changes are only collected here; they are written by the single
                     ' UPDATE further down.
                     bolCRMRecordChanged = True
                  Else
                     ' update Outlook item
                     .Start = datStart
                     ' The database wins: its dates are written into the item, where datEnd
                     ' already includes the one-day shift for all-day events.
                     .End = datEnd
                     .AllDayEvent = bolAllDayEvent

                     ' No +1 is needed here, unlike OL_AddAppt, because datEnd was already moved
                     ' to the exclusive end. Example: a single-day event gives 1 * 1440 = 1440
                     ' minutes.
                     If bolAllDayEvent Then .Duration = CInt(DateDiff(DateInterval.Day, datStart, datEnd) * 1440)

                     ' Changes to the item are saved later by OL_FinalizeItem.
                     bolSaveNeeded = True
                  End If

               End If

               ' single field check
               ' check begindate (2)
               If bolOlNwTime AndAlso objConnector.Settings.KOMM_Beginn2.ToString.Length > 0 Then
                  ' The second start column is only ever written from Outlook to the database, and
                  ' only when Outlook is newer; an unreadable value leaves the year-4501 date,
                  ' which makes the values differ.
                  Try
                     datStart_KOMM2 = cRMDate2OL(IsNullOrNothing(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Beginn2), Nothing), False)
                  Catch
                  End Try
                  If Not .Start = datStart_KOMM2 Then
                     ' The item's own Start is written with False as OLDate2SQL's time flag.
                     strUpdates &= ", [" & objConnector.Settings.KOMM_Beginn2.ToString & "] = " & OLDate2SQL(.Start, False, False)
                     bolCRMRecordChanged = True
                  End If
               End If

               ' check subject
               If objConnector.Settings.KOMM_Betreff.ToString.Length > 0 Then
                  ' The contact display name is removed before comparing, so the suffix that this
                  ' class adds to subjects never counts as a change. FieldSize of the column is
                  ' passed to SyncStringsDiffer as its third argument.
                  strTemp = RemoveContactDisplayName(IsNullOrNothing(.Subject, "").ToString.Trim)
                  If SyncStringsDiffer(strTemp, objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Betreff).ToString.Trim, objConnector.objDb.FieldSize(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Betreff)) Then
                     If bolOlNwTime Then
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Betreff.ToString & "] = " & objConnector.objDb.GetSQLValue(strTemp, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Betreff, False, "", False)
                        bolCRMRecordChanged = True
                     Else
                        ' The database wins: the subject is rebuilt from the column plus the
                        ' contact display name.
                        strContact = GetContactInfoString(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Pers).ToString.Trim, objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Firma).ToString.Trim, modConnector.ContactInfo_Format.DisplayName)

                        If objConnector.Settings.KOMM_Betreff.ToString.Length > 0 Then
                           strTemp = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Betreff).ToString.Trim
                        Else
                           strTemp = GetCultureString("000413")
                        End If

                        ' The same display-name format is used as in OL_AddAppt.
                        .Subject = AddContactDisplayName(strTemp, strContact)
                        bolSaveNeeded = True
                     End If
                  End If
               End If

               ' check location
               If objConnector.Settings.KOMM_Ort.ToString.Length > 0 Then
                  ' Location is compared trimmed on both sides.
                  strTemp = IsNullOrNothing(.Location, "").ToString.Trim
                  If SyncStringsDiffer(strTemp, objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Ort).ToString.Trim, objConnector.objDb.FieldSize(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Ort)) Then
                     If bolOlNwTime Then
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Ort.ToString & "] = " & objConnector.objDb.GetSQLValue(strTemp, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Ort, False, "", False)
                        bolCRMRecordChanged = True
                     Else
                        ' The database location replaces the item's location.
                        .Location = objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Ort).ToString.Trim
                        bolSaveNeeded = True
                     End If
                  End If
               End If
            End With


            ' check participants
            Try
               ' Only MeetingSupport 1 syncs attendees here, and only from Outlook to the
               ' database, whichever side is newer. Any error here is logged and the remaining
               ' fields are still merged.
               Select Case objConnector.Settings.MeetingSupport
               Case 1
                  ' Teilnehmer / Kontakte muss synchronisiert werden 
                  If objAppt.MeetingStatus = Outlook.OlMeetingStatus.olMeeting Then
                     ' required
                     If objConnector.Settings.KOMM_Tn_Erf.ToString.Length > 0 AndAlso
                           SyncStringsDiffer(IsNullOrNothing(objAppt.RequiredAttendees, ""), objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Tn_Erf).ToString.Trim, objConnector.objDb.FieldSize(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Tn_Erf.ToString)) Then
                        ' Required attendees are written as Outlook holds them, untrimmed.
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Tn_Erf.ToString & "] = " & objConnector.objDb.GetSQLValue(IsNullOrNothing(objAppt.RequiredAttendees, ""), objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Tn_Erf, False, "", False)
                        bolCRMRecordChanged = True
                     End If
                     ' optional
                     If objConnector.Settings.KOMM_Tn_Opt.ToString.Length > 0 AndAlso
                           SyncStringsDiffer(IsNullOrNothing(objAppt.OptionalAttendees, ""), objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Tn_Opt).ToString.Trim, objConnector.objDb.FieldSize(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Tn_Opt.ToString)) Then
                        ' Optional attendees are handled exactly like required ones.
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Tn_Opt.ToString & "] = " & objConnector.objDb.GetSQLValue(IsNullOrNothing(objAppt.OptionalAttendees, ""), objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Tn_Opt, False, "", False)
                        bolCRMRecordChanged = True
                     End If
                  End If
               End Select
            Catch ex As Exception
               ' A failure in attendee handling is only logged; the remaining fields are still
               ' merged.
               objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try

            ' check body
            If objConnector.Settings.KOMM_Bemerkung.ToString.Length > 0 Then
               ' Tracks whether the contact-label step below already changed either body, in which
               ' case the plain body comparison is skipped.
               Dim bolBodyCheckPerformed As Boolean = False
               ' normalize line endings in body
               strBodyNew = GetPlainText(objAppt.Body)
               ' read the cRM value
               strBody = GetPlainText(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Bemerkung))
               ' trim
               Do While strBody.EndsWith(ControlChars.NewLine)
                  ' Strips trailing line breaks one at a time. Example: "abc" followed by two
                  ' newlines is cut at the last newline, and Trim removes the remaining one,
                  ' leaving "abc".
                  strBody = strBody.Substring(0, strBody.LastIndexOf(ControlChars.NewLine)).Trim
               Loop

               ' customer info has to be saved inside body
               If objConnector.Settings.ContactInfoInBody Then
                  ' determine value
                  strContact = GetContactInfoString(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Pers).ToString.Trim, objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID_Firma).ToString.Trim, modConnector.ContactInfo_Format.AdressLabel)
                  ' Regardless of which side is newer, a body on either side that lacks text
                  ' 000264 followed by ":" gets the contact label put in front. That can change
                  ' the item and the record in the same pass.
                  If strContact.Trim.Length > 0 Then
                     ' customer info exists
                     ' check differences
                     If Not strBodyNew.ToLower.Contains((GetCultureString("000264") & ":").ToLower) Then
                        ' cRM contact info not part of the notes (and it don't contain it by its own)
                        ' -> add contact info to both entries
                        If strBodyNew.Length > 0 Then
                           ' body already exists
                           ' append cust info to new OL body
                           strBodyNew = Trim(strContact & ControlChars.NewLine & ControlChars.NewLine & strBodyNew)
                        Else
                           ' no body exists
                           ' set customer info as body
                           strBodyNew = strContact
                        End If
                        ' The item's body is replaced at once; the save comes later in
                        ' OL_FinalizeItem.
                        objAppt.Body = strBodyNew
                        bolSaveNeeded = True
                        bolBodyCheckPerformed = True
                     End If
                     ' The database body is checked separately with the same marker test, so each
                     ' side is labelled only once.
                     If Not strBody.ToLower.Contains((GetCultureString("000264") & ":").ToLower) Then
                        ' cRM contact info not part of the notes (and it don't contain it by its own)
                        ' -> add contact info to both entries
                        If strBody.Length > 0 Then
                           ' body already exists
                           ' append cust info to cRM body
                           strBody = Trim(strContact & ControlChars.NewLine & ControlChars.NewLine & strBody)
                        Else
                           ' no body exists
                           ' set customer info as body
                           strBody = strContact
                        End If
                        ' The labelled database body joins the UPDATE.
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Bemerkung.ToString & "] = " & objConnector.objDb.GetSQLValue(strBody, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Bemerkung, False, "", False)
                        bolCRMRecordChanged = True
                        bolBodyCheckPerformed = True
                     End If
                  End If
               End If

               ' if one of the body was has to be updated then don't check and update both bodies
               If Not bolBodyCheckPerformed Then
                  ' The normal newest-wins body comparison runs only when the label step changed
                  ' neither body.
                  If SyncStringsDiffer(strBodyNew, strBody, objConnector.objDb.FieldSize(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Bemerkung.ToString)) Then
                     If bolOlNwTime Then
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Bemerkung.ToString & "] = " & objConnector.objDb.GetSQLValue(strBodyNew, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Bemerkung, False, "", False)
                        bolCRMRecordChanged = True
                     Else
                        ' The database wins: the cleaned plain text replaces the Outlook body.
                        objAppt.Body = strBody
                        bolSaveNeeded = True
                     End If
                  End If
               End If
            End If

            ' check importancy
            If objConnector.Settings.KOMM_Prio.ToString.Length > 0 AndAlso
                  CType(objAppt.Importance, Integer) <> GetOLPrio(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Prio).ToString) Then
               ' Importance is compared in Outlook terms, with the database value mapped through
               ' GetOLPrio.
               If bolOlNwTime Then
                  strUpdates &= ", [" & objConnector.Settings.KOMM_Prio.ToString & "] = " & objConnector.objDb.GetSQLValue(GetcRMPrio(CType(objAppt.Importance, Integer)), objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Prio, False, "", False)
                  bolCRMRecordChanged = True
               Else
                  objAppt.Importance = CType(GetOLPrio(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Prio).ToString), Outlook.OlImportance)
                  bolSaveNeeded = True
               End If
            End If

            ' check category
            If Val(Me.objFolderSettings("UseCategories")) <> 0 Then
               If objConnector.Settings.CategoryModel = 1 Then
                  ' sync MULTI-CATEGORIES
                  Try
                     ' The third argument of clsCategorySyncer selects the direction: 1 when
                     ' Outlook is newer, 2 when the database is.
                     objCategorySyncer = New clsCategorySyncer(IsNullOrNothing(objAppt.Categories, ""),
                           GetcRMCategorySIDsByItem(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID).ToString, "Appointment"),
                           If(bolOlNwTime, 1, 2), 2, True)
                     ' update is needed
                     If objAppt.Categories <> objCategorySyncer.OLCategories_new Then
                        ' Only the need to change is recorded here. The actual writes wait until
                        ' after the UPDATE, so the link update for the record and the new Outlook
                        ' categories are both applied in one place.
                        objLogger.Write("Multiple Kategorien sind unterschiedlich", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        If bolOlNwTime Then
                           objLogger.Write("Aktualisiere Kategorien im cRM", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                           bolCRMRecordChanged = True
                           bolCRMCategorySyncNeeded = True
                        Else
                           objLogger.Write("Aktualisiere Kategorien in Outlook", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                           bolSaveNeeded = True
                           bolCategorySyncNeeded = True
                        End If
                     End If
                  Catch ex As Exception
                     ' A failure here marks category sync as done, so the deferred category step
                     ' below is skipped for this run.
                     bolCategorySyncDone = True
                     objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                  End Try
               ElseIf objConnector.Settings.KOMM_Kategorie.ToString.Length > 0 Then
                  ' sync SINGLE-CATEGORIES
                  Dim objCategories1 As New clsCategories
                  Dim objCategories2 As New clsCategories

                  objCategories1.FromString(IsNullOrNothing(objAppt.Categories, ""))
                  ' Only the first custom category is taken from the database, because it is the
                  ' only one stored in the column.
                  objCategories2.Add(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_Kategorie).ToString.Trim, 1) ' first custom category only coz that is the only one written to database

                  ' Single-category mode compares only the first custom category on each side.
                  If SyncStringsDiffer(objCategories1.FirstCustomCategory, objCategories2.FirstCustomCategory, objConnector.objDb.FieldSize(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Kategorie.ToString)) Then
                     If bolOlNwTime Then
                        strUpdates &= ", [" & objConnector.Settings.KOMM_Kategorie.ToString & "] = " & objConnector.objDb.GetSQLValue(objCategories1.FirstCustomCategory, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Kategorie, False, "", False)
                        bolCRMRecordChanged = True
                     Else
                        ' Adds the database category to the item's existing categories rather than
                        ' replacing them.
                        objCategories1.Add(objCategories2.FirstCustomCategory, 1)
                        objAppt.Categories = objCategories1.ToString
                        bolSaveNeeded = True
                     End If
                  End If
               End If
            End If

            ' remove SIDDELEGATOR
            Me.objProp = objAppt.UserProperties.Find("SIDDELEGATOR")
            ' A SIDDELEGATOR property is removed whenever present, and its removal alone is enough
            ' to save the item.
            If Me.objProp IsNot Nothing Then Me.objProp.Delete() : bolSaveNeeded = True

            With objAppt
               ' update so described?
               If bolSaveNeeded Then
                  ' Only changed items starting today or later are marked unread; older ones keep
                  ' their read state.
                  If .Start >= Now.Date Then
                     .UnRead = True
                  End If

                  Me.strProcessResult = GetCultureString("000397")
               End If
            End With

            ' save db record changes
            If bolCRMRecordChanged AndAlso
                  strUpdates.Length > 0 AndAlso
                  Val(Me.objFolderSettings("cRMReadOnly")) = 0 Then
               ' append also the last changed date
               strUpdates &= ", [" & objConnector.Settings.KOMM_LastDat.ToString & "] = " & objConnector.objDb.GetSQLDate(objAppt.LastModificationTime, True)
               ' append also the last changed user
               strUpdates &= ", [" & objConnector.Settings.KOMM_LastUser.ToString & "] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_LastUser, False, "", False)

               ' cut first comma
               strUpdates = strUpdates.Substring(1)

               ' replace fields
               strSQL = strSQL.Replace("@FIELDS", strUpdates)

               ' excecute
               objLogger.Write("Appt Update-Cmd: " & strSQL, modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
               ' The UPDATE runs only when clauses were collected and the folder is writable. The
               ' last-change date and user are appended, the leading comma is cut, and @FIELDS is
               ' replaced. Example: a changed subject alone gives SET [subject] = ..., [lastdat] =
               ' ..., [lastuser] = .... The last-change date is the item's LastModificationTime,
               ' so the next comparison sees both sides as equal.
               If Not objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then bolSyncFailed = True
            End If

            ' The deferred multi-category writes run only under category model 1, with folder
            ' categories on, and when the syncer did not fail.
            If objConnector.Settings.CategoryModel = 1 AndAlso
                  Val(Me.objFolderSettings("UseCategories")) <> 0 AndAlso
                  Not bolCategorySyncDone Then
               If bolCategorySyncNeeded Then
                  ' update categories in Outlook item
                  objLogger.Write("Aktualisiere Kategorien am OL-Termin", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  ' Writes the merged category list into the item; it is saved later by
                  ' OL_FinalizeItem.
                  objAppt.Categories = objCategorySyncer.OLCategories_new
               End If
               If bolCRMCategorySyncNeeded Then
                  ' update categories in db-Record (categorylink association) + TERMKATEGORIE - simple field
                  objLogger.Write("Aktualisiere Kategorien am cRM-Termin", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  ' Stores the merged category links for the record under its SID.
                  SetcRMCategorySIDsByItem(objConnector.objDb.GetSQLValue(objDbRecord.ResultSet.Item(objConnector.Settings.KOMM_SID).ToString, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False), "Appointment", objCategorySyncer.cRMCategories_new)
               End If
            End If
            ' The syncer is dropped once its results are applied.
            objCategorySyncer = Nothing

            ' set result variable
            objLogger.Write("Step: Setting internal result states", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
            ' The result reflects only the UPDATE; saving the item is judged later in
            ' OL_FinalizeItem.
            bolResult = Not bolSyncFailed

            ' With no change on either side, strProcessResult keeps its current value.
            If bolSaveNeeded OrElse bolCRMRecordChanged Then
               If bolResult Then
                  strProcessResult = GetCultureString("000397")
               Else
                  strProcessResult = GetCultureString("000398")
               End If
            End If
         Catch ex As Exception
            ' Any exception in the merge leaves the result False.
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
         End Try
      End If

      ' Returns False only when the merge threw or the UPDATE failed; removal and read-only cases
      ' return True.
      Return bolResult
   End Function

   ''' <summary>
   ''' Settles which folder this event belongs to, loads its settings and requires "IncludeFolder"
   ''' to be non-zero; only then is strUserID filled. On failure the state becomes 000398. When the
   ''' folder is known but not included, both messages are logged.
   ''' </summary>
   Private Function Check_Folder(ByVal FolderID As String) As Boolean
      Dim bolResult As Boolean = False


      ' look for parent folder if not given
      If Me.strSyncFolderID.Length = 0 AndAlso
            FolderID.Length > 0 AndAlso
            objConnector.Settings.OLFolderExists(FolderID, "") Then
         ' The first valid folder id wins; later calls with a different FolderID keep the stored
         ' one.
         strSyncFolderID = FolderID
      End If

      ' first check first nfolder
      If strSyncFolderID.Length > 0 Then
         ' folder exists
         ' read folderdata
         Me.objFolderSettings = New clsFolderSettings(Me.strSyncFolderID)
         ' check if folder is syncronised
         If Val(Me.objFolderSettings("IncludeFolder")) <> 0 Then
            ' looking good!
            ' store Outlook current user
            Me.strUserID = modConnector.GetEmpRelValue(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, "", "", True)
            ' strUserID is set only on this path, so owner comparisons require a successful
            ' Check_Folder first.
            bolResult = True
         Else
            objLogger.Write("Belonging Outlook folder not activated for synchronization", modConnector.MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
         End If
      End If

      If Not bolResult Then
         ' The failure state is later written into the item by OL_FinalizeItem, as long as an item
         ' was loaded.
         Me.strProcessResult = GetCultureString("000398")

         objLogger.Write("Belonging Outlook folder not defined in current configuration", modConnector.MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      Return bolResult
   End Function

   ''' <summary>
   ''' Loads the item by entry id and derives the flags that steer OL_New and OL_Updated from its
   ''' user properties. "cRM" marks the item as processed, and a non-empty "cRMSID" supplies
   ''' strOldSID and marks it as dumped. A failed load sets state 000398.
   ''' </summary>
   Private Function OL_GetItemByEntryID(ByVal EntryID As String, ByVal FolderID As String) As Boolean
      ' read a calendar item and settings
      Dim bolResult As Boolean = False

      Try
         ' A lookup or cast failure leaves objAppt Nothing, which is reported below.
         Me.objAppt = CType(modConnector.GetFolderItem(EntryID, FolderID, "Appointment", False), Outlook.AppointmentItem)
      Catch ex As Exception
         Me.objAppt = Nothing
      End Try

      If Not objAppt Is Nothing Then
         ' check if UserProperty is filled
         Me.objProp = objAppt.UserProperties.Find("cRM")
         ' Only whether the property exists matters here; its value is not read.
         If Me.objProp IsNot Nothing Then
            ' state already saved
            ' object already processed
            Me.bolIsProcessed = True
            ' The property reference is dropped so that objProp is free for the next lookup.
            Me.objProp = Nothing
         Else
            Me.bolIsProcessed = False
         End If
         ' check if SID is filled
         Try
            ' Errors reading cRMSID are ignored and leave strOldSID empty.
            Me.objProp = objAppt.UserProperties.Find("cRMSID")
            If Me.objProp IsNot Nothing Then
               ' state already saved
               ' object already processed
               Me.strOldSID = Me.objProp.Value.ToString
               ' An SID made only of spaces does not count as dumped.
               Me.bolIsDumped = Me.strOldSID.Trim.Length > 0
            End If
         Catch
         End Try

         bolResult = True
      Else
         objLogger.Write("Failed to load Outlook appointment object or object is not an appointment", modConnector.MSGLEVEL_MAJOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      If Not bolResult Then Me.strProcessResult = GetCultureString("000398")

      Return bolResult
   End Function

   ''' <summary>
   ''' Finds the appointment whose "cRMSID" property equals SID by scanning every synced appointment
   ''' folder with an Items.Restrict filter. The first match in the first folder that has one is
   ''' used; that folder becomes strSyncFolderID. On a hit, the item counts as processed and SID
   ''' becomes strOldSID; a miss sets state 000398.
   ''' </summary>
   Private Function OL_GetItemBySID(ByVal SID As String) As Boolean
      ' read a contact item and settings
      Dim bolResult As Boolean = False
      Dim objFolders As Dictionary(Of String, String)

      ' GetOLFolders returns the synced appointment folders as entry id to name pairs.
      objFolders = objConnector.Settings.GetOLFolders("Appointment", "", True)
      If objFolders.Count > 0 Then
         For Each KVP As KeyValuePair(Of String, String) In objFolders
            ' try to load Outlookfolders and search for item
            Dim objFolder As Outlook.MAPIFolder

            objFolder = modConnector.GetFolderObject(KVP.Key)
            If objFolder IsNot Nothing Then
               Try
                  Dim objItems As Outlook.Items

                  ' get collection of items by condition
                  objItems = objFolder.Items.Restrict("[cRMSID]=""" & SID & """")
                  ' if any item fited the condition then use the first one
                  If objItems IsNot Nothing Then
                     ' The SID is placed between double quotes inside the Restrict filter, and the
                     ' first match is taken.
                     If objItems.Count > 0 Then
                        Me.objAppt = CType(objItems.Item(1), Outlook.AppointmentItem)
                        ' The folder where the item was found becomes the sync folder for the
                        ' Check_Folder call that follows.
                        Me.strSyncFolderID = KVP.Key
                        Exit For
                     End If
                  End If
               Catch
               End Try
            Else
               objLogger.Write("Failed to load Outlook folder '" & KVP.Value & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
         Next

         ' Success is judged by objAppt being set, not by a flag kept in the loop.
         If objAppt IsNot Nothing Then
            ' An item found by SID is treated like one loaded with a cRMSID property.
            bolIsProcessed = True
            strOldSID = SID
            bolIsDumped = strOldSID.Trim.Length > 0
            bolResult = True
         Else
            objLogger.Write("Outlook appointment not found", MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
         End If
      Else
         objLogger.Write("No Outlook appointment folders specified for synchronization", MSGLEVEL_DETAILED, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      If Not bolResult Then Me.strProcessResult = GetCultureString("000398")

      Return bolResult
   End Function

   Private Function OL_GetDefaultFolder() As Boolean
      ' read default folder for appointments
      Dim bolResult As Boolean = False


      ' GetDefaultFolder("Appointment") supplies the target folder for new items created by Db_New
      ' and OL_AddAppt.
      Me.objDefaultFolder = GetDefaultFolder("Appointment")

      If Me.objDefaultFolder IsNot Nothing Then
         bolResult = True
      Else
         Me.strProcessResult = GetCultureString("000397")

         objLogger.Write("Failed to detect default Outlook appointment folder for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      Return bolResult
   End Function

   ''' <summary>
   ''' Decides whether an Outlook item takes part in sync. Items with a known SID and user requests
   ''' always pass. Otherwise the folder's "SyncMode" decides: 2 passes non-private items, 3 passes
   ''' items for which HascRMCategory is True, and any other mode leaves the result False.
   ''' </summary>
   Private Function OL_ItemToSync() As Boolean
      Dim bolResult As Boolean = False

      ' check if item is a deleting event
      If Me.bolIsDumped _
            OrElse Me.enumActionType = EventActionType.UserRequest Then
         bolResult = True
      Else
         ' check sync preconditions
         Select Case CInt(Val(Me.objFolderSettings("SyncMode")))
         ' Privacy mode: private items are skipped.
         Case 2 ' privacy mode
            ' skip item if marked as private
            bolResult = Me.objAppt.Sensitivity <> Outlook.OlSensitivity.olPrivate
         ' Visibility-on-demand mode: only items that HascRMCategory accepts pass.
         Case 3 ' visibility-on-demand mode
            ' skip item if category not asigned
            bolResult = HascRMCategory(IsNullOrNothing(Me.objAppt.Categories, "").ToString)
         Case Else
            ' no checks
         End Select
      End If

      Return bolResult
   End Function

   ''' <summary>
   ''' Writes the sync outcome into the item and saves it; skipped entirely when bolSkipFinalize is
   ''' set. Any state other than "no action" goes into the "cRM" property, and a non-empty strNewSID
   ''' into "cRMSID", both created on demand. Under "no action", only an earlier state of 000398 is
   ''' changed to 000397. Returns False when a property cannot be created or Save throws.
   ''' </summary>
   Private Function OL_FinalizeItem() As Boolean
      Dim bolResult As Boolean = True

      If Not bolSkipFinalize Then

         ' Every state other than the literal "no action" is written, including failure states.
         If Me.strProcessResult <> "no action" Then

            objLogger.Write("Appointment synchronization complete", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)

            If objAppt IsNot Nothing Then
               With objAppt
                  ' check UserProperty that receives the cRM state
                  Me.objProp = .UserProperties.Find("cRM")
                  ' create property if not exists
                  If Me.objProp Is Nothing Then Me.objProp = .UserProperties.Add("cRM", Outlook.OlUserPropertyType.olText)
                  ' Add creates the property as text when it is missing; a Nothing here means
                  ' neither lookup nor creation worked.
                  If Me.objProp IsNot Nothing Then
                     ' state should be more then 'no action'
                     ' and not really a new item
                     If objProp.Value <> Me.strProcessResult Then
                        ' The value is written only when it differs, which avoids touching an
                        ' unchanged property.
                        objProp.Value = Me.strProcessResult
                     End If
                  Else
                     ' failed to access UserProperty
                     bolResult = False
                     objLogger.Write("Failed to assign result state to Outlook appointment", modConnector.MSGLEVEL_MAJOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  End If

                  objProp = Nothing

                  ' An empty strNewSID leaves any existing cRMSID as it is.
                  If Me.strNewSID.Trim.Length > 0 Then
                     ' a cRM record exists
                     ' check UserProperty that receives the parenting cRM-SID
                     Me.objProp = .UserProperties.Find("cRMSID")
                     ' create property if not exists
                     If Me.objProp Is Nothing Then Me.objProp = .UserProperties.Add("cRMSID", Outlook.OlUserPropertyType.olText)
                     If Me.objProp IsNot Nothing Then
                        ' The SID property is also written only when it differs.
                        If objProp.Value <> Me.strNewSID Then
                           objProp.Value = Me.strNewSID
                        End If
                     Else
                        ' failed to access UserProperty
                        bolResult = False
                        objLogger.Write("Failed to assign cRM-SID to Outlook appointment", modConnector.MSGLEVEL_MAJOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                     End If
                  End If

                  ' save item
                  Try
                     ' This Save persists the property changes and every field that OL_AddAppt or
                     ' SyncAppt changed in the item.
                     .Save()
                     objLogger.Write("Appt updated", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  Catch ex As Exception
                     bolResult = False
                     objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                  End Try
               End With
            End If
         Else
            ' save outlook item anyway if there is some mark outstanding
            objLogger.Write("Nothing to synchronize", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)

            ' With nothing synced, an earlier 000398 failure mark is replaced by 000397 and saved;
            ' any other mark is left alone.
            If Me.objAppt IsNot Nothing Then
               objProp = objAppt.UserProperties.Find("cRM")
               If objProp IsNot Nothing AndAlso objProp.Value = GetCultureString("000398") Then
                  Try
                     objProp.Value = GetCultureString("000397")
                     Me.objAppt.Save()
                     objLogger.Write("Appt updated", modConnector.MSGLEVEL_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  Catch ex As Exception
                     objLogger.Write(ex, "Failed to update sync state.", Thread.CurrentThread.ManagedThreadId.ToString)
                  End Try
               End If
            End If
         End If

         ' Set even when no item was loaded, so Dispose does not call this method again.
         bolFinalized = True

      End If

      Return bolResult
   End Function

   ''' <summary>
   ''' Loads the row with the given SID into objDbRecord and positions the reader on it. The table
   ''' defaults to KOMMUNIKATION and the SID to strOldSID. On success strNewSID takes that SID. Any
   ''' miss or error sets state 000398.
   ''' </summary>
   Private Function Db_GetRecordBySID(Optional ByVal Tablename As String = "", Optional ByVal SID As String = "") As Boolean
      ' try to load compare table record by given SID
      ' if 'SID' is empty uses strOldSID as filter
      Dim bolResult As Boolean = False
      Dim strSQL As String

      ' An empty table name falls back to the configured KOMMUNIKATION table; only if that setting
      ' is also empty is the table reported as unassigned.
      If Tablename.Trim.Length = 0 Then Tablename = objConnector.Settings.Table_KOMMUNIKATION

      If Tablename.Trim.Length > 0 Then
         ' With neither argument nor stored SID there is nothing to look up and the result stays
         ' False.
         If SID.Trim.Length = 0 Then SID = Me.strOldSID

         If SID.Trim.Length > 0 Then
            Try
               strSQL = "SELECT * FROM [" & Tablename & "] WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLValue(SID, Tablename, objConnector.Settings.KOMM_SID, False, "", False) & ")"

               ' The SID column name comes from the KOMMUNIKATION settings even when another table
               ' is given; the query asks for a single row.
               If objDbRecord.Get_QueryResult(strSQL, CommandBehavior.SingleRow) Then
                  If objDbRecord.ResultSet IsNot Nothing AndAlso objDbRecord.ResultSet.HasRows Then
                     ' Read moves onto the first row; the caller then reads columns from
                     ' ResultSet.
                     bolResult = objDbRecord.ResultSet.Read
                     If bolResult Then Me.strNewSID = SID Else objLogger.Write("Failed to position on first record in reader", modConnector.MSGLEVEL_MAJOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  Else
                     objLogger.Write("SQL query didn't return matching records", modConnector.MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
                  End If
               Else
                  objLogger.Write("SQL query didn't return a reader object", modConnector.MSGLEVEL_MAJOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
               End If
            Catch ex As System.Data.SqlClient.SqlException
               objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
               objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
         End If
      Else
         objLogger.Write("Database table for appointments not assigend", MSGLEVEL_MINOR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      ' Every failure path ends here with state 000398.
      If Not bolResult Then Me.strProcessResult = GetCultureString("000398")

      Return bolResult
   End Function

   ''' <summary>
   ''' Asks the user once per instance whether to save a new item to the database. The prompt
   ''' appears only for items without an SID, in folders whose "Mode" is 2, and for events other
   ''' than UserRequest and BasicSync. Answering No sets bolDenied, which makes the entry points
   ''' report success.
   ''' </summary>
   Private Sub GetConfirmation()

      If Not Me.bolIsConfirmed Then
         If Not Me.bolIsDumped AndAlso
               Val(Me.objFolderSettings("Mode")) = 2 AndAlso
               Me.enumActionType <> EventActionType.UserRequest AndAlso
               Me.enumActionType <> EventActionType.BasicSync Then
            Dim strMessage As String
            Dim enumResult As DialogResult
            Dim strArg1 As String

            strArg1 = RemoveContactDisplayName(IsNullOrNothing(objAppt.Subject, "").ToString)
            ' Fills @subject (without contact display name) and @folder into the prompt text
            ' 000414; Parent is read late-bound.
            strMessage = GetCultureString("000414").Replace("@subject", strArg1).Replace("@folder", IsNullOrNothing(objAppt.Parent.Name, "").ToString)

            enumResult = MyMsgBox(strMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "cRM Termin-Abgleich")

            ' Any answer other than Yes counts as a refusal.
            Me.bolSaveAppt = enumResult = DialogResult.Yes
            Me.bolDenied = Not bolSaveAppt
         Else
            ' Without a prompt, saving is always allowed.
            Me.bolSaveAppt = True
         End If

         ' Set after either outcome, so later calls keep the first decision.
         Me.bolIsConfirmed = True
      End If
   End Sub
End Class
