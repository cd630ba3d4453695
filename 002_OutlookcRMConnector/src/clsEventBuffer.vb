' Queues synchronization events between Outlook and a CRM database as pipe-delimited strings and
' works them off one at a time on a background thread. SetEvent is the producer: it either starts
' a one-off full synchronization thread or adds the event to the keyed Events collection, first
' dropping queued events that the new one supersedes. ProcessEvents must be called to start the
' EventTracer thread. That thread takes the oldest entry, parses it, and hands it to the matching
' contact, appointment, task or mail class; failures are re-queued until MaxRepeatCount attempts
' are used. The two threads share Events and the bolSuspended and StopEventWorker flags, and
' SetEvent raises bolSuspended while it edits the collection so the tracer waits. StopProcessing
' ends the tracer and releases objCDO.
Option Strict Off
Option Explicit On

Imports System.Threading


Public Class clsEventBuffer
    Inherits Attribute
    Implements IDisposable

    ''' <summary>
    ''' Pending events keyed by the descriptor without its last field. Each value is the full
    ''' descriptor with a retry counter appended. Both SetEvent and the tracer thread read and write
    ''' it.
    ''' </summary>
    Public Events As Collection
    ''' <summary>
    ''' Highest attempt number an event may reach, replaced from settings by ProcessEvents. The
    ''' counter starts at 1, so a value of 3 lets an event run at most three times, and the default
    ''' of 1 means failures are never retried.
    ''' </summary>
    Public MaxRepeatCount As Integer = 1

    ''' <summary>
    ''' Sync type chosen by the latest basic-sync request. It stays empty when the data type is not
    ''' recognised, and then no thread is started.
    ''' </summary>
    Private strNextSyncType As String = String.Empty
    ''' <summary>
    ''' Raised by SetEvent while it prunes superseded entries. The tracer polls it and waits, for at
    ''' most about a minute, before touching the collection.
    ''' </summary>
    Private bolSuspended As Boolean = False
    ''' <summary>
    ''' Loop condition of EventTracer. StopProcessing sets it, and so does the tracer itself when
    ''' its thread is aborted.
    ''' </summary>
    Private StopEventWorker As Boolean = False
    ''' <summary>
    ''' Makes a second Dispose call do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' The single consumer thread created by ProcessEvents. StopProcessing aborts it and resets the
    ''' field to Nothing so a later ProcessEvents creates a fresh one.
    ''' </summary>
    Private thrdEventTracer As Thread


    ''' <summary>
    ''' Only the queue is created here; nothing is processed until ProcessEvents starts the tracer.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Make new collections
        Events = New Collection
    End Sub

    ''' <summary>
    ''' Returns True only when the tracer thread was started. If objCDO is Nothing after
    ''' construction, it logs the failure, shows a message box and returns False. Any exception is
    ''' logged and also gives False.
    ''' </summary>
    Public Function ProcessEvents() As Boolean
        ProcessEvents = False

        Try
            ' Read each time processing starts, so a changed setting applies from the next
            ' ProcessEvents call.
            MaxRepeatCount = objConnector.Settings.MaxEventRepeats

            'Make new MAPI object
            objCDO = New clsMAPI

            'CDO Connection
            If Not objCDO Is Nothing Then
                'ON SUCCESS:
                'create thread object
                thrdEventTracer = New Thread(AddressOf EventTracer)

                'Set appartment state
                thrdEventTracer.SetApartmentState(ApartmentState.STA)

                'Below normal priorities
                thrdEventTracer.Priority = ThreadPriority.BelowNormal

                ' Make a Background Thread running
                thrdEventTracer.IsBackground = True

                'Start thread
                thrdEventTracer.Start()

                ' Reached only after the tracer was made a below-normal-priority background STA
                ' thread and started. The apartment state has to be set before Start. As a
                ' background thread it does not keep the process alive on exit.
                ProcessEvents = True
            Else
                ' No thread is started on this path, so the queue fills but is never worked off.
                objLogger.Write("CDO connection failed", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_CONNECTION_FAILED, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                MyMsgBox(GetCultureString("000478"), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
            End If
        Catch ex As Exception
            ' Exceptions from reading settings or creating the thread are logged and swallowed,
            ' leaving the result False.
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing to the thread when ProcessEvents never created one, but still disposes objCDO
    ''' if it is set.
    ''' </summary>
    Public Sub StopProcessing()

        If Not thrdEventTracer Is Nothing Then
            ' Repeats until the thread reports Aborted, Stopped or Unstarted. Each pass sets the
            ' stop flag, raises the thread to normal priority so it gets time to unwind, aborts it
            ' and waits up to one second. A thread stuck in a long sync call is therefore aborted
            ' again every second.
            Do Until (thrdEventTracer.ThreadState And ThreadState.Aborted) <> 0 OrElse (thrdEventTracer.ThreadState And ThreadState.Stopped) <> 0 OrElse (thrdEventTracer.ThreadState And ThreadState.Unstarted) <> 0
                StopEventWorker = True
                thrdEventTracer.Priority = ThreadPriority.Normal
                thrdEventTracer.Abort()
                thrdEventTracer.Join(1000)
            Loop
            thrdEventTracer = Nothing
        End If

        ' objCDO is set to Nothing here and checked again in Dispose(Boolean), so calling both
        ' StopProcessing and Dispose releases it once.
        If Not objCDO Is Nothing Then
            objCDO.Dispose()
            objCDO = Nothing
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    'IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases objCDO and empties the queue regardless of the disposing argument. The tracer
        ' thread is not touched here; StopProcessing is the call that ends it.
        If Not Me.disposedValue Then
            If Not objCDO Is Nothing Then
                objCDO.Dispose()
                objCDO = Nothing
            End If

            'cleanup
            If Not Events Is Nothing Then
                ' After this Events is Nothing, so later SetEvent calls fail inside their Try and
                ' are only logged.
                Events.Clear()
                Events = Nothing
            End If
        End If
        ' Set outside the If so the flag holds after the first call.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Descriptors with event type 5 and "#" in field 3 are basic-sync requests: they start a
    ''' DoBasicSync thread and queue nothing. Every other descriptor is queued under a key made of
    ''' all but its last field, after entries it supersedes are removed. Errors, for example a
    ''' descriptor with fewer than four fields, are logged and the event is dropped.
    ''' </summary>
    Public Sub SetEvent(EventDescriptor As String)
        Dim strEvent() As String
        Dim strMessage() As String
        ' Collection key for the new event; it is emptied later to mark that the event must not be
        ' queued.
        Dim strCollectionItem As String = String.Empty
        Dim lngMessageIndex As Integer = 0

        Try
            'Make message head first in case of double message
            strEvent = EventDescriptor.Split("|")

            'Check for basic sync
            If Val(strEvent(2)) = 5 And strEvent(3) = "#" Then
                ' The descriptor is cleared because a basic sync is never queued. strNextSyncType
                ' is reset so that an unknown data type leaves it empty and no thread starts.
                EventDescriptor = ""
                strNextSyncType = ""

                ' Val turns the data-type field into a number. Text that does not begin with
                ' digits gives 0 and falls into Case Else.
                Select Case Val(strEvent(1))
                    Case 2 'Contacts
                        strNextSyncType = "Contact"
                    Case 3 'Appointments
                        strNextSyncType = "Appointment"
                    Case 4 'Tasks
                        strNextSyncType = "Task"
                    Case 5 'Distribution
                        ' A distribution sync carries fields 4 and 5 along. For example,
                        ' "1|5|5|#|10|20" gives the type string "Distribution|10|20".
                        strNextSyncType = "Distribution|" & strEvent(4) & "|" & strEvent(5)
                    Case Else
                        objLogger.Write("Basic synchronization, data type '" & strEvent(1) & "' unknown or not supported", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Select

                'clear for memory
                strEvent = Nothing

                ' Each request gets its own short-lived background thread. The type string is
                ' passed through Start, so the thread never reads strNextSyncType, which the next
                ' request may overwrite.
                If strNextSyncType.Length > 0 Then
                    'thread object
                    Dim thrdBasicSync As New Thread(AddressOf DoBasicSync)

                    'Set appartment state
                    thrdBasicSync.SetApartmentState(ApartmentState.STA)

                    'Below normal priorities
                    thrdBasicSync.Priority = ThreadPriority.BelowNormal

                    ' Make a Background Thread running
                    thrdBasicSync.IsBackground = True

                    'Start thread
                    thrdBasicSync.Start(strNextSyncType)
                End If
            Else 'Event sync
                'Extract connection info
                lngMessageIndex = EventDescriptor.LastIndexOf("|")
                ' The key is everything before the last "|". For example, "1|2|2|Contacts|42|7" is
                ' keyed "1|2|2|Contacts|42". The appended "|1" then becomes field 6, the retry
                ' counter EventTracer reads. A descriptor with no "|", or with one only at index
                ' 0, uses the whole text as key.
                If lngMessageIndex > 0 Then
                    strCollectionItem = EventDescriptor.Substring(0, lngMessageIndex)
                Else
                    strCollectionItem = EventDescriptor
                End If

                'Initialize retry counter
                EventDescriptor = EventDescriptor & "|1"

                ' check for eventre collection property
                With Me.Events
                    'Filter repeating messages
                    If .Count > 0 Then
                        'Check
                        If Not .Contains(strCollectionItem) Then
                            'Suspend reading thread 
                            Me.bolSuspended = True
                            ' This branch is reached only when the key is not already queued. An
                            ' event whose key is already queued is dropped, so repeated
                            ' notifications for one item collapse into one. The flag plus a 100 ms
                            ' pause lets the tracer, which checks the flag every pass, stop before
                            ' entries are removed.
                            System.Threading.Thread.Sleep(100)

                            'Remove replaced events
                            lngMessageIndex = .Count

                            ' Scans from the last item down to 1, so each removal leaves the
                            ' indexes still to be visited unchanged.
                            Do While lngMessageIndex >= 1
                                Try
                                    ' A stored item that cannot be split into enough fields raises
                                    ' inside this Try and is simply skipped.
                                    strMessage = .Item(lngMessageIndex).ToString.Split("|")

                                    ' Only entries with the same data type, folder or table, and
                                    ' item key are candidates. Origin and field 5 are not
                                    ' compared, so an Outlook and a database event for the same
                                    ' key can replace each other.
                                    If strMessage(1) = strEvent(1) AndAlso strMessage(3) = strEvent(3) AndAlso strMessage(4) = strEvent(4) Then
                                        Select Case Val(strEvent(2))
                                            ' A change, user-requested sync or basic-comparison
                                            ' event replaces any earlier queued event of those
                                            ' three kinds for the item, so only the newest
                                            ' remains.
                                            Case 2, 4, 5
                                                Select Case Val(strMessage(2))
                                                    Case 2, 4, 5
                                                        .Remove(lngMessageIndex)
                                                End Select
                                            ' A delete-like event (3, 6 or 7) removes every
                                            ' earlier queued entry for the item, whatever its
                                            ' event type.
                                            Case 3, 6, 7
                                                .Remove(lngMessageIndex)
                                                'delete of new items does not make sense, so, lets ignore anyway, too.
                                                If Val(strMessage(2)) = 1 Then
                                                    ' If the removed entry was a creation that had not
                                                    ' yet run, the creation and the deletion cancel out.
                                                    ' The new event is not queued and the scan stops.
                                                    strCollectionItem = ""
                                                    Exit Do
                                                End If
                                        End Select
                                    End If
                                Catch
                                End Try

                                ' Decremented after a removal too, because removing index n does
                                ' not move the items below it.
                                lngMessageIndex -= 1
                            Loop

                            'Add event to collection
                            If strCollectionItem.Length > 0 Then
                                ' Added after the existing entries. When the queue was empty, the
                                ' event is added directly with no duplicate check, since no key
                                ' can clash.
                                .Add(EventDescriptor, strCollectionItem)
                            End If

                            'Resume reader
                            Me.bolSuspended = False
                        End If
                    Else
                        'Add event to collection
                        .Add(EventDescriptor, strCollectionItem)
                    End If
                End With

            End If
        Catch ex As Exception
            ' Logged and swallowed. The Finally clears bolSuspended, so an exception during the
            ' scan cannot leave the tracer waiting for its full minute.
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            'Resume reader
            Me.bolSuspended = False
        End Try
    End Sub

    ''' <summary>
    ''' Counts queued entries, including re-queued retries but not the event the tracer is currently
    ''' executing.
    ''' </summary>
    Public ReadOnly Property EventCount() As Integer
        Get
            EventCount = Events.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets the sync type that SetEvent stored when it started the thread, so a later request
    ''' does not change it.
    ''' </summary>
    Private Sub DoBasicSync(ByVal SyncType As Object)
        ' An empty type string does nothing; otherwise clsSyncAll runs the whole synchronization
        ' on this thread until it returns.
        If CStr(SyncType).Length > 0 Then
            Dim objCRMSync As New clsSyncAll
            objCRMSync.SyncAll(CStr(SyncType))
        End If
    End Sub

    ''' <summary>
    ''' Runs on the tracer thread. Each pass waits out any suspension, takes the oldest queued
    ''' event, logs a readable description of it, dispatches it by origin, data type and event type,
    ''' and re-queues it on failure. One event is handled per pass, with about 300 ms of sleep per
    ''' pass besides the sync call itself.
    ''' </summary>
    Private Sub EventTracer()
        Dim objOL_Appts As clsSyncAppts
        Dim objOL_Tasks As clsSyncTasks
        Dim objOL_Contacts As clsSyncContacts
        Dim strCollectionItem As String = String.Empty
        Dim strEvent As String = String.Empty
        Dim strMessage As String = String.Empty
        Dim strSplit() As String
        Dim strItemType As String = String.Empty
        ' Attempt number, taken from field 6 of the current event.
        Dim retryCount As Integer = 0
        ' Set True for each event; only a failed handler call or the Outlook deletion check sets
        ' it False.
        Dim bolSuccess As Boolean = False

        'Sleep for 250 ms to enable connector to inspect settings (e.g. loglevel)
        Thread.Sleep(250)

        ' The 250 ms pause before the loop gives the connector time to load settings such as the
        ' log level. The loop runs until StopProcessing sets the flag or the thread is aborted.
        Do Until StopEventWorker

            Try
                System.GC.Collect()
                System.Threading.Thread.Sleep(100)
                App_DoEvents()

                strEvent = ""
                ' Counts 100 ms waits; 600 of them is about one minute. After that the tracer
                ' clears the flag itself and carries on. A stop request also ends the wait at
                ' once.
                Dim suspendCount As Integer = 0

                Do While bolSuspended
                    'Suspend buffer
                    objLogger.Write("Tracer suspended...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    Thread.Sleep(100)

                    '1 minute maximum
                    suspendCount += 1
                    If suspendCount > 600 Or StopEventWorker Then
                        objLogger.Write("Tracer suspension ignored after 1 Minute...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        bolSuspended = False
                        Exit Do
                    End If
                Loop

                If Not StopEventWorker Then
                    With Me.Events
                        'Get next event from queue
                        If .Count > 0 Then
                            objLogger.Write("Fetching next event...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            Try
                                ' Index 1 is the oldest entry, so events run in arrival order,
                                ' with retries added after the existing entries. If the entry was
                                ' removed by a concurrent SetEvent prune, the error is only logged
                                ' and strEvent stays empty, so the pass does nothing.
                                strEvent = .Item(1).ToString
                                .Remove(1)
                            Catch ex As Exception
                                'ignoring errors caused by removal of "events" with the event optimization code
                                objLogger.Write("Event removed by optimization", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End Try
                        End If
                    End With

                    'Is there any event?
                    If strEvent.Trim.Length > 0 Then
                        ' Plus one because the current event has already been removed from the
                        ' collection.
                        objLogger.Write("Buffered Events = " & (Me.Events.Count + 1).ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                        'Analyze event content (0)		OL_Events = True/False (True=Outlook, False=CRM)
                        '						(1)		Data Type = Contact, Appointment or Task
                        '						(2)		Event Type = 1=New Item, 2=Changed, 5=unspecified changed, 3=Deleted, 4=search
                        '						(3)		in case of outlook-event-> FolderID
                        'EntryID	(4)		Description = Key value or unique ID (e.g. EntryID)
                        '       (5)     in case of deleted CRM-Item, entryid is not available
                        '						(6)		Retry counter
                        strSplit = strEvent.Split("|")

                        bolSuccess = True
                        ' With Option Strict Off the field text is converted to Integer. A
                        ' descriptor with fewer than seven fields throws here; the outer Catch
                        ' logs it and the event is lost, since it was already removed.
                        retryCount = strSplit(6)

                        ' Any origin other than "0" is labelled a database event in the log, but
                        ' only "1" is dispatched below.
                        strMessage = IIf(strSplit(0) = "0", "Outlook-Event: ", "Database-Event: ").ToString

                        ' Maps the data type to the name used in the log and passed to
                        ' CheckDeletedItem.
                        Select Case Val(strSplit(1))
                            Case 1
                                strItemType = "Mail"
                            Case 2
                                strItemType = "Contact"
                            Case 3
                                strItemType = "Appointment"
                            Case 4
                                strItemType = "Task"
                            Case 0
                                strItemType = "Folder"
                        End Select

                        strMessage &= strItemType

                        Select Case Val(strSplit(2))
                            Case 1
                                strMessage &= " added, "
                            Case 2
                                strMessage &= " edited, "
                            Case 4
                                strMessage &= " sync'ed by user request, "
                            Case 3
                                strMessage &= " deleted, "
                            Case 6
                                strMessage &= " Abo deleted, "
                            Case 7
                                strMessage &= " Distribution member removed, "
                            Case 5
                                strMessage &= " sync'ed by basic comparison, "
                        End Select

                        ' Outlook item events name the EntryID and folder, while folder events
                        ' (data type 0) add nothing. Database events name the SID and table, or
                        ' the distribution for event type 7.
                        If strSplit(0) = "0" Then
                            'Outlook
                            If Val(strSplit(1)) <> 0 Then
                                'no folder event
                                strMessage &= "EntryID = " & strSplit(4) & " in folder " & strSplit(3)
                            End If
                        Else
                            'Database
                            If Val(strSplit(2)) = 7 Then
                                'remove user from distribution
                                strMessage &= "SID = " & strSplit(4) & " in distribution with SID = " & strSplit(3)
                            Else
                                'Standard
                                strMessage &= "SID = " & strSplit(4) & " in table " & strSplit(3)
                            End If
                        End If

                        ' A counter above 1 marks a retry; for example, a counter of 2 adds " (2.
                        ' attempt)".
                        If Val(strSplit(6)) > 1 Then
                            strMessage &= " (" & strSplit(6) & ". attempt)"
                        End If
                        objLogger.Write(strMessage, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                        'Execute event
                        Select Case strSplit(0)

                            Case "0" 'Outlook events
                                objLogger.Write("Checking deletion in outlook...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                ' An Outlook deletion of an item, not a folder, is first verified
                                ' with CheckDeletedItem, which may wait about three seconds. The
                                ' event proceeds only when the item is confirmed gone and fields 3
                                ' and 5 are both filled. Otherwise bolSuccess goes False and the
                                ' ignore branch below drops the event without retrying it.
                                If Val(strSplit(2)) = 3 And Val(strSplit(1)) <> 0 Then
                                    If (CheckDeletedItem(strSplit(4), strSplit(3), strItemType)) Then
                                        If strSplit(3).Trim.Length = 0 Or strSplit(5).Trim.Length = 0 Then
                                            'Enter here only if you are sure, the item was deleted (not event optimization)
                                            'Because then, no folder or EntryID is necessary anymore
                                            bolSuccess = False
                                        End If
                                    Else
                                        bolSuccess = False
                                    End If
                                End If

                                If bolSuccess Then
                                    objLogger.Write("Processing Outlook event...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                                    Select Case Val(strSplit(1))
                                        Case 1 'Mail
                                            objLogger.Write("Processing mail...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                            'mail is only created in database, not changed or deleted
                                            Select Case Val(strSplit(2))
                                                ' Only creation and user-requested sync are dumped.
                                                ' Other mail event types leave bolSuccess True and
                                                ' count as done.
                                                Case 1, 4
                                                    Dim objOL_Mail As New clsDumpMail
                                                    bolSuccess = objOL_Mail.DoDump(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                    objOL_Mail.Dispose()
                                            End Select


                                        Case 2 'Contact
                                            objLogger.Write("Processing contact...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                            ' Each event gets a new sync object, disposed right
                                            ' after the call, so no handler state carries over
                                            ' between events.
                                            objOL_Contacts = New clsSyncContacts
                                            Select Case Val(strSplit(2))
                                                Case 1
                                                    bolSuccess = objOL_Contacts.OL_New(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                Case 2, 4, 5
                                                    bolSuccess = objOL_Contacts.OL_Updated(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                Case 3
                                                    ' Deletions pass field 5 instead of the EntryID in
                                                    ' field 4.
                                                    bolSuccess = objOL_Contacts.OL_Deleted(strSplit(5), strSplit(3), Val(strSplit(2)))
                                            End Select
                                            objOL_Contacts.Dispose()
                                            objOL_Contacts = Nothing

                                        Case 3 'Appointment
                                            objLogger.Write("Processing appointment...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                            objOL_Appts = New clsSyncAppts
                                            Select Case Val(strSplit(2))
                                                Case 1
                                                    bolSuccess = objOL_Appts.OL_New(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                Case 2, 4, 5
                                                    bolSuccess = objOL_Appts.OL_Updated(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                Case 3
                                                    ' Same pattern as contacts: field 5 identifies the
                                                    ' deleted appointment.
                                                    bolSuccess = objOL_Appts.OL_Deleted(strSplit(5), strSplit(3), Val(strSplit(2)))
                                            End Select
                                            objOL_Appts.Dispose()
                                            objOL_Appts = Nothing

                                        Case 4 'Task
                                            objLogger.Write("Processing task...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                            objOL_Tasks = New clsSyncTasks
                                            Select Case Val(strSplit(2))
                                                Case 1
                                                    bolSuccess = objOL_Tasks.OL_New(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                Case 2, 4, 5
                                                    bolSuccess = objOL_Tasks.OL_Updated(strSplit(4), strSplit(3), Val(strSplit(2)))
                                                Case 3
                                                    ' Same pattern as contacts: field 5 identifies the
                                                    ' deleted task.
                                                    bolSuccess = objOL_Tasks.OL_Deleted(strSplit(5), strSplit(3), Val(strSplit(2)))
                                            End Select
                                            objOL_Tasks.Dispose()
                                            objOL_Tasks = Nothing

                                        Case 0 'FolderEvents
                                            objLogger.Write("Processing unspecified event...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                            ' Only a folder deletion with "FOLDER" in field 3,
                                            ' compared case-insensitively, triggers a folder
                                            ' recheck. Any other folder event does nothing and
                                            ' counts as success.
                                            If Val(strSplit(2)) = 3 AndAlso strSplit(3).ToUpper = "FOLDER" Then
                                                'Deleted outlook folder
                                                objLogger.Write("Processing deleted Outlook folder...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                objConnector.Settings.OL_CheckFolders()
                                            End If

                                    End Select
                                Else
                                    ' Reset to True so a skipped deletion is neither retried nor
                                    ' reported as failed.
                                    bolSuccess = True
                                    objLogger.Write("Event ignored", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If

                            ' Origins other than "0" and "1" match neither case and count as
                            ' success without any action.
                            Case "1" 'Database events
                                'Execute event
                                objLogger.Write("Processing database event...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                                Select Case Val(strSplit(1))

                                    Case 2 'Contact
                                        objLogger.Write("Processing contact...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                        objOL_Contacts = New clsSyncContacts
                                        ' For contacts, event types 6 and 7 are also handled as
                                        ' deletions, and Db_Deleted receives field 5 last. Event
                                        ' type 4 has no database case and succeeds without action.
                                        Select Case Val(strSplit(2))
                                            Case 1
                                                bolSuccess = objOL_Contacts.Db_New(strSplit(4), strSplit(3), strSplit(5), Val(strSplit(2)))
                                            Case 2, 5
                                                bolSuccess = objOL_Contacts.Db_Updated(strSplit(4), strSplit(3), strSplit(5), Val(strSplit(2)))
                                            Case 3, 6, 7
                                                bolSuccess = objOL_Contacts.Db_Deleted(strSplit(4), strSplit(3), Val(strSplit(2)), strSplit(5))
                                        End Select
                                        objOL_Contacts.Dispose()
                                        objOL_Contacts = Nothing

                                    Case 3 'Appointment
                                        objLogger.Write("Processing appointment...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                        objOL_Appts = New clsSyncAppts
                                        Select Case Val(strSplit(2))
                                            Case 1
                                                bolSuccess = objOL_Appts.Db_New(strSplit(4), strSplit(3), strSplit(5), Val(strSplit(2)))
                                            Case 2, 5
                                                bolSuccess = objOL_Appts.Db_Updated(strSplit(4), strSplit(3), strSplit(5), Val(strSplit(2)))
                                            Case 3
                                                ' For appointments, only event type 3 deletes, and
                                                ' only field 4 is passed.
                                                bolSuccess = objOL_Appts.Db_Deleted(strSplit(4), Val(strSplit(2)))
                                        End Select
                                        objOL_Appts.Dispose()
                                        objOL_Appts = Nothing

                                    Case 4 'Task
                                        objLogger.Write("Processing task...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                        objOL_Tasks = New clsSyncTasks
                                        Select Case Val(strSplit(2))
                                            Case 1
                                                bolSuccess = objOL_Tasks.Db_New(strSplit(4), strSplit(3), strSplit(5), Val(strSplit(2)))
                                            Case 2, 5
                                                bolSuccess = objOL_Tasks.Db_Updated(strSplit(4), strSplit(3), strSplit(5), Val(strSplit(2)))
                                            Case 3
                                                ' For tasks, only event type 3 deletes, and only
                                                ' field 4 is passed.
                                                bolSuccess = objOL_Tasks.Db_Deleted(strSplit(4), Val(strSplit(2)))
                                        End Select
                                        objOL_Tasks.Dispose()
                                        objOL_Tasks = Nothing

                                    Case Else
                                        ' Unknown data types, including mail and folders from the
                                        ' database side, are dropped as successful.
                                        bolSuccess = True
                                        objLogger.Write("Event ignored", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End Select
                        End Select

                        'Retry failed actions
                        If Not bolSuccess And Not StopEventWorker Then
                            'Retry the event later
                            objLogger.Write("Event execution failed", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_CONNECTION_FAILED, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                            'increment retry counter
                            retryCount += 1

                            'put back to start of queue
                            If retryCount <= MaxRepeatCount Then
                                ' The counter is raised before the check, and a stop request skips
                                ' retrying entirely. With MaxRepeatCount 3: the first failure
                                ' gives 2 and the second gives 3, both re-queued; the third
                                ' failure gives 4, so the event is dropped.
                                objLogger.Write("Adding failed event to top of Buffer", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                strSplit(6) = retryCount.ToString
                                strEvent = String.Join("|", strSplit)

                                ' Keeping fields 0 to 4 rebuilds the key SetEvent used for a
                                ' six-field descriptor. A later identical event is then filtered
                                ' as a duplicate, and pruning can still find the retry.
                                ReDim Preserve strSplit(4)
                                strCollectionItem = String.Join("|", strSplit)

                                Try
                                    ' Add throws when an entry with this key was queued in the
                                    ' meantime. The retry is then dropped in favour of that newer
                                    ' entry.
                                    Events.Add(strEvent, strCollectionItem)
                                Catch
                                    'Sometimes during event filtering an error happens due to a deleted record
                                End Try
                            End If
                        End If
                    End If
                End If

                'Enable partial close of outlook
            Catch thread_aborted As ThreadAbortException
                ' The Abort from StopProcessing lands here; setting the flag and leaving the loop
                ' end the thread's work.
                StopEventWorker = True
                Exit Do
            Catch ex As Exception
                ' Any other error is logged and the loop goes on to the next event; the failing
                ' event is not re-queued.
                objLogger.Write(ex, "Event execution failed.", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                'be kind to the machine
                System.GC.Collect()

                ' The pause is skipped once stopping, so the thread ends promptly.
                If Not StopEventWorker Then
                    System.Threading.Thread.Sleep(200)
                End If
            End Try

        Loop

        'If we fell out of loop, we are done with the thread
        objLogger.Write("Tracing terminated", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_SYSTEMINFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        'cleanup
        Me.Events.Clear()
        ' When the loop ends the queue is released; after this Events is Nothing.
        Me.Events = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the Outlook item is taken as deleted: it is not found, its parent cannot
    ''' be read, or its parent is Deleted Items. While the item stays in its original folder it is
    ''' checked again every 100 ms for up to 31 retries, about 3.1 seconds. It returns False as soon
    ''' as the item appears in another folder.
    ''' </summary>
    Private Function CheckDeletedItem(EntryID As String, FolderID As String, ItemType As String) As Boolean
        Dim delItemID As String = String.Empty

        Dim ol_Parent As Object = Nothing
        Dim ol_Item As Object = Nothing

        Dim retryCount As Integer = 0
        ' The loop ends when retryCount exceeds this, so 30 allows 31 rechecks after the first
        ' look.
        Dim maxRetries As Integer = 30
        Dim strParentID As String = String.Empty

        CheckDeletedItem = False

        Try
            ' The Deleted Items folder's EntryID is the reference. If this lookup throws,
            ' delItemID stays empty and the function returns False without checking the item.
            delItemID = objConnector.objOL_NS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems).EntryID

            ol_Item = GetFolderItem(EntryID, FolderID, ItemType, False)
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        If delItemID.Length > 0 Then
            Do
                ' An item that can no longer be found counts as deleted.
                If ol_Item Is Nothing Then
                    CheckDeletedItem = True
                Else
                    Try
                        ol_Parent = ol_Item.Parent

                        ' The parent ID is recorded only on the first pass, so later passes can
                        ' detect a move to a different folder.
                        If retryCount = 0 Then
                            strParentID = ol_Parent.EntryID.ToString
                        End If
                    Catch ex As Exception
                        ' A parent that cannot be read is treated as a sign of deletion.
                        ol_Parent = Nothing
                    End Try

                    If ol_Parent Is Nothing Then
                        CheckDeletedItem = True
                    Else
                        If ol_Parent.EntryID = delItemID Then
                            CheckDeletedItem = True
                        ElseIf ol_Parent.EntryID <> strParentID Then
                            ' The item moved somewhere other than Deleted Items. Setting the
                            ' counter to the maximum lets the increment below exceed it (30
                            ' becomes 31, above 30), ending the loop with False.
                            retryCount = maxRetries
                        End If
                        ol_Parent = Nothing
                    End If

                    If Not CheckDeletedItem Then
                        System.Threading.Thread.Sleep(100)
                        retryCount += 1

                        Try
                            ol_Item = GetFolderItem(EntryID, FolderID, ItemType, False)
                        Catch
                            ol_Item = Nothing
                        End Try
                    End If
                End If
            Loop Until CheckDeletedItem Or retryCount > maxRetries
        Else
            objLogger.Write("Folder 'Deleted items' not found!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_CONNECTION_FAILED, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        ' DisposeObject releases whichever Outlook objects are still held when the check ends.
        If ol_Item IsNot Nothing Then DisposeObject(ol_Item)
        If ol_Parent IsNot Nothing Then DisposeObject(ol_Parent)
    End Function
End Class
