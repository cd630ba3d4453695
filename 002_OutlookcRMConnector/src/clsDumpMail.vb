' Files an Outlook mail as one or more records in the CRM communication table and writes the
' outcome back onto the mail as user properties. DoDump is the entry for a mail in a watched
' folder. It loads folder settings and link definitions, wraps the Outlook item, and resolves
' sender and recipients to CRM employees, persons or organisations through GetMailAddresses and
' FindcRMEntry. It then filters out colleagues, confirms with the user in GetConfirmation, reads
' link references from the subject, and calls SaveMail once per remaining contact; SaveMail hands
' the file or BLOB copy and the INSERT to MailToDb. CreateSingleDump files the mail for one given
' contact, with dialogs suppressed through bolDumpByAssignmentPanel. Every change to the Outlook
' item is buffered in colMailChanges and applied in one pass by OL_SaveMail at the end, and the
' instance fields carry state between these steps that DoDump does not reset, so one instance
' serves one mail.
Imports System.Text.RegularExpressions
Imports MAPIFolder = Microsoft.Office.Interop.Outlook.MAPIFolder
Imports UserProperty = Microsoft.Office.Interop.Outlook.UserProperty

''' <summary>
''' Holds a wrapper around an Outlook COM item, a shared SQL reader and per-link arrays, all of
''' which Dispose releases; disposing therefore belongs after DoDump or CreateSingleDump has
''' returned and OL_SaveMail has written the item.
''' </summary>
Public Class clsDumpMail
    Implements System.IDisposable

    ''' <summary>
    ''' One buffered edit to the Outlook item. Instances pile up in colMailChanges and are replayed
    ''' in insertion order by OL_SaveMail, but only when the final state is the 000398 or 000429
    ''' text; for any other state the buffer is ignored and only the cRM property is written.
    ''' </summary>
    Public Class clsMailChange
        ''' <summary>
        ''' OL_SaveMail handles Categories_Update by replacing the whole Categories string with
        ''' ObjectValue, ignoring ObjectName, and Property_Update by adding a text user property
        ''' named ObjectName; NoAction matches no case there and is skipped.
        ''' </summary>
        Public Enum MAILCHANGEACTION
            NoAction = 0
            Categories_Update = 1
            Property_Update = 2
        End Enum

        Public Action As MAILCHANGEACTION = MAILCHANGEACTION.NoAction
        Public ObjectName As String = String.Empty
        Public ObjectValue As String = String.Empty

        Public Sub New(ByVal NewAction As MAILCHANGEACTION, ByVal NewObjectName As String, ByVal NewObjectValue As String)
            Me.Action = NewAction
            Me.ObjectName = NewObjectName
            Me.ObjectValue = NewObjectValue
        End Sub
    End Class

    ''' <summary>
    ''' Link definitions built by Load_LinkConfig, keyed by their 1-based position as a string.
    ''' EditLinks looks entries up by that key and may replace the whole collection with the
    ''' dialog's result, or set it to Nothing on cancel, which is why Dispose checks it for Nothing.
    ''' </summary>
    Private colMailLinks As New Collection
    ''' <summary>
    ''' Buffered item edits in the order they were queued: re-queued or new cRMSID entries, the
    ''' category change from MailToDb, and the cRM state added last by DoDump or CreateSingleDump.
    ''' OL_SaveMail first deletes every property whose name starts with cRM, so anything not queued
    ''' here is lost when the buffer is applied.
    ''' </summary>
    Private colMailChanges As New List(Of clsMailChange)
    ''' <summary>
    ''' Filled by MailToDb only after the inserted row has been read back; DoDump's Finally block
    ''' hands the list to frmAssignApptTask.
    ''' </summary>
    Private lstMailDumps As New List(Of clsMailDumpInfo)     'Liste mit den Infos der abgelegten Mails, um daraus ggf. weitere Kommunikationen (Aufgabe/Termin) zu generieren
    ''' <summary>
    ''' Wrapper around the Outlook item; OL_SaveMail may dispose it and load a fresh one from
    ''' strEntryID and strFolderID while retrying a save.
    ''' </summary>
    Private objMail As clsMailItem
    ''' <summary>
    ''' Per-folder switches are read through Item(key) and Val, so a missing or non-numeric value
    ''' counts as 0 and the option as off.
    ''' </summary>
    Private objFolderSettings As clsFolderSettings = Nothing
    ''' <summary>
    ''' A single reader is shared by MailToDb, FindcRMEntry, Get_LinkInfos, Get_LinkSubInfos and
    ''' EditLinks. Each of them runs one query, reads the result and closes the reader before the
    ''' next query, so these calls must not interleave.
    ''' </summary>
    Private objDbReader As New clsSQL_Reader(objConnector.objDb, 0)

    ''' <summary>
    ''' Written by GetDirection and read by MailToDb to pick the direction type. GetDirection leaves
    ''' it untouched in some cases, and Unknown makes MailToDb leave the direction column out of the
    ''' INSERT.
    ''' </summary>
    Private enumDirection As EntryDirection = EntryDirection.Unknown
    ''' <summary>
    ''' Category SIDs chosen in the category dialog. With CategoryModel 0 only element 0 goes into
    ''' the record's category column; with model 1 one assignment row per element is inserted after
    ''' the record.
    ''' </summary>
    Private strSelectedCategories() As String = Nothing
    ''' <summary>
    ''' Kept so OL_SaveMail can reload the item by its IDs after a failed save.
    ''' </summary>
    Private strEntryID As String = String.Empty
    Private strFolderID As String = String.Empty
    ''' <summary>
    ''' Value for the employee relation column of the communication table. It is the default
    ''' employee of a new record and is used to drop the current user from the recipient list.
    ''' </summary>
    Private strUserID As String = String.Empty
    ''' <summary>
    ''' Employee SID of the current user. It is compared with the sender key for the UniqueDump rule
    ''' and with the first employee match in FindcRMEntry, so it must be set before GetMailAddresses
    ''' runs.
    ''' </summary>
    Private strUserSID As String = String.Empty
    ''' <summary>
    ''' Employee put on the next inserted record. MailToDb clears it after each successful INSERT,
    ''' so only the first record of a mail carries the employee, and DoDump reads a still non-empty
    ''' value as a sign that no record was written.
    ''' </summary>
    Private strEmployeeID As String = String.Empty
    ''' <summary>
    ''' Return value of CreateSingleDump: the SID of a matching existing record or of the record
    ''' SaveMail has just created.
    ''' </summary>
    Private strMail_cRMSID As String = String.Empty
    ''' <summary>
    ''' Comma-separated addresses of the matched recipients, shown in prompts by GetMailDisplayName.
    ''' </summary>
    Private strReceiverNames As String = String.Empty
    ''' <summary>
    ''' Outcome text written into the cRM property; it starts as the 000398 text and the paths
    ''' through DoDump overwrite it. OL_SaveMail decides by this value whether the whole buffer or
    ''' only the state is applied.
    ''' </summary>
    Private strResultState As String = GetCultureString("000398")
    ''' <summary>
    ''' Suffix for the next cRMSID property and part of the dump file name. At 1, Get_SaveIndex
    ''' yields no suffix, so the first record is stored as cRMSID, the second as cRMSID2, and so on.
    ''' </summary>
    Private SaveIndex As Integer = 1
    Private enumActionType As EventActionType
    ''' <summary>
    ''' Makes GetConfirmation run at most once; CreateSingleDump sets it beforehand to skip the
    ''' prompts altogether.
    ''' </summary>
    Private bolIsConfirmed As Boolean = False
    ''' <summary>
    ''' Limits the category dialog to the first MailToDb call, even when the mail is filed for
    ''' several contacts.
    ''' </summary>
    Private bolCategoriesSpecified As Boolean = False
    ''' <summary>
    ''' Cleared by GetConfirmation for a private mail or a declined prompt; DoDump and FindcRMEntry
    ''' stop filing when it is False.
    ''' </summary>
    Private bolSaveMail As Boolean = True
    Private bolHasActiveLinks As Boolean = False
    Private bolEditLinks As Boolean = False
    ''' <summary>
    ''' True only while CreateSingleDump runs. It suppresses the category dialog, link lookups, the
    ''' multi-match picker and the link columns, and makes SaveMail copy the new SID into
    ''' strMail_cRMSID.
    ''' </summary>
    Private bolDumpByAssignmentPanel As Boolean = False
    ''' <summary>
    ''' Set when the link dialog is aborted or no dump path can be built. Once True, no further
    ''' record is written for this mail, and nothing clears it again.
    ''' </summary>
    Private bolAbort As Boolean = False
    ''' <summary>
    ''' Counts employee matches across every FindcRMEntry call of this instance: the sender first,
    ''' then the recipients in order.
    ''' </summary>
    Private intEmployees As Integer = 0
    ''' <summary>
    ''' True when the very first employee matched for this mail is the current user; DoDump then
    ''' files the mail despite UniqueDump.
    ''' </summary>
    Private bolFirstEmployee As Boolean = False


    ''' <summary>
    ''' Key is the matched SID or "not found", and is emptied later when the sender is not to be
    ''' filed. Value is the table the match came from, which is how employees are told apart from
    ''' persons and organisations.
    ''' </summary>
    Private kvpSender As KeyValuePair(Of String, String)
    ''' <summary>
    ''' Matched recipients as SID to table name, without duplicates and without the sender's SID;
    ''' rebuilt by every GetMailAddresses call.
    ''' </summary>
    Private dicRecipientIDs As Dictionary(Of String, String)

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second call finds disposedValue set and does nothing; the disposing argument is not
        ' consulted.
        If Not Me.disposedValue Then
            ' colMailLinks can already be Nothing after the EditLinks dialog was cancelled, hence
            ' the check before walking it.
            If Not colMailLinks Is Nothing Then
                For Each objLink As clsLinkConfig In colMailLinks
                    objLink.Rec_LinkNames = Nothing
                    objLink.Rec_MainSIDs = Nothing
                    objLink.Rec_SubSIDs = Nothing
                    objLink.ResultStates = Nothing
                Next
                colMailLinks.Clear()
                colMailLinks = Nothing
            End If

            If Not objDbReader Is Nothing Then
                ' Errors on close are swallowed so the rest of the cleanup still runs.
                Try : objDbReader.Close()
                Catch : End Try
                objDbReader = Nothing
            End If

            If Not objFolderSettings Is Nothing Then
                objFolderSettings = Nothing
            End If

            ' DisposeObject releases the wrapper and with it the Outlook item.
            If Not objMail Is Nothing Then
                DisposeObject(objMail)
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Main entry for a mail in a watched folder. ActionType 4 is an explicit request to file: it
    ''' refiles a mail that already carries a cRM state and lets the run continue when neither
    ''' sender nor recipients matched. Returns True when the mail was handled, including deliberate
    ''' skips. Returns False when the folder is unknown or inactive, the namespace or item cannot be
    ''' loaded, a save failed, or an exception escaped; in every case a loaded mail gets its state
    ''' written in the Finally block.
    ''' </summary>
    Public Function DoDump(ByVal EntryID As String, ByVal FolderID As String, ByVal ActionType As Integer) As Boolean
        Dim bolReturn As Boolean = False
        Dim objProperty As UserProperty = Nothing
        Dim bolDumpMail As Boolean = False
        Dim bolFailed As Boolean = False

        Try
            ' Cast for the EventActionType comparisons below; the checks against the literal 4 use
            ' the raw integer.
            enumActionType = CType(ActionType, EventActionType)
            ' FolderID must be non-empty and known to the configuration; otherwise the method only
            ' logs and returns False.
            If FolderID.Length > 0 AndAlso objConnector.Settings.OLFolderExists(FolderID, "") Then
                objFolderSettings = New clsFolderSettings(FolderID)
                If Not Val(objFolderSettings.Item("IncludeFolder")) = 0 Then
                    ' Link definitions must exist before Get_LinkInfos, GetDumpPath and MailToDb
                    ' walk colMailLinks. Collection.Add rejects a key that is already present, so
                    ' DoDump can run only once per instance.
                    Call Load_LinkConfig()
                    If Not objConnector.objOL_NS Is Nothing Then
                        strEntryID = EntryID
                        strFolderID = FolderID
                        Try
                            ' A load error is logged and leaves objMail Nothing, which skips
                            ' everything below, including the save in the Finally block.
                            Dim objMailItem As Object = GetFolderItem(EntryID, FolderID, "Mail", False)
                            If Not objMailItem Is Nothing Then
                                objMail = New clsMailItem(objMailItem)
                            End If
                        Catch ex As Exception
                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            If Not objMail Is Nothing Then objMail.Dispose()
                        End Try

                        ' An item that loaded but has an empty EntryID only produces the error log
                        ' in the ElseIf branch, and DoDump returns False.
                        If Not objMail Is Nothing AndAlso objMail.EntryID.Trim.Length > 0 Then
                            ' An existing cRM property means the mail was processed before. It is
                            ' filed again only for ActionType 4, or when forwards are dumped and
                            ' the item lies in the default Sent folder or DumpForward_AllFolders
                            ' is set; otherwise the run ends with the 000430 state.
                            objProperty = objMail.UserProperties.Find("cRM")
                            If Not objProperty Is Nothing Then
                                If ActionType = 4 Then
                                    'Explizite Anforderung der Ablage durch den Nutzer
                                    bolDumpMail = True
                                ElseIf objConnector.Settings.DumpForwards AndAlso (
                                            FolderID = objConnector.objOL_NS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).EntryID.ToString OrElse objConnector.Settings.DumpForward_AllFolders) Then
                                    'Mail ist bereits als Antwort gedumped und soll jetzt als Weiterleitung gedumped werden
                                    Try
                                        ' Walks the properties from the highest index down, stops
                                        ' at the first whose name starts with cRM and leaves it in
                                        ' objProperty, which is released after the outer Try;
                                        ' errors on single items are ignored.
                                        For i As Integer = objMail.UserProperties.Count To 1 Step -1
                                            Try
                                                objProperty = objMail.UserProperties.Item(i)
                                                If objProperty.Name.StartsWith("cRM") Then Exit For
                                            Catch : End Try
                                        Next
                                        bolDumpMail = True
                                    Catch ex As Exception
                                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                    End Try
                                End If
                            Else
                                'Mail bisher noch nicht ge-dumped => weiter in DoDump
                                bolDumpMail = True
                            End If
                            If bolDumpMail Then
                                ' Both IDs must be known before GetMailAddresses, because
                                ' FindcRMEntry compares the first employee match with strUserSID.
                                strUserSID = GetEmpRelValue(objConnector.Settings.Table_EMP, objConnector.Settings.EMP_SID, "", "", True)
                                strUserID = GetEmpRelValue(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, "", "", True)
                                strEmployeeID = strUserID
                                ' Fills kvpSender and dicRecipientIDs. When several candidate
                                ' records match, FindcRMEntry may already run GetConfirmation and
                                ' clear bolSaveMail, which the next line checks.
                                Call GetMailAddresses()
                                If bolSaveMail And bolAbort = False Then        'bolSaveMail = FALSE => Duplikat vermeiden (User-Abfrage)
                                    ' Decided before the filter loop below, because that loop
                                    ' removes employee recipients and would hide that every party
                                    ' was a colleague.
                                    Dim bolInternalMail As Boolean = False
                                    If kvpSender.Value = objConnector.Settings.Table_EMP AndAlso
                                        dicRecipientIDs.ContainsValue(objConnector.Settings.Table_EMP) Then
                                        'Es handelt sich um eine interne Mail
                                        bolInternalMail = True
                                    End If
                                    ' Direction is taken from the unfiltered sender and
                                    ' recipients, so an employee writing only to colleagues still
                                    ' counts as Internal.
                                    GetDirection(kvpSender, dicRecipientIDs, FolderID)
                                    ' Continue when anything matched or the user asked explicitly;
                                    ' otherwise the mail ends with the 000400 state and result
                                    ' True.
                                    If kvpSender.Key <> "not found" OrElse dicRecipientIDs.Count > 0 OrElse ActionType = 4 Then
                                        ' With UniqueDump set, the run is skipped (state 000430,
                                        ' result True) unless the sender is the current user, the
                                        ' first employee matched was the current user, or the user
                                        ' asked. Example: a customer writes to colleague A and to
                                        ' the current user B, with A listed first; A is the first
                                        ' employee match, so B's run skips the mail.
                                        If Not Val(objFolderSettings.Item("UniqueDump")) = 0 AndAlso kvpSender.Key <> strUserSID AndAlso Not bolFirstEmployee AndAlso enumActionType <> EventActionType.UserRequest Then
                                            objLogger.Write("Status 'überspr.', Grund 4", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                            strResultState = GetCultureString("000430")
                                            bolReturn = True
                                        Else
                                            ' No record is made for the sender when it is the
                                            ' current user, unmatched, or any employee; the
                                            ' emptied key makes the sender save below skip.
                                            If kvpSender.Key = strUserID Or kvpSender.Key = "not found" Or kvpSender.Value = objConnector.Settings.Table_EMP Then
                                                'Mail per "CC" an Kollegen gesendet => Sender irrelevant
                                                kvpSender = New KeyValuePair(Of String, String)("", "")
                                            End If
                                            ' Removes colleagues and unknown entries from the
                                            ' recipients, at most one per pass, in the order
                                            ' current user, "not found", any employee. It repeats
                                            ' while a pass removed something and entries remain.
                                            ' Example: {EmpA: employees, EmpB: employees, P1:
                                            ' persons} loses EmpA in pass 1 and EmpB in pass 2;
                                            ' pass 3 changes nothing, leaving {P1}.
                                            Dim bolNextRun As Boolean = False
                                            Do
                                                bolNextRun = False

                                                'RECIPIENT entfernen, falls Kollege
                                                If dicRecipientIDs.ContainsKey(strUserID) Then      'Ist der Empfänger ein Kollege => nicht ablegen
                                                    dicRecipientIDs.Remove(strUserID)
                                                    bolNextRun = True
                                                End If
                                                If Not bolNextRun AndAlso dicRecipientIDs.ContainsKey("not found") Then      'Ist der Empfänger unbekannt => nicht ablegen
                                                    dicRecipientIDs.Remove("not found")
                                                    bolNextRun = True
                                                End If
                                                If Not bolNextRun AndAlso dicRecipientIDs.ContainsValue(objConnector.Settings.Table_EMP) Then     'Ist der Empfänger ein Mitarbeiter (der nicht angemeldet ist)
                                                    For Each kvpList As KeyValuePair(Of String, String) In dicRecipientIDs
                                                        If kvpList.Value = objConnector.Settings.Table_EMP Then
                                                            ' Leaving the For Each right after Remove keeps the
                                                            ' changed dictionary from breaking the running
                                                            ' enumerator; the outer Do loop then starts a fresh
                                                            ' pass.
                                                            dicRecipientIDs.Remove(kvpList.Key)
                                                            bolNextRun = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            Loop While dicRecipientIDs.Count > 0 And bolNextRun = True
                                            ' The internal flag survives only when every recipient
                                            ' was a colleague and DumpInternalMails is on; it then
                                            ' keeps the employee-only path below open.
                                            If dicRecipientIDs.Count > 0 OrElse Not objConnector.Settings.DumpInternalMails Then bolInternalMail = False

                                            ' Nothing is left to file and there is no reason to
                                            ' force it: state 000400, result True.
                                            If kvpSender.Key.Length = 0 And dicRecipientIDs.Count = 0 And bolInternalMail = False And ActionType <> 4 Then
                                                objLogger.Write("Sender/recipients not found as cRM contacts", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                                strResultState = GetCultureString("000400")
                                                bolReturn = True
                                            Else
                                                ' May prompt the user, delete older records of this
                                                ' mail, or re-queue its existing cRMSID properties;
                                                ' it sets bolSaveMail.
                                                Call GetConfirmation()
                                                If bolSaveMail AndAlso bolAbort = False Then        'bolSaveMail = FALSE => Duplikat vermeiden (User-Abfrage)
                                                    'Additional Link-Queries
                                                    For Each objLink As clsLinkConfig In colMailLinks
                                                        ' Link lookups run before any save, because MailToDb
                                                        ' reads each link's ResultStates and Rec_MainSIDs
                                                        ' when composing the INSERT; an aborted link dialog
                                                        ' stops all saving.
                                                        Call Get_LinkInfos(objLink, False)
                                                        If bolAbort Then Exit For
                                                    Next
                                                    If Not bolAbort Then
                                                        ' The sender is saved first, so its record takes the
                                                        ' current SaveIndex and, while strEmployeeID is
                                                        ' still set, the employee.
                                                        If kvpSender.Key.Length > 0 Then
                                                            bolFailed = Not SaveMail(kvpSender)
                                                        End If
                                                        If Not bolAbort AndAlso dicRecipientIDs.Count > 0 Then
                                                            For Each kvpReceiver As KeyValuePair(Of String, String) In dicRecipientIDs
                                                                ' A failed save does not stop the remaining
                                                                ' recipients; bolFailed only records that one of
                                                                ' them failed.
                                                                If Not SaveMail(kvpReceiver) Then bolFailed = True
                                                            Next
                                                        End If
                                                        If Not bolAbort Then
                                                            ' MailToDb empties strEmployeeID after every
                                                            ' successful INSERT, so a value here means no record
                                                            ' was written, for example when every contact of an
                                                            ' internal mail was filtered out. The user is then
                                                            ' told, if NoEmployeeAssignment is set, or asked
                                                            ' whether to file the mail for the employee alone.
                                                            If strEmployeeID.Length > 0 Then
                                                                If Not Val(objFolderSettings.Item("NoEmployeeAssignment")) = 0 Then
                                                                    strResultState = GetCultureString("000400")
                                                                    bolReturn = True
                                                                    MyMsgBox(GetCultureString("000426").Replace("@subject", CStr(IsNullOrNothing(objMail.Subject, ""))).Replace("@sender", CStr(IsNullOrNothing(objMail.SenderName, ""))),
                                                                             MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000425"))
                                                                ElseIf MyMsgBox(GetCultureString("000424").Replace("@subject", CStr(IsNullOrNothing(objMail.Subject, ""))).Replace("@sender", CStr(IsNullOrNothing(objMail.SenderName, ""))),
                                                                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.MsgBoxSetForeground, GetCultureString("000425")) = DialogResult.Yes Then
                                                                    ' kvpSender is normally empty by now, so SaveMail
                                                                    ' files a record that carries only the employee.
                                                                    bolFailed = Not SaveMail(kvpSender)
                                                                    bolReturn = Not bolFailed
                                                                Else
                                                                    strResultState = GetCultureString("000400")
                                                                    bolReturn = True
                                                                End If
                                                            Else
                                                                bolReturn = Not bolFailed
                                                            End If

                                                            ' The failure state is 000398 when a save failed and
                                                            ' 000429 otherwise. The message box appears when a
                                                            ' save failed and either Mode is 2 outside a user
                                                            ' request or the run is a user request, since
                                                            ' AndAlso binds tighter than OrElse.
                                                            If bolReturn = False Then
                                                                strResultState = IIf(bolFailed, GetCultureString("000398"), GetCultureString("000429")).ToString()
                                                                If bolFailed AndAlso (Val(objFolderSettings.Item("Mode")) = 2 AndAlso enumActionType <> EventActionType.UserRequest OrElse enumActionType = EventActionType.UserRequest) Then
                                                                    MyMsgBox(GetCultureString("000427").Replace("@subject", CStr(IsNullOrNothing(objMail.Subject, ""))).Replace("@sender", CStr(IsNullOrNothing(objMail.SenderName, ""))).Replace(
                                                                            "@success", CStr(IIf(bolFailed, GetCultureString("000428"), GetCultureString("000403")))),
                                                                        MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000425"))
                                                                End If
                                                            Else
                                                                ' A successful run keeps a 000429 or 000400 state
                                                                ' and turns anything else, such as the initial
                                                                ' 000398, into 000429.
                                                                Select Case strResultState
                                                                    Case GetCultureString("000429"), GetCultureString("000400")
                                                                    Case Else
                                                                        strResultState = GetCultureString("000429")
                                                                End Select
                                                            End If
                                                        Else
                                                            ' An abort after the link queries or during saving
                                                            ' ends with the 000399 state and result True.
                                                            strResultState = GetCultureString("000399")
                                                            bolReturn = True
                                                        End If
                                                    End If
                                                ElseIf bolEditLinks Then
                                                    'No mail could be dumped, but the user wants to set additional links => call dialog for additional links
                                                    bolFailed = Not EditLinks()
                                                    objLogger.Write("Status 'übersp.', Grund 1", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                                    strResultState = CStr(IIf(bolReturn, GetCultureString("000429"), GetCultureString("000430")))
                                                End If
                                                ' Overrides the results set above: whichever branch
                                                ' ran, the method returns Not bolFailed.
                                                bolReturn = Not bolFailed
                                            End If
                                        End If
                                    Else
                                        objLogger.Write("Sender/recipients not found as cRM contacts", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                        strResultState = GetCultureString("000400")
                                        bolReturn = True
                                    End If
                                ElseIf strResultState <> GetCultureString("000430") Then
                                    ' Reached when filing was declined during the address lookup;
                                    ' a 000430 state set there is kept.
                                    If bolEditLinks Then
                                        'No mail could be dumped, but the user wants to set additional links => call dialog for additional links
                                        bolReturn = EditLinks()
                                        objLogger.Write("Status 'übersp.', Grund 2", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                        strResultState = CStr(IIf(bolReturn, GetCultureString("000429"), GetCultureString("000430")))
                                    Else
                                        'No mail could be dumped - skip assignment => save state and show success message
                                        strResultState = GetCultureString("000399")
                                        bolReturn = True
                                    End If
                                End If
                            Else
                                ' The mail was processed already and is not eligible for another
                                ' run.
                                objLogger.Write("Status 'übersp.', Grund 3", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                strResultState = GetCultureString("000430")
                                bolReturn = True
                            End If
                        ElseIf Not objMail Is Nothing Then
                            objLogger.Write("Failed to load Outlook mail object or object is not a mail", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        End If
                    Else
                        objLogger.Write("Failed to create Outlook NameSpace object", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End If
                Else
                    objLogger.Write("Belonging Outlook folder not defined as active", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            Else
                objLogger.Write("Belonging Outlook folder not defined in current configuration", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            ' Runs after an exception as well, so any loaded mail gets its outcome written. The
            ' state entry is queued after all cRMSID and category entries.
            If Not objMail Is Nothing Then
                If strResultState <> GetCultureString("000430") Then
                    colMailChanges.Add(New clsMailChange(clsMailChange.MAILCHANGEACTION.Property_Update, "cRM", strResultState))
                End If
                ' The follow-up dialog is offered only when the Outlook save succeeded, the state
                ' is 000429, KOMM_RECID_KOMM is configured, MailTasks_AskOnDump is on, and at
                ' least one record was verified.
                If OL_SaveMail() Then
                    Try
                        If strResultState = GetCultureString("000429") AndAlso
                            objConnector.Settings.KOMM_RECID_KOMM.Length > 0 AndAlso
                            objConnector.Settings.MailTasks_AskOnDump AndAlso
                            lstMailDumps.Count > 0 Then
                            'Neue Termine/Notizen anlegen?
                            Dim objAppt As New frmAssignApptTask
                            With objAppt
                                .lstMailDumps = lstMailDumps
                                Try
                                    .strSubject = objMail.Subject
                                    .strMailBody = objMail.Body
                                Catch : End Try
                                .LoadData()
                                If .FormReady Then objFormsManager.ShowForm(objAppt, True)
                            End With
                        End If
                    Catch ex As Exception
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End Try
                End If
                objLogger.Write("Mail '" & IsNullOrNothing(objMail.Subject.ToString, "") & "' processed and state '" & strResultState & "' saved", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        End Try

        ' objProperty holds either the cRM property found above or the one the forward scan
        ' stopped at.
        DisposeObject(objProperty)

        Return bolReturn
    End Function

    ''' <summary>
    ''' Files the mail for one given contact without dialogs. Mail must be a clsMailItem, since
    ''' CType throws otherwise; MailSIDs is a comma list of records already linked to the mail.
    ''' Returns the SID of a matching existing record, the new SID, or the current strMail_cRMSID
    ''' when nothing was filed.
    ''' </summary>
    Public Function CreateSingleDump(ByRef Mail As Object, ByVal ContactTableName As String, ByVal Contact_SID As String, ByVal MailSIDs As String, ByVal FolderID As String) As String
        If Not Mail Is Nothing Then
            Dim bolMailNew As Boolean = False
            bolDumpByAssignmentPanel = True
            objMail = CType(Mail, clsMailItem)
            strEntryID = objMail.EntryID
            strFolderID = FolderID
            Dim strMailSubject As String = IsNullOrNothing(objMail.Subject.ToString, "")
            objFolderSettings = New clsFolderSettings(FolderID)

            ' With a contact and known record SIDs, the database decides whether one of those
            ' records already belongs to this contact; for an organisation the record must also
            ' have no person.
            If ContactTableName.Length > 0 AndAlso Contact_SID.Length > 0 Then
                If MailSIDs.Length > 0 Then
                    With objConnector.Settings
                        ' Any table other than Table_FIRMEN is treated as persons.
                        Dim strKomm_SID_RelTable As String = IIf(ContactTableName = .Table_FIRMEN, .KOMM_SID_Firma, .KOMM_SID_Pers)
                        Dim strMailSIDList As String = GetSQLGUIDList(MailSIDs)
                        ' When none of MailSIDs parses as a GUID, the mail counts as new.
                        If strMailSIDList.Length > 0 Then
                            Dim strQuery As String = "SELECT TOP 1 [" & .KOMM_SID & "]" & vbNewLine &
                                                     "  FROM [dbo].[" & .Table_KOMMUNIKATION & "]" & vbNewLine &
                                                     " WHERE ([" & .KOMM_SID & "] IN (" & strMailSIDList & "))" & vbNewLine &
                                                     "   AND ([" & strKomm_SID_RelTable & "] = " & objConnector.objDb.GetSQLGUID(Contact_SID) & ")" &
                                                     IIf(ContactTableName = .Table_FIRMEN, vbNewLine & "   AND ([" & .KOMM_SID_Pers & "] IS NULL)", "")
                            ' No row gives the default "", which marks the mail as new for this
                            ' contact.
                            strMail_cRMSID = objConnector.objDb.GetSingleValue(strQuery, "").ToString()
                            bolMailNew = strMail_cRMSID.Length = 0
                        Else
                            bolMailNew = True
                        End If
                    End With
                Else
                    bolMailNew = True
                End If
            Else
                ' Without a contact, the mail is filed only if it has no records yet.
                bolMailNew = IIf(MailSIDs.Length = 0, True, False)
            End If

            If bolMailNew Then
                Dim kvpMail As New KeyValuePair(Of String, String)
                Dim objUserProperty As UserProperty = Nothing
                ' Marked as confirmed and as a user request, so neither GetConfirmation's prompts
                ' nor the private-mail skip apply.
                bolIsConfirmed = True
                enumActionType = EventActionType.UserRequest
                strUserID = GetEmpRelValue(objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, "", "", True)
                If ContactTableName.Length > 0 AndAlso Contact_SID.Length > 0 Then
                    kvpMail = New KeyValuePair(Of String, String)(Contact_SID, ContactTableName)
                    ' When records already exist, the new one carries no employee, so the employee
                    ' is not attached twice.
                    strEmployeeID = CStr(IIf(MailSIDs.Length > 0, "", strUserID))
                Else
                    ' The "not found" key with an empty table makes SaveMail treat the record as
                    ' employee-only.
                    kvpMail = New KeyValuePair(Of String, String)("not found", "")
                    strEmployeeID = strUserID
                End If
                ' Run for strReceiverNames and the direction; with bolDumpByAssignmentPanel set,
                ' FindcRMEntry takes the first match without any dialog.
                GetMailAddresses()
                GetDirection(kvpSender, dicRecipientIDs, FolderID)
                ' OL_SaveMail deletes every cRM property before replaying the buffer, so existing
                ' SIDs are re-queued and SaveIndex is moved past them. Example: properties cRMSID
                ' and cRMSID3 are queued as cRMSID1 and cRMSID3, SaveIndex becomes 4, and the new
                ' record is stored as cRMSID4.
                If MailSIDs.Length > 0 Then
                    SaveIndex = 1
                    For i As Integer = 1 To objMail.UserProperties.Count
                        Try
                            objUserProperty = objMail.UserProperties.Item(i)
                            If objUserProperty.Name.StartsWith("cRMSID") Then
                                Dim intCurrentDump As Integer = CInt(Val(objUserProperty.Name.Substring(6)))
                                If intCurrentDump = 0 Then intCurrentDump = 1
                                colMailChanges.Add(New clsMailChange(clsMailChange.MAILCHANGEACTION.Property_Update, "cRMSID" & intCurrentDump, objUserProperty.Value.ToString()))
                                If intCurrentDump >= SaveIndex Then SaveIndex = intCurrentDump + 1
                            End If
                            DisposeObject(objUserProperty)
                        Catch : End Try
                    Next
                End If

                ' SaveMail stores the new SID in strMail_cRMSID because bolDumpByAssignmentPanel
                ' is set.
                If SaveMail(kvpMail) Then
                    strResultState = GetCultureString("000429")
                Else
                    strResultState = GetCultureString("000398")
                End If
                ' Queued after the SID entries. Only 000429 or 000398 can be set here, so
                ' OL_SaveMail applies the whole buffer.
                colMailChanges.Add(New clsMailChange(clsMailChange.MAILCHANGEACTION.Property_Update, "cRM", strResultState))
                DisposeObject(objUserProperty)
                ' The save result is not checked; the log line follows in every case.
                OL_SaveMail()
                objLogger.Write("Mail '" & strMailSubject & "' processed and state '" & strResultState & "' saved", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            Else
                objLogger.Write("Skipped saving mail '" & strMailSubject & "' with assignment to table '" & ContactTableName & "', SID '" & Contact_SID & "' because record already exists", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
            ' Cleared so that later calls on this instance get dialogs and link handling again.
            bolDumpByAssignmentPanel = False
        Else
            objLogger.Write("Mail object is Nothing",
                            UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End If

        Return strMail_cRMSID
    End Function

    ''' <summary>
    ''' Turns a comma list of SIDs into formatted SQL GUID literals joined by ", ", dropping entries
    ''' that do not parse. Example: "N'&lt;g1&gt;', &lt;g2&gt;, x" loses the leading N and the
    ''' quotes of the first item, keeps both GUIDs and drops x; a list with no valid entry gives "".
    ''' </summary>
    Private Function GetSQLGUIDList(ByVal SIDs As String) As String
        Dim lstSIDs As New List(Of String)
        For Each strItem As String In SIDs.Split(","c)
            Dim strSID As String = strItem.Trim
            If strSID.StartsWith("N'", StringComparison.OrdinalIgnoreCase) Then strSID = strSID.Substring(1)
            strSID = strSID.Trim("'"c, " "c)
            Dim guidSID As Guid
            If Guid.TryParse(strSID, guidSID) Then lstSIDs.Add(objConnector.objDb.GetSQLGUID(guidSID.ToString()))
        Next
        Return String.Join(", ", lstSIDs)
    End Function

    ''' <summary>
    ''' Files one record for a contact (Key SID, Value table) and queues its SID as the next cRMSID
    ''' property. An empty table or the employee table makes the record employee-only. With neither
    ''' an employee nor a contact there is nothing to save and the method still returns True; an
    ''' abort returns False without logging.
    ''' </summary>
    Private Function SaveMail(ByVal kvpMailMember As KeyValuePair(Of String, String)) As Boolean
        Dim bolReturn As Boolean = False
        Dim strPersType As String = String.Empty
        Dim strPersID As String = String.Empty
        Dim objPersProperty As UserProperty = Nothing

        ' Table names are compared case-insensitively.
        If kvpMailMember.Value.Length > 0 AndAlso kvpMailMember.Value.ToUpper <> objConnector.Settings.Table_EMP.ToUpper Then
            strPersType = kvpMailMember.Value
            strPersID = kvpMailMember.Key
        End If
        If strEmployeeID.Length > 0 OrElse strPersID.Length > 0 Then
            Dim strSID As String = MailToDb(strPersID, strPersType)
            If bolAbort = False Then
                If strSID.Length > 0 Then
                    bolReturn = True
                    If bolDumpByAssignmentPanel Then strMail_cRMSID = strSID
                    ' Example: at SaveIndex 1 the property is named cRMSID; SaveIndex then becomes
                    ' 2, so the next one is cRMSID2.
                    colMailChanges.Add(New clsMailChange(clsMailChange.MAILCHANGEACTION.Property_Update, "cRMSID" & Me.Get_SaveIndex, strSID))
                    SaveIndex += 1
                Else
                    objLogger.Write("Failed to save mail '" & IsNullOrNothing(objMail.Subject, "").ToString & "' for User-ID '" & strUserID & "' to database", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            End If
        Else
            bolReturn = True
        End If

        DisposeObject(objPersProperty)

        Return bolReturn
    End Function

    ''' <summary>
    ''' Writes one communication record and returns its SID, or "" when nothing was written or the
    ''' row cannot be read back. It resolves person and organisation names, asks for categories
    ''' once, fetches sub-link IDs for this contact, copies the mail to a file when dumping is
    ''' enabled, and builds the INSERT column by column. Afterwards it adds category rows, moves the
    ''' file into a BLOB or checks that it exists, verifies the row and records it in lstMailDumps.
    ''' </summary>
    Private Function MailToDb(ByVal CustomerID As String, ByVal CustomerTable As String) As String
        Dim strSQL As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strDumpFile As String = String.Empty
        Dim strCustomerName As String = String.Empty
        Dim strCustomerTeil As String = String.Empty
        Dim strOrgKz As String = String.Empty
        Dim strPersName2 As String = String.Empty
        Dim strPersKz As String = String.Empty
        Dim strPersName1 As String = String.Empty
        Dim strOrgID As String = String.Empty
        Dim strPersID As String = String.Empty
        Dim strStateID As String = String.Empty
        Dim strTypeID As String = String.Empty
        Dim strDirectionID As String = String.Empty
        Dim strMailSID As String = String.Empty
        Dim strNewMail_SID As String = String.Empty
        Dim strQueryVals As String = String.Empty
        Dim strField As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strActualDate As String = objConnector.objDb.GetSQLDate(Now, True)
        Dim dumpMode As Integer = 0
        Dim bolFileExists As Boolean = False
        Dim intField As Integer = 0

        ' Any table other than persons, including organisations, makes CustomerID the organisation
        ' SID.
        If CustomerTable.ToUpper = objConnector.Settings.Table_PERSONEN.ToUpper Then
            strPersID = CustomerID
            ' The column order is fixed: 0 organisation SID, 1 name, 2 first name, and 3
            ' identifier only when PERS_Kennung is configured; the reads below depend on it.
            strSQL = "SELECT [" & objConnector.Settings.PERS_SID_Firma & "]" & vbNewLine &
                     "     , [" & objConnector.Settings.PERS_Name & "]" & vbNewLine &
                     "     , [" & objConnector.Settings.PERS_Vorname & "]" &
                     IIf(objConnector.Settings.PERS_Kennung.Trim.Length > 0, "     , [" & objConnector.Settings.PERS_Kennung & "]" & vbNewLine, "") &
                     "  FROM [" & objConnector.Settings.Table_PERSONEN & "]" & vbNewLine &
                     "WHERE ([" & objConnector.Settings.PERS_SID & "] = " & objConnector.objDb.GetSQLValue(strPersID, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False, "", False) & ")"
            objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleRow)
            With objDbReader
                If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                    If .ResultSet.Read Then
                        ' The person's organisation feeds the organisation lookup that follows.
                        strOrgID = .ResultSet.Item(0).ToString
                        strPersName2 = IsNullOrNothing(.ResultSet.Item(1).ToString, "")
                        strPersName1 = IsNullOrNothing(.ResultSet.Item(2).ToString, "")
                        If objConnector.Settings.PERS_Kennung.Trim.Length > 0 Then
                            strPersKz = IsNullOrNothing(.ResultSet.Item(3).ToString, "")
                        End If
                    End If
                End If
            End With
            objDbReader.Close()
        Else
            strOrgID = CustomerID
        End If
        If strOrgID.Length > 0 Then
            'Read Organisation record
            strSQL = "SELECT [" & objConnector.Settings.FIRM_Firma1 & "]" & vbNewLine &
                      IIf(objConnector.Settings.FIRM_Kennung.Trim.Length > 0, "     , [" & objConnector.Settings.FIRM_Kennung & "]" & vbNewLine, "") &
                    "  FROM [" & objConnector.Settings.Table_FIRMEN & "]" & vbNewLine &
                    " WHERE ([" & objConnector.Settings.FIRM_SID & "] = " & objConnector.objDb.GetSQLValue(strOrgID, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_SID, False, "", False) & ")"
            objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleRow)
            With objDbReader
                If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                    If .ResultSet.Read Then
                        strCustomerTeil = IsNullOrNothing(.ResultSet.Item(0).ToString, "")
                        If objConnector.Settings.FIRM_Kennung.Trim.Length > 0 Then
                            strOrgKz = IsNullOrNothing(.ResultSet.Item(1).ToString, "")
                        End If
                    End If
                End If
            End With
            objDbReader.Close()
        End If
        ' Short name for the dump file: up to four characters of the organisation name plus four
        ' of the person's name. Example: "Alpha Tools" and "Bravo" give "Alph Brav", which
        ' MailToFile turns into "Alph_Brav".
        If strCustomerTeil.Trim.Length > 0 Then strCustomerName = Left(strCustomerTeil.Trim, 4).Trim
        If strPersName2.Trim.Length > 0 Then strCustomerName &= " " & Left(strPersName2.Trim, 4).Trim
        strCustomerName = strCustomerName.Trim

        ' The category dialog runs once per instance and not at all in the assignment panel. When
        ' the mail already has categories, no dialog is shown and the current selection is read
        ' instead; the resulting category string is queued for the item.
        If Not Val(objFolderSettings.Item("UseCategories")) = 0 AndAlso Not bolCategoriesSpecified AndAlso Not bolDumpByAssignmentPanel Then
            bolCategoriesSpecified = True
            Dim objCategoryDialog As New frmSelectCategories
            With objCategoryDialog
                .OLCategories_old = objMail.Categories.ToString
                .DisplayCategories(1, GetCultureString("000423") & " " & GetMailDisplayName(), Not Val(objFolderSettings.Item("ForceCategories")) = 0)
                If objMail.HasCategories Then
                    .GetCurrentSelection()
                Else
                    objFormsManager.ShowForm(objCategoryDialog, True)
                End If
                strSelectedCategories = .strCategorySIDs
                colMailChanges.Add(New clsMailChange(clsMailChange.MAILCHANGEACTION.Categories_Update, "", .OLCategories_new))
            End With
            objCategoryDialog.Close()
        End If

        ' Sub-link IDs depend on the contact of this record, so they are fetched on every MailToDb
        ' call.
        If Not bolDumpByAssignmentPanel Then
            For Each objLink As clsLinkConfig In colMailLinks
                Call Get_LinkSubInfos(objLink, strOrgID, strPersID)
            Next
        End If

        ' A dump mode above 0 means the mail is also saved as a file. An empty path sets bolAbort,
        ' which blocks this record and every later save of the mail.
        If Not bolAbort Then
            dumpMode = objConnector.Current_DumpMode
            If dumpMode > 0 Then
                strPath = GetDumpPath(dumpMode, strCustomerTeil, strOrgKz, strOrgID, strPersName2, strPersKz, strPersID)
                If strPath.Length > 0 Then
                    strDumpFile = MailToFile(strPath, strCustomerName)
                Else
                    bolAbort = True
                End If
            End If
        End If

        If Not bolAbort Then
            ' An empty new GUID skips the INSERT and returns "".
            strNewMail_SID = objConnector.objDb.New_RowGUID
            If strNewMail_SID.Length > 0 Then
                ' NoEmployeeAssignment leaves the employee column out; DoDump then sees an empty
                ' strEmployeeID and asks nothing more.
                If Not Val(objFolderSettings.Item("NoEmployeeAssignment")) = 0 Then strEmployeeID = ""
                strStateID = objFolderSettings.Item("DefaultState")
                strTypeID = objConnector.Settings.TypeID_Mail

                ' Unknown, or any value not listed, leaves strDirectionID empty and the direction
                ' column out of the INSERT.
                Select Case enumDirection
                    Case EntryDirection.InBound
                        strDirectionID = objConnector.Settings.TypeID_DirInBound
                    Case EntryDirection.OutBound
                        strDirectionID = objConnector.Settings.TypeID_DirOutBound
                    Case EntryDirection.Internal
                        strDirectionID = objConnector.Settings.TypeID_DirInternal
                End Select

                Dim strMail_OL_Perm_EMP As String = String.Empty
                Dim strMail_OL_Perm_PERS As String = String.Empty
                Dim strMail_OL_Perm_FIRM As String = String.Empty

                ' The column list and the VALUES list grow in parallel and are joined before
                ' execution; the new SID is always the first column.
                strSQL = "INSERT INTO [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                         "      ([" & objConnector.Settings.KOMM_SID & "]"

                strQueryVals = ")" & vbNewLine &
                         " VALUES (" & objConnector.objDb.GetSQLValue(strNewMail_SID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False)

                ' Each case names one column and its literal, and a column is added only when both
                ' are non-empty and the name is not "[]". Example: with no person SID, case 3
                ' yields an empty value, so the person column is not written at all.
                For intField = 1 To 20
                    strField = ""
                    strValue = ""
                    Select Case intField
                        Case 1
                            strField = objConnector.Settings.KOMM_REL_Emp
                            strValue = CStr(IIf(strEmployeeID.Length > 0, objConnector.objDb.GetSQLValue(strEmployeeID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_REL_Emp, False, "", False), ""))
                            strMail_OL_Perm_EMP = strValue
                        Case 2
                            strField = objConnector.Settings.KOMM_SID_Firma
                            strValue = CStr(IIf(strOrgID.Length > 0, objConnector.objDb.GetSQLValue(strOrgID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID_Firma, False, "", False), ""))
                            strMail_OL_Perm_FIRM = strValue
                        Case 3
                            strField = objConnector.Settings.KOMM_SID_Pers
                            strValue = CStr(IIf(strPersID.Length > 0, objConnector.objDb.GetSQLValue(strPersID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID_Pers, False, "", False), ""))
                            strMail_OL_Perm_PERS = strValue
                        Case 4
                            strField = objConnector.Settings.KOMM_Betreff
                            strValue = CStr(IIf(IsNullOrNothing(objMail.Subject, "").ToString.Trim.Length > 0, objConnector.objDb.GetSQLValue(objMail.Subject.ToString.Trim, objConnector.Settings.Table_KOMMUNIKATION, strField, False, "", False), ""))
                        Case 5
                            ' The flag handed to OLDate2SQL is True only when no separate
                            ' start-time column is configured.
                            strField = objConnector.Settings.KOMM_Beginn
                            strValue = OLDate2SQL(objMail.ReceivedTime, objConnector.Settings.KOMM_BeginnStd.Length = 0, True)
                        Case 6
                            ' The time goes into its own column, formatted HH:mm; if that column
                            ' is not configured, the name is empty and the case is dropped.
                            strField = objConnector.Settings.KOMM_BeginnStd
                            strValue = objConnector.objDb.GetSQLValue(OLDate2cRMTime(objMail.ReceivedTime, True).Value, objConnector.Settings.Table_KOMMUNIKATION, strField, False, "HH:mm", True)
                        Case 7
                            ' Modes 1 and 3 store the full path of the dump file. Mode 2 stores
                            ' only the file name, because the file is moved into the BLOB and
                            ' deleted. Any other mode writes no file column.
                            Select Case dumpMode
                                Case 1, 3
                                    strField = objConnector.Settings.KOMM_Pfad
                                    strValue = objConnector.objDb.GetSQLValue(strDumpFile, objConnector.Settings.Table_KOMMUNIKATION, strField, False, "", False)
                                Case 2
                                    strField = objConnector.Settings.KOMM_Datei
                                    strValue = objConnector.objDb.GetSQLValue(My.Computer.FileSystem.GetName(strDumpFile), objConnector.Settings.Table_KOMMUNIKATION, strField, False, "", False)
                                Case Else
                                    strField = ""
                                    strValue = ""
                            End Select
                        Case 8
                            strField = objConnector.Settings.KOMM_Status
                            strValue = CStr(IIf(strStateID.Length > 0, objConnector.objDb.GetSQLValue(strStateID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Status, False, "", False), ""))
                        Case 9
                            strField = objConnector.Settings.KOMM_Typ
                            strValue = CStr(IIf(strTypeID.Length > 0, objConnector.objDb.GetSQLValue(strTypeID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Typ, False, "", False), ""))
                        Case 10
                            strField = objConnector.Settings.KOMM_Dir
                            strValue = CStr(IIf(strDirectionID.Length > 0, objConnector.objDb.GetSQLValue(strDirectionID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Dir, False, "", False), ""))
                        Case 11
                            strField = objConnector.Settings.KOMM_ErfDat
                            strValue = strActualDate
                        Case 12
                            strField = objConnector.Settings.KOMM_ErfUser
                            strValue = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_ErfUser, False, "", False)
                        Case 13
                            strField = objConnector.Settings.KOMM_LastDat
                            strValue = strActualDate
                        Case 14
                            strField = objConnector.Settings.KOMM_LastUser
                            strValue = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_LastUser, False, "", False)
                        Case 15
                            strField = objConnector.Settings.KOMM_ErledigtVon
                            strValue = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_ErledigtVon, False, "", False)
                        Case 16
                            strField = objConnector.Settings.KOMM_Prio
                            strValue = objConnector.objDb.GetSQLValue(GetcRMPrio(objMail.Importance), objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Prio, False, "", False)
                        ' CategoryModel 0 stores the first selected category in the record; model
                        ' 1 is handled by the assignment rows after the INSERT.
                        Case 17
                            If Not Val(objFolderSettings.Item("UseCategories")) = 0 Then
                                If objConnector.Settings.CategoryModel = 0 Then
                                    If Not strSelectedCategories Is Nothing AndAlso strSelectedCategories.Length > 0 Then
                                        strField = objConnector.Settings.KOMM_Kategorie
                                        strValue = objConnector.objDb.GetSQLValue(strSelectedCategories(0), objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Kategorie, False, "", False)
                                    End If
                                End If
                            End If
                        Case 18
                            With objConnector
                                strField = .Settings.KOMM_Anhang
                                If strField.Length > 0 Then
                                    ' The attachment column's SQL type decides the literal: bit
                                    ' takes the boolean, and int takes a fixed number when
                                    ' attachments exist and NULL otherwise. Any other type leaves
                                    ' the value empty, so the column is dropped.
                                    Select Case .objDb.FieldType(.Settings.Table_KOMMUNIKATION, .Settings.KOMM_Anhang).Trim.ToLower
                                        Case "bit"
                                            strValue = .objDb.GetSQLBool(objMail.HasAttachments)
                                        Case "int"
                                            strValue = CStr(IIf(objMail.HasAttachments, .objDb.GetSQLInt(1120), "NULL"))
                                    End Select
                                End If
                            End With
                        Case 19
                            strField = objConnector.Settings.KOMM_AnzahlAnhaenge
                            strValue = objConnector.objDb.GetSQLInt(objMail.AttachmentCount)
                        Case 20
                            strField = objConnector.Settings.KOMM_Bemerkung
                            strValue = objConnector.objDb.GetSQLValue(GetPlainText(objMail.Body), objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_Bemerkung, False, "", False)
                    End Select
                    If strField.Trim.Length > 0 AndAlso strField <> "[]" AndAlso strValue.Trim.Length > 0 Then
                        strSQL &= vbNewLine &
                                  ", [" & strField & "]"
                        strQueryVals &= vbNewLine &
                                        ", " & strValue
                    End If
                Next

                'Abweichende Verknüpfung
                If Not bolDumpByAssignmentPanel AndAlso IIf(objConnector.Settings.FirstLinkOnly = False, True, SaveIndex = 1) Then
                    ' Link columns are added outside the assignment panel and, with FirstLinkOnly,
                    ' only to the first record of the mail (SaveIndex 1). Only links in state
                    ' 000429 are added, and only index 0 of the link arrays is used, since
                    ' GetLinkNames returns a single name.
                    Try
                        objLogger.Write("Looping through found links...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        For Each objLink As clsLinkConfig In colMailLinks
                            If objLink.IsUsed Then
                                If Not objLink.ResultStates Is Nothing Then
                                    If objLink.ResultStates(0) = GetCultureString("000429") Then
                                        For intField = 1 To 2
                                            strField = ""
                                            strValue = ""
                                            Select Case intField
                                                Case 1
                                                    strField = objLink.DbFldMail_RECID
                                                    strValue = CStr(IIf(objLink.Rec_MainSIDs(0).Length > 0, objConnector.objDb.GetSQLValue(objLink.Rec_MainSIDs(0), objConnector.Settings.Table_KOMMUNIKATION, strField, False, "", False), ""))
                                                Case 2
                                                    ' The sub column needs a sub-table link and a sub
                                                    ' SID that Get_LinkSubInfos found for this contact.
                                                    If objLink.WithSubTable Then
                                                        If objLink.Rec_SubSIDs(0).Length > 0 Then
                                                            strField = objLink.DbFldMail_zRECID
                                                            strValue = CStr(IIf(objLink.Rec_SubSIDs(0).Length > 0, objConnector.objDb.GetSQLValue(objLink.Rec_SubSIDs(0), objConnector.Settings.Table_KOMMUNIKATION, strField, False, "", False), ""))
                                                        End If
                                                    End If
                                            End Select
                                            If strField.Trim.Length > 0 AndAlso strField <> "[]" AndAlso strValue.Trim.Length > 0 Then
                                                strSQL &= vbNewLine &
                                                          ", [" & strField & "]"
                                                strQueryVals &= vbNewLine &
                                                                ", " & strValue
                                            End If
                                        Next
                                    Else
                                        objLogger.Write("Link skipped due to action state '" & objLink.ResultStates(0) & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                    End If
                                Else
                                    objLogger.Write("Link has no action states", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                End If
                            Else
                                objLogger.Write("Link currently not used", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End If
                            objLink = Nothing
                        Next
                        objLogger.Write("Loop of found links complete", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    Catch ex As Exception
                        objLogger.Write(ex, "Additional link failed.", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End Try
                Else
                    objLogger.Write("Link detection skipped (bolDumpByAssignmentPanel = " & bolDumpByAssignmentPanel.ToString & ", condition = " & IIf(objConnector.Settings.FirstLinkOnly = False, True, SaveIndex = 1).ToString & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
                ' Closes the VALUES list; only here is the statement complete.
                strSQL &= strQueryVals & ")"
                ' Only a successful INSERT leads on to categories, BLOB, read-back and
                ' lstMailDumps.
                If objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then
                    objLogger.Write("Ablageprüfung: Datensatz mit SID '" & strNewMail_SID & "' wurde in Tabelle [" & objConnector.Settings.Table_KOMMUNIKATION &
                              "] mit [" & objConnector.Settings.KOMM_REL_Emp & "] = " & strMail_OL_Perm_EMP &
                              ", [" & objConnector.Settings.KOMM_SID_Firma & "] = " & strMail_OL_Perm_FIRM &
                              " und [" & objConnector.Settings.KOMM_SID_Pers & "] = " & strMail_OL_Perm_PERS & " abgelegt", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    If Not bolDumpByAssignmentPanel = True Then
                        Try
                            ' Model 1 stores one assignment row per selected category, with a new
                            ' SID, the current user as creator and editor, and the insert
                            ' timestamp; a failed row is logged as a warning and does not fail the
                            ' record.
                            If objConnector.Settings.CategoryModel = 1 AndAlso
                            Not strSelectedCategories Is Nothing AndAlso strSelectedCategories.Length > 0 Then
                                Dim strCreator As String = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_CategoryAss, objConnector.Settings.CategoryAssCreator, False, "", False)
                                For i As Integer = strSelectedCategories.GetLowerBound(0) To strSelectedCategories.GetUpperBound(0)
                                    With objConnector
                                        strSQL = "INSERT INTO [" & .Settings.Table_CategoryAss & "]" & vbNewLine &
                                                "            ([" & .Settings.CategoryAssSID & "]" & vbNewLine &
                                                "            ,[" & .Settings.CategoryAssRECID_Comm & "]" & vbNewLine &
                                                "            ,[" & .Settings.CategoryAssRECID_Cat & "]" & vbNewLine &
                                                "            ,[" & .Settings.CategoryAssCreator & "]" & vbNewLine &
                                                "            ,[" & .Settings.CategoryAssCreated & "]" & vbNewLine &
                                                "            ,[" & .Settings.CategoryAssEditor & "]" & vbNewLine &
                                                "            ,[" & .Settings.CategoryAssEdited & "])" & vbNewLine &
                                                "     VALUES (" & .objDb.GetSQLGUID(.objDb.New_RowGUID()) & vbNewLine &
                                                "            ," & .objDb.GetSQLGUID(strNewMail_SID) & vbNewLine &
                                                "            ," & .objDb.GetSQLGUID(strSelectedCategories(i)) & vbNewLine &
                                                "            ," & strCreator & vbNewLine &
                                                "            ," & strActualDate & vbNewLine &
                                                "            ," & strCreator & vbNewLine &
                                                "            ," & strActualDate & ")"
                                    End With
                                    If Not objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then
                                        objLogger.Write("Categories failed: category with SID '" & strSelectedCategories(i) & "' couldn't be assigned to mail with SID '" & strNewMail_SID, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_WARNING, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                            objLogger.Write(ex, "Categories failed.", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        End Try
                    End If

                    ' Mode 2 deletes the dump file only after the BLOB update succeeded. Other
                    ' modes just check that the file exists, which gates the DMS transfer below.
                    Select Case dumpMode
                        Case 2      'Nach Ablage die Datei löschen
                            If MailToBLOB(strDumpFile, objConnector.objDb.GetSQLValue(strNewMail_SID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False)) Then
                                Try
                                    objLogger.Write("Dump file successfully moved to BLOB",
                                                UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                    My.Computer.FileSystem.DeleteFile(strDumpFile)
                                Catch ex2 As Exception
                                    objLogger.Write(ex2, "Failed to delete dump file after BLOBbing.", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                End Try
                            Else
                                objLogger.Write("Failed to save BLOB.", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End If
                        Case Else      'Keine Löschung
                            If My.Computer.FileSystem.FileExists(strDumpFile) Then
                                bolFileExists = True
                                objLogger.Write("Ablageprüfung: Datei '" & strDumpFile & "' vorhanden", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            Else
                                objLogger.Write("Ablageprüfung: Datei '" & strDumpFile & "' NICHT gefunden!",
                                                UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End If
                    End Select

                    ' Cleared right after a successful INSERT, so later records of the same mail
                    ' carry no employee; DoDump relies on this to know whether any record was
                    ' written.
                    strEmployeeID = ""
                    With objConnector
                        strSQL = "SELECT COUNT(*)" & vbNewLine &
                                    "  FROM.[dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                    " WHERE ([" & .Settings.KOMM_SID & "] = " & .objDb.GetSQLGUID(strNewMail_SID) & ")"
                    End With
                    ' The record counts only if the row can be read back by its SID; otherwise ""
                    ' is returned and SaveMail reports a failure.
                    If objConnector.objDb.GetSingleValue(strSQL, 0) > 0 Then
                        strMailSID = strNewMail_SID
                        objLogger.Write("Ablageprüfung: Datensatz mit SID '" & strNewMail_SID &
                                 "' nach Ablage in Tabelle [" & objConnector.Settings.Table_KOMMUNIKATION & "] vorhanden", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())

                        lstMailDumps.Add(New clsMailDumpInfo(strNewMail_SID,
                                                            IsNullOrNothing(objMail.Subject, "").ToString.Trim,
                                                            strOrgID, strPersID, strEmployeeID,
                                                            strCustomerTeil, "", strPersName2,
                                                            strPersName1, "", "", ""))

                        'Nur "Memo und Datei" => Datei in cRM FileSystem übertragen
                        If dumpMode = 3 AndAlso bolFileExists Then
                            ' The DMS transfer is requested only in mode 3 and only when the file
                            ' was found; a failed call is logged as a warning and does not undo
                            ' the record.
                            With objConnector
                                strSQL = "EXECUTE [dbo].[SP_CREATE_DMS_TRANSFER_ENTRY]" & vbTab & vbTab & "                    " & vbLf &
                                         vbTab & vbTab & vbTab & vbTab & " " & .objDb.GetSQLGUID(strNewMail_SID) & "                       " & vbLf &
                                         vbTab & vbTab & vbTab & vbTab & "," & .objDb.GetSQLString(.Settings.Table_KOMMUNIKATION, 0) & " " & vbLf &
                                         vbTab & vbTab & vbTab & vbTab & "," & .objDb.GetSQLString(.Current_cRMUser_Name, 0) & "         " & vbLf &
                                         vbTab & vbTab & vbTab & vbTab & "," & .objDb.GetSQLString(strDumpFile, 0) & "                   "
                            End With
                            If Not objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then
                                objLogger.Write("DMS-dump failed: communication entry with SID '" & strNewMail_SID & "' couldn't be sent to SP_CREATE_DMS_TRANSFER_ENTRY", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_WARNING, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End If
                        End If
                    Else
                        strMailSID = ""
                        objLogger.Write("Ablageprüfung: Datensatz mit SID '" & strNewMail_SID &
                                 "' nach Ablage NICHT in Tabelle [" & objConnector.Settings.Table_KOMMUNIKATION & "] gefunden!",
                                 UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End If
                Else
                    strMailSID = ""
                    objLogger.Write("Ablageprüfung: Datensatz mit SID '" & strNewMail_SID &
                             "' konnte NICHT in Tabelle [" & objConnector.Settings.Table_KOMMUNIKATION & "] gespeichert werden!",
                             UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            Else
                strMailSID = ""
                objLogger.Write("Ablageprüfung: Mail-Ablage z.Zt. deaktiviert", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        End If

        Return strMailSID
    End Function

    ''' <summary>
    ''' Loads the whole file into one byte array and writes it into the BLOB column of the record
    ''' with a parameterised UPDATE on its own connection. SID must already be an SQL literal; the
    ''' caller passes it through GetSQLValue. Returns False when no BLOB column is configured, the
    ''' connection cannot be opened, or anything throws.
    ''' </summary>
    Private Function MailToBLOB(ByVal SourceFilePath As String, ByVal SID As String) As Boolean
        Dim bolReturn As Boolean = False

        Try
            Dim strBLOB_Column As String = objConnector.Settings.KOMM_BLOB.Trim
            If strBLOB_Column.Length > 0 Then
                Dim strSQL As String = "UPDATE [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                       "   SET [" & strBLOB_Column & "] = @Data" & vbNewLine &
                                       " WHERE [" & objConnector.Settings.KOMM_SID & "] = " & SID
                Dim objConn As clsSQL_Connection = objConnector.objDb.Get_Connection
                Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, objConn.Connection)
                Try
                    Dim fs As IO.FileStream = New IO.FileStream(SourceFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim MyData() As Byte = Nothing
                    Try
                        ' ReDim takes the upper bound, so the array holds exactly fs.Length bytes;
                        ' CInt limits the file size to the Integer range.
                        ReDim MyData(CInt(fs.Length - 1))
                        fs.Read(MyData, 0, MyData.Length)
                    Finally
                        fs.Close()
                    End Try

                    Dim param As SqlClient.SqlParameter = New SqlClient.SqlParameter("@Data", SqlDbType.VarBinary, MyData.Length, ParameterDirection.Input, False, 0, 0, Nothing, DataRowVersion.Current, MyData)
                    cmd.Parameters.Add(param)
                    ' The connection is closed in Finally whether the update succeeds or throws.
                    If objConn.Connect Then
                        Try
                            cmd.ExecuteNonQuery()
                            bolReturn = True
                        Finally
                            objConn.DisConnect()
                        End Try
                    End If
                Finally
                    cmd.Dispose()
                End Try
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try

        Return bolReturn
    End Function

    ''' <summary>
    ''' Saves the mail as .msg under strPath and returns the full file name, or "" when SaveAs
    ''' fails. The name joins the customer name with spaces as underscores, the send time in the
    ''' culture-defined format, and SaveIndex; while a file of that name exists, a counter is
    ''' appended. Example: if "Alph_Brav_&lt;time&gt;_1.msg" exists,
    ''' "Alph_Brav_&lt;time&gt;_1_1.msg" is tried next.
    ''' </summary>
    Private Function MailToFile(ByVal strPath As String, ByVal CustomerName As String) As String
        Dim strReturn As String = String.Empty

        'Dateiname ohne Pfad zusammensetzen und ggf. im Pfad nach noch unbelegter Variante suchen
        Dim intRepeats As Integer = 0
        Do While strReturn.Length = 0
            ' Normalize_Path receives "_" as its second argument; the loop ends only once a name
            ' that does not exist yet is produced.
            strReturn = Normalize_Path(AddSlash(strPath) & CustomerName.Replace(" ", "_") & "_" & objMail.SentOn.Value.ToString(GetCultureString("000431")) & "_" & SaveIndex.ToString & IIf(intRepeats = 0, "", "_" & intRepeats.ToString).ToString & ".msg", "_")
            If My.Computer.FileSystem.FileExists(strReturn) Then
                strReturn = ""
                intRepeats += 1
            End If
        Loop

        Try
            objMail.SaveAs(strReturn)
        Catch FSEx As Exception
            objLogger.Write(FSEx, "Failed to save mail '" & IsNullOrNothing(objMail.Subject, "").ToString & "' for " & IIf(CustomerName.Length > 0, "customer '" & CustomerName, "User-ID '" & strUserID).ToString & "' to dump path '" & strReturn & "'. Filesystem error:", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            strReturn = ""
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Resolves the sender and every recipient address to CRM records. Only strings containing "@"
    ''' are searched; any other address counts as not found.
    ''' </summary>
    Private Sub GetMailAddresses()
        dicRecipientIDs = New Dictionary(Of String, String)

        Dim kvp As KeyValuePair(Of String, String)
        Dim strAddress As String = objMail.SenderAddress

        If strAddress.Contains("@") Then
            kvpSender = FindcRMEntry(strAddress)
        Else
            kvpSender = New KeyValuePair(Of String, String)("not found", "")
        End If
        ' When the sender address yields nothing, the sent-on-behalf-of name is tried, ignoring
        ' errors.
        If kvpSender.Key = "not found" Then
            Try
                strAddress = objMail.SentOnBehalfOfName
                If strAddress.Contains("@") Then kvpSender = FindcRMEntry(strAddress)
            Catch
            End Try
        End If

        Dim strRecipients() As String = objMail.Recipients
        If Not strRecipients Is Nothing Then
            If strRecipients.Length > 0 Then
                Dim intPos As Integer = strRecipients.GetLowerBound(0)
                Dim intEnd As Integer = strRecipients.GetUpperBound(0)
                For intRecipient As Integer = intPos To intEnd
                    strAddress = strRecipients(intRecipient)
                    If strAddress.Contains("@") Then
                        kvp = FindcRMEntry(strAddress)
                        ' Each recipient is kept once, never as "not found", and never when it is
                        ' the sender's record.
                        If kvp.Key <> "not found" AndAlso dicRecipientIDs.ContainsKey(kvp.Key) = False AndAlso kvpSender.Key <> kvp.Key Then
                            dicRecipientIDs.Add(kvp.Key, kvp.Value)
                            If strReceiverNames.Trim.Length = 0 Then
                                strReceiverNames &= strAddress
                            Else
                                strReceiverNames &= ", " & strAddress
                            End If
                            ' ToMode 1 stops after the first recipient that was kept.
                            If Val(objFolderSettings.Item("ToMode")) = 1 Then
                                'ToMode='Erster "To"-Eintrag gewinnt'
                                'Die Einträge bei 'Cc' dürfen nicht mehr berücksichtigt werden
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks an address up among employees, persons and organisations, in that order, and returns
    ''' (SID, table name) or ("not found", ""). A single match, AutoContact or the assignment panel
    ''' returns the first row, so an employee match wins over persons. Several matches first run
    ''' GetConfirmation, then let the user pick. AutoEmployee stops the search as soon as employees
    ''' matched, and employee matches are counted for bolFirstEmployee.
    ''' </summary>
    Private Function FindcRMEntry(ByVal MailAddress As String) As KeyValuePair(Of String, String)
        Dim objReturn As KeyValuePair(Of String, String)
        Dim objTableMatches As New DataTable("Matches")
        Dim strPersonalQuery As String = String.Empty
        Dim strPersonalTable As String = String.Empty
        Dim strPersonalSrcTable As String = String.Empty
        Dim strPersonalSID As String = String.Empty
        Dim strPersonalRECID As String = String.Empty
        Dim strOrgSIDs As String = String.Empty
        Dim strPersonalPosField As String = String.Empty
        Dim strPersonalMail As String = String.Empty
        Dim strPersonalSrcFields(5) As String
        Dim strMatchValue As String = String.Empty
        Dim strMatchSID As String = String.Empty
        Dim bolEmployeeMode As Boolean = False
        Dim bolContactMode As Boolean = False
        Dim intMatches As Integer = 0


        bolEmployeeMode = Not Val(objFolderSettings.Item("AutoEmployee")) = 0
        bolContactMode = Not Val(objFolderSettings.Item("AutoContact")) = 0

        ' Match list for the picker: an ID key, the source table, the SID as text, the RECID and a
        ' display text; ID, SID and RECID are hidden in the dialog.
        With objTableMatches
            Dim objClmn As DataColumn
            objClmn = New DataColumn("ID", GetType(System.Int32))
            .Columns.Add(objClmn)
            Dim objPrimaryKeyColumns(0) As DataColumn
            objPrimaryKeyColumns(0) = objClmn
            .PrimaryKey = objPrimaryKeyColumns
            objClmn = New DataColumn(GetCultureString("000432"), GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
            objClmn = New DataColumn("SID", GetType(System.String))
            objClmn.MaxLength = 40
            .Columns.Add(objClmn)
            objClmn = New DataColumn("RECID", GetType(System.Guid))
            .Columns.Add(objClmn)
            objClmn = New DataColumn(GetCultureString("000433"), GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
        End With

        ' Pass 0 searches employees, pass 1 persons (joined with organisations when configured),
        ' and pass 2 organisations; the six display slots are cleared at the start of each pass.
        For i As Integer = 0 To 2
            Dim strFilter As String = " WHERE "
            Array.Clear(strPersonalSrcFields, 0, strPersonalSrcFields.Length)
            Select Case i
                Case 0      'Search for employee
                    With objConnector.Settings
                        strPersonalTable = .Table_EMP
                        strPersonalSrcTable = strPersonalTable
                        strPersonalSID = .EMP_SID
                        strPersonalRECID = "NULL"
                        strPersonalPosField = .EMP_Mail
                        strPersonalMail = strPersonalPosField
                        ' At most six display fields fit: the first six checks can fill slots 0 to
                        ' 5 unguarded, and each further field is added only while iSrcField is
                        ' below 6.
                        Dim iSrcField As Integer = 0
                        If .EMP_Anrede.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_Anrede
                            iSrcField += 1
                        End If
                        If .EMP_Titel.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_Titel
                            iSrcField += 1
                        End If
                        If .EMP_Vorname.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_Vorname
                            iSrcField += 1
                        End If
                        If .EMP_Name.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_Name
                            iSrcField += 1
                        End If
                        If .EMP_Funktion.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_Funktion
                            iSrcField += 1
                        End If
                        If .EMP_Grad.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_Grad
                            iSrcField += 1
                        End If
                        If iSrcField < 6 AndAlso .EMP_UserName.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .EMP_UserName
                            iSrcField += 1
                        End If
                    End With
                Case 1      'Search for person
                    With objConnector.Settings
                        strPersonalTable = .Table_PERSONEN
                        strPersonalSrcTable = strPersonalTable
                        If .Table_FIRMEN.Length > 0 AndAlso .FIRM_Firma1.Length > 0 Then
                            Dim strSearchOrgTable As String = .Table_FIRMEN
                            ' Because of the join, names are built as "table].[column", so the
                            ' surrounding brackets give "[table].[column]". Example: table P and
                            ' column Name become "P].[Name", written out as "[P].[Name]".
                            strPersonalSID = strPersonalTable & "].[" & .PERS_SID
                            If .PERS_SID_Firma.Length > 0 Then
                                ' The person's organisation SID comes back as RECID and is
                                ' collected into strOrgSIDs, which pass 2 uses to exclude those
                                ' organisations.
                                strPersonalRECID = "[" & strPersonalTable & "].[" & .PERS_SID_Firma & "]"
                            Else
                                strPersonalRECID = "NULL"
                            End If
                            strPersonalMail = .PERS_Mail
                            strPersonalPosField = strPersonalTable & "].[" & strPersonalMail
                            Dim iSrcField As Integer = 0
                            If .PERS_Anrede.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Anrede
                                iSrcField += 1
                            End If
                            If .PERS_Titel.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Titel
                                iSrcField += 1
                            End If
                            If .PERS_Vorname.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Vorname
                                iSrcField += 1
                            End If
                            If .PERS_Name.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Name
                                iSrcField += 1
                            End If
                            If .FIRM_Firma1.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strSearchOrgTable & "].[" & .FIRM_Firma1
                                iSrcField += 1
                            End If
                            If .FIRM_Number.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strSearchOrgTable & "].[" & .FIRM_Number
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .FIRM_Ort.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strSearchOrgTable & "].[" & .FIRM_Ort
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .FIRM_Strasse.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strSearchOrgTable & "].[" & .FIRM_Strasse
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .PERS_Position.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Position
                                iSrcField += 1
                            End If
                            ' The FROM part is embedded the same way: "P] LEFT JOIN [F] ON [P].[x]
                            ' = [F].[y" inside "[...]" gives a complete join clause.
                            strPersonalSrcTable &= "] LEFT JOIN [" & .Table_FIRMEN & "] ON [" & strPersonalTable & "].[" & .PERS_SID_Firma & "] = [" & .Table_FIRMEN & "].[" & .FIRM_SID
                        Else
                            strPersonalSID = .PERS_SID
                            strPersonalRECID = "NULL"
                            strPersonalMail = .PERS_Mail
                            strPersonalPosField = strPersonalMail
                            Dim iSrcField As Integer = 0
                            If .PERS_Anrede.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Anrede
                                iSrcField += 1
                            End If
                            If .PERS_Titel.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Titel
                                iSrcField += 1
                            End If
                            If .PERS_Grade.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Grade
                                iSrcField += 1
                            End If
                            If .PERS_Vorname.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Vorname
                                iSrcField += 1
                            End If
                            If .PERS_Name.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Name
                                iSrcField += 1
                            End If
                            If .PERS_Position.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Position
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .PERS_Abteilung.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Abteilung
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .PERS_Geburtstag.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Geburtstag
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .PERS_Grad.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_Grad
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .PERS_PRIV_Ort.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_PRIV_Ort
                                iSrcField += 1
                            End If
                            If iSrcField < 6 AndAlso .PERS_SONST_Ort.Length > 0 Then
                                strPersonalSrcFields(iSrcField) = strPersonalTable & "].[" & .PERS_SONST_Ort
                                iSrcField += 1
                            End If
                        End If
                    End With
                Case 2      'Search for organisation
                    With objConnector.Settings
                        strPersonalTable = .Table_FIRMEN
                        strPersonalSrcTable = strPersonalTable
                        strPersonalSID = .FIRM_SID
                        strPersonalRECID = "NULL"
                        strPersonalMail = .FIRM_Mail
                        strPersonalPosField = strPersonalMail
                        Dim iSrcField As Integer = 0
                        If .FIRM_Firma1.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_Firma1
                            iSrcField += 1
                        End If
                        If .FIRM_Firma2.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_Firma2
                            iSrcField += 1
                        End If
                        If .FIRM_Firma3.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_Firma3
                            iSrcField += 1
                        End If
                        If .FIRM_Number.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_Number
                            iSrcField += 1
                        End If
                        If .FIRM_PLZ.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_PLZ
                            iSrcField += 1
                        End If
                        If .FIRM_Ort.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_Ort
                            iSrcField += 1
                        End If
                        If iSrcField < 6 AndAlso .FIRM_Strasse.Length > 0 Then
                            strPersonalSrcFields(iSrcField) = .FIRM_Strasse
                            iSrcField += 1
                        End If
                    End With
            End Select

            ' A pass whose table, SID column or mail column is not configured is skipped without a
            ' query.
            If strPersonalSrcTable.Length > 0 And strPersonalSID.Length > 0 And strPersonalMail.Length > 0 Then
                ' The SID is cast to nvarchar(40) to fit the text SID column of the match table.
                strPersonalQuery = "SELECT CAST([" & strPersonalSID & "] AS nvarchar(40)) AS [SID]" & vbNewLine &
                                    "     , " & strPersonalRECID & " AS [RECID]"
                For iSrcField As Integer = 0 To 5
                    ' Entries ending in "].[" would produce an empty column name and are left out.
                    If Not strPersonalSrcFields(iSrcField) Is Nothing AndAlso strPersonalSrcFields(iSrcField).Length > 0 AndAlso Not strPersonalSrcFields(iSrcField).EndsWith("].[") Then
                        strPersonalQuery &= vbNewLine &
                                            "     , [" & strPersonalSrcFields(iSrcField) & "]"
                    End If
                Next
                strPersonalQuery &= vbNewLine &
                                    " FROM [" & strPersonalSrcTable & "]"

                ' Db_RightsFunction 2 keeps only person or organisation rows whose SID the rights
                ' function returns; 3 keeps only rows whose SID it does not return. Employees are
                ' not filtered. strFilter switches to AND once a WHERE has been written.
                Select Case objConnector.Settings.Db_RightsFunction
                    Case 2  'cRM-DB routine
                        Select Case i
                            Case 1      'depending Person <- Firma
                                strPersonalQuery &= vbNewLine &
                                                    "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_PERSONEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')) r ON r.[SID] = [" & strPersonalTable & "].[" & objConnector.Settings.PERS_SID & "]"
                            Case 2      'Organisation
                                strPersonalQuery &= vbNewLine &
                                                    "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_FIRMEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')) r ON r.[SID] = [" & strPersonalTable & "].[" & objConnector.Settings.FIRM_SID & "]"
                        End Select
                    Case 3  'live system routine
                        Select Case i
                            Case 1      'Person
                                strPersonalQuery &= vbNewLine &
                                                    strFilter & "([" & strPersonalTable & "].[" & objConnector.Settings.PERS_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_PERSONEN & "'," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')))"
                                strFilter = "   AND "
                            Case 2      'Organisation
                                strPersonalQuery &= vbNewLine &
                                                    strFilter & "([" & strPersonalTable & "].[" & objConnector.Settings.FIRM_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objConnector.Settings.Table_FIRMEN & "'," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')))"
                                strFilter = "   AND "
                        End Select
                End Select
                ' Model 1 looks the address up in the separate address table by source table name;
                ' otherwise the record's own mail column is compared. Both sides are lower-cased,
                ' so the match ignores case.
                Select Case objConnector.Settings.MailAddressModel
                    Case 1  'Std-Address-Table is used
                        strPersonalQuery &= vbNewLine &
                                            strFilter & "([" & strPersonalSID & "] IN (SELECT [" & objConnector.Settings.MAILADDRESSES_SrcSID & "] FROM [" & objConnector.Settings.Table_MAILADDRESSES & "] WHERE ([" & objConnector.Settings.MAILADDRESSES_SrcTable & "] = " & objConnector.objDb.GetSQLValue(strPersonalTable, objConnector.Settings.Table_MAILADDRESSES, objConnector.Settings.MAILADDRESSES_SrcTable, False, "", False) & ") AND (LOWER([" & objConnector.Settings.MAILADDRESSES_Mail & "]) = LOWER(" & objConnector.objDb.GetSQLValue(MailAddress, objConnector.Settings.Table_MAILADDRESSES, objConnector.Settings.MAILADDRESSES_Mail, False, "", False) & "))))"
                    Case Else
                        strPersonalQuery &= vbNewLine &
                                            strFilter & "(LOWER([" & strPersonalPosField & "]) = LOWER(" & objConnector.objDb.GetSQLValue(MailAddress, strPersonalTable, strPersonalMail, False, "", False) & "))"
                End Select
                strFilter = "   AND "
                ' Employees without a user name are ignored.
                If i = 0 Then
                    strPersonalQuery &= vbNewLine &
                            strFilter & "(LEN(IsNULL([" & objConnector.Settings.EMP_UserName & "], '')) > 0)"
                End If
                ' Excludes organisations already reached through a matched person. Example: person
                ' P of organisation F matches in pass 1, so strOrgSIDs holds F, and F is not
                ' offered again even if it has the same address.
                If i = 2 AndAlso strOrgSIDs.Length > 0 Then
                    strPersonalQuery &= vbNewLine &
                                            strFilter & "([" & objConnector.Settings.FIRM_SID & "] NOT IN (" & strOrgSIDs & "))"
                End If
                objLogger.Write("Mail search: " & strPersonalQuery, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())


                If strPersonalQuery.Length > 0 Then
                    Try
                        objDbReader.Get_QueryResult(strPersonalQuery, CommandBehavior.SingleResult)
                        With objDbReader
                            If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                                ' For every row, the display text is built from columns 2 onward
                                ' with double spaces collapsed; an empty text is replaced by the
                                ' address with a fixed note.
                                Do While .ResultSet.Read
                                    If strPersonalRECID <> "NULL" Then
                                        Dim strMatchRECID As String = IsNullOrNothing(.ResultSet.Item(1).ToString, "")
                                        If strMatchRECID.Length > 0 Then strOrgSIDs &= ",'" & strMatchRECID & "'"
                                    End If
                                    Dim strRowValue As String = String.Empty
                                    For iDBField As Integer = 2 To .ResultSet.FieldCount - 1
                                        Dim strField As String = String.Empty
                                        Try
                                            strField = IsNullOrNothing(.ResultSet.Item(iDBField).ToString, "").ToString.Trim
                                        Catch : End Try
                                        If strField.Length > 0 Then strRowValue &= " " & strField
                                    Next
                                    If strRowValue.Trim.Length = 0 Then
                                        strRowValue = MailAddress & " (Name nicht bekannt)"
                                    Else
                                        Do While strRowValue.Contains("  ")
                                            strRowValue = strRowValue.Replace("  ", " ")
                                        Loop
                                    End If
                                    ' intMatches doubles as the primary key of the row.
                                    objTableMatches.Rows.Add(intMatches, strPersonalTable, .ResultSet.Item(0), .ResultSet.Item(1), strRowValue.Trim)
                                    intMatches += 1
                                    objLogger.Write("i = " & i.ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, "clsDumpMail", "FindcRMEntry", "")
                                    If i = 0 Then
                                        intEmployees += 1
                                        objLogger.Write("intEmployees = " & intEmployees.ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, "clsDumpMail", "FindcRMEntry", "")
                                        objLogger.Write("ResultSet.Item(0) = " & .ResultSet.Item(0).ToString.ToUpper, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, "clsDumpMail", "FindcRMEntry", "")
                                        objLogger.Write("strUserID = " & strUserID.ToUpper, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, "clsDumpMail", "FindcRMEntry", "")

                                        ' Only the first employee match of the whole instance can
                                        ' set bolFirstEmployee.
                                        If intEmployees = 1 Then
                                            If .ResultSet.Item(0).ToString.ToUpper = strUserSID.ToUpper Then
                                                bolFirstEmployee = True
                                            End If
                                        End If

                                    End If
                                Loop
                                If strOrgSIDs.Length > 0 Then strOrgSIDs = strOrgSIDs.Substring(1)
                            End If
                        End With
                        objDbReader.Close()
                    Catch ex As SqlClient.SqlException
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    Catch ex As Exception
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End Try
                End If
            End If
            ' AutoEmployee ends the search after employee matches, so persons and organisations
            ' with the same address are not considered.
            If i = 0 AndAlso intMatches > 0 Then
                If bolEmployeeMode Then
                    Exit For
                End If
            End If
        Next

        If intMatches > 0 Then
            If intMatches = 1 OrElse bolContactMode OrElse bolDumpByAssignmentPanel Then
                strMatchValue = CStr(objTableMatches.Rows(0).Item(GetCultureString("000432")))
                strMatchSID = CStr(objTableMatches.Rows(0).Item("SID"))
            Else
                ' GetConfirmation runs before the picker; if filing is declined, the address
                ' resolves to "not found".
                GetConfirmation()
                If bolSaveMail Then
                    Dim strColumns As New List(Of String)
                    Dim objDataDialog As New frmSelectcRMRecord()
                    strColumns.Add("ID")
                    strColumns.Add("SID")
                    strColumns.Add("RECID")
                    With objDataDialog
                        .MultiSelect = False
                        .LoadData(GetCultureString("000434"),
                                  objTableMatches, "",
                                  strColumns,
                                  GetCultureString("000435").Replace("@mailaddress", MailAddress).Replace("@subject", CStr(IsNullOrNothing(objMail.Subject, GetCultureString("000451")))), False)
                        If .DataFound Then
                            ' After LoadData, None means the dialog still has to be shown and OK
                            ' means a selection already exists; any other preset result leaves
                            ' both match values empty, so the returned key is "".
                            Select Case .DialogResult
                                Case Windows.Forms.DialogResult.None
                                    Select Case objFormsManager.ShowForm(objDataDialog, True)
                                        Case DialogResult.OK
                                            If .SelectedRecord Is Nothing Then
                                                strMatchSID = "not found"
                                                strMatchValue = ""
                                            Else
                                                strMatchValue = .SelectedRecord.Cells(GetCultureString("000432")).Value.ToString
                                                strMatchSID = .SelectedRecord.Cells("SID").Value.ToString
                                            End If
                                        Case Else
                                            strMatchSID = "not found"
                                            strMatchValue = ""
                                    End Select
                                Case Windows.Forms.DialogResult.OK
                                    If .SelectedRecord Is Nothing Then
                                        strMatchSID = "not found"
                                        strMatchValue = ""
                                    Else
                                        strMatchValue = .SelectedRecord.Cells(GetCultureString("000432")).Value.ToString
                                        strMatchSID = .SelectedRecord.Cells("SID").Value.ToString
                                    End If
                            End Select
                        Else
                            strMatchSID = "not found"
                            strMatchValue = ""
                        End If
                        .Close()
                    End With
                Else
                    strMatchSID = "not found"
                    strMatchValue = ""
                End If
            End If
            ' Value carries the source table name from the match row, which callers compare with
            ' Table_EMP, Table_PERSONEN and Table_FIRMEN.
            objReturn = New KeyValuePair(Of String, String)(strMatchSID, strMatchValue)
        Else
            objReturn = New KeyValuePair(Of String, String)("not found", "")
        End If

        objTableMatches = Nothing

        Return objReturn
    End Function

    ''' <summary>
    ''' Builds the directory for dump files. Mode 1 expands placeholders in the configured dump
    ''' directory and makes sure the directory exists, returning "" if it cannot; an empty or "-"
    ''' setting is returned unchanged. Any other mode returns the temp directory.
    ''' </summary>
    Private Function GetDumpPath(ByVal DumpMode As Integer, ByVal Address_Name As String, ByVal Address_Kennung As String, ByVal Address_ID As String, ByVal Person_Name As String, ByVal Person_Kennung As String, ByVal Person_ID As String) As String
        Dim strReturn As String = String.Empty
        Dim strField As String = String.Empty
        Dim strValue As String = String.Empty
        Dim i As Integer = 0

        Select Case DumpMode
            Case 1
                strReturn = objConnector.Current_DumpDir
                If strReturn.Length > 0 AndAlso strReturn <> "-" Then
                    ' Date placeholders become the current day, week of year and month as two
                    ' digits, and the four-digit year.
                    strReturn = strReturn.Replace("%" & GetCultureString("001051") & "%", Date.Now.Day.ToString("00"))
                    strReturn = strReturn.Replace("%" & GetCultureString("001052") & "%", DatePart(DateInterval.WeekOfYear, Date.Now).ToString("00"))
                    strReturn = strReturn.Replace("%" & GetCultureString("001053") & "%", Date.Now.Month.ToString("00"))
                    strReturn = strReturn.Replace("%" & GetCultureString("001054") & "%", Date.Now.Year.ToString)
                    ' Replaces placeholders for user name, user ID, person name, identifier and
                    ' ID, organisation name, identifier and ID, and the Documents folder. An empty
                    ' value becomes an underscore plus the 001059 culture text, so no path segment
                    ' ends up empty; for example, without a person the person-name placeholder
                    ' becomes "_" followed by that text.
                    For i = 0 To 8
                        Select Case i
                            Case 0
                                strField = objConnector.Current_cRMUser_Name.Trim
                                strValue = "%" & GetCultureString("001046") & "%"
                            Case 1
                                strField = strUserID.Trim
                                strValue = "%" & GetCultureString("001045") & "%"
                            Case 2
                                strField = Person_Name.Trim
                                strValue = "%" & GetCultureString("001047") & "%"
                            Case 3
                                strField = Person_Kennung.Trim
                                strValue = "%" & GetCultureString("001144") & "%"
                            Case 4
                                strField = Person_ID.Trim
                                strValue = "%" & GetCultureString("001048") & "%"
                            Case 5
                                strField = Address_Name.Trim
                                strValue = "%" & GetCultureString("001049") & "%"
                            Case 6
                                strField = Address_Kennung.Trim
                                strValue = "%" & GetCultureString("001145") & "%"
                            Case 7
                                strField = Address_ID.Trim
                                strValue = "%" & GetCultureString("001050") & "%"
                            Case 8
                                strField = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                                strValue = "%" & GetCultureString("001055") & "%"
                        End Select
                        If strField.Length = 0 Then strField = "_" & GetCultureString("001059")
                        strReturn = strReturn.Replace(strValue, strField)
                    Next

                    ' Link placeholders use the link's singular name and read only index 0 of the
                    ' link arrays; an entry that is Nothing leaves its placeholder for the
                    ' environment pass.
                    For Each objLink As clsLinkConfig In colMailLinks
                        If objLink.IsUsed Then
                            For i = 1 To 3
                                strField = ""
                                strValue = ""
                                Select Case i
                                    Case 1
                                        If Not objLink.Rec_LinkNames(0) Is Nothing Then
                                            strField = objLink.Rec_LinkNames(0).Trim
                                            strValue = "%" & objLink.LinkName_Singular & "_" & GetCultureString("001057") & "%"
                                        End If
                                    Case 2
                                        If Not objLink.Rec_MainSIDs(0) Is Nothing Then
                                            strField = objLink.Rec_MainSIDs(0).Trim
                                            strValue = "%" & objLink.LinkName_Singular & "_ID%"
                                        End If
                                End Select
                                If strField.Length = 0 Then strField = "_" & GetCultureString("001059")
                                If strValue.Length > 0 Then strReturn = strReturn.Replace(strValue, strField)
                            Next
                        End If
                    Next


                    ' Any %NAME% still left is treated as an environment variable; if the lookup
                    ' throws, the error is logged and the placeholder stays in the path.
                    Dim RegExp As Regex = New Regex("%[^%]+%", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    Try
                        For Each Match As Match In RegExp.Matches(strReturn)
                            strField = ""
                            strValue = ""
                            If Match.Success AndAlso Match.ToString.Length > 0 Then
                                Try
                                    strValue = Match.ToString()
                                    strField = My.Application.GetEnvironmentVariable(strValue.Replace("%", ""))
                                    strReturn = strReturn.Replace(strValue, strField)
                                Catch ex As Exception
                                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                End Try
                            End If
                        Next
                    Catch ex As Exception
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End Try

                    ' A directory that cannot be found or created yields "", which makes MailToDb
                    ' abort the mail.
                    If Not EnsureDirectory(strReturn) Then
                        objLogger.Write("Desired dump path couldn't either be found nor created (" & strReturn & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        strReturn = ""
                    End If
                End If
            ' Modes 2 and 3 stage the file in the temp directory; mode 2 deletes it after the BLOB
            ' upload.
            Case Else
                strReturn = My.Computer.FileSystem.SpecialDirectories.Temp
        End Select

        Return strReturn
    End Function

    ''' <summary>
    ''' Direction from the folder alone: the default Sent Items or Outbox gives OutBound, the Inbox
    ''' gives InBound, and any other folder or an unresolvable ID gives Unknown.
    ''' </summary>
    Private Function GetOverallDirection(ByVal FolderID As String) As EntryDirection
        Dim enumReturn As EntryDirection = EntryDirection.Unknown
        Dim objFolder As MAPIFolder = GetFolderObject(FolderID)
        If Not objFolder Is Nothing Then
            If objFolder.EntryID = objConnector.objOL_NS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).EntryID OrElse
                objFolder.EntryID = objConnector.objOL_NS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox).EntryID Then
                enumReturn = EntryDirection.OutBound
            ElseIf objFolder.EntryID = objConnector.objOL_NS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).EntryID Then
                enumReturn = EntryDirection.InBound
            End If
        Else
            objLogger.Write("Folder with ID " & FolderID & " not found!!",
                            UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End If
        DisposeObject(objFolder)

        Return enumReturn
    End Function

    ''' <summary>
    ''' An employee sender gives OutBound when a person or organisation is among the recipients,
    ''' else Internal when employees are, and otherwise leaves enumDirection as it was. A matched
    ''' non-employee sender gives InBound, and an unmatched one falls back to the folder. Example:
    ''' an employee writing to {P: persons, E: employees} is OutBound.
    ''' </summary>
    Private Sub GetDirection(ByVal SenderInfo As KeyValuePair(Of String, String), ByVal RecipientInfos As Dictionary(Of String, String), ByVal FolderID As String)
        If SenderInfo.Value.ToUpper = objConnector.Settings.Table_EMP.ToUpper Then
            If RecipientInfos.ContainsValue(objConnector.Settings.Table_PERSONEN) Then
                enumDirection = EntryDirection.OutBound
            End If
            If enumDirection = EntryDirection.Unknown AndAlso
                RecipientInfos.ContainsValue(objConnector.Settings.Table_FIRMEN) Then
                enumDirection = EntryDirection.OutBound
            End If
            If enumDirection = EntryDirection.Unknown AndAlso
                RecipientInfos.ContainsValue(objConnector.Settings.Table_EMP) Then
                enumDirection = EntryDirection.Internal
            End If
        Else
            If SenderInfo.Key = "not found" Then
                enumDirection = GetOverallDirection(FolderID)
            Else
                enumDirection = EntryDirection.InBound
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks once per instance whether and how the mail is filed. A private mail outside a user
    ''' request is skipped silently. If the mail already carries a non-empty cRMSID, or Mode is 2
    ''' outside a user request, the user is asked; with existing records the answer decides between
    ''' replacing them, which deletes the old records and their category rows, and keeping them,
    ''' which re-queues them through Queue_ExistingSIDs.
    ''' </summary>
    Private Sub GetConfirmation()
        Dim bolDelete As Boolean = False
        Dim objProperty As UserProperty = Nothing
        Dim strSIDs As String = String.Empty
        Dim strMsg As String
        Dim strQuery As String
        If Not bolIsConfirmed Then
            If objMail.Sensitivity = Outlook.OlSensitivity.olPrivate AndAlso enumActionType <> EventActionType.UserRequest Then
                bolIsConfirmed = True
                bolSaveMail = False
            Else
                'Confirm save and ask for confirmation to overwrite
                For i As Integer = objMail.UserProperties.Count To 1 Step -1
                    ' Scans from the last property down and stops at the first cRMSID that has a
                    ' value.
                    Try
                        objProperty = objMail.UserProperties.Item(i)
                        If objProperty.Name.StartsWith("cRMSID") AndAlso
                            objProperty.Value.ToString.Trim.Length > 0 Then
                            bolDelete = True
                            Exit For
                        End If
                    Catch : End Try
                Next

                If bolDelete OrElse (Val(objFolderSettings.Item("Mode")) = 2 And enumActionType <> EventActionType.UserRequest) Then
                    ' The three-way prompt needs KOMM_RECID_KOMM and existing records: Yes deletes
                    ' the old records and files anew, No keeps them and files in addition, Cancel
                    ' files nothing. Without KOMM_RECID_KOMM a plain Yes/No is asked, and Yes with
                    ' existing records means replacing them.
                    If objConnector.Settings.KOMM_RECID_KOMM.Length > 0 AndAlso bolDelete Then
                        strMsg = GetCultureString("000437").Replace("@name", GetMailDisplayName()) & vbNewLine & vbNewLine &
                                 GetCultureString("000438")
                        Select Case MyMsgBox(strMsg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, GetCultureString("000425"))
                            Case DialogResult.Yes
                                bolSaveMail = True
                            Case DialogResult.No
                                bolDelete = False
                                bolSaveMail = True
                            Case Else
                                bolSaveMail = False
                        End Select
                    Else
                        strMsg = GetCultureString("000436").Replace("@name", GetMailDisplayName())
                        bolSaveMail = (MyMsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, GetCultureString("000425")) = DialogResult.Yes)
                    End If
                Else
                    bolSaveMail = True
                End If

                If bolSaveMail Then
                    If bolDelete Then
                        ' Collects every cRMSID value as an SQL literal, each led by a comma; the
                        ' leading comma is removed below.
                        For i As Integer = objMail.UserProperties.Count To 1 Step -1
                            Try
                                objProperty = objMail.UserProperties.Item(i)
                                If objProperty.Name.StartsWith("cRMSID") Then
                                    strSIDs &= "," & objConnector.objDb.GetSQLValue(objProperty.Value.ToString, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False)
                                End If
                            Catch : End Try
                        Next
                        If strSIDs.Length > 0 Then
                            'Delete all existing actual dump-assignments from old mail
                            strSIDs = strSIDs.Substring(1)
                            ' Deletes the old records and, with KOMM_RECID_KOMM configured, also
                            ' the rows that reference one of them in that column.
                            strQuery = "DELETE" & vbNewLine &
                                       "  FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                       " WHERE ([" & objConnector.Settings.KOMM_SID & "] IN (" & strSIDs & "))"
                            If objConnector.Settings.KOMM_RECID_KOMM.Length > 0 Then
                                strQuery &= vbNewLine &
                                            "    OR ([" & objConnector.Settings.KOMM_RECID_KOMM & "] IN (" & strSIDs & "))"
                            End If
                            If objConnector.objDb.Execute_Command(strQuery, Nothing, 0) Then
                                'Delete all existing cRM categories
                                If objConnector.Settings.CategoryModel = 1 Then
                                    ' Category rows are deleted only after the record delete
                                    ' succeeded. The old cRMSID properties are not re-queued, so
                                    ' OL_SaveMail drops them and numbering restarts at cRMSID.
                                    strQuery = "DELETE" & vbNewLine &
                                               "  FROM [" & objConnector.Settings.Table_CategoryAss & "]" & vbNewLine &
                                               " WHERE ([" & objConnector.Settings.CategoryAssRECID_Comm & "] IN (" & strSIDs & "))"
                                    If Not objConnector.objDb.Execute_Command(strQuery, Nothing, 0) Then
                                        objLogger.Write("Failed to remove old mail categories in database - query = " & strQuery,
                                                        UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                    End If
                                End If
                            Else
                                objLogger.Write("Failed to remove old mail entries in database - query = " & strQuery,
                                                UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End If
                        End If
                    Else
                        ' Keeps the old records: their properties are re-queued so that
                        ' OL_SaveMail recreates them, and SaveIndex moves past them.
                        Call Queue_ExistingSIDs()
                    End If
                ElseIf bolDelete OrElse bolEditLinks Then
                    objLogger.Write("Status 'übersp.', Grund 5", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    ' Declining while records exist gives 000430; declining otherwise gives 000399
                    ' below.
                    strResultState = GetCultureString("000430")
                Else
                    strResultState = GetCultureString("000399")
                End If
                objProperty = Nothing
                bolIsConfirmed = True
            End If
        End If

        DisposeObject(objProperty)
    End Sub

    ''' <summary>
    ''' Queues every existing cRMSID property under its own name so OL_SaveMail keeps it, and moves
    ''' SaveIndex past the highest suffix found.
    ''' </summary>
    Private Sub Queue_ExistingSIDs()
        Dim objUserProperty As UserProperty = Nothing
        For i As Integer = 1 To objMail.UserProperties.Count
            Try
                objUserProperty = objMail.UserProperties.Item(i)
                If objUserProperty.Name.StartsWith("cRMSID") Then
                    ' The digits after "cRMSID" give the index, and no digits or a non-numeric
                    ' tail count as 1. Example: cRMSID and cRMSID3 leave SaveIndex at 4.
                    Dim intCurrentDump As Integer = CInt(Val(objUserProperty.Name.Substring(6)))
                    If intCurrentDump = 0 Then intCurrentDump = 1
                    colMailChanges.Add(New clsMailChange(clsMailChange.MAILCHANGEACTION.Property_Update, objUserProperty.Name, objUserProperty.Value.ToString()))
                    If intCurrentDump >= SaveIndex Then SaveIndex = intCurrentDump + 1
                End If
                DisposeObject(objUserProperty)
            Catch : End Try
        Next
    End Sub

    ''' <summary>
    ''' ConfMode 2 asks the user; any other mode returns ItemFound unchanged. The one call in this
    ''' file passes 3.
    ''' </summary>
    Private Function GetAdditionalConfirmation(ByVal Description As String, ByVal ConfMode As Integer, ByVal ItemFound As Boolean) As Boolean
        Dim bolConfirm As Boolean

        If ConfMode = 2 Then        'Always => ask user
            bolConfirm = (MyMsgBox(GetCultureString("000440").Replace("@name", GetMailDisplayName()).Replace("@description", Description), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, GetCultureString("000425")) = DialogResult.Yes)
        Else
            bolConfirm = ItemFound
        End If

        Return bolConfirm
    End Function

    ''' <summary>
    ''' Suffix for cRMSID property names: "" while SaveIndex is 1 or less, otherwise the number, so
    ''' 2 gives "2".
    ''' </summary>
    Private Function Get_SaveIndex() As String
        Dim strReturn As String = String.Empty
        If SaveIndex > 1 Then strReturn = SaveIndex.ToString
        Return strReturn
    End Function

    ''' <summary>
    ''' Fills one link's per-mail arrays from the subject. GetLinkNames extracts a reference, and
    ''' the main table is searched for a row with exactly that name; if none is found, every row the
    ''' rights filter allows is listed. A single match is taken automatically unless
    ''' ExplicitAssignment is set, in which case the user picks, skips, or aborts the whole mail
    ''' through bolAbort. Several matches without ExplicitAssignment set nothing and keep the 000400
    ''' state.
    ''' </summary>
    Friend Sub Get_LinkInfos(ByRef objLink As clsLinkConfig, Optional ByVal ExplicitAssignment As Boolean = False)
        Const strFilterString As String = " WHERE "

        Dim objTableMatches As New DataTable("Links")
        Dim lstColumns As New List(Of String)
        Dim strInfoQuery As String = String.Empty
        Dim strInfo2Query As String = String.Empty
        Dim strInfo3Query As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strFilter As String = " WHERE "
        Dim intExisting As Integer = 0
        Dim intLinkName As Integer = 0
        Dim strDlgDescription As String = String.Empty
        lstColumns.Add("ID")
        lstColumns.Add("Table")
        lstColumns.Add("SID")
        Try
            With objLink
                ' A configured info field names its own column; an unconfigured one gets a culture
                ' placeholder name and is added to the hidden column list.
                If .DbFldMain_Info.Length > 0 Then
                    strInfoQuery = .DbFldMain_Info
                Else
                    strInfoQuery = GetCultureString("000441")
                    lstColumns.Add(strInfoQuery)
                End If
                If .DbFldMain_Info2.Length > 0 Then
                    strInfo2Query = .DbFldMain_Info2
                Else
                    strInfo2Query = GetCultureString("000442")
                    lstColumns.Add(strInfo2Query)
                End If
                If .DbFldMain_Info3.Length > 0 Then
                    strInfo3Query = .DbFldMain_Info3
                Else
                    strInfo3Query = GetCultureString("000443")
                    lstColumns.Add(strInfo3Query)
                End If
            End With
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try

        With objTableMatches
            Dim objClmn As DataColumn
            objClmn = New DataColumn("ID", GetType(System.Int32))
            .Columns.Add(objClmn)
            Dim objPrimaryKeyColumns(0) As DataColumn
            objPrimaryKeyColumns(0) = objClmn
            .PrimaryKey = objPrimaryKeyColumns
            objClmn = New DataColumn("Table", GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
            objClmn = New DataColumn("SID", GetType(System.Guid))
            .Columns.Add(objClmn)
            objClmn = New DataColumn(objLink.DbFldMain_Name, GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
            objClmn = New DataColumn(strInfoQuery, GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
            objClmn = New DataColumn(strInfo2Query, GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
            objClmn = New DataColumn(strInfo3Query, GetType(System.String))
            objClmn.MaxLength = 4000
            .Columns.Add(objClmn)
        End With


        Try
            With objLink
                If .IsUsed Then
                    ' Results of an earlier run are discarded before the subject is searched.
                    objLink.Rec_LinkNames = Nothing
                    objLink.Rec_MainSIDs = Nothing
                    objLink.Rec_SubSIDs = Nothing
                    objLink.ResultStates = Nothing

                    objLogger.Write("Searching mail subject '" & IsNullOrNothing(objMail.Subject, "").ToString.Trim & "' for link patterns...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    objLink.Rec_LinkNames = GetLinkNames(objLink.RefPattern, IsNullOrNothing(objMail.Subject, "").ToString.Trim)
                    ' GetLinkNames returns at least one element, so the three arrays are sized to
                    ' match it; entries for an empty name stay Nothing.
                    ReDim objLink.Rec_MainSIDs(objLink.Rec_LinkNames.GetUpperBound(0))
                    ReDim objLink.Rec_SubSIDs(objLink.Rec_LinkNames.GetUpperBound(0))
                    ReDim objLink.ResultStates(objLink.Rec_LinkNames.GetUpperBound(0))

                    For intLinkName = objLink.Rec_LinkNames.GetLowerBound(0) To objLink.Rec_LinkNames.GetUpperBound(0)
                        If objLink.Rec_LinkNames(intLinkName).Length > 0 Then
                            objLink.Rec_MainSIDs(intLinkName) = ""
                            objLink.Rec_SubSIDs(intLinkName) = ""
                            objLink.ResultStates(intLinkName) = GetCultureString("000400")
                            objTableMatches.Rows.Clear()

                            ' Info columns are formatted as text by GetResultStringFormat;
                            ' unconfigured ones are NULL under the placeholder name, so the result
                            ' columns keep their positions.
                            strSQL = "SELECT m.[" & objLink.DbFldMain_SID & "]" & vbNewLine &
                                    "     , m.[" & objLink.DbFldMain_Name & "]" & vbNewLine &
                                    "     , " & IIf(objLink.DbFldMain_Info.Length > 0,
                                                    objConnector.objDb.GetResultStringFormat(objLink.DbTblMain, "m.[" & objLink.DbFldMain_Info & "]", "dd.mm.yyyy", "x", "", 0),
                                                    "NULL AS [" & strInfoQuery & "]") & vbNewLine &
                                    "     , " & IIf(objLink.DbFldMain_Info2.Length > 0,
                                                    objConnector.objDb.GetResultStringFormat(objLink.DbTblMain, "m.[" & objLink.DbFldMain_Info2 & "]", "dd.mm.yyyy", "x", "", 0),
                                                    "NULL AS [" & strInfo2Query & "]") & vbNewLine &
                                    "     , " & IIf(objLink.DbFldMain_Info3.Length > 0,
                                                    objConnector.objDb.GetResultStringFormat(objLink.DbTblMain, "m.[" & objLink.DbFldMain_Info3 & "]", "dd.mm.yyyy", "x", "", 0),
                                                    "NULL AS [" & strInfo3Query & "]") & vbNewLine &
                                    " FROM [" & objLink.DbTblMain & "] m"

                            ' Same rights filter as in FindcRMEntry, applied to the link's main
                            ' table.
                            Select Case objConnector.Settings.Db_RightsFunction
                                Case 2  'cRM-DB routine
                                    strSQL &= vbNewLine &
                                              "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objLink.DbTblMain & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')) r ON r.[SID] = m.[" & objLink.DbFldMain_SID & "]"
                                Case 3  'live system routine
                                    strSQL &= vbNewLine &
                                              strFilterString & "(m.[" & objLink.DbFldMain_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objLink.DbTblMain & "'," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')))"
                                    strFilter = "   AND "
                            End Select

                            strSQL &= vbNewLine &
                                    strFilter & "([" & objLink.DbFldMain_Name & "]" & " = " & objConnector.objDb.GetSQLValue(objLink.Rec_LinkNames(intLinkName), objLink.DbTblMain, objLink.DbFldMain_Name, False, "", False) & ")"

                            objLogger.Write("Search pattern = '" & objLink.Rec_LinkNames(intLinkName) & "', query = " & strSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            Try
                                objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                                If Not objDbReader.ResultSet Is Nothing AndAlso objDbReader.ResultSet.HasRows Then
                                    Do While objDbReader.ResultSet.Read
                                        Try
                                            objTableMatches.Rows.Add(intExisting, objLink.DbTblMain, objDbReader.ResultSet.Item(0),
                                                                     IsNullOrNothing(objDbReader.ResultSet.Item(1).ToString, "").ToString,
                                                                     IsNullOrNothing(objDbReader.ResultSet.Item(2).ToString, "").ToString)
                                            objLogger.Write("Pattern found in table '" & objLink.DbTblMain & "' SID = " & objDbReader.ResultSet.Item(0).ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                        Catch : End Try
                                        ' Rows are counted even when adding them to the table
                                        ' fails.
                                        intExisting += 1
                                    Loop
                                End If
                                objDbReader.Close()
                            Catch ex As SqlClient.SqlException
                                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            Catch ex As Exception
                                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End Try


                            ' Fallback without a name condition: every row of the main table that
                            ' passes the rights filter becomes a candidate.
                            If intExisting = 0 And objLink.Rec_LinkNames(intLinkName).Length > 0 Then
                                strSQL = "SELECT m.[" & objLink.DbFldMain_SID & "]" & vbNewLine &
                                    "     , m.[" & objLink.DbFldMain_Name & "]" & vbNewLine &
                                    "     , " & IIf(objLink.DbFldMain_Info.Length > 0,
                                                    objConnector.objDb.GetResultStringFormat(objLink.DbTblMain, "m.[" & objLink.DbFldMain_Info & "]", "dd.mm.yyyy", "x", "", 0),
                                                    "NULL AS [" & strInfoQuery & "]") & vbNewLine &
                                    "     , " & IIf(objLink.DbFldMain_Info2.Length > 0,
                                                    objConnector.objDb.GetResultStringFormat(objLink.DbTblMain, "m.[" & objLink.DbFldMain_Info2 & "]", "dd.mm.yyyy", "x", "", 0),
                                                    "NULL AS [" & strInfo2Query & "]") & vbNewLine &
                                    "     , " & IIf(objLink.DbFldMain_Info3.Length > 0,
                                                    objConnector.objDb.GetResultStringFormat(objLink.DbTblMain, "m.[" & objLink.DbFldMain_Info3 & "]", "dd.mm.yyyy", "x", "", 0),
                                                    "NULL AS [" & strInfo3Query & "]") & vbNewLine &
                                    " FROM [" & objLink.DbTblMain & "] m"
                                Select Case objConnector.Settings.Db_RightsFunction
                                    Case 2  'cRM-DB routine
                                        strSQL &= vbNewLine &
                                                  "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objLink.DbTblMain & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')) r ON r.[SID] = m.[" & objLink.DbFldMain_SID & "]"
                                    Case 3  'live system routine
                                        strSQL &= vbNewLine &
                                                  strFilterString & "(m.[" & objLink.DbFldMain_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & objLink.DbTblMain & "'," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')))"
                                End Select
                                objLogger.Write("Search 2 - query = " & strSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                Try
                                    objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                                    If Not objDbReader.ResultSet Is Nothing AndAlso objDbReader.ResultSet.HasRows Then
                                        Do While objDbReader.ResultSet.Read
                                            Try
                                                objTableMatches.Rows.Add(intExisting, objLink.DbTblMain, objDbReader.ResultSet.Item(0),
                                                                         IsNullOrNothing(objDbReader.ResultSet.Item(1).ToString, "").ToString,
                                                                         IsNullOrNothing(objDbReader.ResultSet.Item(2).ToString, "").ToString)
                                                objLogger.Write("Pattern found in table '" & objLink.DbTblMain & "' SID = " & objDbReader.ResultSet.Item(0), UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                            Catch : End Try
                                            intExisting += 1
                                        Loop
                                    End If
                                    objDbReader.Close()
                                Catch ex As SqlClient.SqlException
                                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                Catch ex As Exception
                                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                End Try
                            End If

                            'Ggf. Link setzen
                            If intExisting > 0 Then
                                If objLink.Rec_LinkNames(intLinkName).Length > 0 Then
                                    strDlgDescription = GetCultureString("000444").Replace("@singular", objLink.LinkName_Singular).Replace("@name", objLink.Rec_LinkNames(intLinkName))
                                Else
                                    strDlgDescription = GetCultureString("000445").Replace("@plural", objLink.LinkName_Plural)
                                End If
                                ' With mode 3 the confirmation is the flag itself, which is True
                                ' whenever the name is non-empty or the assignment is explicit.
                                If GetAdditionalConfirmation(strDlgDescription, 3, IIf(ExplicitAssignment, True, objLink.Rec_LinkNames(intLinkName).Length > 0)) Then
                                    ' One candidate without explicit assignment is accepted
                                    ' directly; several candidates without explicit assignment
                                    ' leave the link at 000400.
                                    If intExisting = 1 And Not ExplicitAssignment Then
                                        objLink.Rec_MainSIDs(intLinkName) = objTableMatches.Rows(0).Item("SID").ToString
                                        objLink.ResultStates(intLinkName) = GetCultureString("000429")
                                    Else
                                        If ExplicitAssignment Then
                                            Dim objDataDialog As New frmSelectcRMRecord()
                                            Dim strDlgTitle As String = String.Empty
                                            If objLink.Rec_LinkNames(intLinkName).Length > 0 And Not ExplicitAssignment Then
                                                strDlgTitle = GetCultureString("000446").Replace("@singular", objLink.LinkName_Singular).Replace("@name", objLink.Rec_LinkNames(intLinkName))
                                            Else
                                                strDlgTitle = GetCultureString("000447").Replace("@plural", objLink.LinkName_Plural)
                                            End If
                                            objDataDialog.AllowSkip = True
                                            objDataDialog.LoadData("Zusatzablagen", objTableMatches, "", lstColumns, strDlgTitle, False)
                                            If objDataDialog.DataFound Then
                                                ' None means the dialog must be shown: OK with a row
                                                ' accepts it, OK without a row or Ignore skips the
                                                ' link (000430), and anything else aborts the mail
                                                ' (000399). A dialog that LoadData already resolved
                                                ' to OK is handled without showing it.
                                                Select Case objDataDialog.DialogResult
                                                    Case Windows.Forms.DialogResult.None
                                                        Select Case objFormsManager.ShowForm(objDataDialog, True)
                                                            Case DialogResult.OK
                                                                If objDataDialog.SelectedRecord Is Nothing Then
                                                                    objLink.ResultStates(intLinkName) = GetCultureString("000430")
                                                                Else
                                                                    objLink.Rec_MainSIDs(intLinkName) = objDataDialog.SelectedRecord.Cells("SID").Value.ToString
                                                                    objLink.ResultStates(intLinkName) = GetCultureString("000429")
                                                                End If
                                                            Case DialogResult.Ignore        'Skip
                                                                objLink.ResultStates(intLinkName) = GetCultureString("000430")
                                                            Case Else       'Abort
                                                                bolAbort = True
                                                                objLink.ResultStates(intLinkName) = GetCultureString("000399")
                                                        End Select
                                                    Case Windows.Forms.DialogResult.OK
                                                        If objDataDialog.SelectedRecord Is Nothing Then
                                                            objLink.ResultStates(intLinkName) = GetCultureString("000430")
                                                        Else
                                                            objLink.Rec_MainSIDs(intLinkName) = objDataDialog.SelectedRecord.Cells("SID").Value.ToString
                                                            objLink.ResultStates(intLinkName) = GetCultureString("000429")
                                                        End If
                                                    Case Else
                                                End Select
                                            Else
                                                objLink.ResultStates(intLinkName) = GetCultureString("000430")
                                            End If
                                            objDataDialog.Close()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Unused links get a one-element state array, so later index-0 reads find
                    ' 000430.
                    ReDim objLink.ResultStates(0)
                    objLink.ResultStates(0) = GetCultureString("000430")
                End If
            End With
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            objTableMatches = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For each accepted main SID of a sub-table link, looks up the sub-table row that belongs to
    ''' that main record and, where configured, to the current organisation and person, then stores
    ''' its SID. If no row matches, the value left by an earlier call stays.
    ''' </summary>
    Private Sub Get_LinkSubInfos(ByRef objLink As clsLinkConfig, Optional ByVal Org_ID As String = "", Optional ByVal Pers_ID As String = "")
        Const strFilterString As String = " WHERE "

        Dim strSQL As String = String.Empty
        Dim intLinkName As Integer = 0
        Dim strFilter As String = " WHERE "

        Try
            With objLink
                If .IsUsed Then
                    For intLinkName = .Rec_LinkNames.GetLowerBound(0) To .Rec_LinkNames.GetUpperBound(0)
                        If .ResultStates(intLinkName) = GetCultureString("000429") AndAlso
                            .Rec_MainSIDs(intLinkName).Length > 0 AndAlso
                            .WithSubTable Then
                            'Sub-Id
                            strSQL = "SELECT m.[" & .DbFldSub_SID & "]" & vbNewLine &
                                     "  FROM [" & .DbTblSub & "] m"

                            ' Rights are checked against the main table through the sub row's main
                            ' SID column.
                            Select Case objConnector.Settings.Db_RightsFunction
                                Case 2  'cRM-DB routine
                                    strSQL &= vbNewLine &
                                              "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .DbTblMain & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')) r ON r.[SID] = m.[" & .DbFldSub_MainSID & "]"
                                Case 3  'live system routine
                                    strSQL &= vbNewLine &
                                              strFilterString & "(m.[" & .DbFldSub_MainSID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .DbTblMain & "'," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ",'OLC')))"
                                    strFilter = "   AND "
                            End Select

                            strSQL &= vbNewLine &
                                      strFilter & "([" & .DbFldSub_MainSID & "] = " & objConnector.objDb.GetSQLValue(.Rec_MainSIDs(intLinkName), .DbTblSub, .DbFldSub_MainSID, False, "", False) & ")"
                            ' Every condition after the main SID one is joined with AND.
                            strFilter = "   AND "
                            If .DbFld_OrgSID.Length > 0 AndAlso Org_ID.Length > 0 Then
                                strSQL &= vbNewLine &
                                          strFilter & "([" & .DbFld_OrgSID & "] = " & objConnector.objDb.GetSQLValue(Org_ID, .DbTblSub, .DbFld_OrgSID, False, "", False) & ")"
                            End If
                            If .DbFld_PersSID.Length > 0 AndAlso Pers_ID.Length > 0 Then
                                strSQL &= vbNewLine &
                                          strFilter & "([" & .DbFld_PersSID & "] = " & objConnector.objDb.GetSQLValue(Pers_ID, .DbTblSub, .DbFld_PersSID, False, "", False) & ")"
                            End If

                            Try
                                objDbReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                                ' Only the first row is used.
                                If Not objDbReader.ResultSet Is Nothing AndAlso objDbReader.ResultSet.HasRows AndAlso objDbReader.ResultSet.Read Then
                                    Try
                                        .Rec_SubSIDs(intLinkName) = IsNullOrNothing(objDbReader.ResultSet.Item(0).ToString, "").ToString
                                    Catch : End Try
                                End If
                                objDbReader.Close()
                            Catch ex As SqlClient.SqlException
                                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            Catch ex As Exception
                                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End Try
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Returns the link reference found in the subject by the configured regex, ignoring case. Only
    ''' the first usable match is taken, preferring group 1 and then the whole match. Example:
    ''' pattern "P-(\d+)" on "Re: P-123 status" gives "123". Nothing found gives a one-element array
    ''' holding "".
    ''' </summary>
    Private Function GetLinkNames(ByVal Pattern As String, ByVal Subject As String) As String()
        ' An invalid pattern throws here, outside the Try, and the exception reaches the caller's
        ' handler.
        Dim RegExp As Regex = New Regex(Pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim strReturn() As String = Nothing
        Dim i As Integer = 0

        objLogger.Write("Searching '" & Pattern & "' in Subject: '" & Subject & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())

        Try
            For Each Match As Match In RegExp.Matches(Subject)
                If Match.Success Then
                    ' A match counts when it or group 1 is non-empty; in a pattern without groups,
                    ' Groups(1) is an unsuccessful group with an empty value.
                    If Match.Value.Length > 0 OrElse Match.Groups(0).Value.Length > 0 OrElse Match.Groups(1).Value.Length > 0 Then
                        If i = 0 Then
                            ReDim strReturn(i)
                        Else
                            ReDim Preserve strReturn(i)
                        End If
                        strReturn(i) = Match.Groups(1).Value.ToString
                        If strReturn(i).Trim.Length = 0 Then strReturn(i) = Match.Value.ToString
                        If strReturn(i).Trim.Length = 0 Then strReturn(i) = Match.Groups(0).Value.ToString
                        objLogger.Write("Match found: strLinkNames(" & i.ToString & ") = " & strReturn(i), UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        i += 1
                        Exit For
                    End If
                End If
                Match = Nothing
            Next
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            ' Guarantees a non-empty array, which Get_LinkInfos relies on for its ReDim.
            If strReturn Is Nothing Then
                ReDim strReturn(0)
                strReturn(0) = ""
            End If
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Creates one clsLinkConfig per entry of intLinkIndices from the settings at position i + 1
    ''' and stores it under that position as its key.
    ''' </summary>
    Private Sub Load_LinkConfig()
        For i As Integer = intLinkIndices.GetLowerBound(0) To intLinkIndices.GetUpperBound(0)
            Dim objLink As New clsLinkConfig
            Dim strLinkIndex As String = (i + 1).ToString
            ' LINK_Model 1 means the link goes through a sub table.
            Dim bolIsCSCategorized As Boolean = CBool(IIf(objConnector.Settings.LINK_Model(i + 1) = 1, True, False))

            ' A link is used when the communication table has a link column configured for it.
            objLink.IsUsed = objConnector.Settings.KOMM_SID_Link(i + 1).Trim.Length > 0
            With objLink
                If objLink.IsUsed Then bolHasActiveLinks = True

                .LinkName_Singular = objConnector.Settings.LINK_Name_Singular(i + 1)
                .LinkName_Plural = objConnector.Settings.LINK_Name_Plural(i + 1)
                .RefPattern = objConnector.Settings.LINK_Pattern(i + 1)
                ' For sub-table links, the communication column receives the sub record's SID
                ' through zRECID and there is no main column; for plain links, the column holds
                ' the main SID. MailToDb and EditLinks follow this split.
                .DbFldMail_RECID = CStr(IIf(bolIsCSCategorized, "", objConnector.Settings.KOMM_SID_Link(i + 1)))
                .DbTblMain = objConnector.Settings.LINK_Main_Table(i + 1)
                .DbFldMain_SID = objConnector.Settings.LINK_Main_ID(i + 1)
                .DbFldMain_Name = objConnector.Settings.LINK_Identifier(i + 1)
                .DbFldMain_Info = objConnector.Settings.LINK_Info1(i + 1)
                .DbFldMain_Info2 = objConnector.Settings.LINK_Info2(i + 1)
                .DbFldMain_Info3 = objConnector.Settings.LINK_Info3(i + 1)
                .WithSubTable = bolIsCSCategorized
                .DbFldMail_zRECID = CStr(IIf(bolIsCSCategorized, objConnector.Settings.KOMM_SID_Link(i + 1), ""))
                .DbTblSub = CStr(IIf(bolIsCSCategorized, objConnector.Settings.LINK_Sub_Table(i + 1), ""))
                .DbFldSub_SID = CStr(IIf(bolIsCSCategorized, objConnector.Settings.LINK_Sub_ID(i + 1), ""))
                .DbFldSub_MainSID = CStr(IIf(bolIsCSCategorized, objConnector.Settings.LINK_Sub_MAINID(i + 1), ""))
                .DbFld_OrgSID = objConnector.Settings.LINK_FIRMID(i + 1)
                .DbFld_PersSID = objConnector.Settings.LINK_PERSID(i + 1)

                .Rec_LinkNames = Nothing
                .Rec_MainSIDs = Nothing
                .Rec_SubSIDs = Nothing
                .ResultStates = Nothing
            End With
            colMailLinks.Add(objLink, strLinkIndex)
        Next
    End Sub

    ''' <summary>
    ''' Lets the user edit the link columns of records already filed for the mail. It probes
    ''' properties cRMSID, cRMSID1, cRMSID2 and so on, stopping at the first one that is missing or
    ''' empty. For each record it reads the current link values, shows frmMailAssigns and writes the
    ''' accepted values with an UPDATE. The result reflects the last record processed, and a record
    ''' with no changes counts as success.
    ''' </summary>
    Private Function EditLinks() As Boolean
        Dim bolSuccess As Boolean = False
        Dim bolAdditionalLinksOnly As Boolean = False
        Dim strMailSID As String = String.Empty
        Dim strQueryFields As String = String.Empty
        Dim strSelectQuery As String = String.Empty
        Dim arrLinks(,) As String = Nothing
        Dim j As Integer = 0
        Dim intLitCount As Integer = 0
        Dim i As Integer = 0
        Dim objProperty As UserProperty = Nothing
        Dim strMailID As String = String.Empty

        Dim objLink As clsLinkConfig
        Do
            strMailSID = String.Empty
            strQueryFields = String.Empty
            j = 0
            intLitCount = 0
            bolAdditionalLinksOnly = False
            objProperty = Nothing
            Try
                objProperty = objMail.UserProperties.Find("cRMSID" & strMailID)
            Catch
            End Try
            If Not objProperty Is Nothing Then strMailSID = objProperty.Value.ToString.Trim
            If strMailSID.Length > 0 Then
                'Get external link setup for current mail
                Try
                    ' arrLinks has one column per used link: row 0 holds the collection key, and
                    ' rows 1 and 2 hold "x" when the main or sub column is queried. Links are the
                    ' last dimension because ReDim Preserve can only grow that one.
                    For Each objLink In colMailLinks
                        intLitCount += 1
                        If objLink.IsUsed Then
                            If j = 0 Then
                                ReDim arrLinks(2, j)
                            Else
                                ReDim Preserve arrLinks(2, j)
                            End If
                            arrLinks(0, j) = intLitCount.ToString
                            arrLinks(1, j) = ""
                            arrLinks(2, j) = ""
                            For iField As Integer = 1 To 2
                                Dim strColumn As String = String.Empty
                                Select Case iField
                                    Case 1
                                        strColumn = objLink.DbFldMail_RECID
                                    Case 2
                                        If objLink.WithSubTable Then
                                            strColumn = objLink.DbFldMail_zRECID
                                        End If
                                End Select
                                If strColumn.Trim.Length > 0 Then
                                    strQueryFields &= ",[" & strColumn & "]"
                                    arrLinks(iField, j) = "x"
                                End If
                            Next
                            j += 1
                        End If
                        objLink = Nothing
                    Next
                    If strQueryFields.Length > 0 Then strQueryFields = strQueryFields.Substring(1).Trim

                Catch ex As Exception
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try

                ' Result columns are read back in the order they were queried. Example: plain link
                ' 1 and sub-table link 3 give "[C1],[C3]" with arrLinks columns ("1","x","") and
                ' ("3","","x"); result column 0 fills link 1's main SID, and column 1 fills link
                ' 3's sub SID.
                If Not arrLinks Is Nothing AndAlso strQueryFields.Length > 0 Then
                    strSelectQuery = "SELECT " & strQueryFields & " FROM [" & objConnector.Settings.Table_KOMMUNIKATION & "] WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLValue(strMailSID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False) & ")"
                    objDbReader.Get_QueryResult(strSelectQuery, CommandBehavior.SingleRow)
                    With objDbReader
                        If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                            If .ResultSet.Read Then
                                Dim intRecInfo As Integer = 0
                                For j = 0 To arrLinks.GetUpperBound(1)
                                    objLink = CType(colMailLinks(arrLinks(0, j)), clsLinkConfig)
                                    ReDim objLink.Rec_MainSIDs(0)
                                    ReDim objLink.Rec_SubSIDs(0)
                                    ReDim objLink.ResultStates(0)
                                    objLink.Rec_MainSIDs(0) = ""
                                    objLink.Rec_SubSIDs(0) = ""
                                    objLink.ResultStates(0) = GetCultureString("000400")
                                    If arrLinks(1, j) = "x" Then
                                        objLink.Rec_MainSIDs(0) = IsNullOrNothing(.ResultSet.Item(intRecInfo), "").ToString
                                        intRecInfo += 1
                                    End If
                                    If arrLinks(2, j) = "x" Then
                                        objLink.Rec_SubSIDs(0) = IsNullOrNothing(.ResultSet.Item(intRecInfo), "").ToString
                                        intRecInfo += 1
                                    End If
                                    ' A link with any stored value is marked 000429, which the
                                    ' UPDATE below requires before writing it.
                                    If objLink.Rec_MainSIDs(0).Length > 0 OrElse objLink.Rec_SubSIDs(0).Length > 0 Then objLink.ResultStates(0) = GetCultureString("000429")
                                Next
                                bolAdditionalLinksOnly = True
                            End If
                        End If
                    End With
                    objDbReader.Close()
                Else
                    objLogger.Write("No additional link fields defined", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If

                If bolAdditionalLinksOnly Then
                    Dim objLinkDialog As New frmMailAssigns
                    SyncLock objLinkDialog
                        With objLinkDialog
                            .SetLinkInfos(colMailLinks)
                            .SetSyncer(Me)
                            ' OK replaces colMailLinks with the dialog's collection; any other
                            ' result sets it to Nothing, and no update is written.
                            Select Case objFormsManager.ShowForm(objLinkDialog, True)
                                Case DialogResult.OK
                                    colMailLinks = .GetLinkInfos
                                    If colMailLinks Is Nothing Then objLogger.Write("Collection is nothing!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_WARNING, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                Case Else
                                    colMailLinks = Nothing
                            End Select
                            .Close()
                        End With
                    End SyncLock
                    If Not colMailLinks Is Nothing Then
                        Dim strFields As String = String.Empty
                        Try
                            Dim bolFieldFound As Boolean = False
                            Dim bolValueFound As Boolean = False
                            For Each objLink In colMailLinks
                                ' Only links in state 000429 are written.
                                If objLink.IsUsed AndAlso Not objLink.ResultStates Is Nothing AndAlso
                                    objLink.ResultStates(0) = GetCultureString("000429") Then
                                    Dim strRecCol As String = String.Empty
                                    Dim strRecVal As String = String.Empty
                                    bolFieldFound = False
                                    bolValueFound = False
                                    For intField As Integer = 1 To 2
                                        strRecCol = ""
                                        strRecVal = ""
                                        Select Case intField
                                            Case 1
                                                strRecCol = objLink.DbFldMail_RECID
                                                strRecVal = CStr(IIf(objLink.Rec_MainSIDs(0).Length > 0, objConnector.objDb.GetSQLValue(objLink.Rec_MainSIDs(0), objConnector.Settings.Table_KOMMUNIKATION, strRecCol, False, "", False), ""))
                                            Case 2
                                                If objLink.WithSubTable Then
                                                    strRecCol = objLink.DbFldMail_zRECID
                                                    strRecVal = CStr(IIf(objLink.Rec_SubSIDs(0).Length > 0, objConnector.objDb.GetSQLValue(objLink.Rec_SubSIDs(0), objConnector.Settings.Table_KOMMUNIKATION, strRecCol, False, "", False), ""))
                                                End If
                                        End Select

                                        If strRecVal.Trim.Length > 0 Then bolValueFound = True

                                        If strRecCol.Trim.Length > 0 AndAlso strRecVal.Trim.Length > 0 Then
                                            strFields += (
                                                            IIf(strFields.Length = 0, "", "     , ") &
                                                            "[" & strRecCol & "] = " & strRecVal & vbNewLine
                                                        )
                                            bolFieldFound = True
                                        End If
                                    Next
                                    ' A value without a configured column is reported to the user
                                    ' instead of being written.
                                    If bolValueFound AndAlso Not bolFieldFound Then
                                        If objLink.WithSubTable Then
                                            MyMsgBox(GetCultureString("000448").Replace("@name", GetMailDisplayName()), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, GetCultureString("000449").Replace("@singular", objLink.LinkName_Singular))
                                        Else
                                            MyMsgBox(GetCultureString("000450").Replace("@name", GetMailDisplayName()), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, GetCultureString("000449").Replace("@singular", objLink.LinkName_Singular))
                                        End If
                                    End If
                                End If
                                objLink = Nothing
                            Next


                            strSelectQuery = "UPDATE [" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                             "   SET " & strFields & vbNewLine &
                                             " WHERE ([" & objConnector.Settings.KOMM_SID & "] = " & objConnector.objDb.GetSQLValue(strMailSID, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_SID, False, "", False) & ")"
                            ' No fields to set counts as success without running the UPDATE.
                            bolSuccess = strFields.Length = 0 OrElse objConnector.objDb.Execute_Command(strSelectQuery, Nothing, 0)
                        Catch ex As Exception
                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        End Try
                    Else
                        objLogger.Write("Mail edit dialog for additional links aborted by user",
                                        UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End If
                Else
                    objLogger.Write("Mail record not found in cRM",
                                    UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            Else
                objLogger.Write("Mail SID not found in database",
                                UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If


            ' Next probe names are cRMSID1, cRMSID2, and so on.
            i += 1
            strMailID = i.ToString

        Loop While strMailSID.Length <> 0

        Return bolSuccess
    End Function

    ''' <summary>
    ''' Multi-line description of the mail for prompts: subject, sender, the matched recipients when
    ''' there are any, and the folder name.
    ''' </summary>
    Private Function GetMailDisplayName() As String
        Dim strReturn As String = "'" & IsNullOrNothing(objMail.Subject, GetCultureString("000451")).ToString & "'"
        strReturn &= vbNewLine & GetCultureString("000452") & " " & IsNullOrNothing(objMail.SenderName, "(???)").ToString
        If strReceiverNames.Length > 0 Then strReturn &= vbNewLine & GetCultureString("000453") & " " & strReceiverNames
        strReturn &= vbNewLine & GetCultureString("000454") & " '" & IsNullOrNothing(objMail.Parent.Name.ToString, GetCultureString("000455")).ToString & "'" & vbNewLine
        Return strReturn
    End Function

    ''' <summary>
    ''' Writes the buffered changes to the Outlook item and saves it, returning True on success. For
    ''' states 000398 and 000429, every cRM property is deleted and the buffer is replayed in order,
    ''' so the cRM state survives only through its queued entry; for any other state only the cRM
    ''' property is set and the buffer is ignored. A save error whose message equals a culture text
    ''' reloads the item and tries again, and any other error ends the loop.
    ''' </summary>
    Private Function OL_SaveMail() As Boolean
        Dim bolReturn As Boolean = False
        Dim intTries As Integer = 0
        ' Example: MaxSaveMailRepeats 1 allows two attempts.
        Dim intMaxTries As Integer = objConnector.Settings.MaxSaveMailRepeats + 1
        Do
            If Not objMail Is Nothing Then
                Try
                    Select Case strResultState
                        Case GetCultureString("000398"), GetCultureString("000429")

                            objLogger.Write("Mail dumped or dump failed - remove all previous cRM properties",
                                            UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            'Delete all cRM properties
                            Dim objProperty As UserProperty
                            ' Deleting from the highest index down keeps the remaining indexes
                            ' valid.
                            For i As Integer = objMail.UserProperties.Count To 1 Step -1
                                objProperty = Nothing
                                Try
                                    objProperty = objMail.UserProperties.Item(i)
                                    If objProperty.Name.StartsWith("cRM") Then objProperty.Delete()
                                Catch : End Try
                                DisposeObject(objProperty)
                            Next

                            objLogger.Write("Mail dumped or dump failed - create buffered cRM properties",
                                            UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            ' On a retry the whole replay runs again against the freshly loaded
                            ' item.
                            For Each objChange As clsMailChange In colMailChanges
                                Select Case objChange.Action
                                    Case clsMailChange.MAILCHANGEACTION.Categories_Update
                                        objMail.Categories = objChange.ObjectValue
                                    Case clsMailChange.MAILCHANGEACTION.Property_Update
                                        Dim objUserProperty As UserProperty = Nothing
                                        Try
                                            objUserProperty = objMail.UserProperties.Add(objChange.ObjectName, Outlook.OlUserPropertyType.olText)
                                            objUserProperty.Value = objChange.ObjectValue
                                        Catch exProperty As Exception
                                            objLogger.Write(exProperty, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                                        End Try
                                        DisposeObject(objUserProperty)
                                End Select
                                objChange = Nothing
                            Next
                        Case Else
                            objLogger.Write("Mail not dumped - set state only", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            'Update state only
                            Dim objStateProperty As UserProperty = Nothing
                            Try
                                objStateProperty = objMail.UserProperties.Find("cRM")
                                If objStateProperty Is Nothing Then objStateProperty = objMail.UserProperties.Add("cRM", Outlook.OlUserPropertyType.olText)
                                If Not objStateProperty Is Nothing Then objStateProperty.Value = strResultState
                            Catch ex As Exception
                                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End Try

                    End Select
                    objLogger.Write("Mail dumped or dump failed - save updated cRM properties", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    ' Setting intTries to the maximum ends the loop after a successful save.
                    objMail.Save()
                    strLastSelectionIDs = ""
                    intTries = intMaxTries
                    bolReturn = True
                    objLogger.Write("Mail dumped or dump failed - cRM properties successfully saved to mail item", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                Catch ex As Exception
                    If ex.Message = GetCultureString("001064") Then
                        If intTries < intMaxTries Then
                            objLogger.Write("Failed to save cRM properties on first attempt - reloading mail item...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            DisposeObject(objMail)
                            ' Reloads by the IDs stored in DoDump or CreateSingleDump, so the next
                            ' attempt works on a fresh item.
                            objMail = New clsMailItem(GetFolderItem(strEntryID, strFolderID, "Mail", False))
                        Else
                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        End If
                        intTries += 1
                    Else
                        ' Any other error ends the loop, and the method returns False.
                        intTries = intMaxTries
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End If
                End Try
            Else
                objLogger.Write("Mail item is nothing - saving to Outlook aborted", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Loop While intTries < intMaxTries

        ' At the finest log level, the saved cRM property is read back and logged.
        If Not objMail Is Nothing AndAlso objLogger.LogLevel = UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_FINEST Then
            Dim strLogReturn As String = String.Empty
            Dim enumLogLevel As UNI_Logger.Log.UNILOG_MSGLEVEL = UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_FATAL_ERROR
            Try
                Dim objStateProperty As UserProperty = objMail.UserProperties.Find("cRM")
                If Not objStateProperty Is Nothing Then
                    strLogReturn = "Saved mail's 'cRM' property contains '" & objStateProperty.Value & "'"
                Else
                    enumLogLevel = UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR
                    strLogReturn = "Save mails 'cRM' property not found"
                End If
            Catch ex As Exception
                enumLogLevel = UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR
                strLogReturn = "Failed to check save mails 'cRM' property: " & ex.Message
            End Try
            objLogger.Write(strLogReturn, enumLogLevel, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End If

        Return bolReturn
    End Function

End Class
