''' <summary>Watched folders' events, the event queue's rules, pending dialogs.</summary>
Public Class EventTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>A calendar synced automatically: an added appointment with the cRM category, its change and its
    ''' removal reach the cRM through the folder's item events; a folder set up for syncing is watched, and once
    ''' removed loses its settings; a folder no longer synced is no longer watched.</summary>
    <Fact>
    Public Sub WatchedCalendar_ItemEventsAndFolderChanges()
        Dim db As String = CrmSetup.NewDb("evt")
        Dim addin As AddinModule = ApptTaskSyncTests.StartSync(db)
        Try
            ' a calendar folder of its own name (a folder's settings may come from a template of its path)
            Dim cal As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Folders.Add("Termine " & db)
            ApptTaskSyncTests.SetUpFolder(addin, cal, "000315", "000322")
            Assert.True(Watched(cal.EntryID))

            Dim appt As Outlook.AppointmentItem = cal.Items.Add(Outlook.OlItemType.olAppointmentItem)
            appt.Subject = "Workshop"
            appt.Start = #12/23/2026 2:00:00 PM#
            appt.End = #12/23/2026 4:00:00 PM#
            appt.Categories = "cRM"
            appt.Save()
            Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Workshop'") = 1, 30))
            ' the worker marks the item after writing the row
            Threading.Thread.Sleep(4000)
            Assert.NotNull(appt.UserProperties.Find("cRMSID"))
            Dim sid As String = appt.UserProperties.Find("cRMSID").Value.ToString
            appt.Subject = "Workshop verschoben"
            appt.Save()
            Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Workshop verschoben'") = 1, 30))
            appt.Delete()
            Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE SID_KOMMUNIKATION = @p0", New Guid(sid)) = 0, 30))

            Dim sub1 As Outlook.MAPIFolder = cal.Folders.Add("Projekte " & db)
            ApptTaskSyncTests.SetUpFolder(addin, sub1, "000313")
            Dim subID As String = sub1.EntryID
            Assert.True(objConnector.Settings.OLFolderExists(subID, ""))
            Assert.True(Watched(subID))
            sub1.Delete()
            Assert.True(WaitFor(Function() Not objConnector.Settings.OLFolderExists(subID, ""), 30))

            ApptTaskSyncTests.SetUpFolder(addin, cal, Nothing)
            Assert.False(Watched(cal.EntryID))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>The connector's item-event sinks (WatchDogs_Add/Remove) hold the folder.</summary>
    Private Shared Function Watched(FolderID As String) As Boolean
        Dim col As Collection = GetType(clsConnector).GetField("colOLEventObjects", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objConnector)
        Return col.Contains(FolderID)
    End Function

    ''' <summary>The queue keeps one event per appointment: a repeated or newer change replaces the queued one
    ''' (whichever side sent it), a delete drops the queued change, a delete of a still queued new item drops both.</summary>
    <Fact>
    Public Sub EventQueue_MergesEventsOfOneAppointment()
        If objLogger Is Nothing Then objLogger = New UNI_Logger.Log
        Dim eb As New clsEventBuffer
        eb.SetEvent("0|3|2|F|A|")
        eb.SetEvent("0|3|2|F|A|")
        eb.SetEvent("1|3|5|F|A|tester")
        Assert.Equal({"1|3|5|F|A|tester|1"}, eb.Events.Cast(Of String).ToArray)
        eb.SetEvent("0|3|3|F|A|sid")
        Assert.Equal({"0|3|3|F|A|sid|1"}, eb.Events.Cast(Of String).ToArray)
        eb.SetEvent("0|3|1|F|B|")
        eb.SetEvent("0|4|2|F|B|")
        eb.SetEvent("0|3|3|F|B|sid")
        Assert.Equal({"0|3|3|F|A|sid|1", "0|4|2|F|B||1"}, eb.Events.Cast(Of String).ToArray)
    End Sub

    ''' <summary>An event whose handler fails goes back to the queue with its attempt counted, MaxEventRepeats attempts
    ''' in all: a cRM row written after the first failed attempt comes in on a retry; an event failing every
    ''' attempt is dropped (its row, written then, is not taken).</summary>
    <Fact>
    Public Sub EventQueue_RetriesFailedEventUpToMaxRepeats()
        Dim db As String = CrmSetup.NewDb("retry")
        Dim addin As AddinModule = ApptTaskSyncTests.StartSync(db)
        Try
            Dim cal As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            Dim has As Func(Of String, Boolean) = Function(s) cal.Items.Cast(Of Outlook.AppointmentItem).Any(Function(a) a.Subject = s)
            ApptTaskSyncTests.SetUpFolder(addin, cal, "000313")
            objConnector.Settings.MaxEventRepeats = 10
            ApptTaskSyncTests.Retrace(addin, db, "Appointment")
            ' the sync-log row comes before its communication row: Db_New fails, the event is queued again
            Dim sidA As Guid = Guid.NewGuid
            ApptTaskSyncTests.LogRow(db, "Appointment", 1, sidA)
            Assert.True(WaitFor(Function() Attempt(sidA) >= 2, 30))
            ApptTaskSyncTests.NewCrmRow(db, "Termin", "Nachgereicht", sidA)
            Assert.True(WaitFor(Function() has("Nachgereicht"), 30))

            ' failing every attempt: retried up to the limit, then gone from the queue for good
            Dim sidB As Guid = Guid.NewGuid
            Dim intMax As Integer = 0
            Dim dtGone As Date = Now
            ApptTaskSyncTests.LogRow(db, "Appointment", 1, sidB)
            Assert.True(WaitFor(Function()
                                    Dim n As Integer = Attempt(sidB)
                                    intMax = Math.Max(intMax, n)
                                    If n > 0 OrElse intMax < 2 Then dtGone = Now
                                    Return Now - dtGone > TimeSpan.FromSeconds(2)
                                End Function, 60))
            Assert.InRange(intMax, 2, 10)
            ApptTaskSyncTests.NewCrmRow(db, "Termin", "Verworfen", sidB)
            ' a later event passes every retry still queued
            ApptTaskSyncTests.LogRow(db, "Appointment", 1, ApptTaskSyncTests.NewCrmRow(db, "Termin", "Danach"))
            Assert.True(WaitFor(Function() has("Danach"), 30))
            Assert.False(has("Verworfen"))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>The attempt of the row's queued event (its last field), 0 while none is queued.</summary>
    Private Shared Function Attempt(Sid As Guid) As Integer
        Try
            Dim e As String = objEventBuffer.Events.Cast(Of String).FirstOrDefault(Function(x) x.ToUpper.Contains(Sid.ToString.ToUpper))
            Return If(e Is Nothing, 0, CInt(e.Substring(e.LastIndexOf("|") + 1)))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>A dialog a worker thread opens counts as pending (brought forward on the next explorer or
    ''' inspector activation) until it is answered.</summary>
    <Fact>
    Public Sub WorkerDialog_PendingUntilAnswered()
        Dim addin As AddinModule = StartAddin()
        Dim result As DialogResult = DialogResult.None
        Dim thrd As New Threading.Thread(Sub() result = MyMsgBox("Frage", MsgBoxStyle.YesNo))
        Using New DialogAnswerer(Function(frm)
                                     Threading.Thread.Sleep(1000)
                                     Return DialogResult.Yes
                                 End Function)
            thrd.Start()
            Assert.True(WaitFor(Function() objFormsManager.HasPendingDialogs, 10))
            Assert.True(WaitFor(Function() Not thrd.IsAlive, 10))
        End Using
        Assert.Equal(DialogResult.Yes, result)
        Assert.False(objFormsManager.HasPendingDialogs)
        CloseOutlook(addin)
    End Sub

End Class
