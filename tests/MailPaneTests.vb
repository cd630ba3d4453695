Imports Infragistics.Win.UltraWinGrid

''' <summary>The mail panes, the journal and the appointment/task for a filed mail;
''' the categories and links that filing sets and the assignment pane changes.</summary>
Public Class MailPaneTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>The pane lists the cRM contacts of the selected filed mail, checked where assigned;
    ''' unchecking one and Assign removes that assignment; checking it again and Assign brings it back.</summary>
    <Fact>
    Public Sub AssignmentPane_ShowsContacts_UnassignRemovesRow_ReassignAddsIt()
        Dim db As String = CrmSetup.NewDb("pane")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Angebot", CrmSetup.PersonMail, "info@kunde.de"), CrmSetup.MailXml("Frage", "info@kunde.de", "me@firma.de"))
        Try
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing)
            Assert.Equal(2, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Angebot'"))
            CrmSetup.SelectMail(addin, 2)
            CrmSetup.SelectMail(addin, 1)
            Dim pane As ADXOlForm_MailAssignment = FindControls(Of ADXOlForm_MailAssignment)(addin.OutlookApp.ActiveExplorer().Window).Single
            Assert.True(WaitFor(Function() Checked(pane, "Max Muster") AndAlso Checked(pane, "Kunde GmbH"), 20))

            Dim rowOld As UltraGridRow = Row(pane, "Kunde GmbH")
            rowOld.Cells("Check").Value = False
            pane.btnAssign.PerformClick()
            Assert.Equal(0, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Angebot' AND RECID_PERSONEN IS NULL"))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Angebot'"))

            ' the pane shows the mail again: the company listed, unassigned
            Assert.True(WaitFor(Function() Row(pane, "Kunde GmbH") IsNot Nothing AndAlso Row(pane, "Kunde GmbH") IsNot rowOld AndAlso Not Checked(pane, "Kunde GmbH") AndAlso Checked(pane, "Max Muster"), 20))

            ' checked again and Assign: the company's own row comes back (its person's row names it too)
            Row(pane, "Kunde GmbH").Cells("Check").Value = True
            pane.btnAssign.PerformClick()
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Angebot' AND RECID_PERSONEN IS NULL"))
            Assert.True(WaitFor(Function() Checked(pane, "Kunde GmbH") AndAlso Checked(pane, "Max Muster"), 20))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>The toolbar search adds persons and companies (frmSelectcRMRecord, several picked); the
    ''' context menu and the Delete key remove added ones (confirmed); Assign files the mail for the rest. A
    ''' double-click writes the record's .crx file; a dragged splitter is kept in the settings.</summary>
    <Fact>
    Public Sub AssignmentPane_SearchAddRemoveAssign_OpenRecord_Splitter()
        Dim db As String = CrmSetup.NewDb("search")
        CrmSetup.Exec(db, "SELECT 1")
        CrmSetup.Exec(db, "INSERT INTO PERSONEN (VORNAME, NAME) VALUES ('Erika', 'Extra'), ('Bernd', 'Beta')")
        CrmSetup.Exec(db, "INSERT INTO FIRMEN (FIRMA) VALUES ('Andere AG')")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Angebot", CrmSetup.PersonMail, "me@firma.de"), CrmSetup.MailXml("Frage", "info@kunde.de", "me@firma.de"))
        Try
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing)
            CrmSetup.SelectMail(addin, 2)
            CrmSetup.SelectMail(addin, 1)
            Dim pane As ADXOlForm_MailAssignment = FindControls(Of ADXOlForm_MailAssignment)(addin.OutlookApp.ActiveExplorer().Window).Single
            Assert.True(WaitFor(Function() Checked(pane, "Max Muster"), 20))

            Search(pane, GetCultureString("000053"), "SID_PERSONEN", CrmSetup.PersonSid(db, "Extra"), CrmSetup.PersonSid(db, "Beta"))
            Search(pane, GetCultureString("000054"), "SID_FIRMEN", CrmSetup.Exec(db, "SELECT CAST(SID_FIRMEN AS nvarchar(40)) FROM FIRMEN WHERE FIRMA = 'Andere AG'").ToString)
            Assert.Equal(3, pane.grdcRMContacts.Rows.Count)
            Dim grd As UltraGrid = pane.grdcRMContacts
            Using New DialogAnswerer(DialogResult.Yes)
                grd.ActiveRow = Added(pane, "Beta")
                grd.ContextMenuStrip.Show(grd, Drawing.Point.Empty)
                Application.DoEvents()
                grd.ContextMenuStrip.Items(0).PerformClick()
                grd.ContextMenuStrip.Close()
                grd.ActiveRow = Added(pane, "Andere AG")
                Raise(grd, "OnKeyUp", New KeyEventArgs(Keys.Delete))
            End Using
            Assert.Equal({"Erika Extra"}, grd.Rows.Cast(Of UltraGridRow).Select(Function(r) r.Cells("Info").Value.ToString))
            UserClick(pane.btnAssign)
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN PERSONEN p ON p.SID_PERSONEN = k.RECID_PERSONEN WHERE k.BETREFF = 'Angebot' AND p.NAME = 'Extra'"))
            Assert.Equal(2, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Angebot'"))

            ' a double-click on a contact hands the record's .crx file to the shell
            objConnector.Settings.cRM_PersonView = "Personen"
            Dim strCrx As String = Path.Combine(App_CommonPath(AppDataPath.Base), "cRMVerweis.crx")
            If File.Exists(strCrx) Then File.Delete(strCrx)
            pane.grdContacts.ActiveRow = Row(pane, "Max Muster")
            Raise(pane.grdContacts, "OnDoubleClick", EventArgs.Empty)
            Dim strContent As String = File.ReadAllText(strCrx)
            Assert.Contains("<item name=""PKValue"">" & GUID_SQL2cRM(CrmSetup.PersonSid(db, "Muster")) & "</item>", strContent, StringComparison.OrdinalIgnoreCase)
            Assert.Contains("<item name=""View"">Personen</item>", strContent)
            ' an employee's record opens in the employee view
            objConnector.Settings.cRM_EmployeeView = "Mitarbeiter"
            GetType(ADXOlForm_MailAssignment).GetMethod("ShowcRMEntry", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pane, {objConnector.Settings.Table_EMP, CrmSetup.Exec(db, "SELECT CAST(SID_MITARBEITER AS nvarchar(40)) FROM MITARBEITER").ToString})
            Assert.Contains("<item name=""View"">Mitarbeiter</item>", File.ReadAllText(strCrx))

            ' the contacts splitter dragged: its position kept for the next pane
            pane.UltraSplitter1.SplitPosition = 150
            Application.DoEvents()
            Assert.Equal(150, objConnector.Settings.MailZuordnung_Kontakte)
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>Links (a project table, model 0): filing links the project the subject names ([X:P-100]) for the
    ''' sender; the pane lists it, assigned. The toolbar's link search offers the contacts' other projects; the one
    ''' picked (after the question whether to add a second link of the kind) is assigned in its place.</summary>
    <Fact>
    Public Sub Links_SubjectLinksOnFiling_PaneSearchReassigns()
        Dim db As String = CrmSetup.NewDb("link")
        Dim addin As AddinModule = StartWithProjects(db)
        Try
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing)
            Dim strLinked As String = "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN PROJEKTE l ON l.SID_PROJEKTE = k.RECID_PROJEKTE WHERE k.BETREFF LIKE 'Angebot%' AND l.PROJEKTNR = @p0"
            Assert.Equal(1, CrmSetup.Count(db, strLinked, "P-100"))

            CrmSetup.SelectMail(addin, 2)
            CrmSetup.SelectMail(addin, 1)
            Dim pane As ADXOlForm_MailAssignment = FindControls(Of ADXOlForm_MailAssignment)(addin.OutlookApp.ActiveExplorer().Window).Single
            Dim fnLink As Func(Of UltraGridRow) = Function() pane.grdLinks.Rows.Cast(Of UltraGridRow).FirstOrDefault(Function(r) r.Cells("Name").Value.ToString.StartsWith("Projekt: P-100"))
            Assert.True(WaitFor(Function() fnLink() IsNot Nothing AndAlso True.Equals(fnLink().Cells("Check").Value), 20))

            pane.UltraTabControl1.SelectedTab = pane.UltraTabControl1.Tabs("Links")
            Search(pane, "Projekte", "SID_PROJEKTE", CrmSetup.Exec(db, "SELECT CAST(SID_PROJEKTE AS nvarchar(40)) FROM PROJEKTE WHERE PROJEKTNR = 'P-200'").ToString)
            Assert.Equal(1, pane.grdcRMLinks.Rows.Count)
            pane.btnAssign.PerformClick()
            Assert.Equal(1, CrmSetup.Count(db, strLinked, "P-200"))
            Assert.Equal(0, CrmSetup.Count(db, strLinked, "P-100"))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>On filing: with 'ask for appointments/tasks on filing', the dialog after filing saves a task
    ''' that takes the links of the mail's row (its project).</summary>
    <Fact>
    Public Sub Links_TaskAfterFiling_TakesMailsProject()
        Dim db As String = CrmSetup.NewDb("linktask")
        Dim addin As AddinModule = StartWithProjects(db)
        Try
            objConnector.Settings.MailTasks_AskOnDump = True
            CrmSetup.SelectMail(addin, 1)
            Using New DialogAnswerer(Function(f) If(TypeOf f Is frmAssignApptTask, SaveTask(f), DialogResult.OK))
                ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton3.Caption)
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE RECID_KOMMUNIKATION IS NOT NULL") > 0, 30))
            End Using
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION t JOIN KOMMUNIKATION m ON m.SID_KOMMUNIKATION = t.RECID_KOMMUNIKATION " &
                                               "JOIN PROJEKTE l ON l.SID_PROJEKTE = m.RECID_PROJEKTE WHERE t.RECID_PROJEKTE = m.RECID_PROJEKTE AND l.PROJEKTNR = 'P-100'"))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>Categories (folder UseCategories): filing takes over the mail's own category without asking; the
    ''' pane's categories tab (the mail still selected) shows it checked; swapping the checks with clicks and Assign
    ''' swaps the assignment in the cRM and on the mail. Two mails selected, one with the category: that row stays
    ''' open (marked).</summary>
    <Fact>
    Public Sub Categories_TakenOnFiling_PaneSwapsThem()
        Dim db As String = CrmSetup.NewDb("cat")
        CrmSetup.Exec(db, "INSERT INTO KATEGORIEN (BEZEICHNUNG, MAILKATEGORIE) VALUES ('Wichtig', 1), ('Intern', 1)")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Angebot", CrmSetup.PersonMail, "me@firma.de").Replace("<Body>", "<Categories>Wichtig</Categories><Body>"), CrmSetup.MailXml("Frage", "info@kunde.de", "me@firma.de"))
        Try
            Dim fs As New clsFolderSettings(addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).EntryID)
            fs("UseCategories") = "1"
            fs.Save()
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            Dim pane As ADXOlForm_MailAssignment = FindControls(Of ADXOlForm_MailAssignment)(addin.OutlookApp.ActiveExplorer().Window).Single
            Dim fnCat As Func(Of String, UltraGridRow) = Function(name) pane.grdCategories.Rows.Cast(Of UltraGridRow).FirstOrDefault(Function(r) r.Cells("Category").Value.ToString = name)
            Assert.True(WaitFor(Function() fnCat("Intern") IsNot Nothing, 20))
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing)
            Dim strAssigned As String = "SELECT COUNT(*) FROM zKATEGORIEN z JOIN KATEGORIEN c ON c.SID_KATEGORIEN = z.RECID_KATEGORIEN JOIN KOMMUNIKATION k ON k.SID_KOMMUNIKATION = z.RECID_KOMMUNIKATION WHERE k.BETREFF = 'Angebot' AND c.BEZEICHNUNG = @p0"
            Assert.Equal(1, CrmSetup.Count(db, strAssigned, "Wichtig"))

            Assert.True(WaitFor(Function() fnCat("Intern") IsNot Nothing AndAlso True.Equals(fnCat("Wichtig").Cells("Check").Value) AndAlso False.Equals(fnCat("Intern").Cells("Check").Value), 20))
            ' the tri-state check box: checked, open, unchecked
            ClickCheck(pane, "Wichtig")
            ClickCheck(pane, "Wichtig")
            ClickCheck(pane, "Intern")
            pane.btnAssign.PerformClick()
            Assert.Equal(0, CrmSetup.Count(db, strAssigned, "Wichtig"))
            Assert.Equal(1, CrmSetup.Count(db, strAssigned, "Intern"))
            Assert.Equal("Intern", mail.Categories)

            addin.OutlookApp.ActiveExplorer().AddToSelection(addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items(2))
            Assert.True(WaitFor(Function() fnCat("Intern") IsNot Nothing AndAlso fnCat("Intern").Cells("Check").Value Is DBNull.Value AndAlso fnCat("Intern").Appearance.BackColor = Drawing.Color.LightSalmon, 20))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    <Fact>
    Public Sub OpenedFiledMail_DetailsPaneAndJournal()
        Dim db As String = CrmSetup.NewDb("insp")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Angebot", CrmSetup.PersonMail, "me@firma.de"))
        Try
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing)
            mail.Display()
            Application.DoEvents()
            Dim wnd As Form = addin.OutlookApp.ActiveInspector().Window
            Dim pane As ADXOlForm_MailDetails = FindControls(Of ADXOlForm_MailDetails)(wnd).Single
            Assert.True(WaitFor(Function() pane.grdcRMLinks.Rows.Count > 0, 10))
            ' the journal from the inspector's ribbon tab: the mail's communication with its contacts
            ClickButton(wnd, addin.AdxRibbonButton11.Caption)
            Dim frm As frmJournal = Application.OpenForms.OfType(Of frmJournal).Single
            Assert.True(WaitFor(Function() frm.grdJournal.Rows.Cast(Of DataGridViewRow).Any(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(c) If(c.Value, "").ToString = "Angebot")), 10))
            frm.Close()
            ' a task for the filed mail from the pane's button, saved and closed
            Using d As New DialogAnswerer(Function(f) If(TypeOf f Is frmAssignApptTask, SaveTask(f), DialogResult.OK))
                pane.btnApptTaskDlg.PerformClick()
            End Using
            Dim sid As String = CrmSetup.Prop(mail, "cRMSID")
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN TYP t ON t.SID_TYP = k.RECID_TYP WHERE k.RECID_KOMMUNIKATION = @p0 AND t.BEZEICHNUNG = 'Aufgabe' AND k.BETREFF = 'Angebot'", New Guid(sid)))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>An opened post whose cRMSID names a filed row shows the row's contact in its details pane.</summary>
    <Fact>
    Public Sub OpenedFiledPost_ReportDetailsPane()
        Dim db As String = CrmSetup.NewDb("post")
        CrmSetup.Exec(db, "SELECT 1")
        Dim sid As Guid = Guid.NewGuid
        CrmSetup.Exec(db, "INSERT INTO FIRMEN (FIRMA) VALUES ('Post AG')")
        CrmSetup.Exec(db, "INSERT INTO KOMMUNIKATION (SID_KOMMUNIKATION, BETREFF, RECID_FIRMEN) SELECT @p0, 'Aushang', SID_FIRMEN FROM FIRMEN WHERE FIRMA = 'Post AG'", sid)
        Dim addin As AddinModule = CrmSetup.StartFiling(db, "<PostItem><Subject>Aushang</Subject><UserProperty Name=""cRMSID"">" & sid.ToString & "</UserProperty></PostItem>")
        Try
            Dim post As Object = CrmSetup.SelectMail(addin, 1)
            post.Display()
            Application.DoEvents()
            Dim pane As ADXOlForm_ReportDetails = FindControls(Of ADXOlForm_ReportDetails)(addin.OutlookApp.ActiveInspector().Window).Single
            Assert.True(WaitFor(Function() pane.grdcRMLinks.Rows.Count > 0, 10))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>Filing started on a cRM with a project table as link 1 (model 0): P-100 of the person, P-200 of
    ''' the company; mail 1 names P-100 in its subject.</summary>
    Private Shared Function StartWithProjects(Db As String) As AddinModule
        CrmSetup.Exec(Db, "SELECT 1")
        CrmSetup.Exec(Db, "CREATE TABLE PROJEKTE (SID_PROJEKTE uniqueidentifier NOT NULL DEFAULT (newid()) PRIMARY KEY, PROJEKTNR nvarchar(20) NULL, BEZEICHNUNG nvarchar(100) NULL, RECID_FIRMEN uniqueidentifier NULL, RECID_PERSONEN uniqueidentifier NULL)")
        CrmSetup.Exec(Db, "ALTER TABLE KOMMUNIKATION ADD RECID_PROJEKTE uniqueidentifier NULL")
        Dim addin As AddinModule = CrmSetup.StartFiling(Db, CrmSetup.MailXml("Angebot [X:P-100]", CrmSetup.PersonMail, "me@firma.de"), CrmSetup.MailXml("Frage", "info@kunde.de", "me@firma.de"))
        CrmSetup.Exec(Db, "INSERT INTO PROJEKTE (PROJEKTNR, BEZEICHNUNG, RECID_PERSONEN) SELECT 'P-100', 'Umbau', SID_PERSONEN FROM PERSONEN WHERE NAME = 'Muster'")
        CrmSetup.Exec(Db, "INSERT INTO PROJEKTE (PROJEKTNR, BEZEICHNUNG, RECID_FIRMEN) SELECT 'P-200', 'Wartung', SID_FIRMEN FROM FIRMEN WHERE FIRMA = 'Kunde GmbH'")
        With objConnector.Settings
            .KOMM_SID_Link(1) = "RECID_PROJEKTE"
            .LINK_Name_Plural(1) = "Projekte"
            .LINK_Name_Singular(1) = "Projekt"
            .LINK_Main_Table(1) = "PROJEKTE"
            .LINK_Main_ID(1) = "SID_PROJEKTE"
            .LINK_Identifier(1) = "PROJEKTNR"
            .LINK_Info1(1) = "BEZEICHNUNG"
            .LINK_PERSID(1) = "RECID_PERSONEN"
            .LINK_FIRMID(1) = "RECID_FIRMEN"
        End With
        Return addin
    End Function

    ''' <summary>The user's choice in frmAssignApptTask: type task, a language change, Save and close.</summary>
    Private Shared Function SaveTask(Dialog As frmAssignApptTask) As DialogResult
        Dialog.Invoke(New MethodInvoker(Sub()
                                            Dialog.cmbType.SelectedItem = GetCultureString("000248")
                                            ' the language changed while the dialog is open: the type stays picked
                                            GetType(frmAssignApptTask).GetMethod("Language_Changed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Dialog, Nothing)
                                            DirectCast(FindControls(Of Control)(Dialog, Function(c) c.Name = "btnSaveAndClose").Single, IButtonControl).PerformClick()
                                        End Sub))
        Return DialogResult.OK
    End Function

    ''' <summary>The toolbar search's menu item with this caption, the rows of these SIDs picked in frmSelectcRMRecord.</summary>
    Private Shared Sub Search(Pane As ADXOlForm_MailAssignment, Caption As String, SidColumn As String, ParamArray Sids() As String)
        Using New DialogAnswerer(Function(f) If(TypeOf f Is frmSelectcRMRecord, PickRows(DirectCast(f, frmSelectcRMRecord), SidColumn, Sids), DialogResult.Yes))
            UserClick(Pane.uddbSearch)
            Dim menu As ContextMenuStrip = DirectCast(GetType(Infragistics.Win.Misc.UltraDropDownButton).GetField("_menu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Pane.uddbSearch), ContextMenuStrip)
            menu.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = Caption).PerformClick()
            menu.Close()
        End Using
    End Sub

    Private Shared Function PickRows(Dialog As frmSelectcRMRecord, SidColumn As String, Sids() As String) As DialogResult
        Dialog.Invoke(New MethodInvoker(Sub()
                                            Dim grd As UltraGrid = FindControls(Of UltraGrid)(Dialog).Single
                                            For Each r As UltraGridRow In grd.Rows
                                                If Sids.Any(Function(sid) String.Equals(r.Cells(SidColumn).Value.ToString, sid, StringComparison.OrdinalIgnoreCase)) Then
                                                    If Dialog.MultiSelect Then r.Cells("Selected").Value = True Else grd.ActiveRow = r
                                                End If
                                            Next
                                            Dialog.Button1.PerformClick()
                                        End Sub))
        Return DialogResult.OK
    End Function

    ''' <summary>A user's key or mouse action on a control (its protected On... method).</summary>
    Private Shared Sub Raise(Ctl As Control, Method As String, Args As EventArgs)
        Ctl.GetType().GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {Args.GetType}, Nothing).Invoke(Ctl, {Args})
        Application.DoEvents()
    End Sub

    ''' <summary>A user's click on the check box of a category row.</summary>
    Private Shared Sub ClickCheck(Pane As ADXOlForm_MailAssignment, Name As String)
        Dim view As DataGridView = FindControls(Of DataGridView)(Pane.grdCategories).Single
        Dim r As DataGridViewRow = view.Rows.Cast(Of DataGridViewRow).Single(Function(x) x.Cells("Category").Value.ToString = Name)
        Raise(view, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(view.Columns("Check").Index, r.Index, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
    End Sub

    Private Shared Function Added(Pane As ADXOlForm_MailAssignment, Name As String) As UltraGridRow
        Return Pane.grdcRMContacts.Rows.Cast(Of UltraGridRow).First(Function(r) r.Cells("Info").Value.ToString.Contains(Name))
    End Function

    Private Shared Function Row(Pane As ADXOlForm_MailAssignment, Name As String) As UltraGridRow
        Return Pane.grdContacts.Rows.Cast(Of UltraGridRow).FirstOrDefault(Function(r) If(r.Cells("Name").Value, "").ToString.Contains(Name))
    End Function

    Private Shared Function Checked(Pane As ADXOlForm_MailAssignment, Name As String) As Boolean
        Dim r As UltraGridRow = Row(Pane, Name)
        Return r IsNot Nothing AndAlso TypeOf r.Cells("Check").Value Is Boolean AndAlso CBool(r.Cells("Check").Value)
    End Function

End Class
