Imports System.Data.SqlClient

''' <summary>Jobs 15/17, 18, 26: appointments and tasks synced both ways, full comparison, details panes.</summary>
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
            Using New DialogAnswerer(Function(frm)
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
                Dim mnu As MenuStrip = FindControls(Of MenuStrip)(addin.OutlookApp.ActiveExplorer().Window).Single
                DirectCast(mnu.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text.StartsWith("Folder &prop")).PerformClick()
                Assert.True(WaitFor(Function() cal.Items.Cast(Of Outlook.AppointmentItem).Any(Function(a) a.Subject = "Messe"), 60))
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Jahresgespräch'") = 1, 30))
            End Using
        Finally
            Finish(addin)
        End Try
    End Sub

#Region "Set-up"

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
    Friend Shared Function NewCrmRow(Db As String, TypeName As String, Subject As String) As Guid
        Dim sid As Guid = Guid.NewGuid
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

    ''' <summary>Back to inactive (the next start begins in the last mode), Outlook closed.</summary>
    Friend Shared Sub Finish(Addin As AddinModule)
        PickMode(Addin, clsConnector.ConnectorMode.InActive)
        CloseOutlook(Addin)
    End Sub

#End Region

End Class
