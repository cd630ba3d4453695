''' <summary>
''' Keeps Outlook contact items and the person and company records of a SQL database in step, in
''' both directions. The public event handlers (OL_New, OL_Updated, OL_Deleted, Db_New, Db_Updated,
''' Db_Deleted) follow the same pattern. Each first stores the event source and action type in
''' fields, then calls Check_Folder to load that folder's settings. It then loads the Outlook item
''' with OL_GetItem and the database record with cRM_GetItem into shared fields, and finally calls
''' DoSync, which picks a direction for the person half and the company half separately, copies
''' fields and saves both sides. The Db_ handlers first walk the distribution folders found through
''' Table_zVERTEILER link rows, then the default contact folder. Because every step works on
''' instance fields, the call order matters, and bolAbort and bolDenied stay set for the rest of the
''' instance's life once any call sets them.
''' </summary>
Public Class clsSyncContacts
  Implements IDisposable

  ''' <summary>
  ''' Recorded by every public handler before any other work; DoSync reads it only for BasicSync
  ''' events, where the source alone decides the direction.
  ''' </summary>
  Private Enum EventSource
    Outlook = 0
    Database = 1
  End Enum

  ''' <summary>
  ''' Direction chosen by DoSync for one half (person or company) of a contact; Unknown leaves that
  ''' half untouched, and the Del values blank the named side's fields instead of copying.
  ''' </summary>
  Private Enum SyncMode
    Unknown = 0
    ToDatabase = 1
    ToOutlook = 2
    DelDatabase = 3
    DelOutlook = 4
  End Enum

  ''' <summary>
  ''' Result row of Get_DistributionFolders: one configured distribution Outlook folder plus how
  ''' many Table_zVERTEILER links tie the contact to it; ToString returns the path so a list of
  ''' these displays readably.
  ''' </summary>
  Private Class clsDistributionFolder
    Private _FolderID As String = String.Empty
    Public Property FolderID() As String
      Get
        Return _FolderID
      End Get
      Set(ByVal value As String)
        _FolderID = value
      End Set
    End Property

    Private _FolderPath As String = String.Empty
    Public Property FolderPath() As String
      Get
        Return _FolderPath
      End Get
      Set(ByVal value As String)
        _FolderPath = value
      End Set
    End Property

    ''' <summary>
    ''' Count of link rows that name the contact directly; Get_DistributionFolders stores 0 for a
    ''' company that is only linked through its persons, and the Db_ handlers sync a folder only
    ''' when this is above 0.
    ''' </summary>
    Private _DirectMatches As Integer = 0
    Public Property DirectMatches() As Integer
      Get
        Return _DirectMatches
      End Get
      Set(ByVal value As Integer)
        _DirectMatches = value
      End Set
    End Property

    Public Sub New(ByVal ID As String, ByVal Path As String, ByVal Matches As Integer)
      Me.FolderID = ID
      Me.FolderPath = Path
      Me.DirectMatches = Matches
    End Sub

    Public Overrides Function ToString() As String
      Return Me.FolderPath
    End Function
  End Class

#Region "local variables"
  ''' <summary>
  ''' Settings of the folder last passed to Check_Folder, read by key string throughout;
  ''' Check_Folder replaces it on every call and never leaves it Nothing, so it must run before any
  ''' other method indexes it.
  ''' </summary>
  Public objFolderSettings As clsFolderSettings = Nothing
  ''' <summary>
  ''' Current Outlook side of the pair; OL_GetItem replaces it with a new instance on every call,
  ''' and the distribution loops set it to Nothing between folders.
  ''' </summary>
  Private objContact_OL As clsContact_OL = Nothing
  ''' <summary>
  ''' Current database side of the pair; cRM_GetItem replaces it with a new instance on every call,
  ''' while several callers reuse an existing one instead of reloading.
  ''' </summary>
  Private objContact_cRM As clsContact_cRM = Nothing
  ''' <summary>
  ''' Backing field of OL_DefaultFolder, but Check_Folder overwrites it with whatever folder it just
  ''' checked, so it holds the last checked folder rather than only the default contact folder.
  ''' </summary>
  Private objDefaultFolder As Outlook.MAPIFolder = Nothing
  ''' <summary>
  ''' Shared reader created with the instance from objConnector.objDb; Db_ItemToSync closes it after
  ''' each query so the next query can reuse it, and Dispose closes it again.
  ''' </summary>
  Private objDbReader As New clsSQL_Reader(objConnector.objDb, 0)
  ''' <summary>
  ''' Filled by Check_Folder from GetEmpRelValue for the company table and exposed through UserID_C;
  ''' stays empty until a folder passes Check_Folder.
  ''' </summary>
  Private strUserID_C As String = String.Empty
  Private strUserID_P As String = String.Empty
  ''' <summary>
  ''' Column lists of the person and company tables, refreshed by Check_Folder through ListFields
  ''' for each enabled folder.
  ''' </summary>
  Private strFieldInfo_C() As String
  Private strFieldInfo_P() As String
  Private enumActionType As EventActionType
  Private enumEventSource As EventSource
  ''' <summary>
  ''' Set to True when the user cancels a record selection dialog in Db_FindPerson or
  ''' Db_FindCompany; DoSync then skips all copying, and OL_Updated stops falling back to OL_New.
  ''' </summary>
  Private bolAbort As Boolean = False
  ''' <summary>
  ''' While True, GetConfirmation returns without asking; cRM_GetItem sets it when a search returned
  ''' a SID and clears it whenever loading fails.
  ''' </summary>
  Private bolIsConfirmed As Boolean = False
  ''' <summary>
  ''' Gate for DoSync's copy and save steps, set by GetConfirmation or directly by DoSync when no
  ''' question is needed.
  ''' </summary>
  Private bolSaveContact As Boolean = True
  ''' <summary>
  ''' True after the user answered No in GetConfirmation; the handlers then report success so a
  ''' refused save is not treated as a failed event.
  ''' </summary>
  Private bolDenied As Boolean = False
#End Region

#Region "event functions"
  ''' <summary>
  ''' Handles a newly created Outlook item: when the folder is enabled and writable, the matching
  ''' database record is located or, because AcceptEmptyContact is True, an empty one is accepted so
  ''' DoSync can create it. Afterwards, in distribution mode, a Table_zVERTEILER link row is
  ''' inserted. Returns True when there is nothing to do.
  ''' </summary>
  Public Function OL_New(EntryID As String, FolderID As String, ActionType As Integer) As Boolean
    Dim bolSuccess As Boolean = False

    objLogger.Write("New Outlook contact detected", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    Me.enumEventSource = clsSyncContacts.EventSource.Outlook
    Me.enumActionType = CType(ActionType, EventActionType)

    ' Check_Folder must come first because it loads objFolderSettings for this folder; a disabled
    ' folder or a nonzero cRMReadOnly setting skips everything and lands in the Else that returns
    ' True.
    If Me.Check_Folder(FolderID) AndAlso CDbl(Val(Me.objFolderSettings("cRMReadOnly"))) = 0 Then
      If Me.OL_GetItem(EntryID, FolderID, "", True) Then
        ' Items that OL_ItemToSync rejects still count as success, so the event is not retried.
        If Me.OL_ItemToSync Then
          ' Called without table or SID, so cRM_GetItem resolves the SID from the SIDs stored on
          ' the Outlook item or, failing that, by searching (which may show a selection dialog).
          If Me.cRM_GetItem(, , True) Then
            bolSuccess = Me.DoSync(EventSource:="Outlook")
          End If
        Else
          bolSuccess = True
        End If

        ' Linking to a distribution list needs a database contact that already has a main SID,
        ' which after a new-record sync means the save in DoSync assigned one.
        If objContact_cRM IsNot Nothing AndAlso objContact_cRM.SID_Main.Length > 0 Then
          Dim strDFolderID As String = objFolderSettings("Distribution").Trim
          ' Only in cRMSyncMode 5 with a non-empty Distribution setting; the setting value is then
          ' turned into an SQL literal typed for the zVERT_RECID_Vert column.
          If Val(objFolderSettings("cRMSyncMode")) = 5 AndAlso strDFolderID.Length > 0 Then
            strDFolderID = objConnector.objDb.GetSQLValue(strDFolderID, objConnector.Settings.Table_zVERTEILER, objConnector.Settings.zVERT_RECID_Vert)
            Dim strUserName As String = String.Empty
            With objConnector.Settings
              ' The current user name is formatted once as an SQL literal for the ErfUser column
              ' and reused for both the creator and last-changed columns.
              strUserName = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, .Table_zVERTEILER, .zVERT_ErfUser)
            End With
            ' The comparison with the text "NULL" on the next branch is how the code tells whether
            ' the contact has a person SID.
            Dim strPerson As String = objConnector.objDb.GetSQLGUID(objContact_cRM.SID_Person)
            Dim strCompany As String = objConnector.objDb.GetSQLGUID(objContact_cRM.SID_Company)
            Dim strSQL As String = String.Empty
            With objConnector.Settings
              ' With a person SID the existence check is keyed on person plus distribution ID,
              ' otherwise on company plus distribution ID; the IF NOT EXISTS guard keeps repeated
              ' events from inserting duplicate links. Both branches insert the same columns, with
              ' a new row ID and the current date.
              If strPerson.ToUpper <> "NULL" Then
                strSQL = "IF NOT EXISTS(SELECT * FROM [dbo].[" & .Table_zVERTEILER & "] WHERE ([" & .zVERT_SID_Pers & "] = " & strPerson & ") AND " & _
                         "([" & .zVERT_RECID_Vert & "] = " & strDFolderID & "))" & vbNewLine & _
                         " INSERT INTO [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
                         "           ([" & .zVERT_SID_Pers & "]" & vbNewLine & _
                         "           ,[" & .zVERT_SID_Firma & "]" & vbNewLine & _
                         "           ,[" & .zVERT_RECID_Vert & "]" & vbNewLine & _
                         "           ,[" & .zVERT_SID & "]" & vbNewLine & _
                         "           ,[" & .zVERT_ErfDat & "]" & vbNewLine & _
                         "           ,[" & .zVERT_ErfUser & "]" & vbNewLine & _
                         "           ,[" & .zVERT_LastDat & "]" & vbNewLine & _
                         "           ,[" & .zVERT_LastUser & "])" & vbNewLine & _
                         "     VALUES (" & strPerson & vbNewLine & _
                         "           ," & strCompany & vbNewLine & _
                         "           ," & strDFolderID & vbNewLine & _
                         "           ,newid()" & vbNewLine & _
                         "           ,getdate()" & vbNewLine & _
                         "           ," & strUserName & vbNewLine & _
                         "           ,getdate()" & vbNewLine & _
                         "           ," & strUserName & ")"
              Else
                strSQL = "IF NOT EXISTS(SELECT * FROM [dbo].[" & .Table_zVERTEILER & "] WHERE ([" & .zVERT_SID_Firma & "] = " & strCompany & ") AND " & _
                         "([" & .zVERT_RECID_Vert & "] = " & strDFolderID & "))" & vbNewLine & _
                         " INSERT INTO [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
                         "           ([" & .zVERT_SID_Pers & "]" & vbNewLine & _
                         "           ,[" & .zVERT_SID_Firma & "]" & vbNewLine & _
                         "           ,[" & .zVERT_RECID_Vert & "]" & vbNewLine & _
                         "           ,[" & .zVERT_SID & "]" & vbNewLine & _
                         "           ,[" & .zVERT_ErfDat & "]" & vbNewLine & _
                         "           ,[" & .zVERT_ErfUser & "]" & vbNewLine & _
                         "           ,[" & .zVERT_LastDat & "]" & vbNewLine & _
                         "           ,[" & .zVERT_LastUser & "])" & vbNewLine & _
                         "     VALUES (" & strPerson & vbNewLine & _
                         "           ," & strCompany & vbNewLine & _
                         "           ," & strDFolderID & vbNewLine & _
                         "           ,newid()" & vbNewLine & _
                         "           ,getdate()" & vbNewLine & _
                         "           ," & strUserName & vbNewLine & _
                         "           ,getdate()" & vbNewLine & _
                         "           ," & strUserName & ")"
              End If

              ' Execute_Command is evaluated first, so the insert always runs; ANDing with the
              ' earlier result keeps a failed sync reported as failed even when the insert works.
              bolSuccess = objConnector.objDb.Execute_Command(strSQL) AndAlso bolSuccess
            End With
          End If
        End If
      End If
    Else
      bolSuccess = True
    End If

    ' A refusal by the user is reported as success.
    If Me.bolDenied Then bolSuccess = True
    Return bolSuccess
  End Function

  ''' <summary>
  ''' Handles a changed Outlook item. When the item has been taken out of category-based sync, it is
  ''' unlinked: its subscription rows for the current user are deleted and its stored SIDs cleared.
  ''' Otherwise, if the item should be synced, it is matched and synced, or handed to OL_New when no
  ''' database record exists yet.
  ''' </summary>
  Public Function OL_Updated(EntryID As String, FolderID As String, ActionType As Integer) As Boolean
    Dim bolSuccess As Boolean = False

    objLogger.Write("Outlook contact change detected", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    Me.enumEventSource = clsSyncContacts.EventSource.Outlook
    Me.enumActionType = CType(ActionType, EventActionType)

    If Me.Check_Folder(FolderID) AndAlso CDbl(Val(Me.objFolderSettings("cRMReadOnly"))) = 0 Then
      If Me.OL_GetItem(EntryID, FolderID, "", True) Then
        ' Unlinking applies only when IsDumped is set, the folder's SyncMode is 3 and
        ' Has_cRMCategory is False.
        If objContact_OL.IsDumped AndAlso CInt(Val(objFolderSettings("SyncMode"))) = 3 AndAlso Not objContact_OL.Has_cRMCategory Then
          Dim strSID As String = objContact_OL.SID_Main
          Dim strSIDName As String = String.Empty
          With objContact_OL
            ' The key column follows whichever stored SID equals SID_Main; if neither matches,
            ' strSIDName stays empty, no delete runs, but the SIDs are still cleared below.
            If .SID_Main = .SID_Person Then
              strSIDName = "RECID_PERSONEN"
            ElseIf .SID_Main = .SID_Company Then
              strSIDName = strABOS_SID_Firma
            End If

            If strSID.Length > 0 AndAlso strSIDName.Length > 0 Then
              ' Deletes only rows of the current user (CRMUSERNAME), leaving other users'
              ' subscriptions to the same record untouched.
              Dim strSQL As String = "DELETE " & _
                                     " FROM [" & strTABLE_ABOS & "] " & _
                                     "WHERE ([" & strSIDName & "] = " & objConnector.objDb.GetSQLValue(strSID, strTABLE_ABOS, strSIDName) & ") " & _
                                     "  AND ([CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME") & ")"

              objConnector.objDb.Execute_Command(strSQL)
            End If

            ' Clearing both SIDs and saving removes the link on the Outlook side, so later events
            ' no longer find a database record through this item.
            .SID_Company = ""
            .SID_Person = ""
            .Save()
          End With

          bolSuccess = True
        ElseIf Me.OL_ItemToSync Then
          ' AcceptEmptyContact is False here, so a missing database record is a failure that leads
          ' to the OL_New fallback instead of an empty sync.
          If Me.cRM_GetItem(, , False) Then
            bolSuccess = Me.DoSync(EventSource:="Outlook")
          Else
            ' After a cancelled selection dialog the fallback is skipped and bolSuccess stays
            ' False.
            If Not bolAbort Then
              ' The action type is remapped before re-entry: 2 becomes EntryAdded and any other
              ' value passes through unchanged. OL_New repeats Check_Folder and OL_GetItem,
              ' replacing the current state.
              bolSuccess = Me.OL_New(EntryID, FolderID, CInt(IIf(ActionType = 2, EventActionType.EntryAdded, ActionType)))
            End If
          End If
        Else
          bolSuccess = True
        End If
      Else
        ' A missing Outlook item is treated as success only when this folder has a Distribution
        ' setting.
        bolSuccess = (Me.objFolderSettings("Distribution").Trim.Length > 0)
      End If
    Else
      bolSuccess = True
    End If

    If Me.bolDenied Then bolSuccess = True
    Return bolSuccess
  End Function

  ''' <summary>
  ''' Handles a deleted Outlook item. Because the item is gone, the caller passes its SID instead of
  ''' an EntryID and only the database side is loaded. In distribution mode, after the user
  ''' confirms, the distribution links are removed; otherwise DoSync runs the deletion.
  ''' </summary>
  Public Function OL_Deleted(SID As String, FolderID As String, ActionType As Integer) As Boolean
    Dim bolSuccess As Boolean = False

    Me.enumEventSource = clsSyncContacts.EventSource.Outlook
    Me.enumActionType = CType(ActionType, EventActionType)

    If Me.Check_Folder(FolderID) AndAlso CDbl(Val(Me.objFolderSettings("cRMReadOnly"))) = 0 Then
      ' An empty table name makes cRM_GetItem try the person table first and then the company
      ' table.
      If Me.cRM_GetItem(, SID) Then
        Dim strDFolderID As String = objFolderSettings("Distribution").Trim
        If Val(objFolderSettings("cRMSyncMode")) = 5 AndAlso strDFolderID.Length > 0 Then
          ' Answering No leaves bolSuccess False.
          If MyMsgBox(GetCultureString("000415"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GetCultureString("000416")) = DialogResult.Yes Then
            ' The same SID literal is matched against both the person and the company column, so
            ' links that name the record either way are removed from this distribution.
            strDFolderID = objConnector.objDb.GetSQLGUID(strDFolderID)
            SID = objConnector.objDb.GetSQLGUID(SID)
            Dim strSQL As String = String.Empty
            With objConnector.Settings
              strSQL = "DELETE" & vbNewLine & _
                       "  FROM [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
                       " WHERE ([" & .zVERT_RECID_Vert & "] = " & strDFolderID & ")" & vbNewLine & _
                       "   AND (([" & .zVERT_SID_Pers & "] = " & SID & ")" & vbNewLine & _
                       "    OR ([" & .zVERT_SID_Firma & "] = " & SID & "))"

              bolSuccess = objConnector.objDb.Execute_Command(strSQL)
            End With
          End If
        Else
          ' objContact_OL is not reloaded here; DoSync picks DelDatabase for both halves when it
          ' has no Outlook item with an EntryID and the action is EntryDeleted.
          bolSuccess = Me.DoSync(EventSource:="Outlook")
        End If
      Else
        ' A record that is not in the database needs no deletion and counts as success.
        bolSuccess = True
      End If
    Else
      bolSuccess = True
    End If

    Return bolSuccess
  End Function

  ''' <summary>
  ''' Handles a new database record in two phases. First, for each distribution folder linked to the
  ''' record, an Outlook item is created or updated and, for companies, dependent contacts are
  ''' refreshed. Second, the default contact folder is synced when Db_ItemToSync says the record
  ''' belongs to this user. Ownername is not read.
  ''' </summary>
  Public Function Db_New(SID As String, TableName As String, Ownername As String, ActionType As Integer) As Boolean
    Dim bolSuccess As Boolean = False
    ' Set when at least one distribution folder was synced; it only suppresses the "doesn't
    ' belong" log message in phase two.
    Dim bolDistributionsOnly As Boolean = False

    Me.enumEventSource = clsSyncContacts.EventSource.Database
    Me.enumActionType = CType(ActionType, EventActionType)

    Try
      ' The distribution phase runs only when both distribution table names are configured.
      If objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso _
         objConnector.Settings.Table_zVERTEILER.Length > 0 Then
        Dim bolIsFail As Boolean = False
        Dim lstDistributionFolders As List(Of clsDistributionFolder) = Me.Get_DistributionFolders(SID, TableName)
        If lstDistributionFolders.Count > 0 Then
          For Each distObj As clsDistributionFolder In lstDistributionFolders
            ' Folders whose links are only indirect (DirectMatches 0) or that fail Check_Folder
            ' are not synced, though the company refresh below still runs for them.
            If distObj.DirectMatches > 0 AndAlso Me.Check_Folder(distObj.FolderID) Then
              ' The database contact is loaded only when the field is empty, so one load serves
              ' every folder in the loop.
              If Me.objContact_cRM Is Nothing Then Me.cRM_GetItem(TableName, SID)
              If Me.objContact_cRM IsNot Nothing Then
                ' With no EntryID the item is looked up by SID in that folder; AcceptEmptyContact
                ' True lets an empty new item through so DoSync can fill it.
                Me.OL_GetItem("", distObj.FolderID, SID, True, True)
                If Me.DoSync(EventSource:="Database") Then
                  bolDistributionsOnly = True
                Else
                  bolIsFail = True
                End If
                ' Dropped so the next folder loads its own Outlook item instead of syncing this
                ' one again.
                Me.objContact_OL = Nothing
              Else
                objLogger.Write("New record with SID '" & SID & "' not found in database for distribution sync", _
                                  UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                                  System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                  System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                  System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              End If
            End If

            ' Runs once per listed folder, so for a company with several distribution folders the
            ' assigned contacts are refreshed once per folder.
            If TableName = objConnector.Settings.Table_FIRMEN Then
              If Me.objContact_cRM Is Nothing Then Me.cRM_GetItem(TableName, SID)
              objLogger.Write("Data of company with SID '" & SID & "' updated for all assigend contact persons in distribution folder '" & distObj.FolderPath & "'", _
                              UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              Me.OL_UpdateCompanyAssignments(Source:="cRM")
            End If
          Next

          ' If no distribution folders were found, bolSuccess stays False until phase two sets it.
          bolSuccess = Not bolIsFail
        End If
      End If
    Catch ex As Exception
      objLogger.Write(ex, "Distribution-sync: ", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    Finally
      ' Check_Folder left a distribution folder in objDefaultFolder; clearing it makes
      ' OL_DefaultFolder fetch the real default contact folder for phase two.
      Me.objDefaultFolder = Nothing
    End Try

    Try
      ' The default folder is then run through Check_Folder, which reloads objFolderSettings for
      ' it and stores it back in objDefaultFolder.
      If Me.OL_DefaultFolder IsNot Nothing Then
        If Me.Check_Folder(Me.OL_DefaultFolder.EntryID) Then
          If Me.objContact_cRM Is Nothing Then Me.cRM_GetItem(TableName, SID)
          If Me.objContact_cRM IsNot Nothing Then
            ' Db_ItemToSync decides from this folder's cRMSyncMode whether the record belongs in
            ' the user's default folder.
            If Me.Db_ItemToSync(TableName, SID) Then
              ' Empty EntryID and FolderID with AllowDistribution False look up the item by SID
              ' outside distribution folders; AcceptEmptyContact True allows a new Outlook item.
              Me.OL_GetItem("", "", SID, False, True)
              ' Overwrites the phase-one result, so the return value reflects the default-folder
              ' sync.
              bolSuccess = Me.DoSync(EventSource:="Database")
            Else
              ' A company rejected by Db_ItemToSync gets no Outlook item of its own, but contacts
              ' referencing it are still refreshed.
              If TableName.ToUpper = objConnector.Settings.Table_FIRMEN.ToUpper Then
                 objLogger.Write("Data of company with SID '" & SID & "' updated for all assigend contact persons", _
                              UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Me.OL_UpdateCompanyAssignments(Source:="cRM")
                bolSuccess = True
              Else
                bolSuccess = True
                If Not bolDistributionsOnly Then
                  objLogger.Write("New record with SID '" & SID & "' doesn't belong to current Outlook user", _
                                  UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                  System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                  System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                  System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
              End If
            End If
          Else
            objLogger.Write("New record with SID '" & SID & "' not found in database", _
                            UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                            System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                            System.Reflection.MethodBase.GetCurrentMethod.Name, _
                            System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          End If

          ' A refusal by the user still counts as success.
          If Me.bolDenied Then bolSuccess = True
        Else
          ' A default folder that is not enabled for sync is not an error.
          bolSuccess = True
        End If
      Else
        bolSuccess = True
      End If
    Catch ex As Exception
      ' Exceptions are logged, and bolSuccess keeps whatever value it had when the exception was
      ' thrown.
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    Return bolSuccess
  End Function

  ''' <summary>
  ''' Handles a changed database record. Existing Outlook items in linked distribution folders are
  ''' re-synced first, then the item found by SID outside distribution folders. When no such item
  ''' exists, the event is treated as new through Db_New.
  ''' </summary>
  Public Function Db_Updated(SID As String, TableName As String, Ownername As String, ActionType As Integer) As Boolean
    Dim bolSuccess As Boolean = False

    Me.enumEventSource = clsSyncContacts.EventSource.Database
    Me.enumActionType = CType(ActionType, EventActionType)

    If objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso _
       objConnector.Settings.Table_zVERTEILER.Length > 0 Then
      Dim bolIsFail As Boolean = False
      Dim lstDistributionFolders As List(Of clsDistributionFolder) = Me.Get_DistributionFolders(SID, TableName)
      If lstDistributionFolders.Count > 0 Then
        For Each distObj As clsDistributionFolder In lstDistributionFolders
          ' AcceptEmptyContact is not passed, so only existing items are updated; here OL_GetItem
          ' runs before Check_Folder, unlike in Db_New.
          If distObj.DirectMatches > 0 AndAlso Me.OL_GetItem("", distObj.FolderID, SID, True, True) Then
            If Me.Check_Folder(distObj.FolderID) Then
              ' The database contact is reloaded for every folder, so each DoSync compares against
              ' fresh data.
              If Me.cRM_GetItem(TableName, SID) Then
                If Not Me.DoSync(EventSource:="Database") Then bolIsFail = True
              End If
            End If

            ' Cleared so the default-folder lookup below starts without a distribution item.
            Me.objContact_OL = Nothing
          End If
        Next

        bolSuccess = Not bolIsFail
      End If
    End If

    Try
      ' An empty FolderID leaves clsContact_OL.Load to find the item by SID alone; the item's own
      ' Folder_ID is then checked.
      If Me.OL_GetItem("", "", SID, False) Then
        ' OL_DefaultFolder may still return a folder stored by an earlier Check_Folder call, since
        ' objDefaultFolder is not cleared here; only Nothing stops the sync.
        If Me.OL_DefaultFolder IsNot Nothing Then
          If Me.Check_Folder(Me.objContact_OL.Folder_ID) Then
            ' The contact loaded during the distribution phase is reused when present.
            If Me.objContact_cRM Is Nothing Then Me.cRM_GetItem(TableName, SID)
            If Me.objContact_cRM IsNot Nothing Then
              bolSuccess = Me.DoSync(EventSource:="Database")
            Else
              objLogger.Write("Updated record with SID '" & SID & "' not found in database", _
                              UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If

            If Me.bolDenied Then bolSuccess = True
          Else
            bolSuccess = True
          End If
        Else
          bolSuccess = True
        End If
      Else
        ' No Outlook item carries this SID, so the record is handled as new; Db_New runs the
        ' distribution phase again.
        bolSuccess = Me.Db_New(SID, TableName, Ownername, ActionType)
      End If
    Catch ex As Exception
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    Return bolSuccess
  End Function

  ''' <summary>
  ''' Handles a deleted database record. Outlook items in linked distribution folders are deleted
  ''' directly first. Then, unless only the distribution link was deleted, the item found by SID is
  ''' deleted or synced according to the action type.
  ''' </summary>
  Public Function Db_Deleted(SID As String, TableName As String, ActionType As Integer, OwnerName As String) As Boolean
    Dim bolSuccess As Boolean = False

    Me.enumEventSource = clsSyncContacts.EventSource.Database
    Me.enumActionType = CType(ActionType, EventActionType)

    If objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso _
       objConnector.Settings.Table_zVERTEILER.Length > 0 Then
      Dim bolIsFail As Boolean = False
      Dim lstDistributionFolders As List(Of clsDistributionFolder) = Me.Get_DistributionFolders(SID, TableName)
      If lstDistributionFolders.Count > 0 Then
        For Each distObj As clsDistributionFolder In lstDistributionFolders
          If distObj.DirectMatches > 0 Then
            ' Only existing items are looked up (AcceptEmptyContact False), and DeleteDirect
            ' removes them without DoSync.
            If Me.OL_GetItem("", distObj.FolderID, SID, True) Then
              If Not Me.objContact_OL.DeleteDirect Then bolIsFail = True
            End If

            Me.objContact_OL = Nothing
          End If
        Next

        bolSuccess = Not bolIsFail
      End If
    End If

    ' A DistributionDeleted event affects only distribution folders, so the non-distribution item
    ' is left alone.
    If Me.enumActionType <> EventActionType.DistributionDeleted Then
      If Me.OL_GetItem("", "", SID, False) Then
        Select Case Me.enumActionType
          ' A deleted record removes the Outlook item outright.
          Case EventActionType.EntryDeleted
            bolSuccess = Me.objContact_OL.DeleteDirect()

          ' A removed subscription deletes the item only when it belonged to the current user
          ' (compared case-insensitively); otherwise bolSuccess keeps the distribution-phase
          ' value.
          Case EventActionType.AboDeleted
            If OwnerName.ToUpper = objConnector.Current_cRMUser_Name.ToUpper Then
              bolSuccess = Me.objContact_OL.DeleteDirect()
            End If

          Case Else
            ' objContact_cRM is not reloaded in this method, so DoSync works with whatever
            ' database contact the field holds.
            bolSuccess = Me.DoSync(EventSource:="Database")
        End Select
      Else
        ' A missing Outlook item means there is nothing to delete, which counts as success.
        bolSuccess = True
        objLogger.Write("Outlook item not found", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                        System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                        System.Reflection.MethodBase.GetCurrentMethod.Name, _
                        System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      End If
    End If

    Return bolSuccess
  End Function
#End Region

#Region "internal properties"
  ''' <summary>
  ''' Fetches the default contact folder lazily, but returns whatever objDefaultFolder holds, which
  ''' may be the folder most recently passed to Check_Folder.
  ''' </summary>
  Public ReadOnly Property OL_DefaultFolder() As Outlook.MAPIFolder
    Get
      If Me.objDefaultFolder Is Nothing Then
        Me.objDefaultFolder = GetDefaultFolder("Contact")
      End If

      Return Me.objDefaultFolder
    End Get
  End Property

  ''' <summary>
  ''' Value read by Check_Folder for the person table; empty until a folder has passed Check_Folder.
  ''' </summary>
  Public ReadOnly Property UserID_P() As String
    Get
      Return Me.strUserID_P
    End Get
  End Property

  Public ReadOnly Property UserID_C() As String
    Get
      Return Me.strUserID_C
    End Get
  End Property
#End Region

#Region "private methods"
#Region "general sync"
  ''' <summary>
  ''' Decides bolSaveContact at most once while bolIsConfirmed is True; an early return keeps the
  ''' previous bolSaveContact. A question is asked only for items without IsDumped in folders with
  ''' Mode 2, for events other than UserRequest and BasicSync. A No answer also sets bolDenied.
  ''' </summary>
  Private Sub GetConfirmation()
    If Me.bolIsConfirmed Then Return

    If Me.objContact_OL IsNot Nothing Then
      If Not Me.objContact_OL.IsDumped AndAlso CDbl(Val(Me.objFolderSettings("Mode"))) = 2 AndAlso _
         Me.enumActionType <> EventActionType.UserRequest AndAlso Me.enumActionType <> EventActionType.BasicSync Then
        ' The @name and @folder placeholders of the localized text are replaced with the item's
        ' display name and folder name.
        Dim strMessage As String = GetCultureString("000418").Replace("@name", Me.objContact_OL.DisplayName).Replace("@folder", Me.objContact_OL.Folder_Name)
        Me.bolSaveContact = (MyMsgBox(strMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, GetCultureString("000417")) = DialogResult.Yes)
        Me.bolDenied = Not Me.bolSaveContact
      Else
        Me.bolSaveContact = True
      End If
    Else
      ' Without an Outlook item there is nothing to save from, so saving is refused.
      Me.bolSaveContact = False
    End If

    Me.bolIsConfirmed = True
  End Sub

  ''' <summary>
  ''' Prefers the database contact's company SID and falls back to the SID stored on the Outlook
  ''' item, giving an empty string when neither is set.
  ''' </summary>
  Private Function GetCompanySID() As String
    Dim strCompanySID As String = String.Empty

    If Me.objContact_cRM IsNot Nothing Then strCompanySID = Me.objContact_cRM.SID_Company
    If strCompanySID.Length = 0 AndAlso Me.objContact_OL IsNot Nothing Then strCompanySID = Me.objContact_OL.SID_Company

    Return strCompanySID
  End Function

  ''' <summary>
  ''' Central sync step working on objContact_OL and objContact_cRM as the callers left them. It
  ''' chooses a SyncMode for each half, asks for confirmation when Outlook data would overwrite the
  ''' database, copies or clears fields, and copies categories. It then saves the database contact,
  ''' saves the Outlook item with its result text and SIDs, and finally pushes company changes to
  ''' other Outlook contacts that reference the company.
  ''' </summary>
  Private Function DoSync(ByVal EventSource As String) As Boolean
    Dim bolSuccess As Boolean = False
    ' Sentinel text: only "no action" skips the Outlook save and company propagation below.
    Dim strSaveResult As String = "no action"
    Dim enumSyncModePerson As SyncMode = SyncMode.Unknown
    Dim enumSyncModeCompany As SyncMode = SyncMode.Unknown
    Dim enumCompanyMode As OL_CompanyMode = OL_CompanyMode.OLCM_Default
    Dim strCompanySID As String = String.Empty
    Dim boldoSave As Boolean = False
    ' Read before the Try, which relies on Check_Folder having left objFolderSettings non-Nothing.
    Dim enumCategoryMode As CategoryTarget = CType(Val(Me.objFolderSettings("CategoryMode")), CategoryTarget)

    Try
      If Not Me.bolAbort Then
        ' A basic sync skips timestamp comparison: every half present on the source side is copied
        ' to the other side.
        If Me.enumActionType = EventActionType.BasicSync Then
          If Me.enumEventSource = clsSyncContacts.EventSource.Outlook Then
            If Me.objContact_OL.Has_Person Then enumSyncModePerson = SyncMode.ToDatabase
            If Me.objContact_OL.Has_Company Then enumSyncModeCompany = SyncMode.ToDatabase
          ElseIf Me.enumEventSource = clsSyncContacts.EventSource.Database Then
            If Me.objContact_cRM.Has_Person Then enumSyncModePerson = SyncMode.ToOutlook
            If Me.objContact_cRM.Has_Company Then enumSyncModeCompany = SyncMode.ToOutlook
          End If
        ElseIf Me.objContact_OL IsNot Nothing AndAlso Me.objContact_OL.EntryID.Length > 0 Then
          If Me.objContact_cRM IsNot Nothing AndAlso Me.objContact_cRM.SID_Main.Length > 0 Then
            objLogger.Write("Comparing contact '" & Me.objContact_OL.DisplayName & _
                            "' (OL from " & _
                            Me.objContact_OL.LastModified.ToString("dd.MM.yyyy HH:mm:ss:fff") & _
                            " / cRM person from " & Me.objContact_cRM.Person_LastModified.ToString("dd.MM.yyyy HH:mm:ss:fff") & _
                            ", cRM company from " & Me.objContact_cRM.Company_LastModified.ToString("dd.MM.yyyy HH:mm:ss:fff") & ")", _
                            UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                            System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                            System.Reflection.MethodBase.GetCurrentMethod.Name, _
                            System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            ' Person half: the newer side wins and ties go to Outlook because the test is strictly
            ' greater. For example, Outlook changed at 10:05 against a database person changed at
            ' 10:00 gives ToDatabase, while equal times give ToOutlook. A person existing on only
            ' one side is either created on the other side or cleared, depending on which side is
            ' newer.
            If Me.objContact_OL.Has_Person Then
              If Me.objContact_cRM.Has_Person Then
                If Me.objContact_OL.LastModified > Me.objContact_cRM.Person_LastModified Then
                  enumSyncModePerson = SyncMode.ToDatabase
                Else
                  enumSyncModePerson = SyncMode.ToOutlook
                End If
              Else
                ' With no database person, the Outlook time is compared against the company
                ' timestamp: newer creates the person in the database, older clears the person
                ' fields in Outlook.
                If Me.objContact_OL.LastModified > Me.objContact_cRM.Company_LastModified Then
                  enumSyncModePerson = SyncMode.ToDatabase
                Else
                  enumSyncModePerson = SyncMode.DelOutlook
                End If
              End If
            ElseIf Me.objContact_cRM.Has_Person Then
              If Me.objContact_OL.LastModified > Me.objContact_cRM.Person_LastModified Then
                enumSyncModePerson = SyncMode.DelDatabase
              Else
                enumSyncModePerson = SyncMode.ToOutlook
              End If
            End If

            ' When the person flows to Outlook and the two sides store different company SIDs, the
            ' database assignment wins regardless of timestamps. For example, an item storing
            ' company A whose database person now points to B takes B's company data; an empty
            ' database company clears the item's company fields.
            If enumSyncModePerson = SyncMode.ToOutlook AndAlso _
               Me.objContact_cRM.SID_Company <> Me.objContact_OL.SID_Company Then
              If Me.objContact_cRM.SID_Company.Length > 0 Then
                enumSyncModeCompany = SyncMode.ToOutlook
              Else
                enumSyncModeCompany = SyncMode.DelOutlook
              End If
            ElseIf Me.objContact_OL.Has_Company Then
              If Me.objContact_cRM.Has_Company Then
                If Me.objContact_OL.LastModified > Me.objContact_cRM.Company_LastModified Then
                  enumSyncModeCompany = SyncMode.ToDatabase
                Else
                  enumSyncModeCompany = SyncMode.ToOutlook
                End If
              Else
                If Me.objContact_OL.LastModified > Me.objContact_cRM.Company_LastModified Then
                  enumSyncModeCompany = SyncMode.ToDatabase
                Else
                  enumSyncModeCompany = SyncMode.DelOutlook
                End If
              End If
            ElseIf Me.objContact_cRM.Has_Company Then
              If Me.objContact_OL.LastModified > Me.objContact_cRM.Company_LastModified Then
                enumSyncModeCompany = SyncMode.DelDatabase
              Else
                enumSyncModeCompany = SyncMode.ToOutlook
              End If
            End If
          ElseIf Me.enumActionType = EventActionType.EntryDeleted Then
            enumSyncModePerson = SyncMode.DelOutlook
            enumSyncModeCompany = SyncMode.DelOutlook
          Else
            enumSyncModePerson = SyncMode.ToDatabase
            enumSyncModeCompany = SyncMode.ToDatabase
          End If
        ElseIf Me.objContact_cRM.SID_Main.Length > 0 Then
          If Me.enumActionType = EventActionType.EntryDeleted Then
            enumSyncModePerson = SyncMode.DelDatabase
            enumSyncModeCompany = SyncMode.DelDatabase
          Else
            enumSyncModePerson = SyncMode.ToOutlook
            enumSyncModeCompany = SyncMode.ToOutlook
          End If
        End If

        objLogger.Write("Event source = " & EventSource & ", detected sync mode for person = " & enumSyncModePerson.ToString & _
                        ", detected sync mode for company = " & enumSyncModeCompany.ToString,
                        UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                        System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                        System.Reflection.MethodBase.GetCurrentMethod.Name, _
                        System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        ' Only Outlook events that would write into the database need confirmation; all other
        ' combinations save without asking.
        If EventSource = "Outlook" AndAlso (enumSyncModePerson = SyncMode.ToDatabase OrElse enumSyncModeCompany = SyncMode.ToDatabase) Then
          Me.GetConfirmation()
        Else
          Me.bolSaveContact = True
        End If

        If Me.bolSaveContact Then
          ' Taken before any copying, so it holds the company SID from before a possible
          ' reassignment through Db_FindCompany; the propagation at the end uses this value.
          strCompanySID = Me.GetCompanySID()

          Select Case enumSyncModePerson
            ' Blanks the person fields of the database contact only when it has a person; the
            ' write happens later through HasChanges and Save.
            Case SyncMode.DelDatabase
              If Me.objContact_cRM.Has_Person Then
                With Me.objContact_cRM
                  .Salutation = ""
                  .Title = ""
                  .Grade = ""
                  .FirstName = ""
                  .LastName = ""
                  .NameSuffix = ""
                  .JobTitle = ""
                  .Department = ""
                  .Profession = ""
                  .Birthday = New Date(4501, 1, 1)
                  .Anniversary = New Date(4501, 1, 1)
                  .Picture = ""
                  .Language = ""
                  .HomeAddressStreet = ""
                  .HomeAddressPostOfficeBox = ""
                  .HomeAddressPostalCode = ""
                  .HomeAddressCity = ""
                  .HomeAddressState = ""
                  .HomeAddressCountry = ""
                  .OtherAddressStreet = ""
                  .OtherAddressPostOfficeBox = ""
                  .OtherAddressPostalCode = ""
                  .OtherAddressCity = ""
                  .OtherAddressState = ""
                  .OtherAddressCountry = ""
                  .BusinessPhone_P = ""
                  .BusinessFax_P = ""
                  .MainPhone_P = ""
                  .MobileTelephoneNumber = ""
                  .CarTelephoneNumber = ""
                  .RadioTelephoneNumber = ""
                  .HomeTelephoneNumber = ""
                  .HomeFaxNumber = ""
                  .EmailAddress_P = ""
                  .Webpage_P = ""
                  .Notes_P = ""
                  .Assistant = ""
                  .AssistantPhone = ""
                  .Categories_P = ""
                  .UserField1 = ""
                  .UserField2 = ""
                  .UserField3 = ""
                  .UserField4 = ""
                End With
              End If

            ' Mirrors the database branch on the Outlook item, which has a single Categories field
            ' instead of Categories_P.
            Case SyncMode.DelOutlook
              If Me.objContact_OL.Has_Person Then
                With Me.objContact_OL
                  .Salutation = ""
                  .Title = ""
                  .Grade = ""
                  .FirstName = ""
                  .LastName = ""
                  .NameSuffix = ""
                  .JobTitle = ""
                  .Department = ""
                  .Profession = ""
                  .Birthday = New Date(4501, 1, 1)
                  .Anniversary = New Date(4501, 1, 1)
                  .Picture = ""
                  .Language = ""
                  .HomeAddressStreet = ""
                  .HomeAddressPostOfficeBox = ""
                  .HomeAddressPostalCode = ""
                  .HomeAddressCity = ""
                  .HomeAddressState = ""
                  .HomeAddressCountry = ""
                  .OtherAddressStreet = ""
                  .OtherAddressPostOfficeBox = ""
                  .OtherAddressPostalCode = ""
                  .OtherAddressCity = ""
                  .OtherAddressState = ""
                  .OtherAddressCountry = ""
                  .BusinessPhone_P = ""
                  .BusinessFax_P = ""
                  .MainPhone_P = ""
                  .MobileTelephoneNumber = ""
                  .CarTelephoneNumber = ""
                  .RadioTelephoneNumber = ""
                  .HomeTelephoneNumber = ""
                  .HomeFaxNumber = ""
                  .EmailAddress_P = ""
                  .Webpage_P = ""
                  .Notes_P = ""
                  .Assistant = ""
                  .AssistantPhone = ""
                  .Categories = ""
                  .UserField1 = ""
                  .UserField2 = ""
                  .UserField3 = ""
                  .UserField4 = ""
                End With
              End If

            ' Person fields are copied one to one; categories are not copied here but in the
            ' category block below, which honours the folder's category settings.
            Case SyncMode.ToDatabase
              With Me.objContact_cRM
                .Salutation = Me.objContact_OL.Salutation
                .Title = Me.objContact_OL.Title
                .Grade = Me.objContact_OL.Grade
                .FirstName = Me.objContact_OL.FirstName
                .LastName = Me.objContact_OL.LastName
                .NameSuffix = Me.objContact_OL.NameSuffix
                .JobTitle = Me.objContact_OL.JobTitle
                .Department = Me.objContact_OL.Department
                .Profession = Me.objContact_OL.Profession
                .Birthday = Me.objContact_OL.Birthday
                .Anniversary = Me.objContact_OL.Anniversary
                .Picture = Me.objContact_OL.Picture
                .Language = Me.objContact_OL.Language
                .HomeAddressStreet = Me.objContact_OL.HomeAddressStreet
                .HomeAddressPostOfficeBox = Me.objContact_OL.HomeAddressPostOfficeBox
                .HomeAddressPostalCode = Me.objContact_OL.HomeAddressPostalCode
                .HomeAddressCity = Me.objContact_OL.HomeAddressCity
                .HomeAddressState = Me.objContact_OL.HomeAddressState
                .HomeAddressCountry = Me.objContact_OL.HomeAddressCountry
                .OtherAddressStreet = Me.objContact_OL.OtherAddressStreet
                .OtherAddressPostOfficeBox = Me.objContact_OL.OtherAddressPostOfficeBox
                .OtherAddressPostalCode = Me.objContact_OL.OtherAddressPostalCode
                .OtherAddressCity = Me.objContact_OL.OtherAddressCity
                .OtherAddressState = Me.objContact_OL.OtherAddressState
                .OtherAddressCountry = Me.objContact_OL.OtherAddressCountry
                .MainPhone_P = Me.objContact_OL.MainPhone_P
                .MobileTelephoneNumber = Me.objContact_OL.MobileTelephoneNumber
                .CarTelephoneNumber = Me.objContact_OL.CarTelephoneNumber
                .RadioTelephoneNumber = Me.objContact_OL.RadioTelephoneNumber
                .HomeTelephoneNumber = Me.objContact_OL.HomeTelephoneNumber
                .HomeFaxNumber = Me.objContact_OL.HomeFaxNumber
                .BusinessPhone_P = Me.objContact_OL.BusinessPhone_P
                .BusinessFax_P = Me.objContact_OL.BusinessFax_P
                .EmailAddress_P = Me.objContact_OL.EmailAddress_P
                .Webpage_P = Me.objContact_OL.Webpage_P
                .Notes_P = Me.objContact_OL.Notes_P
                .Assistant = Me.objContact_OL.Assistant
                .AssistantPhone = Me.objContact_OL.AssistantPhone
                .UserField1 = Me.objContact_OL.UserField1
                .UserField2 = Me.objContact_OL.UserField2
                .UserField3 = Me.objContact_OL.UserField3
                .UserField4 = Me.objContact_OL.UserField4
              End With

            ' Reverse copy of the same fields; the Outlook item records them and saves only if
            ' HasChanges reports a difference.
            Case SyncMode.ToOutlook
              With Me.objContact_OL
                .Salutation = Me.objContact_cRM.Salutation
                .Title = Me.objContact_cRM.Title
                .Grade = Me.objContact_cRM.Grade
                .FirstName = Me.objContact_cRM.FirstName
                .LastName = Me.objContact_cRM.LastName
                .NameSuffix = Me.objContact_cRM.NameSuffix
                .JobTitle = Me.objContact_cRM.JobTitle
                .Department = Me.objContact_cRM.Department
                .Profession = Me.objContact_cRM.Profession
                .Birthday = Me.objContact_cRM.Birthday
                .Anniversary = Me.objContact_cRM.Anniversary
                .Picture = Me.objContact_cRM.Picture
                .Language = Me.objContact_cRM.Language
                .HomeAddressStreet = Me.objContact_cRM.HomeAddressStreet
                .HomeAddressPostOfficeBox = Me.objContact_cRM.HomeAddressPostOfficeBox
                .HomeAddressPostalCode = Me.objContact_cRM.HomeAddressPostalCode
                .HomeAddressCity = Me.objContact_cRM.HomeAddressCity
                .HomeAddressState = Me.objContact_cRM.HomeAddressState
                .HomeAddressCountry = Me.objContact_cRM.HomeAddressCountry
                .OtherAddressStreet = Me.objContact_cRM.OtherAddressStreet
                .OtherAddressPostOfficeBox = Me.objContact_cRM.OtherAddressPostOfficeBox
                .OtherAddressPostalCode = Me.objContact_cRM.OtherAddressPostalCode
                .OtherAddressCity = Me.objContact_cRM.OtherAddressCity
                .OtherAddressState = Me.objContact_cRM.OtherAddressState
                .OtherAddressCountry = Me.objContact_cRM.OtherAddressCountry
                .MainPhone_P = Me.objContact_cRM.MainPhone_P
                .MobileTelephoneNumber = Me.objContact_cRM.MobileTelephoneNumber
                .CarTelephoneNumber = Me.objContact_cRM.CarTelephoneNumber
                .RadioTelephoneNumber = Me.objContact_cRM.RadioTelephoneNumber
                .HomeTelephoneNumber = Me.objContact_cRM.HomeTelephoneNumber
                .HomeFaxNumber = Me.objContact_cRM.HomeFaxNumber
                .BusinessPhone_P = Me.objContact_cRM.BusinessPhone_P
                .BusinessFax_P = Me.objContact_cRM.BusinessFax_P
                .Webpage_P = Me.objContact_cRM.Webpage_P
                .Notes_P = Me.objContact_cRM.Notes_P
                .Assistant = Me.objContact_cRM.Assistant
                .AssistantPhone = Me.objContact_cRM.AssistantPhone
                .UserField1 = Me.objContact_cRM.UserField1
                .UserField2 = Me.objContact_cRM.UserField2
                .UserField3 = Me.objContact_cRM.UserField3
                .UserField4 = Me.objContact_cRM.UserField4
                .EmailAddress_P = Me.objContact_cRM.EmailAddress_P
              End With


          End Select

          Select Case enumSyncModeCompany
            ' Blanks the company fields of the database contact only when it has a company.
            Case SyncMode.DelDatabase
              If Me.objContact_cRM.Has_Company Then
                With Me.objContact_cRM
                  .CompanyName = ""
                  .BusinessAddressStreet = ""
                  .BusinessAddressPostOfficeBox = ""
                  .BusinessAddressPostalCode = ""
                  .BusinessAddressCity = ""
                  .BusinessAddressState = ""
                  .BusinessAddressCountry = ""
                  .BusinessPhone_C = ""
                  .Business2TelephoneNumber = ""
                  .BusinessFax_C = ""
                  .EmailAddress_C = ""
                  .Webpage_C = ""
                  .Notes_C = ""
                  .Categories_C = ""
                End With
              End If

            ' Blanks the company fields on the Outlook item; its Categories field is cleared too,
            ' because Outlook keeps one category list for both halves.
            Case SyncMode.DelOutlook
              If Me.objContact_OL.Has_Company Then
                With Me.objContact_OL
                  .CompanyName = ""
                  .BusinessAddressStreet = ""
                  .BusinessAddressPostOfficeBox = ""
                  .BusinessAddressPostalCode = ""
                  .BusinessAddressCity = ""
                  .BusinessAddressState = ""
                  .BusinessAddressCountry = ""
                  .BusinessPhone_C = ""
                  .Business2TelephoneNumber = ""
                  .BusinessFax_C = ""
                  .EmailAddress_C = ""
                  .Webpage_C = ""
                  .Notes_C = ""
                  .Categories = ""
                End With
              End If

            ' A differing non-empty company name on a person with company, in a writable folder,
            ' is ambiguous. Yes means the person moved to another company: Db_FindCompany searches
            ' by the new Outlook name and stores its SID, which is empty if nothing is chosen. No
            ' means the company was renamed, which forces propagation at the end.
            Case SyncMode.ToDatabase
              If Me.objContact_OL.EntryType = ContactEntryType.PersonWithCompany _
                AndAlso Me.objContact_cRM.CompanyName <> Me.objContact_OL.CompanyName _
                AndAlso CDbl(Val(Me.objFolderSettings("cRMReadOnly"))) = 0 _
                AndAlso Me.objContact_OL.CompanyName.Length > 0 _
                AndAlso Me.objContact_cRM.CompanyName.Length > 0 Then
                Dim strMessage As String = GetCultureString("000419").Replace("@oldname", Me.objContact_cRM.CompanyName).Replace("@newname", Me.objContact_OL.CompanyName)
                If MyMsgBox(strMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, GetCultureString("000417")) = DialogResult.Yes Then
                  enumCompanyMode = OL_CompanyMode.OLCM_AssignmentChanged
                  Me.objContact_cRM.SID_Company = Me.Db_FindCompany
                Else
                  enumCompanyMode = OL_CompanyMode.OLCM_NameChanged
                End If
              End If
              ' The company fields are copied in every case, after any reassignment, so they land
              ' on the newly chosen company.
              With Me.objContact_cRM
                .CompanyName = Me.objContact_OL.CompanyName
                .BusinessAddressStreet = Me.objContact_OL.BusinessAddressStreet
                .BusinessAddressPostOfficeBox = Me.objContact_OL.BusinessAddressPostOfficeBox
                .BusinessAddressPostalCode = Me.objContact_OL.BusinessAddressPostalCode
                .BusinessAddressCity = Me.objContact_OL.BusinessAddressCity
                .BusinessAddressState = Me.objContact_OL.BusinessAddressState
                .BusinessAddressCountry = Me.objContact_OL.BusinessAddressCountry
                .BusinessPhone_C = Me.objContact_OL.BusinessPhone_C
                .Business2TelephoneNumber = Me.objContact_OL.Business2TelephoneNumber
                .BusinessFax_C = Me.objContact_OL.BusinessFax_C
                .EmailAddress_C = Me.objContact_OL.EmailAddress_C
                .Webpage_C = Me.objContact_OL.Webpage_C
                .Notes_C = Me.objContact_OL.Notes_C
              End With

            ' Reverse copy of the company fields into the Outlook item.
            Case SyncMode.ToOutlook
              With Me.objContact_OL
                .CompanyName = Me.objContact_cRM.CompanyName
                .BusinessAddressStreet = Me.objContact_cRM.BusinessAddressStreet
                .BusinessAddressPostOfficeBox = Me.objContact_cRM.BusinessAddressPostOfficeBox
                .BusinessAddressPostalCode = Me.objContact_cRM.BusinessAddressPostalCode
                .BusinessAddressCity = Me.objContact_cRM.BusinessAddressCity
                .BusinessAddressState = Me.objContact_cRM.BusinessAddressState
                .BusinessAddressCountry = Me.objContact_cRM.BusinessAddressCountry
                .BusinessPhone_C = Me.objContact_cRM.BusinessPhone_C
                .BusinessFax_C = Me.objContact_cRM.BusinessFax_C
                .EmailAddress_C = Me.objContact_cRM.EmailAddress_C
                .Business2TelephoneNumber = Me.objContact_cRM.Business2TelephoneNumber
                .Webpage_C = Me.objContact_cRM.Webpage_C
                .Notes_C = Me.objContact_cRM.Notes_C
              End With

          End Select

          ' Categories are synced only when UseCategories is nonzero; CategoryMode picks whether
          ' the person, the company or both database fields hold them.
          If Val(Me.objFolderSettings("UseCategories")) <> 0 Then
            Select Case enumCategoryMode
              Case CategoryTarget.Person
                Select Case enumSyncModePerson
                  Case SyncMode.ToDatabase
                    If Me.objContact_cRM.Has_Person Then Me.objContact_cRM.Categories_P = Me.objContact_OL.Categories

                  Case SyncMode.ToOutlook
                    If Me.objContact_cRM.Has_Person Then Me.objContact_OL.Categories = Me.objContact_cRM.Categories_P

                End Select

              Case CategoryTarget.Company
                Select Case enumSyncModeCompany
                  Case SyncMode.ToDatabase
                    If Me.objContact_cRM.Has_Company Then Me.objContact_cRM.Categories_C = Me.objContact_OL.Categories

                  Case SyncMode.ToOutlook
                    If Me.objContact_cRM.Has_Company Then Me.objContact_OL.Categories = Me.objContact_cRM.Categories_C

                End Select

              ' In Both mode, a person going to the database writes the Outlook categories to both
              ' database fields. A person going to Outlook takes the person's categories, falling
              ' back to the company's. Without a person direction, the company direction decides.
              Case CategoryTarget.Both
                Select Case enumSyncModePerson
                  Case SyncMode.ToDatabase
                    If Me.objContact_cRM.Has_Person Then Me.objContact_cRM.Categories_P = Me.objContact_OL.Categories
                    If Me.objContact_cRM.Has_Company Then Me.objContact_cRM.Categories_C = Me.objContact_OL.Categories

                  Case SyncMode.ToOutlook
                    If Me.objContact_cRM.Has_Person Then
                      Me.objContact_OL.Categories = Me.objContact_cRM.Categories_P
                    ElseIf Me.objContact_cRM.Has_Company Then
                      Me.objContact_OL.Categories = Me.objContact_cRM.Categories_C
                    End If

                  Case Else
                    Select Case enumSyncModeCompany
                      Case SyncMode.ToDatabase
                        If Me.objContact_cRM.Has_Company Then Me.objContact_cRM.Categories_C = Me.objContact_OL.Categories

                      Case SyncMode.ToOutlook
                        If Me.objContact_cRM.Has_Company Then Me.objContact_OL.Categories = Me.objContact_cRM.Categories_C

                    End Select

                End Select
            End Select
          End If

          ' The database contact is saved first so that, on success, its SIDs can be written to
          ' the Outlook item below.
          With Me.objContact_cRM
            If Me.objContact_cRM IsNot Nothing Then
              If .HasChanges Then
                boldoSave = True
                objLogger.Write("Saving cRM contact due to changes", _
                                UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                bolSuccess = .Save()
                If Not bolSuccess Then
                  strSaveResult = GetCultureString("000398")
                End If
              Else
                bolSuccess = True
              End If
            Else
              bolSuccess = True
            End If

            ' Whatever was set above, strSaveResult ends as one of two localized texts chosen by
            ' bolSuccess; the failure text is compared again at the end of the method.
            strSaveResult = CStr(IIf(bolSuccess, GetCultureString("000397"), GetCultureString("000398")))
          End With
        Else
          ' Saving was refused or not needed: a refusal gets a localized text that is still
          ' written to the item, and anything else stays "no action", which skips the rest.
          strSaveResult = CStr(IIf(Me.bolDenied, GetCultureString("000399"), "no action"))
          bolSuccess = True
        End If
      Else
        ' After a cancelled dialog, bolSuccess stays False while the result text is still written
        ' to the Outlook item below.
        strSaveResult = GetCultureString("000399")
      End If

      If strSaveResult <> "no action" Then
        With Me.objContact_OL
          If Me.objContact_OL IsNot Nothing Then
            ' The item is saved when its data changed or its stored SyncResult differs from the
            ' new text, so the status shown on the item stays current even without data changes.
            If .HasChanges OrElse .SyncResult <> strSaveResult Then
              boldoSave = True
              If .HasChanges Then
                objLogger.Write("Saving Outlook contact due to changes", _
                                UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              Else
                objLogger.Write("Saving Outlook contact due to state update", _
                                UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              End If

              .SyncResult = strSaveResult
              ' SIDs are written back only after a successful database save; a half cleared in
              ' Outlook loses its SID, which unlinks it.
              If bolSuccess AndAlso Me.objContact_cRM IsNot Nothing Then
                If enumSyncModePerson = SyncMode.DelOutlook Then
                  .SID_Person = ""
                Else
                  .SID_Person = Me.objContact_cRM.SID_Person
                End If

                If enumSyncModeCompany = SyncMode.DelOutlook Then
                  .SID_Company = ""
                Else
                  .SID_Company = Me.objContact_cRM.SID_Company
                End If
              End If

              ' A failed Outlook save makes the whole sync fail even when the database save
              ' worked.
              If Not .Save Then bolSuccess = False
              ' A result message is shown only for a sync the user started from Outlook.
              If EventSource = "Outlook" AndAlso Me.enumActionType = EventActionType.UserRequest Then
                MyMsgBox(GetCultureString("000420").Replace("@name", CStr(IsNullOrNothing(.DisplayName, ""))).Replace("@folder", CStr(IsNullOrNothing(.Folder_Name, ""))).Replace("@success", CStr(IIf(bolSuccess, GetCultureString("000403"), GetCultureString("000404")))), _
                         MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000417"))
              End If
            End If
          Else
            bolSuccess = True
          End If
        End With

        ' Updates other Outlook contacts linked to the original company SID, unless the company
        ' subscription was removed. Deleting the company from Outlook strips its data from those
        ' contacts. Otherwise changes on either side, or a confirmed rename, push the company data
        ' out, taken from Outlook when the company went to the database and from the database
        ' otherwise.
        If bolSuccess AndAlso strCompanySID.Length > 0 Then
          If Not Me.objContact_cRM.CompanyAboDeleted Then
            If Me.enumActionType = EventActionType.EntryDeleted AndAlso enumSyncModeCompany = SyncMode.DelOutlook Then
              OL_RemoveCompanyAssignments(strCompanySID)
            ElseIf Me.objContact_cRM.HasCompanyChanges OrElse Me.objContact_OL.HasCompanyChanges OrElse enumCompanyMode = OL_CompanyMode.OLCM_NameChanged Then
              OL_UpdateCompanyAssignments(Source:=CStr(IIf(enumSyncModeCompany = SyncMode.ToDatabase, "OL", "cRM")))
            End If
          End If
        End If
      Else
        bolSuccess = True
      End If

      ' Catches a failed database save even when the Outlook save succeeded.
      If strSaveResult = GetCultureString("000398") Then bolSuccess = False
      If bolSuccess AndAlso Not boldoSave Then
        objLogger.Write("Nothing to synchronize", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                        System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                        System.Reflection.MethodBase.GetCurrentMethod.Name, _
                        System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      End If
    Catch ex As Exception
      ' Exceptions are logged, and bolSuccess keeps the value it had when the exception was
      ' thrown.
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    objLogger.Write("Contact sync complete", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    Return bolSuccess
  End Function
#End Region

#Region "cRM operations"
  ''' <summary>
  ''' Decides, from the folder's cRMSyncMode, whether a database record belongs in the user's
  ''' default Outlook folder. Mode 2 accepts persons and accepts a company only when no person
  ''' references it (or when no company column is configured). Mode 4 accepts a record only when the
  ''' current user has a row for it in strTABLE_ABOS. Any other mode returns False.
  ''' </summary>
  Private Function Db_ItemToSync(ByVal Tablename As String, ByVal SID As String) As Boolean
    Dim strSQL As String = String.Empty
    Dim bolSuccess As Boolean = False

    Try
      Select Case CInt(Val(objFolderSettings("cRMSyncMode")))
        Case 2
          If Tablename.ToUpper = objConnector.Settings.Table_PERSONEN.ToUpper AndAlso _
             Tablename.ToUpper <> objConnector.Settings.Table_FIRMEN.ToUpper Then
            bolSuccess = True
          ElseIf objConnector.Settings.PERS_SID_Firma.Length > 0 Then
            ' Counts the persons whose company column holds this SID.
            strSQL = "SELECT COUNT(*) FROM [" & objConnector.Settings.Table_PERSONEN.ToUpper & "] " & _
                     "WHERE ([" & objConnector.Settings.PERS_SID_Firma & "] = " & _
                     objConnector.objDb.GetSQLValue(SID, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma) & ")"
            objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleRow)

            With objDbReader
              If .ResultSet IsNot Nothing AndAlso .ResultSet.HasRows Then
                If .ResultSet.Read Then
                  ' For example, a company with three persons gives a count of 3 and therefore
                  ' False, while a company with no persons gives True; a NULL count is read as 0.
                  bolSuccess = (Val(CStr(IsNullOrNothing(.ResultSet.Item(0), "0")).Trim) = 0)
                End If
              End If
            End With

            ' The reader is closed so the shared objDbReader can run the next query.
            objDbReader.Close()
          Else
            bolSuccess = True
          End If

        Case 4
          Try
            ' The key column depends on the table: the company column strABOS_SID_Firma for the
            ' company table, RECID_PERSONEN for everything else.
            strSQL = "SELECT [SID] FROM [" & strTABLE_ABOS & "] WHERE ([" & IIf(Tablename.ToUpper = objConnector.Settings.Table_FIRMEN.ToUpper, strABOS_SID_Firma, "RECID_PERSONEN") & "] = " & _
                     objConnector.objDb.GetSQLValue(SID, strTABLE_ABOS, CStr(IIf(Tablename.ToUpper = objConnector.Settings.Table_FIRMEN.ToUpper, strABOS_SID_Firma, "RECID_PERSONEN"))) & _
                     ") AND ([CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME") & ")"
            objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleRow)

            With objDbReader
              If .ResultSet IsNot Nothing AndAlso .ResultSet.HasRows Then
                If .ResultSet.Read Then
                  ' Any non-empty SID in the first row means the current user has this record, so
                  ' it is synced.
                  bolSuccess = CStr(IsNullOrNothing(.ResultSet.Item(0), "")).Trim.Length > 0
                End If
              End If
            End With

            objDbReader.Close()
          Catch exS As SqlClient.SqlException
            objLogger.Write(exS, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          Catch ex As Exception
            objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          End Try

      End Select
    Catch ex As Exception
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    Return bolSuccess
  End Function

  ''' <summary>
  ''' Loads objContact_cRM, which is replaced with a new instance at the start of every call whether
  ''' or not loading succeeds. Without a SID, the SID is taken from the Outlook item's stored person
  ''' SID, then its company SID, then SID_Main, and finally from a search. The table is chosen with
  ''' the SID when it is not given. AcceptEmptyContact turns a miss into success unless the user
  ''' cancelled.
  ''' </summary>
  Private Function cRM_GetItem(Optional ByVal Tablename As String = "", Optional ByVal SID As String = "", Optional ByVal AcceptEmptyContact As Boolean = False) As Boolean
    Dim bolSuccess As Boolean = False
    Dim strField As String = String.Empty

    Try
      Me.objContact_cRM = New clsContact_cRM(Me)
      If Me.objContact_cRM IsNot Nothing Then
        If SID.Length = 0 AndAlso Me.objContact_OL IsNot Nothing Then
          With Me.objContact_OL
            ' The stored person SID takes priority, so a person with a company loads as the person
            ' record.
            If .SID_Person.Length > 0 Then
              If Tablename.Length = 0 Then
                Tablename = objConnector.Settings.Table_PERSONEN
                strField = objConnector.Settings.PERS_SID
              End If

              SID = .SID_Person
            ElseIf .SID_Company.Length > 0 Then
              If Tablename.Length = 0 Then
                Tablename = objConnector.Settings.Table_FIRMEN.ToString
                strField = objConnector.Settings.FIRM_SID.ToString
              End If

              SID = .SID_Company
            End If

            If SID.Length = 0 Then SID = .SID_Main
            ' With no stored SID at all, the database is searched, first for a person and then for
            ' a company; a SID picked in the search also counts as confirmation, so
            ' GetConfirmation does not ask again.
            If SID.Length = 0 Then
              If .Has_Person Then
                SID = Me.Db_FindPerson
                Me.bolIsConfirmed = (SID.Trim.Length > 0)
              End If

              If SID.Length = 0 AndAlso .Has_Company Then
                SID = Me.Db_FindCompany
                Me.bolIsConfirmed = (SID.Trim.Length > 0)
              End If
            End If
          End With
        End If

        If SID.Length > 0 Then
          ' A SID with no known table, such as SID_Main or a caller's SID, is tried against the
          ' person table first and then the company table.
          If Tablename.Length = 0 Then
            Tablename = objConnector.Settings.Table_PERSONEN
            strField = objConnector.Settings.PERS_SID
            If Not Me.objContact_cRM.Load(Tablename, strField, SID) Then
              Tablename = objConnector.Settings.Table_FIRMEN.ToString
              strField = objConnector.Settings.FIRM_SID.ToString
              bolSuccess = Me.objContact_cRM.Load(Tablename, strField, SID)
            Else
              bolSuccess = True
            End If
          Else
            ' A given table is mapped to its SID column; any other table name leaves strField
            ' empty, and nothing is loaded.
            If strField.Length = 0 Then
              Select Case Tablename.ToUpper
                Case objConnector.Settings.Table_PERSONEN.ToUpper
                  strField = objConnector.Settings.PERS_SID
                Case objConnector.Settings.Table_FIRMEN.ToString.ToUpper
                  strField = objConnector.Settings.FIRM_SID.ToString
              End Select
            End If

            If strField.Length > 0 Then
              bolSuccess = Me.objContact_cRM.Load(Tablename, strField, SID)
            End If
          End If
        End If

        ' An empty contact is accepted so callers like OL_New can create a new database record,
        ' but never after a cancelled dialog.
        If Not Me.bolAbort AndAlso Not bolSuccess Then
          If AcceptEmptyContact Then bolSuccess = True
        End If
      End If
    Catch ex As Exception
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    ' A failed load clears the confirmation so a later save asks the user again.
    If Not bolSuccess Then
      Me.bolIsConfirmed = False
      objLogger.Write("Failed to load cRM contact object", _
                      UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End If

    Return bolSuccess
  End Function

  ''' <summary>
  ''' Finds the database company for the current Outlook item. Two queries are built on the same
  ''' rights-filtered base: strAllSQL lists every visible company and strSQL narrows it by name and
  ''' optional address and mail filters. frmSelectcRMRecord picks the result automatically or
  ''' through a dialog. Returns the chosen SID or an empty string; cancelling the dialog sets
  ''' bolAbort.
  ''' </summary>
  Private Function Db_FindCompany() As String
    Dim strSQL As String = String.Empty
    Dim strAllSQL As String = String.Empty
    Dim strWTag As String = " WHERE "
    Dim strFields As String = String.Empty
    Dim strFirmName As String = String.Empty
    Dim strCompanySID As String = String.Empty
    Dim intCount As Integer = 0

    strFields = "f.[" & objConnector.Settings.FIRM_SID & "], f.[" & objConnector.Settings.FIRM_Firma1 & "]"
    ' The database name is the configured name columns joined with spaces and trimmed. For
    ' example, "Alpha", NULL and "Ltd" become RTRIM("Alpha" + " " + "") = "Alpha", then
    ' RTRIM("Alpha" + " " + "Ltd") = "Alpha Ltd", which is compared with the trimmed Outlook
    ' company name.
    strFirmName = "IsNULL(f.[" & objConnector.Settings.FIRM_Firma1 & "], '')"
    If objConnector.Settings.FIRM_Firma2.ToString.Length > 0 Then
      strFields &= ", f.[" & objConnector.Settings.FIRM_Firma2 & "]"
      strFirmName = "RTRIM(" & strFirmName & " + ' ' + IsNULL(f.[" & objConnector.Settings.FIRM_Firma2 & "], ''))"
    End If
    If objConnector.Settings.FIRM_Firma3.ToString.Length > 0 Then
      strFields &= ", f.[" & objConnector.Settings.FIRM_Firma3 & "]"
      strFirmName = "RTRIM(" & strFirmName & " + ' ' + IsNULL(f.[" & objConnector.Settings.FIRM_Firma3 & "], ''))"
    End If
    strFirmName = "LTRIM(" & strFirmName & ")"

    strAllSQL = "SELECT @FIELDS" & vbNewLine & _
                "  FROM [" & objConnector.Settings.Table_FIRMEN & "] f"
    ' Setting 2 keeps only companies whose SID appears in the rights function's result; setting 3
    ' excludes them, which already opens a WHERE, so later conditions must start with AND.
    Select Case objConnector.Settings.Db_RightsFunction
      Case 2
        strAllSQL &= vbNewLine & "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_FIRMEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name) & ", 'OLC')) r ON r.[SID] = f.[" & objConnector.Settings.FIRM_SID & "]"

      Case 3
        strAllSQL &= vbNewLine & " WHERE (f.[" & objConnector.Settings.FIRM_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_FIRMEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name) & ", 'OLC')))"
        strWTag = "   AND "
    End Select

    strSQL = strAllSQL
    ' The company name is embedded as a quoted literal with single quotes doubled.
    strSQL = strSQL & vbNewLine & _
             strWTag & "(" & strFirmName & " = '" & IsNullOrNothing(Me.objContact_OL.CompanyName, "").ToString.Trim.Replace("'", "''") & "')"

    ' Each configured column adds a filter of the form "equal to the Outlook value or empty in the
    ' database", so a company with no city still matches an item whose city is set. Each such
    ' column is also added to the displayed fields.
    For intCount = 1 To 4
      Select Case intCount
        Case 1
          If IsNullOrNothing(objConnector.Settings.FIRM_PLZ, "").ToString.Length > 0 Then
            strSQL &= vbNewLine & "   AND ((f.[" & objConnector.Settings.FIRM_PLZ & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.BusinessAddressPostalCode, "").ToString.Trim, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_PLZ) & ")" & vbNewLine & _
                            "    OR (IsNULL(f.[" & objConnector.Settings.FIRM_PLZ & "], '') = ''))"
            strFields &= vbNewLine & "     , f.[" & objConnector.Settings.FIRM_PLZ & "]"
          End If

        Case 2
          If objConnector.Settings.FIRM_Ort.Length > 0 Then
            strSQL &= vbNewLine & "   AND ((f.[" & objConnector.Settings.FIRM_Ort & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.BusinessAddressCity, "").ToString.Trim, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Ort) & ")" & vbNewLine & _
                            "    OR (IsNULL(f.[" & objConnector.Settings.FIRM_Ort & "], '') = ''))"
            strFields &= vbNewLine & "     , f.[" & objConnector.Settings.FIRM_Ort & "]"
          End If

        Case 3
          If IsNullOrNothing(objConnector.Settings.FIRM_Strasse, "").ToString.Length > 0 Then
            strSQL &= vbNewLine & "   AND ((f.[" & objConnector.Settings.FIRM_Strasse & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.BusinessAddressStreet, "").ToString.Trim, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Strasse) & ")" & vbNewLine & _
                            "    OR (IsNULL(f.[" & objConnector.Settings.FIRM_Strasse & "], '') = ''))"
            strFields &= vbNewLine & "     , f.[" & objConnector.Settings.FIRM_Strasse & "]"
          End If

        Case 4
          If IsNullOrNothing(objConnector.Settings.FIRM_Mail, "").ToString.Length > 0 Then
            strSQL &= vbNewLine & "   AND ((f.[" & objConnector.Settings.FIRM_Mail & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.EmailAddress_C, "").ToString.Trim, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Mail) & ")" & vbNewLine & _
                            "    OR (IsNULL(f.[" & objConnector.Settings.FIRM_Mail & "], '') = ''))"
            strFields &= vbNewLine & "     , f.[" & objConnector.Settings.FIRM_Mail & "]"
          End If

      End Select
    Next

    ' @FIELDS is filled only after the loop, so both queries show the extra columns added there.
    strSQL = strSQL.Replace("@FIELDS", strFields)
    strAllSQL = strAllSQL.Replace("@FIELDS", strFields)

    objLogger.Write("Company search = " & strSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

    If strSQL.Length > 0 Then
      Dim alHidden As New List(Of String)
      Dim D As New frmSelectcRMRecord
      ' A nonzero AutoContact setting makes LoadData pick a record without showing the dialog, and
      ' the preselected record is taken as is.
      Dim bolUseTelMatch As Boolean = Not Val(objFolderSettings("AutoContact")) = 0
      Dim result As DialogResult

      ' The SID column is hidden in the dialog but is still read from the selected row.
      alHidden.Add(objConnector.Settings.FIRM_SID)
      With D
        .AllowSkip = True
        .SilentMode = True
        .MultiSelect = False
        .LoadData(GetCultureString("000054"), strSQL, strAllSQL, alHidden, GetCultureString("000421"), bolUseTelMatch)
        If .DataFound Then
          If bolUseTelMatch Then
            If .SelectedRecord IsNot Nothing Then
              strCompanySID = .SelectedRecord.Cells(objConnector.Settings.FIRM_SID).Value.ToString
            End If
          Else
            ' After LoadData, None means the user must choose and the dialog is shown modally.
            ' Ignore then gives no company, OK takes the selection and any other result cancels
            ' the sync. An OK already set by LoadData takes the selection directly; other preset
            ' results return an empty SID without aborting.
            result = .DialogResult

            Select Case result
              Case DialogResult.None
                result = objFormsManager.ShowForm(D, True)
                Select Case result
                  Case DialogResult.Ignore

                  Case DialogResult.OK
                    If .SelectedRecord IsNot Nothing Then
                      strCompanySID = .SelectedRecord.Cells(objConnector.Settings.FIRM_SID).Value.ToString
                    End If

                  Case Else
                    Me.bolAbort = True
                End Select

              Case DialogResult.OK
                If .SelectedRecord IsNot Nothing Then
                  strCompanySID = .SelectedRecord.Cells(objConnector.Settings.FIRM_SID).Value.ToString
                End If
            End Select
          End If
        End If

        ' The form is reset and closed on every path, including when no data was found.
        .Reset()
        .Close()
      End With
    End If
    Return strCompanySID
  End Function

  ''' <summary>
  ''' Same search scheme as Db_FindCompany for persons: the Outlook last name must match exactly,
  ''' and first name and mail each match or are empty in the database. Position, department and
  ''' private address columns are only displayed, not filtered. Returns the chosen person SID or an
  ''' empty string, and sets bolAbort on cancel.
  ''' </summary>
  Private Function Db_FindPerson() As String
    Dim strSQL As String = String.Empty
    Dim strAllSQL As String = String.Empty
    Dim strWTag As String = " WHERE "
    Dim strFields As String = String.Empty
    Dim strContactSID As String = String.Empty
    Dim intCount As Integer = 0

    strFields = "p.[" & objConnector.Settings.PERS_SID & "], p.[" & objConnector.Settings.PERS_Name & "]"

    strAllSQL = "SELECT @FIELDS FROM [" & objConnector.Settings.Table_PERSONEN & "] p"
    Select Case objConnector.Settings.Db_RightsFunction
      Case 2
        strAllSQL &= vbNewLine & "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_PERSONEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name) & ", 'OLC')) r ON r.[SID] = p.[" & objConnector.Settings.PERS_SID & "]"

      Case 3
        strAllSQL &= vbNewLine & " WHERE (p.[" & objConnector.Settings.PERS_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_PERSONEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name) & ", 'OLC')))"
        strWTag = "   AND "
    End Select

    strSQL = strAllSQL
    strSQL = strSQL & vbNewLine & _
             strWTag & "(p.[" & objConnector.Settings.PERS_Name & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.LastName, "").ToString.Trim, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Name) & ")"

    ' Cases 1 and 2 add filters; cases 3 to 7 only add display columns that help the user pick the
    ' right person.
    For intCount = 1 To 7
      Select Case intCount
        Case 1
          If objConnector.Settings.PERS_Vorname.ToString.Length > 0 Then
            strSQL &= vbNewLine & "   AND ((p.[" & objConnector.Settings.PERS_Vorname & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.FirstName, "").ToString.Trim, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Vorname) & ")" & vbNewLine & _
                            "    OR (IsNULL(p.[" & objConnector.Settings.PERS_Vorname & "], '') = ''))"
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_Vorname & "]"
          End If

        Case 2
          If objConnector.Settings.PERS_Mail.ToString.Length > 0 Then
            strSQL &= vbNewLine & "   AND ((p.[" & objConnector.Settings.PERS_Mail & "] = " _
                    & objConnector.objDb.GetSQLValue(IsNullOrNothing(Me.objContact_OL.EmailAddress_P, "").ToString.Trim, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Mail) & ")" & vbNewLine & _
                            "    OR (IsNULL(p.[" & objConnector.Settings.PERS_Mail & "], '') = ''))"
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_Mail & "]"
          End If

        Case 3
          If objConnector.Settings.PERS_Position.ToString.Length > 0 Then
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_Position & "]"
          End If

        Case 4
          If objConnector.Settings.PERS_Abteilung.ToString.Length > 0 Then
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_Abteilung & "]"
          End If

        Case 5
          If objConnector.Settings.PERS_PRIV_Strasse.ToString.Length > 0 Then
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_PRIV_Strasse & "]"
          End If

        Case 6
          If objConnector.Settings.PERS_PRIV_PLZ.ToString.Length > 0 Then
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_PRIV_PLZ & "]"
          End If

        Case 7
          If objConnector.Settings.PERS_PRIV_Ort.ToString.Length > 0 Then
            strFields &= vbNewLine & "     , p.[" & objConnector.Settings.PERS_PRIV_Ort & "]"
          End If

      End Select
    Next

    strSQL = strSQL.Replace("@FIELDS", strFields)
    strAllSQL = strAllSQL.Replace("@FIELDS", strFields)

    objLogger.Write("Person search = " & strSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    ' Both queries are logged, which makes wrong matches traceable from the log.
    objLogger.Write("All persons = " & strAllSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

    If strSQL.Length > 0 Then
      Dim alHidden As New List(Of String)
      Dim D As New frmSelectcRMRecord
      Dim bolUseTelMatch As Boolean = Not Val(objFolderSettings("AutoContact")) = 0
      Dim result As DialogResult

      alHidden.Add(objConnector.Settings.PERS_SID)
      With D
        .AllowSkip = True
        .SilentMode = True
        .MultiSelect = False
        .LoadData(GetCultureString("000053"), strSQL, strAllSQL, alHidden, GetCultureString("000422"), bolUseTelMatch)
        If .DataFound Then
          If bolUseTelMatch Then
            If .SelectedRecord IsNot Nothing Then
              strContactSID = .SelectedRecord.Cells(objConnector.Settings.PERS_SID).Value.ToString
              objLogger.Write("Auto-Selected first match with SID = " & strContactSID, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Else
              objLogger.Write("No matching person found", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
          Else
            ' Same handling as in Db_FindCompany, except that every outcome is logged and an
            ' unexpected preset result is logged as a failure without aborting.
            result = .DialogResult

            Select Case result
              Case DialogResult.None
                result = objFormsManager.ShowForm(D, True)
                Select Case result
                  Case DialogResult.OK
                    If .SelectedRecord IsNot Nothing Then
                      strContactSID = .SelectedRecord.Cells(objConnector.Settings.PERS_SID).Value.ToString
                      objLogger.Write("User selected cRM record (A) with SID = " & strContactSID, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    Else
                      objLogger.Write("No matching person found (A)", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If

                  Case DialogResult.Ignore
                    objLogger.Write("No matching person found (B)", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                   System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                   System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                   System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                  Case Else
                    Me.bolAbort = True
                    objLogger.Write("User aborted selection dialog", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Select

              Case DialogResult.OK
                If .SelectedRecord IsNot Nothing Then
                  strContactSID = .SelectedRecord.Cells(objConnector.Settings.PERS_SID).Value.ToString
                  objLogger.Write("User selected cRM record (C) with SID = " & strContactSID, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                  System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                  System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                  System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Else
                  objLogger.Write("No matching person found (C)", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                  System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                  System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                  System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If

              Case Else
                objLogger.Write("Unknown dialog result", UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                                System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Select
          End If
        Else
          objLogger.Write("No matching person found (D)", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        .Reset()
        .Close()
      End With
    End If
    Return strContactSID
  End Function

  ''' <summary>
  ''' Returns the Outlook folder IDs of all distributions that link this SID as a person or a
  ''' company, mapped by GetDistFolderIDs; with no link rows it returns an empty list, never
  ''' Nothing.
  ''' </summary>
  Private Function Contact_DistributionFolderIDs(SID As String) As List(Of String)
    Dim lstFolderIDs As List(Of String) = Nothing
    Dim strSQL As String = String.Empty
    Dim objResults() As Object

    SID = objConnector.objDb.GetSQLGUID(SID)
    With objConnector.Settings
      strSQL = "SELECT [" & .zVERT_RECID_Vert & "]" & vbNewLine & _
               "  FROM [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
               " WHERE ([" & .zVERT_SID_Pers & "] = " & SID & ")" & vbNewLine & _
               "    OR ([" & .zVERT_SID_Firma & "] = " & SID & ")"
    End With

    objResults = objConnector.objDb.GetRecordValues(strSQL)
    If objResults IsNot Nothing AndAlso objResults.Length > 0 Then
      Dim lstIDs As New List(Of String)

      For Each objResult As Object In objResults
        lstIDs.Add(objResult.ToString)
      Next

      lstFolderIDs = objConnector.Settings.GetDistFolderIDs(lstIDs)
    Else
      lstFolderIDs = New List(Of String)
    End If

    Return lstFolderIDs
  End Function
#End Region

#Region "Outlook operations"
  ''' <summary>
  ''' Items with IsDumped set and user-requested syncs always pass; otherwise SyncMode 2 and 5
  ''' accept every item, 3 requires Has_cRMCategory, and any other value rejects the item.
  ''' </summary>
  Private Function OL_ItemToSync() As Boolean
    Dim bolSuccess As Boolean = False

    If Me.objContact_OL.IsDumped OrElse Me.enumActionType = EventActionType.UserRequest Then
      bolSuccess = True
    Else
      Select Case CInt(Val(objFolderSettings("SyncMode")))
        Case 2, 5 ' each contact, selection by distribution
          bolSuccess = True

        Case 3 ' only contacts with cRM category
          bolSuccess = Me.objContact_OL.Has_cRMCategory

      End Select
    End If

    Return bolSuccess
  End Function

  ''' <summary>
  ''' Loads objContact_OL, which is replaced with a new instance on every call. An EntryID takes
  ''' precedence over a SID, and both go through the same Load call. With neither, nothing is loaded
  ''' and the call fails unless AcceptEmptyContact lets an empty item through for creation.
  ''' </summary>
  Private Function OL_GetItem(EntryID As String, FolderID As String, SID As String, AllowDistribution As Boolean, Optional ByVal AcceptEmptyContact As Boolean = False) As Boolean
    Dim bolSuccess As Boolean = False

    Try
      Me.objContact_OL = New clsContact_OL(Me)
      If Me.objContact_OL IsNot Nothing Then
        If EntryID.Length > 0 Then
          bolSuccess = Me.objContact_OL.Load(EntryID, FolderID, AllowDistribution)
        ElseIf SID.Length > 0 Then
          bolSuccess = Me.objContact_OL.Load(SID, FolderID, AllowDistribution)
        End If

        If Not bolSuccess Then
          If AcceptEmptyContact Then bolSuccess = True
        End If
      End If
    Catch ex As Exception
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    ' Also logged when the item is missing by design, for example before Db_Updated falls back to
    ' Db_New.
    If Not bolSuccess Then
      objLogger.Write("Outlook contact not found", UNI_Logger.Log.UNILOG_MSGLEVEL.WARNING, _
                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End If

    Return bolSuccess
  End Function
#End Region

#Region "Distribution functions"
  ''' <summary>
  ''' Prepares per-folder state and reports whether the folder is enabled. The previous settings and
  ''' folder object are dropped, and for a folder known to the configuration the folder object and
  ''' its settings are loaded. When IncludeFolder is nonzero, the user IDs and table field lists are
  ''' refreshed. The folder object and settings stay loaded even when the folder is disabled.
  ''' </summary>
  Private Function Check_Folder(FolderID As String) As Boolean
    Dim bolSuccess As Boolean = False

    Try
      Me.objFolderSettings = Nothing
      If Me.objDefaultFolder IsNot Nothing Then DisposeObject(Me.objDefaultFolder)
      If FolderID.Length > 0 AndAlso objConnector.Settings.OLFolderExists(FolderID) Then
        Me.objDefaultFolder = GetFolderObject(FolderID)
        Me.objFolderSettings = New clsFolderSettings(FolderID)
        If Val(Me.objFolderSettings("IncludeFolder")) <> 0 Then
          bolSuccess = True
          With objConnector.Settings
            Me.strUserID_C = GetEmpRelValue(.Table_FIRMEN, .FIRM_REL_Emp)
            Me.strUserID_P = GetEmpRelValue(.Table_PERSONEN, .PERS_REL_Emp)
          End With

          If objConnector.Settings.Table_PERSONEN.Length > 0 Then strFieldInfo_P = objConnector.objDb.ListFields(objConnector.Settings.Table_PERSONEN)
          If objConnector.Settings.Table_FIRMEN.Length > 0 Then strFieldInfo_C = objConnector.objDb.ListFields(objConnector.Settings.Table_FIRMEN)
        Else
          objLogger.Write("Outlook folder synchronization not activated", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If
      Else
        objLogger.Write("Outlook folder synchronization not configured", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      End If
    Catch ex As Exception
      objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End Try

    ' Guarantees objFolderSettings is never Nothing after this call, so callers can index it even
    ' for unknown folders or after an exception.
    If Me.objFolderSettings Is Nothing Then Me.objFolderSettings = New clsFolderSettings("")
    Return bolSuccess
  End Function

  ''' <summary>
  ''' Lists the configured distribution folders that link the given contact, each with its direct
  ''' link count. For a person, every link counts. For a company, only links without a person count
  ''' as direct; links through persons add the folder with DirectMatches 0. For any other table, and
  ''' only during DistributionDeleted, the folder comes from GetDistributionFolder.
  ''' </summary>
  Private Function Get_DistributionFolders(SID_Contact As String, TableName As String) As List(Of clsDistributionFolder)
    Dim lstFolders As New List(Of clsDistributionFolder)
    Dim dicFolders As Dictionary(Of String, String) = objConnector.Settings.GetOLFolders("Distribution")

    If dicFolders.Count > 0 Then
      SID_Contact = objConnector.objDb.GetSQLGUID(SID_Contact)
      For Each kvp As KeyValuePair(Of String, String) In dicFolders
        Dim strSID As String = kvp.Key
        Dim strPath As String = kvp.Value
        ' Each folder's own settings supply the distribution ID; folders without one are skipped.
        Dim strDFolderID As String = (New clsFolderSettings(strSID))("Distribution")

        If strDFolderID.Length > 0 Then
          Dim strSQL As String = String.Empty
          Dim intNo As Integer
          strDFolderID = objConnector.objDb.GetSQLGUID(strDFolderID)
          With objConnector.Settings
            If TableName = objConnector.Settings.Table_PERSONEN Then
              strSQL = "SELECT COUNT(*)" & vbNewLine & _
                       "  FROM [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
                       " WHERE ([" & .zVERT_RECID_Vert & "] = " & strDFolderID & ")" & vbNewLine & _
                       "   AND ([" & .zVERT_SID_Pers & "] = " & SID_Contact & ")"
              intNo = CInt(objConnector.objDb.GetSingleValue(strSQL, 0))
              objLogger.Write("Person matches = " & intNo.ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

              If intNo > 0 Then lstFolders.Add(New clsDistributionFolder(strSID, strPath, intNo))
            ElseIf TableName = objConnector.Settings.Table_FIRMEN Then
              strSQL = "SELECT COUNT(*)" & vbNewLine & _
                       "  FROM [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
                       " WHERE ([" & .zVERT_RECID_Vert & "] = " & strDFolderID & ")" & vbNewLine & _
                       "   AND ([" & .zVERT_SID_Firma & "] = " & SID_Contact & ")" & vbNewLine & _
                       "   AND ([" & .zVERT_SID_Pers & "] IS NULL)"
              intNo = CInt(objConnector.objDb.GetSingleValue(strSQL, 0))
              objLogger.Write("Company matches = " & intNo.ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

              If intNo > 0 Then
                lstFolders.Add(New clsDistributionFolder(strSID, strPath, intNo))
              Else
                strSQL = "SELECT COUNT(*)" & vbNewLine & _
                         "  FROM [dbo].[" & .Table_zVERTEILER & "]" & vbNewLine & _
                         " WHERE ([" & .zVERT_RECID_Vert & "] = " & strDFolderID & ")" & vbNewLine & _
                         "   AND ([" & .zVERT_SID_Firma & "] = " & SID_Contact & ")"
                ' The folder is listed with 0 matches: the Db_ handlers do not sync an item there,
                ' but Db_New still refreshes the company's contacts in it.
                If objConnector.objDb.GetSingleValue(strSQL, 0) > 0 Then lstFolders.Add(New clsDistributionFolder(strSID, strPath, 0))
              End If
            ElseIf enumActionType = EventActionType.DistributionDeleted Then
              Dim fldDistribution As Outlook.MAPIFolder = GetDistributionFolder(TableName)
              If fldDistribution IsNot Nothing Then lstFolders.Add(New clsDistributionFolder(fldDistribution.EntryID, GetFolderPath(fldDistribution), 1))
            End If

          End With

        End If
      Next
    End If

    Return lstFolders
  End Function

  ''' <summary>
  ''' Address entries without an @ are resolved through objCDO.GetAddressFromList; anything
  ''' containing @ is returned unchanged.
  ''' </summary>
  Private Function GetSMTPAddress(ByVal Address As String) As String
    If Not Address.Contains("@") Then
      Return objCDO.GetAddressFromList(Address)
    Else
      Return Address
    End If
  End Function

  ''' <summary>
  ''' Pushes company data to every Outlook contact in the configured contact folders that references
  ''' the company (cRMSIDA) without being the company item itself (cRMSID). Source "OL" takes the
  ''' values from the Outlook item and "cRM" from the database contact. Only differing fields are
  ''' written, and only changed items are saved.
  ''' </summary>
  Private Sub OL_UpdateCompanyAssignments(ByVal Source As String)
    Dim dicOLFolders As Dictionary(Of String, String) = objConnector.Settings.GetOLFolders("Contact")
    Dim olFolder As Outlook.MAPIFolder
    Dim olItems As Outlook.Items
    Dim olItem As Outlook.ContactItem
    Dim intCount As Integer = 0
    Dim strFilter As String = String.Empty
    Dim bolCompanyChanged As Boolean

    Dim strCompanyName As String = String.Empty
    Dim strCompanyAddress As String = String.Empty
    Dim strCompanyAddressPOBox As String = String.Empty
    Dim strCompanyAddressZip As String = String.Empty
    Dim strCompanyAddressCity As String = String.Empty
    Dim strCompanyAddressState As String = String.Empty
    Dim strCompanyAddressCountry As String = String.Empty
    Dim strCompanyPhone As String = String.Empty
    Dim strCompanyMail As String = String.Empty

    If dicOLFolders.Count > 0 Then
      ' Any other Source leaves every value empty, which would blank those fields on all matching
      ' contacts.
      Select Case Source
        Case "OL"
          With Me.objContact_OL
            strCompanyName = .CompanyName
            strCompanyAddress = .BusinessAddressStreet
            strCompanyAddressPOBox = .BusinessAddressPostOfficeBox
            strCompanyAddressZip = .BusinessAddressPostalCode
            strCompanyAddressCity = .BusinessAddressCity
            strCompanyAddressState = .BusinessAddressState
            strCompanyAddressCountry = .BusinessAddressCountry
            strCompanyPhone = .BusinessPhone_C
            strCompanyMail = .EmailAddress_C
          End With

        Case "cRM"
          With Me.objContact_cRM
            strCompanyName = .CompanyName
            strCompanyAddress = .BusinessAddressStreet
            strCompanyAddressPOBox = .BusinessAddressPostOfficeBox
            strCompanyAddressZip = .BusinessAddressPostalCode
            strCompanyAddressCity = .BusinessAddressCity
            strCompanyAddressState = .BusinessAddressState
            strCompanyAddressCountry = .BusinessAddressCountry
            strCompanyPhone = .BusinessPhone_C
            strCompanyMail = .EmailAddress_C
          End With

      End Select

      For Each kvp As KeyValuePair(Of String, String) In dicOLFolders
        olFolder = GetFolderObject(kvp.Key)
        If olFolder IsNot Nothing Then
          Try
            ' The filter always uses the database contact's company SID, whatever the Source. For
            ' SID S it reads [cRMSIDA]="S" AND [cRMSID]<>"S".
            strFilter = "[cRMSIDA]=""" & Me.objContact_cRM.SID_Company & """ AND [cRMSID]<>""" & Me.objContact_cRM.SID_Company & """"
            olItems = olFolder.Items.Restrict(strFilter)
            If olItems IsNot Nothing AndAlso olItems.Count > 0 Then
              objLogger.Write("Updating contacts in folder '" & olFolder.Name & "'...", UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                              System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                              System.Reflection.MethodBase.GetCurrentMethod.Name, _
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              ' Outlook Items collections are 1-based, hence the loop from 1 to Count.
              For intCount = 1 To olItems.Count
                bolCompanyChanged = False
                olItem = CType(olItems.Item(intCount), Outlook.ContactItem)
                With Me.objContact_cRM
                  Try
                    ' A value equal to the marker "**not used**" skips that field; the same check
                    ' is applied to every field below.
                    If strCompanyName <> "**not used**" Then
                      ' Comparison ignores case, so a difference only in capitalization does not
                      ' cause a save.
                      If CStr(IsNullOrNothing(olItem.CompanyName, "")).ToLower <> strCompanyName.ToLower Then
                        olItem.CompanyName = strCompanyName
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyAddress <> "**not used**" Then
                      If CStr(IsNullOrNothing(olItem.BusinessAddressStreet, "")).ToLower <> strCompanyAddress.ToLower Then
                        olItem.BusinessAddressStreet = strCompanyAddress
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyAddressPOBox <> "**not used**" Then
                      If CStr(IsNullOrNothing(olItem.BusinessAddressPostOfficeBox, "")).ToLower <> strCompanyAddressPOBox.ToLower Then
                        olItem.BusinessAddressPostOfficeBox = strCompanyAddressPOBox
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyAddressZip <> "**not used**" Then
                      If CStr(IsNullOrNothing(olItem.BusinessAddressPostalCode, "")).ToLower <> strCompanyAddressZip.ToLower Then
                        olItem.BusinessAddressPostalCode = strCompanyAddressZip
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyAddressCity <> "**not used**" Then
                      If CStr(IsNullOrNothing(olItem.BusinessAddressCity, "")).ToLower <> strCompanyAddressCity.ToLower Then
                        olItem.BusinessAddressCity = strCompanyAddressCity
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyAddressState <> "**not used**" Then
                      If CStr(IsNullOrNothing(olItem.BusinessAddressState, "")).ToLower <> strCompanyAddressState.ToLower Then
                        olItem.BusinessAddressState = strCompanyAddressState
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyAddressCountry <> "**not used**" Then
                      If CStr(IsNullOrNothing(olItem.BusinessAddressCountry, "")).ToLower <> strCompanyAddressCountry.ToLower Then
                        olItem.BusinessAddressCountry = strCompanyAddressCountry
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyPhone <> "**not used**" Then
                      ' Phone numbers are compared after Normalize_PhoneNumber so formatting
                      ' differences alone do not cause a save; the company phone is written to
                      ' Business2TelephoneNumber.
                      If Normalize_PhoneNumber(CStr(IsNullOrNothing(olItem.Business2TelephoneNumber, ""))) <> Normalize_PhoneNumber(strCompanyPhone) Then
                        olItem.Business2TelephoneNumber = strCompanyPhone
                        bolCompanyChanged = True
                      End If
                    End If

                    If strCompanyMail <> "**not used**" Then
                      ' The company mail is written to Email2Address, the item's second mail slot.
                      If CStr(IsNullOrNothing(olItem.Email2Address, "")).ToLower <> strCompanyMail.ToLower Then
                        olItem.Email2Address = strCompanyMail
                        bolCompanyChanged = True
                      End If
                    End If
                  Catch ex As Exception
                    ' Fields set before the exception are kept, and the item is still saved below
                    ' if any of them changed.
                    objLogger.Write("Failed to update all company data on contact " & olItem.FullNameAndCompany, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                  End Try

                  If bolCompanyChanged Then
                    olItem.Save()
                    objLogger.Write("Company data updated on contact " & olItem.FullNameAndCompany, UNI_Logger.Log.UNILOG_MSGLEVEL.DETAIL, _
                                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                  End If
                End With
              Next
            End If
          Catch ex As Exception
          End Try
        Else
          objLogger.Write("Failed to load Outlook folder '" & kvp.Value & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                          System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                          System.Reflection.MethodBase.GetCurrentMethod.Name, _
                          System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If
      Next

      olItem = Nothing
      olItems = Nothing
      olFolder = Nothing
      dicOLFolders = Nothing
    Else
      objLogger.Write("No Outlook contact folders specified for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.FAILURE, _
                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End If

    dicOLFolders = Nothing
  End Sub

  ''' <summary>
  ''' Strips company data from every contact in the configured contact folders whose cRMSIDA equals
  ''' the given SID, and deletes that property so the contact no longer references the company. An
  ''' exception anywhere in a folder ends processing of that folder without logging.
  ''' </summary>
  Private Sub OL_RemoveCompanyAssignments(ByVal SID As String)
    Dim dicOLFolders As Dictionary(Of String, String)
    Dim kvp As KeyValuePair(Of String, String)
    Dim olFolder As Outlook.MAPIFolder
    Dim olItems As Outlook.Items
    Dim olUP As Outlook.UserProperty
    Dim intCount As Integer = 0
    Dim strFilter As String = String.Empty

    dicOLFolders = objConnector.Settings.GetOLFolders("Contact")
    If dicOLFolders.Count > 0 Then
      For Each kvp In dicOLFolders
        olFolder = GetFolderObject(kvp.Key)
        If olFolder IsNot Nothing Then
          Try
            strFilter = "[cRMSIDA]=""" & SID & """"
            olItems = olFolder.Items.Restrict(strFilter)
            If olItems IsNot Nothing AndAlso olItems.Count > 0 Then
              For intCount = 1 To olItems.Count
                Dim olItem As Outlook.ContactItem = CType(olItems.Item(intCount), Outlook.ContactItem)
                olItem.CompanyName = ""
                olItem.BusinessAddressStreet = ""
                olItem.BusinessAddressPostOfficeBox = ""
                olItem.BusinessAddressPostalCode = ""
                olItem.BusinessAddressCity = ""
                olItem.BusinessAddressState = ""
                olItem.BusinessAddressCountry = ""
                ' Set through CObj, so these names, which are not members of Outlook.ContactItem,
                ' are resolved at run time through late binding.
                CObj(olItem).BusinessPhone_C = ""
                olItem.Business2TelephoneNumber = ""
                olItem.BusinessFaxNumber = ""
                CObj(olItem).EmailAddress_C = ""
                CObj(olItem).Webpage_C = ""
                CObj(olItem).Notes_C = ""
                ' Removing cRMSIDA unlinks the contact, so later Restrict calls for this company
                ' no longer find it.
                olUP = olItem.UserProperties.Find("cRMSIDA")
                If olUP IsNot Nothing Then
                  olUP.Delete()
                End If
                olItem.Save()
                olUP = Nothing
                olItem = Nothing
              Next
            End If
          Catch ex As Exception
          End Try
        Else
          objLogger.Write("Failed to load Outlook folder '" & kvp.Value & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.WARNING, _
                          System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                          System.Reflection.MethodBase.GetCurrentMethod.Name, _
                          System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If
      Next

      olItems = Nothing
      olFolder = Nothing
      kvp = Nothing
    Else
      objLogger.Write("No Outlook contact folders specified for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.WARNING, _
                      System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, _
                      System.Reflection.MethodBase.GetCurrentMethod.Name, _
                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End If

    dicOLFolders = Nothing
  End Sub
#End Region
#End Region

#Region " IDisposable Support "
  ''' <summary>
  ''' Set by Dispose, even when disposing is False, so repeated calls do nothing.
  ''' </summary>
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' Each resource is released in its own Try, so one failing release does not stop the others;
    ' every field is set to Nothing afterwards.
    If Not Me.disposedValue Then
      If disposing Then
        If Me.objContact_OL IsNot Nothing Then
          Try
            Me.objContact_OL.Dispose()
          Catch
          End Try

          Me.objContact_OL = Nothing
        End If

        If Me.objContact_cRM IsNot Nothing Then
          Try
            Me.objContact_cRM.Dispose()
          Catch
          End Try

          Me.objContact_cRM = Nothing
        End If

        If Me.objDbReader IsNot Nothing Then
          Try
            Me.objDbReader.Close()
          Catch
          End Try

          Me.objDbReader = Nothing
        End If

        If Me.objDefaultFolder IsNot Nothing Then DisposeObject(Me.objDefaultFolder)
        If Me.objFolderSettings IsNot Nothing Then Me.objFolderSettings = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Managed cleanup runs through Dispose(True), and the finalizer is suppressed because nothing
    ' is left to clean up afterwards.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
