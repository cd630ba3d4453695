' Runs a full synchronization of one Outlook item type (appointments, tasks, contacts, or the
' contacts of one distribution) against the cRM database by queuing a BasicSync event for every
' candidate on either side. SyncAll checks the target folder and reads the user ID, then collects
' qualifying Outlook EntryIDs into OL_EntryIDs through GetOutlookItems and opens the Db key result
' set in objDbIDs through GetcRMItems. It first walks the Outlook list, tagging untagged items
' with a cRMSID found by FindDbMatch, then walks the Db rows, using OL_GetItemBySID and
' IsOLSyncMember so an item already queued is not queued twice. objFolderSettings is shared state
' rewritten by every Check_Folder call, so the order of calls matters.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Holds the state of one synchronization run. SyncAll stores the sync type, distribution key and
''' user ID in fields, and the helper functions read them from there instead of taking parameters,
''' so the helpers only give meaningful results after SyncAll has set those fields. The class
''' implements IDisposable so the open Db reader and the Outlook references can be released after
''' the run.
''' </summary>
Public Class clsSyncAll
    Implements IDisposable



    ''' <summary>
    ''' Public flag that is read between the phases and after every item in both loops. Once it is
    ''' True, the remaining phases are skipped, the loops exit after the current item, and the final
    ''' message shows the aborted status. SyncAll sets it from Check_Folder's result, or sets it
    ''' directly when no default folder was found.
    ''' </summary>
    Public AbortSync As Boolean = False
    ''' <summary>
    ''' GetOutlookItems fills this with one EntryID per qualifying item. It stays Nothing when no
    ''' item qualifies, and that is how SyncAll detects an empty Outlook side. IsOLSyncMember
    ''' searches it during the Db pass.
    ''' </summary>
    Private OL_EntryIDs() As String 'Entry IDs of Outlook items for synchronization

    ''' <summary>
    ''' Created together with the instance, so objConnector.objDb must already exist when this class
    ''' is constructed. GetcRMItems loads the key query into it, SyncAll reads its ResultSet row by
    ''' row, and Dispose closes it.
    ''' </summary>
    Private objDbIDs As New clsSQL_Reader(objConnector.objDb, 0) 'holds Keys of ALL known recors (for SELECT)

    ''' <summary>
    ''' Set by SyncAll to either the distribution folder or the default folder for the type. Its
    ''' EntryID is used to check the folder rules, to load items in the Outlook pass and to reload
    ''' objFolderSettings in GetcRMItems.
    ''' </summary>
    Private objDefaultFolder As Outlook.MAPIFolder 'Basic folder for the selected item typ
    ''' <summary>
    ''' Every Check_Folder call replaces this with the settings of the folder it just checked, and
    ''' GetOutlookItems clears it at the end. GetcRMItems and FindDbMatch read cRMSyncMode from it,
    ''' which is why GetcRMItems checks the default folder again before building its queries.
    ''' </summary>
    Private objFolderSettings As clsFolderSettings 'Settings of the current selected folder
    ''' <summary>
    ''' Holds Appointment, Task or Contact, or Distribution after SyncAll has parsed the argument.
    ''' Every helper branches on this value.
    ''' </summary>
    Private strSyncType As String = String.Empty 'Defines synchronization task
    Private strDisplayType As String = String.Empty 'Bez. of processed item typ
    Private strUserID As String = String.Empty 'ID of current user
    ''' <summary>
    ''' Taken from the second pipe-separated part of the SyncType argument. It is passed through
    ''' GetSQLGUID in every ByDistribution query.
    ''' </summary>
    Private strSID_Dist As String = String.Empty 'SID of selected distribution (if strSyncType = 'Distribution')
    Private strDistName As String = String.Empty 'Display name of selected distribution (if strSyncType = 'Distribution')




    Private disposedValue As Boolean = False        ' Dient zur Erkennung überflüssiger Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The references are released whatever the value of disposing. objDbIDs is closed inside
        ' an empty Catch so that a failing close cannot stop the rest of the cleanup, and the
        ' object is dropped either way. disposedValue makes every later call do nothing.
        If Not Me.disposedValue Then
            If Not objDefaultFolder Is Nothing Then objDefaultFolder = Nothing
            If Not objFolderSettings Is Nothing Then objFolderSettings = Nothing
            If Not objDbIDs Is Nothing Then
                Try
                    objDbIDs.Close()


                Catch
                End Try

                objDbIDs = Nothing
            End If

            OL_EntryIDs = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster korrekt zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) weiter oben ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Expects SyncType to be Appointment, Task, Contact or Distribution|key|name. Every phase
    ''' after folder detection runs only while AbortSync is still False. GetcRMItems must run before
    ''' the Outlook pass, because it leaves objFolderSettings holding the default folder's settings,
    ''' which FindDbMatch reads. The method ends with a message box that reports either completion
    ''' or abort.
    ''' </summary>
    Public Sub SyncAll(ByVal SyncType As String)

        'synchronize specified item typ
        'SyncType:      Defines table for synchronization (has to be handled as defined for instance in module modItemType)

        Dim objProgress As frmProgress = Nothing
        Dim objItem As Object = Nothing 'Error prone
        Dim OLUserItem As Outlook.UserProperty = Nothing
        ' Stays Unspecified for an unrecognised SyncType. In that case strDisplayType also stays
        ' empty, and the raw string is passed on to GetDefaultFolder.
        Dim intItemType As EventDataType = EventDataType.Unspecified
        Dim strSID As String = String.Empty
        Dim boolSkipEvent As Boolean = False
        Dim strSQL_Upd As String = String.Empty
        Dim intCount As Integer = 0
        Dim intCountTotal As Integer = 0
        Dim intCount_cRM As Integer = 0
        Dim intCount_OL As Integer = 0
        ' Both loops share this counter, so the progress percentage carries on from the Outlook
        ' pass into the Db pass instead of restarting at zero.
        Dim intCount_Processed As Integer = 0
        Dim i As Integer = 0

        objLogger.Write("Starting basic synchronization thread for " & SyncType & " items", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

        strSyncType = SyncType

        Select Case strSyncType
            Case "Appointment"
                strDisplayType = GetCultureString("000392")
                intItemType = EventDataType.Appointment
            Case "Task"
                strDisplayType = GetCultureString("000393")
                intItemType = EventDataType.Task
            Case "Contact"
                strDisplayType = GetCultureString("000084")
                intItemType = EventDataType.Contact
            Case Else
                ' A distribution arrives as three pipe-separated parts. For example,
                ' Distribution|K1|Customers gives strSID_Dist = K1 and strDistName = Customers,
                ' while fewer than three parts makes the index lookup throw. strSyncType is then
                ' reduced to Distribution so that every later branch can match on the plain name.
                If strSyncType.StartsWith("Distribution|") Then
                    Dim arrTmp() As String = strSyncType.Split("|"c)
                    strSID_Dist = arrTmp(1)
                    strDistName = arrTmp(2)
                    strDisplayType = GetCultureString("000084") & " " & GetCultureString("001092") & " " & GetCultureString("000356") & " '" & strDistName & "'"
                    intItemType = EventDataType.Distribution
                    strSyncType = "Distribution" 'Standard for item typ distribution
                End If
        End Select

        ' Distribution members are stored in a folder of their own, found by the distribution key.
        ' Every other type uses the default Outlook folder for that type.
        If intItemType = EventDataType.Distribution Then
            'get folder for storage of items of the selected distribution
            objLogger.Write("Detecting folder for items of distribution '" & strDistName & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            objDefaultFolder = GetDistributionFolder(strSID_Dist)
        Else
            'get standard Outlook folder for specified item typ
            objLogger.Write("Detecting default folder for items of type '" & strSyncType & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            objDefaultFolder = GetDefaultFolder(strSyncType)
        End If

        'get default Outlook folder
        If Not objDefaultFolder Is Nothing Then
            ' Check_Folder also loads objFolderSettings for the default folder. A missing folder,
            ' or one that is not configured or not included, aborts the whole run before any
            ' window is shown.
            AbortSync = Not Check_Folder(objDefaultFolder.EntryID)
        Else
            AbortSync = True
        End If

        If Not AbortSync Then
            'get user-ID of Kommunikation
            objLogger.Write("Detecting user-ID", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            ' The user ID is read before any query is built, because GetcRMItems and FindDbMatch
            ' insert strUserID directly into the appointment and task SQL.
            strUserID = GetEmpRelValue(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, "", "", False)
        End If

        If Not AbortSync Then
            'get progress window
            objLogger.Write("Preparing progress window", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            ' ParentProcess gives the progress window a reference back to this instance. It is
            ' cleared again before the window is closed.
            objProgress = New frmProgress()
            objProgress.ParentProcess = Me
            objProgress.Value = 0
            ' The @type and @phase placeholders in the progress title are filled with the display
            ' type and the culture string for the current phase.
            objProgress.Text = GetCultureString("000394").Replace("@type", strDisplayType).Replace("@phase", GetCultureString("001118"))
            objFormsManager.ShowForm(objProgress, False)
        End If

        If Not AbortSync Then
            'get and count Outlook items in selected folders
            objLogger.Write("Gathering Outlook items", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            ' Returns the count and fills OL_EntryIDs as a side effect. The count feeds the
            ' progress total and decides whether the Db pass looks up Outlook items at all.
            intCount_OL = GetOutlookItems()
        End If

        If Not AbortSync Then
            'get and count Db items
            objLogger.Write("Gathering Db items", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            ' During gathering the bar shows 50 before the Db query and 100 after it. The item
            ' loops then recompute it from the processed count.
            objProgress.Value = 50
            objProgress.Text = GetCultureString("000394").Replace("@type", strDisplayType).Replace("@phase", GetCultureString("001119"))
            objProgress.Refresh()
            ' Also runs Check_Folder on the default folder again, and leaves objDbIDs holding the
            ' open key result set that is read further down in this method.
            intCount_cRM = GetcRMItems()
            objProgress.Value = 100
            objProgress.Text = GetCultureString("000394").Replace("@type", strDisplayType).Replace("@phase", GetCultureString("001119"))
            objProgress.Refresh()
        End If

        ' From here on, the distribution display name keeps only the last culture string and the
        ' quoted name. This shorter form is used in the loop progress texts and in the final
        ' message caption.
        If strSyncType = "Distribution" Then
            strDisplayType = GetCultureString("000356") & " '" & strDistName & "'"
        End If

        If Not AbortSync Then
            'update counter
            intCountTotal = intCount_cRM + intCount_OL

            ' OL_EntryIDs is Nothing exactly when GetOutlookItems accepted no item, so this test
            ' also keeps GetUpperBound from being called on a null array.
            If Not OL_EntryIDs Is Nothing Then
                'is any Outlook item available for synchronization?
                'sync Outlook items
                objLogger.Write("Checking " & intCount_OL.ToString & " Outlook items for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                For i = 0 To OL_EntryIDs.GetUpperBound(0)

                    intCount_Processed += 1
                    intCount += 1
                    ' The per-item key and skip flag are reset so that a previous item's values
                    ' cannot carry over into this one.
                    strSID = ""
                    boolSkipEvent = False

                    ' Failures of GetFolderItem are swallowed. An item that cannot be loaded then
                    ' shows up as Nothing and is logged below, and the loop goes on.
                    Try
                        'get Outlook item
                        objItem = GetFolderItem(OL_EntryIDs(i), objDefaultFolder.EntryID, strSyncType, False)
                    Catch
                    End Try

                    If Not objItem Is Nothing Then

                        'Check for valid SID
                        Try
                            ' An item that already carries a cRMSID user property counts as linked
                            ' and goes straight to the event. Only untagged items are matched
                            ' against the database.
                            OLUserItem = objItem.UserProperties.Find("cRMSID")
                        Catch
                        End Try

                        If OLUserItem Is Nothing Then
                            'find Db item
                            strSID = FindDbMatch(objItem)

                            ' A non-empty key means FindDbMatch found a Db record. The key is
                            ' stored as a text user property and the item is saved, so later runs
                            ' and OL_GetItemBySID can find the item by key. If the key is empty,
                            ' the item stays untagged but is still queued.
                            If strSID.Length > 0 Then
                                'store cRM key
                                Try
                                    OLUserItem = objItem.UserProperties.Add("cRMSID", Outlook.OlUserPropertyType.olText)

                                    If Not OLUserItem Is Nothing Then
                                        OLUserItem.Value = strSID

                                        objItem.Save()
                                    End If

                                Catch ex As Exception
                                    ' If adding or saving the property throws, the exception is
                                    ' logged and no event is queued for this item.
                                    boolSkipEvent = True

                                    objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                                End Try
                            End If

                        End If

                        ' Outlook-side event format: 0|data type|BasicSync|folder EntryID|item
                        ' EntryID| with an empty last field. The Db-side events further down start
                        ' with 1 and carry a table name and a user name in those places instead.
                        If Not boolSkipEvent Then
                            'skip any further if anything went wrong
                            objEventBuffer.SetEvent("0|" &
                                                    Val(intItemType).ToString & "|" &
                                                    Val(EventActionType.BasicSync).ToString & "|" &
                                                    objItem.Parent.EntryID.ToString & "|" &
                                                    objItem.EntryID.ToString & "|")
                        End If

                    Else
                        objLogger.Write("Failed to load Outlook item with EntryID = '" & OL_EntryIDs(i) & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    End If

                    'cleanup
                    DisposeObject(OLUserItem)
                    DisposeObject(objItem)

                    'update progress window
                    With objProgress
                        ' Percentage of all items from both sides, computed as processed divided
                        ' by one hundredth of the total. For example, with 40 Outlook items and
                        ' 160 Db items the total is 200, so after 50 items the value is 50 / 2 =
                        ' 25.
                        .Value = (intCount_Processed) / (intCountTotal / 100)
                        .Text = GetCultureString("000394").Replace("@type", strDisplayType).Replace("@phase", "") & " (" & .Value.ToString & "%)"
                        .Refresh()
                    End With

                    ' AbortSync is public and is read after every item, so setting it while this
                    ' loop runs ends the loop after the current item.
                    If AbortSync Then
                        'abort due to missing folder permissions
                        Exit For
                    End If

                Next
            Else
                objLogger.Write("No Outlook items to synchronize", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        End If

        'is any cRM item available for synchronisation?
        If Not AbortSync Then
            ' A missing result set is treated like an empty one, and both cases log that there is
            ' nothing to synchronize on the Db side.
            If Not objDbIDs.ResultSet Is Nothing Then
                With objDbIDs.ResultSet
                    If .HasRows Then
                        'sync cRM items
                        objLogger.Write("Checking " & intCount_cRM.ToString & " Db items for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                        Do While .Read()
                            Dim EventAction As String = String.Empty

                            intCount_Processed += 1
                            intCount += 1

                            boolSkipEvent = False

                            ' The column layout depends on the query built in GetcRMItems.
                            ' Appointment and task rows carry the key in column 0, and their table
                            ' is always the communication table. Contact and distribution rows
                            ' carry the source table name in column 0 and the key in column 1,
                            ' matching the SrcTable and SID columns of the UNION.
                            Select Case intItemType
                                Case EventDataType.Appointment
                                    strSQL_Upd = objConnector.Settings.Table_KOMMUNIKATION
                                    strSID = .Item(0).ToString
                                    EventAction = Val(intItemType).ToString
                                Case EventDataType.Task
                                    strSQL_Upd = objConnector.Settings.Table_KOMMUNIKATION
                                    strSID = .Item(0).ToString
                                    EventAction = Val(intItemType).ToString
                                Case EventDataType.Contact
                                    strSQL_Upd = .Item(0).ToString
                                    strSID = .Item(1).ToString
                                    EventAction = Val(intItemType).ToString
                                Case EventDataType.Distribution
                                    strSQL_Upd = .Item(0).ToString
                                    strSID = .Item(1).ToString
                                    ' Distribution rows are queued with the Contact data type
                                    ' rather than the Distribution type.
                                    EventAction = Val(EventDataType.Contact).ToString
                            End Select

                            ' Outlook is searched only when the Outlook pass had items. If an item
                            ' is found by cRMSID and its EntryID is already in OL_EntryIDs, it was
                            ' queued in that pass, so it is skipped here and queued only once.
                            If intCount_OL > 0 Then
                                'Does item already exist in Outlook?
                                objItem = OL_GetItemBySID(strSID)

                                If Not objItem Is Nothing Then
                                    boolSkipEvent = IsOLSyncMember(objItem.EntryID.ToString)
                                End If

                            End If

                            ' Db-side event format: 1|data type|BasicSync|table|key|current cRM
                            ' user name. Unlike the Outlook event, the fourth field is a table
                            ' name, not a folder EntryID.
                            If Not boolSkipEvent Then
                                'skip any further if anything went wrong
                                objEventBuffer.SetEvent("1|" &
                                                        EventAction & "|" &
                                                        Val(EventActionType.BasicSync).ToString & "|" &
                                                        strSQL_Upd & "|" &
                                                        strSID & "|" &
                                                        objConnector.Current_cRMUser_Name)
                            End If

                            'update progress window
                            With objProgress
                                ' Same formula as in the Outlook loop, with intCount_Processed
                                ' continuing from where that loop stopped. With 40 Outlook items
                                ' and 160 Db rows, for example, the value reaches 200 / 2 = 100 at
                                ' the last row.
                                .Value = (intCount_Processed) / (intCountTotal / 100)
                                .Text = GetCultureString("000394").Replace("@type", strDisplayType).Replace("@phase", "") & " (" & .Value.ToString & "%)"
                                .Refresh()
                            End With

                            If AbortSync Then
                                'abort due to missing folder permissions
                                Exit Do
                            End If

                        Loop
                    Else
                        objLogger.Write("No Db items to synchronize", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    End If

                    ' The reader is closed once its rows are consumed, or right away when it has
                    ' none.
                    .Close()
                End With
            Else
                objLogger.Write("No Db items to synchronize", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        End If

        ' The progress window exists only if the run got past the folder check. Otherwise it was
        ' never created, and only the final message is shown.
        If Not objProgress Is Nothing Then
            objLogger.Write("Removing progress window", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            objProgress.ParentProcess = Nothing 'if not done -> Exit Sub in frmProgress.Frm's UnLoad Sub
            ' The window was shown on the UI thread (forms manager); under Mono it must be closed there too,
            ' or its X11 window lingers and blocks the UI thread later.
            If objProgress.InvokeRequired Then
                objProgress.Invoke(New MethodInvoker(Sub()
                                                         objProgress.Close()
                                                         objProgress.Dispose()
                                                     End Sub))
            Else
                objProgress.Close()
                objProgress.Dispose()
            End If
            objProgress = Nothing
        End If

        objLogger.Write("Sync. complete, showing final sync. message", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
        ' The final message is shown whether the run completed or was aborted. AbortSync decides
        ' which status culture string replaces @status, and the caption carries the display type.
        MyMsgBox(GetCultureString("000396").Replace("@status", IIf(AbortSync, GetCultureString("000409"), GetCultureString("000410"))), MsgBoxStyle.Information + MsgBoxStyle.SystemModal, GetCultureString("000395").Replace("@type", strDisplayType))

    End Sub

    ''' <summary>
    ''' Walks every configured Outlook folder for the current sync type and keeps the items that
    ''' pass Check_Folder, the Restrict filter for the type and the folder's SyncMode test. Their
    ''' EntryIDs are appended to OL_EntryIDs, and the return value is how many were added, 0 for an
    ''' empty configuration. It ends with objFolderSettings set to Nothing, so any later reader of
    ''' that field must call Check_Folder first.
    ''' </summary>
    Private Function GetOutlookItems() As Integer

        'get list of specified items and their default Outlook folders
        'get Outlook items to synchronize and update param. OL_EntryIDs and return their number

        Dim OLFolder As Outlook.MAPIFolder = Nothing
        Dim OLFilteredItems As Outlook.Items = Nothing
        Dim OLItems As Object = Nothing
        Dim OLUserItem As Outlook.UserProperty = Nothing
        Dim strFilterRestriction As String
        Dim intEntryRecognition As EntryRecognition
        Dim intCountTotal As Integer = 0
        Dim i As Integer
        Dim intCountFolders As Integer = 0
        Dim ItemOK As Boolean
        Dim arrSourceDefinitions As Dictionary(Of String, String)

        Try

            ' The keys of this dictionary are folder IDs passed to GetFolderObject and
            ' Check_Folder. The values appear only in the not-found log line.
            arrSourceDefinitions = objConnector.Settings.GetOLFolders(strSyncType, "", True)

            If arrSourceDefinitions.Count > 0 Then

                For Each kvpFolderDef As KeyValuePair(Of String, String) In arrSourceDefinitions
                    'everything will be processed:
                    'by default folders for each single item typ

                    objFolderSettings = Nothing
                    OLFolder = GetFolderObject(kvpFolderDef.Key)

                    If Not OLFolder Is Nothing Then

                        ' Check_Folder must run before SyncMode is read below, because it is what
                        ' loads objFolderSettings for this folder. A folder that fails the check
                        ' is skipped, with only the log entry that Check_Folder writes.
                        If Check_Folder(kvpFolderDef.Key) Then

                            Try

                                ' Each filter excludes private items. Appointments must also start
                                ' today or later, with today written as dd.MM.yyyy. Tasks must not
                                ' be complete. Contacts and distribution members get only the
                                ' privacy filter.
                                Select Case strSyncType
                                    Case "Appointment"
                                        'restrict to future items
                                        strFilterRestriction = "[Start]>=""" & Date.Today.ToString("dd.MM.yyyy") & """" &
                                                                " AND [Sensitivity] <> " & Outlook.OlSensitivity.olPrivate
                                        OLFilteredItems = OLFolder.Items.Restrict(strFilterRestriction)
                                    Case "Task"
                                        'restrict to open items
                                        strFilterRestriction = "[Status]<>" & Val(Outlook.OlTaskStatus.olTaskComplete).ToString &
                                                                " AND [Sensitivity] <> " & Outlook.OlSensitivity.olPrivate
                                        OLFilteredItems = OLFolder.Items.Restrict(strFilterRestriction)
                                    Case "Contact", "Distribution"
                                        'restrict to non private items
                                        strFilterRestriction = "[Sensitivity] <> " & Outlook.OlSensitivity.olPrivate
                                        OLFilteredItems = OLFolder.Items.Restrict(strFilterRestriction)
                                End Select

                                'verify item count
                                If Not OLFilteredItems Is Nothing Then

                                    With OLFilteredItems

                                        ' Folders whose filtered collection is empty are skipped
                                        ' and not counted, so intCountFolders counts only folders
                                        ' with at least one candidate.
                                        If .Count > 0 Then
                                            'process folder if it contains at least one item for synchronization
                                            intCountFolders += 1

                                            ' SyncMode decides for each folder which filtered
                                            ' items qualify. Val turns a missing or non-numeric
                                            ' setting into 0.
                                            intEntryRecognition = CInt(Val(objFolderSettings.Item("SyncMode")))

                                            'check, if Outlook item meets sync. criterias

                                            For i = 1 To .Count

                                                ' Outlook item collections are indexed from 1, hence
                                                ' the loop bounds above. ItemOK and OLUserItem are
                                                ' reset for each item so the previous item's result
                                                ' is not reused.
                                                ItemOK = False
                                                OLUserItem = Nothing

                                                Try
                                                    'add Outlook item in order to verify if it meets selected sync. mode
                                                    OLItems = OLFilteredItems.Item(i)

                                                    If Not OLItems Is Nothing Then

                                                        ' All accepts every filtered item, and ByCategory
                                                        ' requires the cRM category among the item's
                                                        ' categories. Any other mode leaves ItemOK False at
                                                        ' this point.
                                                        Select Case intEntryRecognition
                                                            Case EntryRecognition.All
                                                                'process everything -> no filtering required
                                                                ItemOK = True
                                                            Case EntryRecognition.ByCategory
                                                                'meets folder's category
                                                                ItemOK = HascRMCategory(IsNullOrNothing(OLItems.Categories, "").ToString)
                                                        End Select

                                                        ' An item that fails the mode test still qualifies
                                                        ' if it carries a cRMSID user property. Items
                                                        ' already linked to a Db record therefore keep being
                                                        ' synchronized, even after losing their category or
                                                        ' under a mode without an Outlook-side test.
                                                        If Not ItemOK Then
                                                            'alternative check:

                                                            'Does item already exist in Outlook?
                                                            'check:
                                                            OLUserItem = OLItems.UserProperties.Find("cRMSID")


                                                            'any result?
                                                            If Not OLUserItem Is Nothing Then
                                                                'valid item for synchronization
                                                                ItemOK = True
                                                            End If
                                                        End If

                                                        ' intCountTotal is both the next free index and the
                                                        ' running count. The first accepted item creates a
                                                        ' one-element array, and each later one grows it by
                                                        ' one with Preserve. After three accepted items the
                                                        ' bounds are 0 to 2 and the count is 3.
                                                        If ItemOK Then
                                                            'add item for sync.
                                                            If intCountTotal = 0 Then
                                                                ReDim OL_EntryIDs(intCountTotal)
                                                            Else
                                                                ReDim Preserve OL_EntryIDs(intCountTotal)
                                                            End If

                                                            OL_EntryIDs(intCountTotal) = OLItems.EntryID.ToString

                                                            intCountTotal += 1

                                                        End If

                                                    End If

                                                Catch ex As Exception
                                                    ' A failure on a single item is logged and the loop
                                                    ' moves on to the next index. A failure for a whole
                                                    ' folder is swallowed by the outer Catch without any
                                                    ' log entry.
                                                    objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
                                                End Try

                                            Next

                                            DisposeObject(OLItems)

                                        End If

                                    End With

                                End If

                            Catch
                            End Try

                        End If

                    Else
                        objLogger.Write("Folder with ID " & kvpFolderDef.Value & " not found!", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    End If

                Next

                'cleanup
                DisposeObject(OLFilteredItems)
                DisposeObject(OLFolder)
                ' Clearing objFolderSettings here is why GetcRMItems calls Check_Folder again
                ' before it reads cRMSyncMode.
                objFolderSettings = Nothing
                DisposeObject(OLUserItem)
                DisposeObject(OLItems)


                objLogger.Write(intCountTotal.ToString & " Outlook " & strDisplayType & " found in " & intCountFolders.ToString & " folder" & IIf(intCountFolders = 1, "", "s"), UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

            Else
                objLogger.Write("No Outlook folders specified for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_WARNING, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        ' If an exception ends the loops early, the method still returns the count reached so far,
        ' and OL_EntryIDs holds exactly that many entries.
        Return intCountTotal


    End Function

    ''' <summary>
    ''' Returns True only when the ID is non-empty, the folder exists in the connector settings, and
    ''' its IncludeFolder setting evaluates to non-zero. As a side effect it replaces
    ''' objFolderSettings with a new settings object whenever the folder exists in the
    ''' configuration, even if the folder is not included. Otherwise objFolderSettings is left as
    ''' Nothing. Exceptions are logged and give False.
    ''' </summary>
    Private Function Check_Folder(FolderID As String) As Boolean
        'check processed Outlook folder for processing rules
        Check_Folder = False

        Try
            If Not objFolderSettings Is Nothing Then
                objFolderSettings = Nothing
            End If

            If FolderID.Length > 0 AndAlso objConnector.Settings.OLFolderExists(FolderID, "") Then
                'create new settings object
                objFolderSettings = New clsFolderSettings(FolderID)

                ' Val converts the stored setting to a number. For example, "1" includes the
                ' folder, while an empty or non-numeric value gives 0 and excludes it.
                If Val(objFolderSettings.Item("IncludeFolder")) <> 0 Then
                    'folder included for sync. -> exit or process commands
                    Check_Folder = True
                Else
                    objLogger.Write("Belonging Outlook folder not defined as active (Folder-ID = " & FolderID & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                objLogger.Write("Belonging Outlook folder not defined in current configuration (Folder-ID = " & FolderID & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Builds a count statement and a key statement for the current sync type. It runs the count to
    ''' get the Db total, then loads the key statement into objDbIDs for SyncAll to read. It returns
    ''' 0 and does not load objDbIDs when there is no default folder, when the sync mode has no
    ''' query, or when required settings are empty. If the count query throws, objDbIDs is not
    ''' loaded either.
    ''' </summary>
    Private Function GetcRMItems() As Integer

        'get pending cRM items

        Dim strSQL_Count As String = String.Empty 'SQL command for counting
        Dim strSQL_Select As String = String.Empty 'SQL command for synchronization
        Dim strSQLWHERE_2 As String = String.Empty 'SQL filter rules for related communications
        Dim strTypeID As String = String.Empty 'Defines kind of event data for trigger
        Dim strTable_Firmen As String = String.Empty 'Table name for company data
        Dim strTable_Personen As String = String.Empty 'Table name for person data
        Dim strField_Firma1 As String = String.Empty 'Field name for 'Firma1' (may differ from cRM default)
        Dim strField_Firma2 As String = String.Empty 'Field name for 'Firma2' (may differ from cRM default)
        Dim strField_Firma3 As String = String.Empty 'Field name for 'Firma3' (may differ from cRM default)
        Dim strField_Firmen_Ort As String = String.Empty 'Field name for company city Location (may differ from cRM default)
        Dim strField_Firmen_PLZ As String = String.Empty 'Field name for company PCode (may differ from cRM default)
        Dim strField_Pers_SIDFirma As String = String.Empty 'Necessary in case of country specific cRM settings for commissioned company sync. (may differ from cRM default, preferably set to 'RECID_Firma' like in the cRM standard)
        Dim strField_Pers_Name As String = String.Empty 'Field name for 'Name' (may differ from cRM default)
        Dim strField_Pers_Vorname As String = String.Empty 'Field name for 'Vorname' (may differ from cRM default)
        Dim strField_Pers_Anrede As String = String.Empty 'Field name for acknowledgement (may differ from cRM default)
        Dim strField_Pers_Position As String = String.Empty 'Field name for job description (may differ from cRM default)
        Dim intCount As Integer = 0

        'get cRM items
        If Not objDefaultFolder Is Nothing Then

            ' Reloads objFolderSettings for the default folder, since GetOutlookItems cleared it.
            ' The contact branch below reads cRMSyncMode from it, and FindDbMatch later relies on
            ' the same settings.
            Check_Folder(objDefaultFolder.EntryID)

            Select Case strSyncType
                Case "Contact", "Distribution"

                    strTable_Firmen = objConnector.Settings.Table_FIRMEN
                    strTable_Personen = objConnector.Settings.Table_PERSONEN

                    'company fields
                    If objConnector.Settings.FIRM_Firma1.Length > 0 Then
                        ' Each configured optional column becomes a qualified [table].[column]
                        ' reference, and an unset column becomes the literal ''. Every UNION
                        ' branch therefore still returns seven columns in the same positions:
                        ' SrcTable, SID and FIELD1 to FIELD5.
                        strField_Firma1 = "[" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_Firma1 & "]"
                    Else
                        strField_Firma1 = "''"
                    End If

                    If objConnector.Settings.FIRM_Firma2.Length > 0 Then
                        strField_Firma2 = "[" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_Firma2 & "]"
                    Else
                        strField_Firma2 = "''"
                    End If

                    If objConnector.Settings.FIRM_Firma3.Length > 0 Then
                        strField_Firma3 = "[" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_Firma3 & "]"
                    Else
                        strField_Firma3 = "''"
                    End If

                    If objConnector.Settings.FIRM_Ort.Length > 0 Then
                        strField_Firmen_Ort = "[" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_Ort & "]"
                    Else
                        strField_Firmen_Ort = "''"
                    End If

                    If objConnector.Settings.FIRM_PLZ.Length > 0 Then
                        strField_Firmen_PLZ = "[" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_PLZ & "]"
                    Else
                        strField_Firmen_PLZ = "''"
                    End If

                    If objConnector.Settings.PERS_SID_Firma.Length > 0 Then
                        ' The person's company key is cast to varchar(40) so that FIELD1 is text
                        ' in both branches, like the company name it lines up with in the company
                        ' branch.
                        strField_Pers_SIDFirma = "CAST([" & strTable_Personen & "].[" & objConnector.Settings.PERS_SID_Firma & "] AS varchar(40))"
                    Else
                        strField_Pers_SIDFirma = "''"
                    End If

                    If objConnector.Settings.PERS_Name.Length > 0 Then
                        strField_Pers_Name = "[" & strTable_Personen & "].[" & objConnector.Settings.PERS_Name & "]"
                    Else
                        strField_Pers_Name = "''"
                    End If

                    If objConnector.Settings.PERS_Vorname.Length > 0 Then
                        strField_Pers_Vorname = "[" & strTable_Personen & "].[" & objConnector.Settings.PERS_Vorname & "]"
                    Else
                        strField_Pers_Vorname = "''"
                    End If

                    If objConnector.Settings.PERS_Anrede.Length > 0 Then
                        strField_Pers_Anrede = "[" & strTable_Personen & "].[" & objConnector.Settings.PERS_Anrede & "]"
                    Else
                        strField_Pers_Anrede = "''"
                    End If

                    If objConnector.Settings.PERS_Position.Length > 0 Then
                        strField_Pers_Position = "[" & strTable_Personen & "].[" & objConnector.Settings.PERS_Position & "]"
                    Else
                        strField_Pers_Position = "''"
                    End If

                    With objConnector.Settings

                        ' cRMSyncMode selects the record set: All, ByDistribution or ByAbo. Any
                        ' other value leaves both statements empty, so no query runs and the count
                        ' stays 0.
                        Select Case CInt(Val(objFolderSettings.Item("cRMSyncMode")))
                            Case EntryRecognition.All

                                ' UNION ALL keeps the two counts as two rows even when they are
                                ' equal, and the reader loop further down relies on that: the
                                ' first row is companies and the second is persons. With UNION,
                                ' two equal counts would collapse into one row.
                                strSQL_Count = "SELECT COUNT(*) FROM [" & strTable_Firmen & "]" & vbCrLf &
                                               " WHERE ([" & .FIRM_SID & "] NOT IN (SELECT DISTINCT [" & .PERS_SID_Firma & "]" & vbCrLf &
                                               "                                      FROM [" & strTable_Personen & "]" & vbCrLf &
                                               "                                     WHERE ([" & .PERS_SID_Firma & "] IS NOT NULL)" & vbCrLf &
                                               "                                   )" & vbCrLf &
                                               "       ) " & vbCrLf &
                                               "UNION ALL" & vbCrLf &
                                               "SELECT COUNT(*) FROM [" & strTable_Personen & "]"

                                ' All selects every company that no person references, plus every
                                ' person. The IS NOT NULL filter matters because NOT IN against a
                                ' list that contains NULL matches no rows, which would drop every
                                ' company.
                                strSQL_Select = "SELECT '" & strTable_Firmen.Replace("'", "''") & "' AS [SrcTable]" & vbCrLf &
                                                "     , [" & strTable_Firmen & "].[" & .FIRM_SID & "] AS [SID]" & vbCrLf &
                                                "     , " & strField_Firma1 & " AS [FIELD1]" & vbCrLf &
                                                "     , " & strField_Firma2 & " AS [FIELD2]" & vbCrLf &
                                                "     , " & strField_Firma3 & " AS [FIELD3]" & vbCrLf &
                                                "     , " & strField_Firmen_Ort & " AS [FIELD4]" & vbCrLf &
                                                "     , " & strField_Firmen_PLZ & " AS [FIELD5]" & vbCrLf &
                                                "  FROM [" & strTable_Firmen & "]" & vbCrLf &
                                                " WHERE ([" & .FIRM_SID & "] NOT IN (SELECT DISTINCT [" & .PERS_SID_Firma & "]" & vbCrLf &
                                                "                                      FROM [" & strTable_Personen & "]" & vbCrLf &
                                                "                                     WHERE ([" & .PERS_SID_Firma & "] IS NOT NULL)" & vbCrLf &
                                                "                                   )" & vbCrLf &
                                                "       ) " & vbCrLf &
                                                "UNION" & vbCrLf &
                                                "SELECT '" & strTable_Personen.Replace("'", "''") & "' AS [SrcTable]" & vbCrLf &
                                                "     , [" & strTable_Personen & "].[" & .PERS_SID & "] AS [SID]" & vbCrLf &
                                                "     , " & strField_Pers_SIDFirma & " AS [FIELD1]" & vbCrLf &
                                                "     , " & strField_Pers_Name & " AS [FIELD2]" & vbCrLf &
                                                "     , " & strField_Pers_Vorname & " AS [FIELD3]" & vbCrLf &
                                                "     , " & strField_Pers_Anrede & " AS [FIELD4]" & vbCrLf &
                                                "     , " & strField_Pers_Position & " AS [FIELD5]" & vbCrLf &
                                                "  FROM [" & strTable_Personen & "]"
                            Case EntryRecognition.ByDistribution

                                Dim strTable_zVert As String = .Table_zVERTEILER
                                Dim strField_zVert_SID_Dist As String = .zVERT_RECID_Vert

                                ' For this distribution, rows that name a company but no person
                                ' count as company entries, and rows that name a person count as
                                ' person entries. The two counts again come back as two rows.
                                strSQL_Count = "SELECT COUNT(*) " & vbCrLf &
                                               "  FROM [dbo].[" & strTable_zVert & "]" & vbCrLf &
                                               " WHERE ([" & strField_zVert_SID_Dist & "] = " & objConnector.objDb.GetSQLGUID(strSID_Dist) & ")" & vbCrLf &
                                               "   AND ([" & .zVERT_SID_Firma & "] IS NOT NULL)" & vbCrLf &
                                               "   AND ([" & .zVERT_SID_Pers & "] IS NULL)" & vbCrLf &
                                               " UNION ALL " & vbCrLf &
                                               "SELECT COUNT(*) " & vbCrLf &
                                               "  FROM [dbo].[" & strTable_zVert & "]" & vbCrLf &
                                               " WHERE ([" & strField_zVert_SID_Dist & "] = " & objConnector.objDb.GetSQLGUID(strSID_Dist) & ")" & vbCrLf &
                                               "   AND ([" & .zVERT_SID_Pers & "] IS NOT NULL)"

                                ' Members are selected by key through IN subqueries that use the
                                ' same distribution conditions as the count, so the count and the
                                ' select describe the same records.
                                strSQL_Select = "SELECT '" & strTable_Firmen.Replace("'", "''") & "' AS [SrcTable]" & vbCrLf &
                                                "     , [" & strTable_Firmen & "].[" & .FIRM_SID & "] AS [SID]" & vbCrLf &
                                                "     , " & strField_Firma1 & " AS [FIELD1]" & vbCrLf &
                                                "     , " & strField_Firma2 & " AS [FIELD2]" & vbCrLf &
                                                "     , " & strField_Firma3 & " AS [FIELD3]" & vbCrLf &
                                                "     , " & strField_Firmen_Ort & " AS [FIELD4]" & vbCrLf &
                                                "     , " & strField_Firmen_PLZ & " AS [FIELD5]" & vbCrLf &
                                                "  FROM [dbo].[" & strTable_Firmen & "]" & vbCrLf &
                                                " WHERE ([" & .FIRM_SID & "] IN (SELECT [" & .zVERT_SID_Firma & "]" & vbCrLf &
                                                "                                  FROM [dbo].[" & strTable_zVert & "]" & vbCrLf &
                                                "                                 WHERE ([" & strField_zVert_SID_Dist & "] = " & objConnector.objDb.GetSQLGUID(strSID_Dist) & ")" & vbCrLf &
                                                "                                   AND ([" & .zVERT_SID_Firma & "] IS NOT NULL)" & vbCrLf &
                                                "                                   AND ([" & .zVERT_SID_Pers & "] IS NULL)" & vbCrLf &
                                                "))" & vbCrLf &
                                                "UNION " & vbCrLf &
                                                "SELECT '" & strTable_Personen.Replace("'", "''") & "' AS [SrcTable]" & vbCrLf &
                                                "     , [" & strTable_Personen & "].[" & .PERS_SID & "] AS [SID]" & vbCrLf &
                                                "     , " & strField_Pers_SIDFirma & " AS [FIELD1]" & vbCrLf &
                                                "     , " & strField_Pers_Name & " AS [FIELD2]" & vbCrLf &
                                                "     , " & strField_Pers_Vorname & " AS [FIELD3]" & vbCrLf &
                                                "     , " & strField_Pers_Anrede & " AS [FIELD4]" & vbCrLf &
                                                "     , " & strField_Pers_Position & " AS [FIELD5]" & vbCrLf &
                                                "  FROM [dbo].[" & strTable_Personen & "]" & vbCrLf &
                                                " WHERE ([" & .PERS_SID & "] IN (SELECT [" & .zVERT_SID_Pers & "]" & vbCrLf &
                                                "                                  FROM [dbo].[" & strTable_zVert & "]" & vbCrLf &
                                                "                                 WHERE ([" & strField_zVert_SID_Dist & "] = " & objConnector.objDb.GetSQLGUID(strSID_Dist) & ")" & vbCrLf &
                                                "                                   AND ([" & .zVERT_SID_Pers & "] IS NOT NULL)" & vbCrLf &
                                                "))"
                            Case EntryRecognition.ByAbo


                                ' Companies and persons are limited by inner joins to the rows of
                                ' strTABLE_ABOS whose CRMUSERNAME equals the current cRM user
                                ' name. GetSQLValue turns that user name into the literal used for
                                ' the comparison.
                                strSQL_Count = "SELECT COUNT(*)" & vbCrLf &
                                               "  FROM [" & strTable_Firmen & "]" & vbCrLf &
                                               "    INNER JOIN [" & strTABLE_ABOS & "] ON [" & strTable_Firmen & "].[" & .FIRM_SID & "] = [" & strTABLE_ABOS & "].[" & strABOS_SID_Firma & "]" & vbCrLf &
                                               " WHERE ([" & strTABLE_ABOS & "].[CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME", False, "", False) & ") " & vbCrLf &
                                               "UNION ALL" & vbCrLf &
                                               "SELECT COUNT(*)" & vbCrLf &
                                               "  FROM [" & strTable_Personen & "]" & vbCrLf &
                                               "    INNER JOIN [" & strTABLE_ABOS & "] ON [" & strTable_Personen & "].[" & .PERS_SID & "] = [" & strTABLE_ABOS & "].[RECID_PERSONEN]" & vbCrLf &
                                               " WHERE ([" & strTABLE_ABOS & "].[CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME", False, "", False) & ")"

                                strSQL_Select = "SELECT '" & strTable_Firmen.Replace("'", "''") & "' AS [SrcTable]" & vbCrLf &
                                                "     , [" & strTable_Firmen & "].[" & .FIRM_SID & "] AS [SID]" & vbCrLf &
                                                "     , " & strField_Firma1 & " AS [FIELD1]" & vbCrLf &
                                                "     , " & strField_Firma2 & " AS [FIELD2]" & vbCrLf &
                                                "     , " & strField_Firma3 & " AS [FIELD3]" & vbCrLf &
                                                "     , " & strField_Firmen_Ort & " AS [FIELD4]" & vbCrLf &
                                                "     , " & strField_Firmen_PLZ & " AS [FIELD5]" & vbCrLf &
                                                "  FROM [" & strTable_Firmen & "]" & vbCrLf &
                                                "    INNER JOIN [" & strTABLE_ABOS & "] ON [" & strTable_Firmen & "].[" & .FIRM_SID & "] = [" & strTABLE_ABOS & "].[" & strABOS_SID_Firma & "]" & vbCrLf &
                                                " WHERE [" & strTABLE_ABOS & "].[CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME", False, "", False) & vbCrLf &
                                                "UNION" & vbCrLf &
                                                "SELECT '" & strTable_Personen.Replace("'", "''") & "' AS [SrcTable]" & vbCrLf &
                                                "     , [" & strTable_Personen & "].[" & .PERS_SID & "] AS [SID]" & vbCrLf &
                                                "     , " & strField_Pers_SIDFirma & " AS [FIELD1]" & vbCrLf &
                                                "     , " & strField_Pers_Name & " AS [FIELD2]" & vbCrLf &
                                                "     , " & strField_Pers_Vorname & " AS [FIELD3]" & vbCrLf &
                                                "     , " & strField_Pers_Anrede & " AS [FIELD4]" & vbCrLf &
                                                "     , " & strField_Pers_Position & " AS [FIELD5]" & vbCrLf &
                                                "  FROM [" & strTable_Personen & "]" & vbCrLf &
                                                "    INNER JOIN [" & strTABLE_ABOS & "] ON [" & strTable_Personen & "].[" & .PERS_SID & "] = [" & strTABLE_ABOS & "].[RECID_PERSONEN]" & vbCrLf &
                                                " WHERE ([" & strTABLE_ABOS & "].[CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME", False, "", False) & ")"

                        End Select

                    End With

                Case Else
                    'all other tables

                    Dim strTable_KOMM As String = String.Empty

                    ' Appointments and tasks both read from the communication table and use
                    ' KOMM_SID as the key column. They differ only in their type ID.
                    Select Case strSyncType
                        Case "Appointment"
                            strTypeID = objConnector.Settings.TypeID_Appt
                            strTable_KOMM = objConnector.Settings.KOMM_SID
                        Case "Task"
                            strTypeID = objConnector.Settings.TypeID_Task
                            strTable_KOMM = objConnector.Settings.KOMM_SID
                    End Select

                    ' All four settings are needed to build a query. If any of them is empty, both
                    ' statements stay empty and the method returns 0.
                    If strTable_KOMM.Length > 0 And objConnector.Settings.Table_KOMMUNIKATION.Length > 0 And strUserID.Length > 0 And objConnector.Settings.KOMM_REL_Emp.Length > 0 Then
                        'valid library detected
                        For i As Integer = 1 To 3

                            ' Optional columns are appended in a fixed order: subject, then begin
                            ' date and time, then end date and time. A date column is added only
                            ' together with its time column. With only the subject configured, the
                            ' select becomes SELECT [key], [subject] FROM ...; SyncAll reads only
                            ' column 0.
                            Select Case i
                                Case 1
                                    If objConnector.Settings.KOMM_Betreff.Length > 0 Then strSQL_Select &= ", [" & objConnector.Settings.KOMM_Betreff & "]"
                                Case 2
                                    If objConnector.Settings.KOMM_Beginn.Length > 0 And objConnector.Settings.KOMM_BeginnStd.Length > 0 Then strSQL_Select &= ", [" & objConnector.Settings.KOMM_Beginn & "], [" & objConnector.Settings.KOMM_BeginnStd & "]"
                                Case 3
                                    If objConnector.Settings.KOMM_Ende.Length > 0 And objConnector.Settings.KOMM_EndeStd.Length > 0 Then strSQL_Select &= ", [" & objConnector.Settings.KOMM_Ende & "], [" & objConnector.Settings.KOMM_EndeStd & "]"
                            End Select

                        Next

                        ' A record counts as the user's own when the user is its employee, or also
                        ' its delegate if a delegate column is configured.
                        If objConnector.Settings.KOMM_REL_Deleg.Length > 0 Then
                            strSQLWHERE_2 = "(([" & objConnector.Settings.KOMM_REL_Emp & "] = " & strUserID & ") OR ([" & objConnector.Settings.KOMM_REL_Deleg & "] = " & strUserID & "))"
                        Else
                            strSQLWHERE_2 = " ([" & objConnector.Settings.KOMM_REL_Emp & "] = " & strUserID & ")"
                        End If

                        'select items
                        Select Case strSyncType
                            ' The key column is put in front here, which turns the partial column
                            ' list in strSQL_Select into a complete statement.
                            Case "Appointment"
                                'restrict to future items
                                strSQL_Select = "SELECT [" & strTable_KOMM & "]" & strSQL_Select & vbCrLf &
                                                    "  FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbCrLf &
                                                    " WHERE ([" & objConnector.Settings.KOMM_Typ & "] = " & objConnector.objDb.GetSQLValue(strTypeID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Typ, False, "", False) & ")" & vbCrLf &
                                                    "   AND ([" & objConnector.Settings.KOMM_Beginn & "] >= " & objConnector.objDb.GetSQLDate(DateTime.Today, False) & ")" & vbCrLf &
                                                    "   AND " & strSQLWHERE_2
                            Case "Task"
                                'restrict to open tasks
                                strSQL_Select = "SELECT [" & strTable_KOMM & "]" & strSQL_Select & vbCrLf &
                                                    "  FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbCrLf &
                                                    " WHERE ([" & objConnector.Settings.KOMM_Typ & "] = " & objConnector.objDb.GetSQLValue(strTypeID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Typ, False, "", False) & ")" & vbCrLf &
                                                    "   AND ([" & objConnector.Settings.KOMM_Status & "] <> " & objConnector.objDb.GetSQLValue(objConnector.Settings.State_Complete, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Status, False, "", False) & ")" & vbCrLf &
                                                    "   AND " & strSQLWHERE_2
                        End Select

                        ' The count repeats the select's filters. If picks the open-status test
                        ' for tasks and the start-date test for anything else, which in this
                        ' branch means appointments. The result is a single row.
                        strSQL_Count = "SELECT COUNT(*) AS [RECCOUNT]" & vbCrLf &
                                       "  FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbCrLf &
                                       " WHERE ([" & objConnector.Settings.KOMM_Typ & "] =  " & objConnector.objDb.GetSQLValue(strTypeID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Typ, False, "", False) & ")" & vbCrLf &
                                       If(strSyncType = "Task",
                                          "   AND ([" & objConnector.Settings.KOMM_Status & "] <> " & objConnector.objDb.GetSQLValue(objConnector.Settings.State_Complete, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Status, False, "", False) & ")",
                                          "   AND ([" & objConnector.Settings.KOMM_Beginn & "] >= " & objConnector.objDb.GetSQLDate(DateTime.Today, False) & ")") & vbCrLf &
                                       "   AND " & strSQLWHERE_2

                    End If

            End Select
        End If

        ' Both statements must exist. The count runs first in a reader of its own and the select
        ' only afterwards, so an exception from the count also keeps objDbIDs unloaded.
        If strSQL_Select.Length > 0 And strSQL_Count.Length > 0 Then

            objLogger.Write("SQL-Command = " & strSQL_Select, UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            objLogger.Write("SQL-Count-Command = " & strSQL_Count, UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

            Try

                Dim rst As clsSQL_Reader = Nothing
                Dim intCountCompanies As Integer = 0
                Dim intCountPersons As Integer = 0

                rst = New clsSQL_Reader(objConnector.objDb, 0)
                rst.Get_QueryResult(strSQL_Count, CommandBehavior.SingleResult)

                If Not rst.ResultSet Is Nothing AndAlso rst.ResultSet.HasRows Then

                    Dim i As Integer = 0

                    Do While rst.ResultSet.Read()

                        ' For contacts, the first row is the company count and the second the
                        ' person count. For appointments and tasks, the single row lands in
                        ' intCountCompanies, but only the sum is logged. Every row adds to
                        ' intCount, so for example 12 companies and 30 persons give 42.
                        If i = 0 Then
                            intCountCompanies = rst.ResultSet.Item(0)
                        ElseIf i = 1 Then
                            intCountPersons = rst.ResultSet.Item(0)
                        End If

                        intCount += rst.ResultSet.Item(0)

                        i += 1
                    Loop

                End If

                rst.Close()
                rst = Nothing

                Select Case strSyncType
                    Case "Appointment"
                        objLogger.Write(intCount.ToString & " appointment" & IIf(intCount = 1, "", "s") & " found in cRM", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    Case "Task"
                        objLogger.Write(intCount.ToString & " task" & IIf(intCount = 1, "", "s") & " found in cRM", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    Case Else
                        objLogger.Write(intCountCompanies.ToString & " compan" & IIf(intCountCompanies = 1, "y", "ies") & " and " & intCountPersons.ToString & " person" & IIf(intCountPersons = 1, "", "s") & " found in cRM", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                End Select

                ' The key result is left open in objDbIDs. SyncAll's Db loop reads it and closes
                ' it.
                objDbIDs.Get_QueryResult(strSQL_Select, CommandBehavior.SingleResult)

            Catch sqlex As SqlException
                objLogger.Write(sqlex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try

        End If

        Return intCount

    End Function

    ''' <summary>
    ''' Looks up the Db key of an untagged Outlook item by comparing its fields with the configured
    ''' Db columns, and returns the first key found. It returns an empty string when nothing
    ''' matches, when either side has no criterion, or when the query throws. Contacts are matched
    ''' against a company-or-person UNION, and appointments and tasks against the communication
    ''' records of strUserID. It reads objFolderSettings, so it must run after GetcRMItems has
    ''' reloaded the default folder's settings.
    ''' </summary>
    Private Function FindDbMatch(ByVal Item As Object) As String
        'Get cRM key of Db item, if found

        Dim objGetKeys As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb, 0)
        Dim UserItem As Outlook.UserProperty
        Dim strKey As String = String.Empty
        Dim strSQL_GetKey As String = String.Empty
        Dim strField_CRM_SID As String = String.Empty
        Dim strField_CRM_SIDA As String = String.Empty
        Dim strField_Firma As String = String.Empty
        Dim strField_Nachname As String = String.Empty
        Dim strTypeID As String = String.Empty
        Dim strTable_Firmen As String = String.Empty
        Dim strTable_Personen As String = String.Empty
        Dim strSQLCommand_1 As String = String.Empty
        Dim strSQLCommand_2 As String = String.Empty
        Dim strComName(2) As String
        Dim strName(1) As String

        If strSyncType = "Contact" OrElse strSyncType = "Distribution" Then
            strTable_Firmen = objConnector.Settings.Table_FIRMEN
            strTable_Personen = objConnector.Settings.Table_PERSONEN

            ' The folder's cRMSyncMode limits the search to the record set that GetcRMItems loads:
            ' the strTABLE_ABOS rows of the current user, the members of the distribution, or all
            ' companies and persons. The @CRITERIA_A and @CRITERIA_P placeholders are filled in
            ' further down.
            Select Case CInt(Val(objFolderSettings.Item("cRMSyncMode")))
                Case EntryRecognition.ByAbo

                    strSQL_GetKey = "SELECT [" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_SID & "] AS [SID]" & vbCrLf &
                                    "  FROM [" & strTable_Firmen & "]" & vbCrLf &
                                    "    INNER JOIN [" & strTABLE_ABOS & "] ON [" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_SID & "] = [" & strTABLE_ABOS & "].[" & strABOS_SID_Firma & "]" & vbCrLf &
                                    " WHERE ([" & strTABLE_ABOS & "].[CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME", False, "", False) & ")" & vbCrLf &
                                    "   AND @CRITERIA_A " & vbCrLf &
                                    "UNION" & vbCrLf &
                                    "SELECT [" & strTable_Personen & "].[" & objConnector.Settings.PERS_SID & "] AS [SID]" & vbCrLf &
                                    "  FROM [" & strTable_Personen & "]" & vbCrLf &
                                    "    INNER JOIN [" & strTABLE_ABOS & "] ON [" & strTable_Personen & "].[" & objConnector.Settings.PERS_SID & "] = [" & strTABLE_ABOS & "].[RECID_PERSONEN]" & vbCrLf &
                                    " WHERE ([" & strTABLE_ABOS & "].[CRMUSERNAME] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, strTABLE_ABOS, "CRMUSERNAME", False, "", False) & ")" & vbCrLf &
                                    "  AND @CRITERIA_P"
                Case EntryRecognition.ByDistribution

                    Dim strTable_zVert As String = objConnector.Settings.Table_zVERTEILER

                    strSQL_GetKey = "SELECT [" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_SID & "] AS [SID]" & vbCrLf &
                                    "  FROM [" & strTable_Firmen & "]" & vbCrLf &
                                    "    INNER JOIN [" & strTable_zVert & "] ON [" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_SID & "] = [" & strTable_zVert & "].[" & objConnector.Settings.zVERT_SID_Firma & "]" & vbCrLf &
                                    " WHERE ([" & strTable_zVert & "].[" & objConnector.Settings.zVERT_RECID_Vert & "] = " & objConnector.objDb.GetSQLGUID(strSID_Dist) & ")" & vbCrLf &
                                    "   AND @CRITERIA_A " & vbCrLf &
                                    "UNION" & vbCrLf &
                                    "SELECT [" & strTable_Personen & "].[" & objConnector.Settings.PERS_SID & "] AS [SID]" & vbCrLf &
                                    "  FROM [" & strTable_Personen & "]" & vbCrLf &
                                    "    INNER JOIN [" & strTable_zVert & "] ON [" & strTable_Personen & "].[" & objConnector.Settings.PERS_SID & "] = [" & strTable_zVert & "].[" & objConnector.Settings.zVERT_SID_Pers & "]" & vbCrLf &
                                    " WHERE ([" & strTable_zVert & "].[" & objConnector.Settings.zVERT_RECID_Vert & "] = " & objConnector.objDb.GetSQLGUID(strSID_Dist) & ")" & vbCrLf &
                                    "   AND @CRITERIA_P"
                Case Else

                    strSQL_GetKey = "SELECT [" & strTable_Firmen & "].[" & objConnector.Settings.FIRM_SID & "] AS [SID]" & vbCrLf &
                                    "  FROM [" & strTable_Firmen & "]" & vbCrLf &
                                    " WHERE @CRITERIA_A " & vbCrLf &
                                    "UNION" & vbCrLf &
                                    "SELECT [" & strTable_Personen & "].[" & objConnector.Settings.PERS_SID & "] AS [SID]" & vbCrLf &
                                    " FROM [" & strTable_Personen & "]" & vbCrLf &
                                    " WHERE @CRITERIA_P"
            End Select

            If strSQL_GetKey.Length > 0 Then
                'do details check
                strComName = Split_CompanyName(IsNullOrNothing(Item.CompanyName, "").ToString)
                strName = Split_Title(IsNullOrNothing(Item.Title, "").ToString)

                ' Each of the five rounds adds at most one condition per side. On the company side
                ' these are name parts 1 to 3, the postal code and the city. On the person side
                ' they are the cRMSIDA company key, last name, first name, the first title part
                ' and the job title. Conditions are added only for configured columns, and all of
                ' them are equalities.
                For i As Integer = 1 To 5
                    'SearchStrings
                    Select Case i
                        Case 1

                            If objConnector.Settings.FIRM_Firma1.Length > 0 Then
                                strSQLCommand_1 &= vbCrLf & " AND ([" & objConnector.Settings.FIRM_Firma1 & "] = " & objConnector.objDb.GetSQLValue(strComName(0), strTable_Firmen, objConnector.Settings.FIRM_Firma1, False, "", False) & ")"
                            End If

                            If objConnector.Settings.PERS_SID_Firma.Length > 0 Then
                                ' A person is tied to a company only when the item carries a
                                ' cRMSIDA user property. The literal built from it must be longer
                                ' than two characters before it is added as a condition.
                                UserItem = Item.UserProperties.Find("cRMSIDA")

                                If Not UserItem Is Nothing Then
                                    strField_CRM_SIDA = objConnector.objDb.GetSQLValue(UserItem.Value.ToString, strTable_Personen, objConnector.Settings.PERS_SID_Firma, False, "", False)

                                    If objConnector.Settings.PERS_SID_Firma.Length > 0 And strField_CRM_SIDA.Length > 2 Then
                                        'compare company key
                                        strSQLCommand_2 &= vbCrLf & " AND ([" & objConnector.Settings.PERS_SID_Firma & "] = " & strField_CRM_SIDA & ")"
                                    End If

                                    UserItem = Nothing
                                End If

                            End If

                        Case 2

                            If objConnector.Settings.FIRM_Firma2.Length > 0 Then
                                strSQLCommand_1 &= vbCrLf & " AND ([" & objConnector.Settings.FIRM_Firma2 & "] = " & objConnector.objDb.GetSQLValue(strComName(1), strTable_Firmen, objConnector.Settings.FIRM_Firma2, False, "", False) & ")"
                            End If

                            If objConnector.Settings.PERS_Name.Length > 0 Then
                                strSQLCommand_2 &= vbCrLf & " AND ([" & objConnector.Settings.PERS_Name & "] = " & objConnector.objDb.GetSQLValue(Item.LastName.ToString, strTable_Personen, objConnector.Settings.PERS_Name, False, "", False) & ")"
                            End If

                        Case 3

                            If objConnector.Settings.FIRM_Firma3.Length > 0 Then
                                strSQLCommand_1 &= vbCrLf & " AND ([" & objConnector.Settings.FIRM_Firma3 & "] = " & objConnector.objDb.GetSQLValue(strComName(2), strTable_Firmen, objConnector.Settings.FIRM_Firma3, False, "", False) & ")"
                            End If

                            If objConnector.Settings.PERS_Vorname.Length > 0 Then
                                strSQLCommand_2 &= vbCrLf & " AND ([" & objConnector.Settings.PERS_Vorname & "] = " & objConnector.objDb.GetSQLValue(Item.FirstName.ToString, strTable_Personen, objConnector.Settings.PERS_Vorname, False, "", False) & ")"
                            End If

                        Case 4

                            If objConnector.Settings.FIRM_PLZ.Length > 0 Then
                                strSQLCommand_1 &= vbCrLf & " AND ([" & objConnector.Settings.FIRM_PLZ & "] = " & objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.BusinessAddressPostalCode, "").ToString.Trim, strTable_Firmen, objConnector.Settings.FIRM_PLZ, False, "", False) & ")"
                            End If

                            If objConnector.Settings.PERS_Anrede.Length > 0 Then
                                strSQLCommand_2 &= vbCrLf & " AND ([" & objConnector.Settings.PERS_Anrede & "] = " & objConnector.objDb.GetSQLValue(strName(0), strTable_Personen, objConnector.Settings.PERS_Anrede, False, "", False) & ")"
                            End If

                        Case 5

                            If objConnector.Settings.FIRM_Ort.Length > 0 Then
                                strSQLCommand_1 &= vbCrLf & " AND ([" & objConnector.Settings.FIRM_Ort & "] = " & objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.BusinessAddressCity, "").ToString.Trim, strTable_Firmen, objConnector.Settings.FIRM_Ort, False, "", False) & ")"
                            End If

                            If objConnector.Settings.PERS_Position.Length > 0 Then
                                strSQLCommand_2 &= vbCrLf & " AND ([" & objConnector.Settings.PERS_Position & "] = " & objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.JobTitle, "").ToString.Trim, strTable_Personen, objConnector.Settings.PERS_Position, False, "", False) & ")"
                            End If

                    End Select

                Next

                ' Each criterion starts with vbCrLf (2 characters) plus " AND" (4 characters), so
                ' Substring(6) strips exactly that and leaves " ([..." as the first condition.
                ' Without a configured criterion on both sides there is no match (no key).
                If strSQLCommand_1.Length = 0 OrElse strSQLCommand_2.Length = 0 Then Return strKey
                strSQLCommand_1 = strSQLCommand_1.Substring(6)
                strSQLCommand_2 = strSQLCommand_2.Substring(6)

                ' Each placeholder appears once in every template and becomes the AND chain for
                ' its side, company conditions for the company branch and person conditions for
                ' the person branch.
                strSQL_GetKey = strSQL_GetKey.Replace("@CRITERIA_A", strSQLCommand_1)
                strSQL_GetKey = strSQL_GetKey.Replace("@CRITERIA_P", strSQLCommand_2)
            End If

        Else

            Select Case strSyncType
                Case "Appointment"
                    strTypeID = objConnector.Settings.TypeID_Appt
                Case "Task"
                    strTypeID = objConnector.Settings.TypeID_Task
            End Select


            strField_CRM_SID = objConnector.Settings.KOMM_SID

            ' Without the key column, the employee column and the table, no query is built and the
            ' method returns an empty key.
            If strField_CRM_SID.Length > 0 And objConnector.Settings.KOMM_REL_Emp.Length > 0 And objConnector.Settings.Table_KOMMUNIKATION.Length > 0 Then
                'Unregistrated contact
                'change cRM Key field
                strSQL_GetKey = "SELECT [" & strField_CRM_SID & "]" & vbCrLf &
                                "  FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbCrLf &
                                " WHERE ([" & objConnector.Settings.KOMM_Typ & "] =  " & objConnector.objDb.GetSQLValue(strTypeID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Typ, False, "", False) & ")" & vbCrLf &
                                "   AND ([" & objConnector.Settings.KOMM_REL_Emp & "] = " & strUserID & ")"
                ' In this branch strField_Firma holds the column name and strField_Nachname the
                ' SQL literal for it. Appointments use Start and End, tasks use StartDate and
                ' DueDate, the time columns are compared as HH:mm values, and the subject is
                ' trimmed first.
                For i As Integer = 1 To 5
                    'SearchStrings
                    strField_Firma = ""
                    strField_Nachname = ""

                    Select Case i
                        Case 1
                            If objConnector.Settings.KOMM_Beginn.Length > 0 Then

                                strField_Firma = objConnector.Settings.KOMM_Beginn

                                Select Case strSyncType
                                    Case "Appointment"
                                        strField_Nachname = objConnector.objDb.GetSQLDate(Item.Start, False)
                                    Case "Task"
                                        strField_Nachname = objConnector.objDb.GetSQLDate(Item.StartDate, False)
                                End Select

                            End If
                        Case 2
                            If objConnector.Settings.KOMM_BeginnStd.Length > 0 Then

                                strField_Firma = objConnector.Settings.KOMM_BeginnStd

                                Select Case strSyncType
                                    Case "Appointment"
                                        strField_Nachname = objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.Start, Nothing), objConnector.Settings.Table_KOMMUNIKATION, strField_Firma, False, "HH:mm", True)
                                    Case "Task"
                                        strField_Nachname = objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.StartDate, Nothing), objConnector.Settings.Table_KOMMUNIKATION, strField_Firma, False, "HH:mm", True)
                                End Select

                            End If
                        Case 3
                            If objConnector.Settings.KOMM_Ende.Length > 0 Then

                                strField_Firma = objConnector.Settings.KOMM_Ende

                                Select Case strSyncType
                                    Case "Appointment"
                                        strField_Nachname = OLDate2SQL(Item.End, False, False)
                                    Case "Task"
                                        strField_Nachname = OLDate2SQL(Item.DueDate, False, False)
                                End Select

                            End If
                        Case 4
                            If objConnector.Settings.KOMM_EndeStd.Length > 0 Then

                                strField_Firma = objConnector.Settings.KOMM_EndeStd

                                Select Case strSyncType
                                    Case "Appointment"
                                        strField_Nachname = objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.End, Nothing), objConnector.Settings.Table_KOMMUNIKATION, strField_Firma, False, "HH:mm", True)
                                    Case "Task"
                                        strField_Nachname = objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.DueDate, Nothing), objConnector.Settings.Table_KOMMUNIKATION, strField_Firma, False, "HH:mm", True)
                                End Select

                            End If
                        Case 5
                            If objConnector.Settings.KOMM_Betreff.Length > 0 Then

                                strField_Firma = objConnector.Settings.KOMM_Betreff
                                strField_Nachname = objConnector.objDb.GetSQLValue(IsNullOrNothing(Item.Subject, "").ToString.Trim, objConnector.Settings.Table_KOMMUNIKATION, strField_Firma, False, "", False)
                            End If
                    End Select

                    ' A condition is appended only when both the column name and its literal are
                    ' non-empty, so columns that are not configured are left out of the
                    ' comparison.
                    If strField_Firma.Length > 0 And strField_Nachname.Length > 0 Then
                        strSQL_GetKey &= vbCrLf & " AND ([" & strField_Firma & "] = " & strField_Nachname & ")"
                    End If

                Next


            End If
        End If

        If strSQL_GetKey.Length > 0 Then

            Try


                ' CommandBehavior.SingleRow means only the first matching record is read. When
                ' several records match equally, the key returned is whichever row the database
                ' delivers first.
                objGetKeys.Get_QueryResult(strSQL_GetKey, CommandBehavior.SingleRow)

                With objGetKeys
                    If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                        If .ResultSet.Read Then
                            strKey = .ResultSet.Item(0).ToString
                        End If
                    End If
                End With

                objGetKeys.Close()

            Catch ex As SqlException
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                objGetKeys = Nothing
            End Try

        End If

        Return strKey

    End Function

    ''' <summary>
    ''' Searches every configured folder of the current sync type for an item whose cRMSID user
    ''' property equals SID, and returns the first hit or Nothing. If Restrict throws for a folder,
    ''' that folder is skipped silently and the search goes on with the next one.
    ''' </summary>
    Private Function OL_GetItemBySID(ByVal SID As String) As Object

        'get item with specified key

        Dim OLFolders As Dictionary(Of String, String)
        Dim OLFolder As Outlook.MAPIFolder
        Dim OLItems As Outlook.Items = Nothing
        Dim OLItem As Object = Nothing

        OLFolders = objConnector.Settings.GetOLFolders(strSyncType, "", True)

        If OLFolders.Count > 0 Then

            For Each kvpFolderDef As KeyValuePair(Of String, String) In OLFolders
                'everything will be processed:
                'by default folders for each single item typ

                OLFolder = GetFolderObject(kvpFolderDef.Key)

                If Not OLFolder Is Nothing Then

                    Try

                        ' SID is placed in double quotes inside the filter, so for SID = K1 the
                        ' filter reads [cRMSID]="K1".
                        OLItems = OLFolder.Items.Restrict("[cRMSID]=""" & SID & """")

                        If Not OLItems Is Nothing AndAlso OLItems.Count > 0 Then
                            OLItem = OLItems.Item(1)
                            Exit For
                        End If

                    Catch

                    End Try

                Else
                    objLogger.Write("Folder with ID " & kvpFolderDef.Value & " not found!", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                End If

            Next

            ' Not finding an item is normal for Db records that were never synchronized, so it is
            ' logged only at debug level.
            If OLItem Is Nothing Then
                objLogger.Write("Failed to load Outlook item", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Else
            objLogger.Write("No Outlook folders specified for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LEVEL_DEBUG, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return OLItem

    End Function

    ''' <summary>
    ''' Compares EntryIDs exactly and case-sensitively against OL_EntryIDs, and returns False when
    ''' the Outlook pass accepted nothing.
    ''' </summary>
    Private Function IsOLSyncMember(EntryID As String) As Boolean
        'Check if item is a member of initial Outlook-item list

        IsOLSyncMember = False

        If Not OL_EntryIDs Is Nothing Then
            IsOLSyncMember = Array.IndexOf(OL_EntryIDs, EntryID) >= 0
        End If

    End Function


End Class
