Imports System.Data.SqlClient

''' <summary>Appointments and tasks synced both ways, full comparison, details panes.</summary>
Public Class ApptTaskSyncTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>Ribbon button 4 files the selected appointment; a new cRM appointment with a category (the
    ''' sync-log row its trigger writes) comes into the calendar with that category.</summary>
    <Fact>
    Public Sub Appointments_BothWaysWithCategories()
        Dim db As String = CrmSetup.NewDb("appt")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim cal As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            SetUpFolder(addin, cal, "000313")
            Retrace(addin, db, "Appointment")
            Dim appt As Outlook.AppointmentItem = cal.Items.Add(Outlook.OlItemType.olAppointmentItem)
            appt.Subject = "Besprechung"
            appt.Start = #12/20/2026 10:00:00 AM#
            appt.End = #12/20/2026 11:00:00 AM#
            appt.Save()
            Revisit(addin, cal)
            addin.OutlookApp.ActiveExplorer().AddToSelection(appt)
            Using Answer(DialogResult.OK)
                ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton4.Caption)
                Assert.True(WaitFor(Function() appt.UserProperties.Find("cRMSID") IsNot Nothing, 40))
            End Using
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Besprechung' AND CRMUSERNAME = 'tester'"))

            Dim sid As Guid = NewCrmRow(db, "Termin", "Kundenbesuch")
            Dim sidCat As Guid = Guid.NewGuid
            CrmSetup.Exec(db, "INSERT INTO KATEGORIEN (SID_KATEGORIEN, BEZEICHNUNG, TERMINKATEGORIE) VALUES (@p0, @p1, 1)", sidCat, "Vertrieb")
            CrmSetup.Exec(db, "INSERT INTO zKATEGORIEN (RECID_KATEGORIEN, RECID_KOMMUNIKATION) VALUES (@p0, @p1)", sidCat, sid)
            LogRow(db, "Appointment", 1, sid)
            Assert.True(WaitFor(Function() cal.Items.Cast(Of Outlook.AppointmentItem).Any(Function(a) a.Subject = "Kundenbesuch"), 40))
            Dim newAppt As Outlook.AppointmentItem = cal.Items.Cast(Of Outlook.AppointmentItem).Single(Function(a) a.Subject = "Kundenbesuch")
            Assert.Contains("Vertrieb", newAppt.Categories)
            Assert.True(WaitFor(Function() newAppt.UserProperties.Find("cRMSID") IsNot Nothing))
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>Ribbon button 5 files the selected task with its category; the cRM's change of the row (its
    ''' sync-log row) comes back into the task.</summary>
    <Fact>
    Public Sub Tasks_BothWaysWithCategories()
        Dim db As String = CrmSetup.NewDb("task")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim tasks As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
            SetUpFolder(addin, tasks, "000313")
            Retrace(addin, db, "Task")
            Dim sidCat As Guid = Guid.NewGuid
            CrmSetup.Exec(db, "INSERT INTO KATEGORIEN (SID_KATEGORIEN, BEZEICHNUNG, AUFGABENKATEGORIE) VALUES (@p0, @p1, 1)", sidCat, "Projekt")
            Dim task As Outlook.TaskItem = tasks.Items.Add(Outlook.OlItemType.olTaskItem)
            task.Subject = "Angebot schreiben"
            task.DueDate = #12/22/2026#
            task.Categories = "Projekt"
            task.Save()
            Revisit(addin, tasks)
            addin.OutlookApp.ActiveExplorer().AddToSelection(task)
            Using Answer(DialogResult.OK)
                ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton5.Caption)
                Assert.True(WaitFor(Function() task.UserProperties.Find("cRMSID") IsNot Nothing, 30))
            End Using
            Dim sid As Guid = New Guid(task.UserProperties.Find("cRMSID").Value.ToString)
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN TYP t ON t.SID_TYP = k.RECID_TYP WHERE k.SID_KOMMUNIKATION = @p0 AND k.BETREFF = 'Angebot schreiben' AND t.BEZEICHNUNG = 'Aufgabe'", sid))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM zKATEGORIEN WHERE RECID_KOMMUNIKATION = @p0 AND RECID_KATEGORIEN = @p1", sid, sidCat))

            CrmSetup.Exec(db, "UPDATE KOMMUNIKATION SET BETREFF = @p0, LASTDAT = @p1 WHERE SID_KOMMUNIKATION = @p2", "Angebot senden", Now.AddMinutes(5), sid)
            LogRow(db, "Task", 2, sid)
            Assert.True(WaitFor(Function() task.Subject = "Angebot senden", 40))
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>The calendar page's full comparison: the unfiled Outlook appointment goes to the cRM, the cRM's
    ''' appointment comes to Outlook, with the progress window.</summary>
    <Fact>
    Public Sub BasicSync_ComparesCalendarWithCrm()
        Dim db As String = CrmSetup.NewDb("basic")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim cal As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            SetUpFolder(addin, cal, "000313")
            Dim appt As Outlook.AppointmentItem = cal.Items.Add(Outlook.OlItemType.olAppointmentItem)
            appt.Subject = "Jahresgespräch"
            appt.Start = #12/28/2026 9:00:00 AM#
            appt.End = #12/28/2026 10:00:00 AM#
            appt.Categories = "cRM"
            appt.Save()
            NewCrmRow(db, "Termin", "Messe")
            Using d As DialogAnswerer = BasicSync(addin)
                Assert.True(WaitFor(Function() cal.Items.Cast(Of Outlook.AppointmentItem).Any(Function(a) a.Subject = "Messe"), 60))
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Jahresgespräch'") = 1, 30))
                ' the comparison ends with its report
                Assert.True(WaitFor(Function() d.Messages.ToArray.Contains(CrmSetup.SyncReport("000410")), 60))
                ' an appointments and a tasks comparison asked right after each other: each compares its own kind
                NewCrmRow(db, "Termin", "Messe 2")
                objEventBuffer.SetEvent("0|3|5|#||")
                objEventBuffer.SetEvent("0|4|5|#||")
                Assert.True(WaitFor(Function() cal.Items.Cast(Of Outlook.AppointmentItem).Any(Function(a) a.Subject = "Messe 2"), 60))
                ' both end with their report (the tasks folder is not synced: aborted)
                Assert.True(WaitFor(Function() d.Messages.ToArray.Count(Function(m) {CrmSetup.SyncReport("000410"), CrmSetup.SyncReport("000409")}.Contains(m)) = 3, 60))
            End Using
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>An opened appointment and task linked to cRM rows (cRMSID) show the row, its contact and
    ''' employee in their details panes; an unlinked appointment's pane stays hidden.</summary>
    <Fact>
    Public Sub OpenedSyncedApptAndTask_DetailsPanes()
        Dim db As String = CrmSetup.NewDb("adet")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim sidA As Guid = NewCrmRow(db, "Termin", "Kundenbesuch")
            Dim sidT As Guid = NewCrmRow(db, "Aufgabe", "Rückruf")
            CrmSetup.Exec(db, "UPDATE KOMMUNIKATION SET RECID_PERSONEN = (SELECT SID_PERSONEN FROM PERSONEN WHERE NAME = 'Muster')")
            Dim appt As Object = NewLinkedItem(addin, Outlook.OlDefaultFolders.olFolderCalendar, "Kundenbesuch", sidA)
            Dim task As Object = NewLinkedItem(addin, Outlook.OlDefaultFolders.olFolderTasks, "Rückruf", sidT)
            Dim plain As Object = NewLinkedItem(addin, Outlook.OlDefaultFolders.olFolderCalendar, "Privat", Nothing)
            For Each item As Object In {appt, task}
                item.Display()
                Application.DoEvents()
                Dim pane As ADXOlForm_ApptDetails = FindControls(Of ADXOlForm_ApptDetails)(addin.OutlookApp.ActiveInspector().Window).Single
                Assert.Equal(item Is task, TypeOf pane Is ADXOlForm_TaskDetails)
                Dim rows As DataGridViewRow() = pane.grdcRMLinks.Rows.Cast(Of DataGridViewRow).ToArray
                Assert.Equal(If(item Is appt, sidA, sidT).ToString.ToUpper, rows(0).Cells("SID").Value.ToString.ToUpper)
                Assert.Contains(rows, Function(r) r.Cells("Name").Value.ToString.Contains("Max Muster"))
                Assert.Contains(rows, Function(r) r.Cells("Name").Value.ToString.Contains("tester"))
                Assert.NotEqual(AddinExpress.OL.ADXRegionState.Hidden, pane.RegionState)
            Next
            plain.Display()
            Application.DoEvents()
            Assert.Equal(AddinExpress.OL.ADXRegionState.Hidden, FindControls(Of ADXOlForm_ApptDetails)(addin.OutlookApp.ActiveInspector().Window).Single.RegionState)
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>Cancel in the progress window stops the full comparison: it ends as aborted, the Outlook
    ''' items after the click and the cRM's side are not queued.</summary>
    <Fact>
    Public Sub BasicSync_CancelStopsEarly()
        Dim db As String = CrmSetup.NewDb("bcan")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim cal As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            SetUpFolder(addin, cal, "000313")
            For i As Integer = 1 To 150
                Dim appt As Outlook.AppointmentItem = cal.Items.Add(Outlook.OlItemType.olAppointmentItem)
                appt.Subject = "Termin " & i
                appt.Start = #12/28/2026 9:00:00 AM#.AddDays(i)
                appt.End = appt.Start.AddHours(1)
                appt.Categories = "cRM"
                appt.Save()
            Next
            NewCrmRow(db, "Termin", "Messe")
            Using d As DialogAnswerer = BasicSync(addin)
                Dim frm As frmProgress = Nothing
                Assert.True(WaitFor(Function()
                                        ' the user clicks Cancel once the items are being compared (percent shown)
                                        frm = Application.OpenForms.OfType(Of frmProgress).FirstOrDefault(Function(f) f.Visible AndAlso f.Text.EndsWith("%)"))
                                        Return frm IsNot Nothing
                                    End Function, 60))
                frm.Invoke(New MethodInvoker(Sub() frm.Button1.PerformClick()))
                Dim strAborted As String = CrmSetup.SyncReport("000409")
                Assert.True(WaitFor(Function() d.Messages.ToArray.Contains(strAborted), 60))
                Assert.True(WaitFor(Function() objEventBuffer.EventCount = 0, 90))
            End Using
            Assert.InRange(CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF LIKE 'Termin %'"), 1, 140)
            Assert.DoesNotContain(cal.Items.Cast(Of Outlook.AppointmentItem), Function(a) a.Subject = "Messe")
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>Deletes in a task folder synced automatically with read and write access (000321): a task deleted
    ''' in Outlook keeps its cRM row (DeleteTocRM off); a cRM row's delete (its sync-log row) removes the task.</summary>
    <Fact>
    Public Sub Deletes_OutlookKeepsRowWithoutDeleteRight_CrmDeleteRemovesTask()
        Dim db As String = CrmSetup.NewDb("tdel")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim tasks As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
            SetUpFolder(addin, tasks, "000315", "000321")
            Retrace(addin, db, "Task")
            Dim task As Outlook.TaskItem = tasks.Items.Add(Outlook.OlItemType.olTaskItem)
            task.Subject = "Bericht"
            task.Categories = "cRM"
            task.Save()
            Assert.True(WaitFor(Function() CrmSetup.Prop(task, "cRMSID") IsNot Nothing, 30))
            Dim sidOL As New Guid(CrmSetup.Prop(task, "cRMSID"))
            task.Delete()

            Dim sid As Guid = NewCrmRow(db, "Aufgabe", "Vom cRM")
            LogRow(db, "Task", 1, sid)
            Dim has As Func(Of Boolean) = Function() tasks.Items.Cast(Of Outlook.TaskItem).Any(Function(t) t.Subject = "Vom cRM")
            Assert.True(WaitFor(has, 40))
            ' the echoes of the new task (its saves, the row's trigger) run first: before the row goes, they would file it anew
            Dim dtQuiet As Date = Now
            Assert.True(WaitFor(Function()
                                    If objEventBuffer.EventCount > 0 Then dtQuiet = Now
                                    Return Now - dtQuiet > TimeSpan.FromSeconds(3)
                                End Function, 40))
            CrmSetup.Exec(db, "DELETE FROM KOMMUNIKATION WHERE SID_KOMMUNIKATION = @p0", sid)
            LogRow(db, "Task", 3, sid)
            Assert.True(WaitFor(Function() Not has(), 40))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE SID_KOMMUNIKATION = @p0", sidOL))
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>A cRM change of a synced appointment: where the Outlook item is newer than the row, the row takes
    ''' Outlook's values; a newer row without times makes it all-day on its one day; a newer row now another
    ''' employee's removes the appointment from Outlook.</summary>
    <Fact>
    Public Sub CrmChange_NewerSideWins_OwnerChangeRemovesAppointment()
        Dim db As String = CrmSetup.NewDb("conf")
        Dim addin As AddinModule = StartSync(db)
        Try
            Dim cal As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            SetUpFolder(addin, cal, "000313")
            Retrace(addin, db, "Appointment")
            Dim sid As Guid = NewCrmRow(db, "Termin", "Planung")
            LogRow(db, "Appointment", 1, sid)
            Dim find As Func(Of String, Outlook.AppointmentItem) = Function(s) cal.Items.Cast(Of Outlook.AppointmentItem).FirstOrDefault(Function(a) a.Subject = s)
            Assert.True(WaitFor(Function() find("Planung") IsNot Nothing AndAlso CrmSetup.Prop(find("Planung"), "cRMSID") IsNot Nothing, 40))
            Threading.Thread.Sleep(1000)
            Dim appt As Outlook.AppointmentItem = find("Planung")
            appt.Subject = "Planung neu"
            appt.Save()
            CrmSetup.Exec(db, "UPDATE KOMMUNIKATION SET BETREFF = 'Planung alt' WHERE SID_KOMMUNIKATION = @p0", sid)
            LogRow(db, "Appointment", 2, sid)
            Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE SID_KOMMUNIKATION = @p0 AND BETREFF = 'Planung neu'", sid) = 1, 40))
            ' a newer row without times: the appointment becomes all-day on its one day
            CrmSetup.Exec(db, "UPDATE KOMMUNIKATION SET BEGINN_STD = NULL, ENDE_STD = NULL, LASTDAT = @p1 WHERE SID_KOMMUNIKATION = @p0", sid, Now.AddMinutes(5))
            LogRow(db, "Appointment", 2, sid)
            Assert.True(WaitFor(Function() find("Planung neu").AllDayEvent, 40))
            Assert.Equal(#12/22/2026#, find("Planung neu").End)

            CrmSetup.Exec(db, "UPDATE KOMMUNIKATION SET CRMUSERNAME = 'other', LASTDAT = @p1 WHERE SID_KOMMUNIKATION = @p0", sid, Now.AddMinutes(5))
            LogRow(db, "Appointment", 2, sid)
            Assert.True(WaitFor(Function() find("Planung neu") Is Nothing, 40))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE SID_KOMMUNIKATION = @p0", sid))
        Finally
            Finish(addin)
        End Try
    End Sub

#Region "Set-up"

    ''' <summary>The current folder's Properties (File menu), its cRM page's full comparison, OK; the other questions
    ''' answered Yes until the answerer is disposed.</summary>
    Friend Shared Function BasicSync(Addin As AddinModule) As DialogAnswerer
        Dim d As New DialogAnswerer(Function(frm)
                                        Threading.Thread.Sleep(500)
                                        If frm.Text.StartsWith("Properties") Then
                                            frm.Invoke(Sub()
                                                           FindControls(Of TabControl)(frm).Single.SelectedIndex = 1
                                                           Application.DoEvents()
                                                           FindControls(Of Button)(frm, Function(b) b.Name = "btnBasicSync").Single.PerformClick()
                                                           FindControls(Of Button)(frm, Function(b) b.Text = "OK").Single.PerformClick()
                                                       End Sub)
                                        End If
                                        Return DialogResult.Yes
                                    End Function)
        Dim mnu As MenuStrip = FindControls(Of MenuStrip)(Addin.OutlookApp.ActiveExplorer().Window).Single
        DirectCast(mnu.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text.StartsWith("Folder &prop")).PerformClick()
        Return d
    End Function

    ''' <summary>A saved appointment or task in the default folder, linked to the cRM row (user property cRMSID).</summary>
    Private Shared Function NewLinkedItem(Addin As AddinModule, Folder As Outlook.OlDefaultFolders, Subject As String, Sid As Guid?) As Object
        Dim item As Object = Addin.OutlookApp.Session.GetDefaultFolder(Folder).Items.Add()
        item.Subject = Subject
        If Sid.HasValue Then item.UserProperties.Add("cRMSID", Outlook.OlUserPropertyType.olText).Value = Sid.Value.ToString
        item.Save()
        Return item
    End Function

    ''' <summary>Network mode on a seeded cRM with the data model from the options dialog.</summary>
    Friend Shared Function StartSync(Db As String, Optional StorePath As String = Nothing) As AddinModule
        CrmSetup.Exec(Db, "SELECT 1")
        CrmSetup.Seed(Db)
        Dim addin As AddinModule = StartActive(Db, StorePath)
        objConnector.Settings.cRM_NetUser = "tester"
        CrmSetup.AutoModel(addin)
        ' the options dialog's OK connects again with its own connection fields: the stand-in's login again
        UseNetworkDb(Db)
        PickMode(addin, clsConnector.ConnectorMode.InActive)
        Using Answer(DialogResult.Yes)
            PickMode(addin, clsConnector.ConnectorMode.Network)
        End Using
        Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
        Return addin
    End Function

    ''' <summary>The folder's Properties as the user opens them (File menu), the cRM page: include the folder,
    ''' the entry mode (culture ID of its caption; Nothing: not synced), the cRM access, new cRM items here,
    ''' categories; OK.</summary>
    Friend Shared Sub SetUpFolder(Addin As AddinModule, Folder As Outlook.MAPIFolder, ModeCaption As String, Optional AccessCaption As String = Nothing)
        Dim wnd As Form = Addin.OutlookApp.ActiveExplorer().Window
        Addin.OutlookApp.ActiveExplorer().CurrentFolder = Folder
        Application.DoEvents()
        Using New DialogAnswerer(Function(frm)
                                     Threading.Thread.Sleep(500)
                                     If Not frm.Text.StartsWith("Properties") Then Return DialogResult.Yes
                                     frm.Invoke(Sub()
                                                    FindControls(Of TabControl)(frm).Single.SelectedIndex = 1
                                                    Application.DoEvents()
                                                    Dim page As Control = FindControls(Of AddinExpress.MSO.ADXOlPropertyPage)(frm).Single
                                                    Dim named As Func(Of String, Control) = Function(n) FindControls(Of Control)(page, Function(c) c.Name = n).Single
                                                    If ModeCaption Is Nothing Then
                                                        DirectCast(named("rbIgnoreFolder"), RadioButton).Checked = True
                                                    Else
                                                        DirectCast(named("rbIncludeFolder"), RadioButton).Checked = True
                                                        DirectCast(named("cmbMode"), ComboBox).SelectedItem = GetCultureString(ModeCaption)
                                                        If AccessCaption IsNot Nothing Then DirectCast(named("cmbcRMMode"), ComboBox).SelectedItem = GetCultureString(AccessCaption)
                                                        DirectCast(named("chkDefaultFolder"), CheckBox).Checked = True
                                                        DirectCast(named("chkUseCategories"), CheckBox).Checked = True
                                                    End If
                                                    FindControls(Of Button)(frm, Function(b) b.Text = "OK").Single.PerformClick()
                                                End Sub)
                                     Return DialogResult.OK
                                 End Function)
            Dim mnu As MenuStrip = FindControls(Of MenuStrip)(wnd).Single
            DirectCast(mnu.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text.StartsWith("Folder &prop")).PerformClick()
        End Using
        Application.DoEvents()
    End Sub

    ''' <summary>The cRM's tracing watches the tables of the synced folders from the mode's start: a short poll
    ''' interval, an earlier sync-log row (the tracer's starting point), the mode picked again.</summary>
    Friend Shared Sub Retrace(Addin As AddinModule, Db As String, DataType As String)
        objConnector.Settings.SQL_WatchInterval = 1000
        LogRow(Db, DataType, 2, Guid.NewGuid)
        PickMode(Addin, clsConnector.ConnectorMode.InActive)
        Using Answer(DialogResult.Yes)
            PickMode(Addin, clsConnector.ConnectorMode.Network)
        End Using
        Threading.Thread.Sleep(1500)
    End Sub

    ''' <summary>A communication row of the user (employee "tester") of the type, as the cRM program writes it.</summary>
    Friend Shared Function NewCrmRow(Db As String, TypeName As String, Subject As String, Optional Key As Guid? = Nothing) As Guid
        Dim sid As Guid = If(Key, Guid.NewGuid)
        CrmSetup.Exec(Db, "INSERT INTO KOMMUNIKATION (SID_KOMMUNIKATION, RECID_TYP, BETREFF, BEGINN, BEGINN_STD, ENDE, ENDE_STD, CRMUSERNAME, LASTDAT) " &
                      "SELECT @p0, SID_TYP, @p1, @p2, '09:00', @p2, '10:00', 'tester', @p3 FROM TYP WHERE BEZEICHNUNG = @p4", sid, Subject, #12/21/2026#, Now, TypeName)
        Return sid
    End Function

    ''' <summary>The sync-log row the communication trigger writes (modDb_UNIModel): serial = SQL Server's float of now.</summary>
    Friend Shared Sub LogRow(Db As String, DataType As String, Action As Integer, Sid As Guid)
        Threading.Thread.Sleep(20)
        CrmSetup.Exec(Db, "INSERT INTO selratec_WELROTRA_DbLog (SID, EventSerial, EventDate, DataType, ActionType, TableName, SID_TblRec, Owner, Last_User) " &
                      "VALUES (@p0, @p1, @p2, @p3, @p4, 'KOMMUNIKATION', @p5, 'tester', 'tester')",
                      Guid.NewGuid, (Now - #1/1/1900#).TotalDays, Now, DataType, Action, Sid)
    End Sub

    ''' <summary>The user goes to another folder and back: the ribbon's sync buttons follow the folder's state.</summary>
    Friend Shared Sub Revisit(Addin As AddinModule, Folder As Outlook.MAPIFolder)
        Addin.OutlookApp.ActiveExplorer().CurrentFolder = Addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        Application.DoEvents()
        Addin.OutlookApp.ActiveExplorer().CurrentFolder = Folder
        Application.DoEvents()
    End Sub

    ''' <summary>Answers the dialogs a moment after they show (set at once, a worker's dialog may not yet
    ''' run its modal loop, which clears the answer).</summary>
    Friend Shared Function Answer(Result As DialogResult) As DialogAnswerer
        Return New DialogAnswerer(Function(frm)
                                      Threading.Thread.Sleep(500)
                                      Return Result
                                  End Function)
    End Function

#End Region

End Class
