Imports Infragistics.Win.UltraWinGrid

''' <summary>Jobs 24, 25, 28, 29, 31: the mail panes, the journal and the appointment/task for a filed mail.</summary>
Public Class MailPaneTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>Job 24: the pane lists the cRM contacts of the selected filed mail, checked where assigned;
    ''' unchecking one and Assign removes that assignment.</summary>
    <Fact>
    Public Sub AssignmentPane_ShowsContacts_UnassignRemovesRow()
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
            ' job 31: a task for the filed mail from the pane's button, saved and closed
            Using d As New DialogAnswerer(Function(f) If(TypeOf f Is frmAssignApptTask, SaveTask(f), DialogResult.OK))
                pane.btnApptTaskDlg.PerformClick()
            End Using
            Dim sid As String = CrmSetup.Prop(mail, "cRMSID")
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN TYP t ON t.SID_TYP = k.RECID_TYP WHERE k.RECID_KOMMUNIKATION = @p0 AND t.BEZEICHNUNG = 'Aufgabe' AND k.BETREFF = 'Angebot'", New Guid(sid)))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>Job 28: an opened post whose cRMSID names a filed row shows the row's contact in its details pane.</summary>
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

    ''' <summary>The user's choice in frmAssignApptTask: type task, Save and close.</summary>
    Private Shared Function SaveTask(Dialog As frmAssignApptTask) As DialogResult
        Dialog.Invoke(New MethodInvoker(Sub()
                                            Dialog.cmbType.SelectedItem = GetCultureString("000248")
                                            DirectCast(FindControls(Of Control)(Dialog, Function(c) c.Name = "btnSaveAndClose").Single, IButtonControl).PerformClick()
                                        End Sub))
        Return DialogResult.OK
    End Function

    Private Shared Function Row(Pane As ADXOlForm_MailAssignment, Name As String) As UltraGridRow
        Return Pane.grdContacts.Rows.Cast(Of UltraGridRow).FirstOrDefault(Function(r) If(r.Cells("Name").Value, "").ToString.Contains(Name))
    End Function

    Private Shared Function Checked(Pane As ADXOlForm_MailAssignment, Name As String) As Boolean
        Dim r As UltraGridRow = Row(Pane, Name)
        Return r IsNot Nothing AndAlso TypeOf r.Cells("Check").Value Is Boolean AndAlso CBool(r.Cells("Check").Value)
    End Function

End Class
