Imports System.Data.SqlClient

''' <summary>Filing selected mails into the cRM, and the rules it rests on.</summary>
Public Class FilingTests

    Public Sub New()
        NewProcess()
    End Sub

    <Fact>
    Public Sub RibbonButton_FilesSelectedMailForSenderWithUserProperties()
        Dim db As String = CrmSetup.NewDb("file")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Angebot", CrmSetup.PersonMail, "me@firma.de"))
        Try
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            Using New DialogAnswerer(DialogResult.OK)
                ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton3.Caption)
                Assert.True(WaitFor(Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing, 30))
            End Using
            ' one row for the person, linked to the person and its company, typed as mail, inbound
            Dim sid As String = CrmSetup.Prop(mail, "cRMSID")
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN PERSONEN p ON p.SID_PERSONEN = k.RECID_PERSONEN " &
                "JOIN FIRMEN f ON f.SID_FIRMEN = k.RECID_FIRMEN JOIN TYP t ON t.SID_TYP = k.RECID_TYP JOIN RICHTUNGEN r ON r.SID_RICHTUNGEN = k.RECID_RICHTUNGEN " &
                "WHERE k.SID_KOMMUNIKATION = @p0 AND k.BETREFF = 'Angebot' AND p.NAME = 'Muster' AND f.FIRMA = 'Kunde GmbH' AND t.BEZEICHNUNG = 'Mail' AND r.BEZEICHNUNG = 'eingehend'", New Guid(sid)))
            Assert.Equal(GetCultureString("000429"), CrmSetup.Prop(mail, "cRM"))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>FindcRMEntry: a company's address gives the company alone; an address two persons share asks which
    ''' (frmSelectcRMRecord), the one picked is filed. Context menu and Ctrl+F2.</summary>
    <Fact>
    Public Sub Address_CompanyAlone_SharedAddressAsksWhichPerson()
        Dim db As String = CrmSetup.NewDb("find")
        CrmSetup.Exec(db, "SELECT 1")
        CrmSetup.Exec(db, "INSERT INTO PERSONEN (VORNAME, NAME, EMAIL1) VALUES ('Anna', 'Alpha', 'team@kunde.de'), ('Bernd', 'Beta', 'team@kunde.de')")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Firma", "info@kunde.de", "me@firma.de"), CrmSetup.MailXml("Team", "team@kunde.de", "me@firma.de"))
        Try
            Dim wnd As Outlook.ExplorerWindow = addin.OutlookApp.ActiveExplorer().Window
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            Using New DialogAnswerer(DialogResult.OK)
                wnd.ItemContextMenu.Show(wnd, Drawing.Point.Empty)
                Application.DoEvents()
                wnd.ItemContextMenu.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = addin.AdxRibbonButton1.Caption).PerformClick()
                wnd.ItemContextMenu.Close()
                Assert.True(WaitFor(Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing, 30))
            End Using
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN FIRMEN f ON f.SID_FIRMEN = k.RECID_FIRMEN WHERE k.BETREFF = 'Firma' AND k.RECID_PERSONEN IS NULL AND f.FIRMA = 'Kunde GmbH'"))

            mail = CrmSetup.SelectMail(addin, 2)
            Dim sidBeta As String = CrmSetup.PersonSid(db, "Beta")
            Using d As New DialogAnswerer(Function(frm) If(TypeOf frm Is frmSelectcRMRecord, PickRecord(frm, sidBeta), DialogResult.OK))
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(wnd, {New KeyEventArgs(Keys.Control Or Keys.F2)})
                Assert.True(WaitFor(Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing, 30))
                Assert.Contains(d.Messages, Function(m) m.Contains("team@kunde.de"))
            End Using
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION k JOIN PERSONEN p ON p.SID_PERSONEN = k.RECID_PERSONEN WHERE k.BETREFF = 'Team' AND p.NAME = 'Beta'"))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Team'"))
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>Dump modes: 1 keeps the mail as a .msg in the dump folder (path in the row), 2 moves it into the
    ''' row's BLOB (file name kept, file gone). Re-filing asks first: Cancel keeps the row, Yes replaces it.</summary>
    <Fact>
    Public Sub DumpModes_FolderAndBlob_RefilingAsksFirst()
        Dim db As String = CrmSetup.NewDb("mode")
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dump_" & Guid.NewGuid.ToString("N"))
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Datei", CrmSetup.PersonMail, "me@firma.de"), CrmSetup.MailXml("Blob", CrmSetup.PersonMail, "me@firma.de"))
        Try
            objConnector.Settings.DumpDir_Net = dir
            objConnector.Settings.DumpMode_Net = 1
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing)
            Dim strFile As String = CStr(CrmSetup.Exec(db, "SELECT PFAD FROM KOMMUNIKATION WHERE BETREFF = 'Datei'"))
            Assert.StartsWith(dir, strFile)
            Assert.True(File.Exists(strFile) AndAlso strFile.EndsWith(".msg"))

            objConnector.Settings.DumpMode_Net = 2
            Dim mail2 As Object = CrmSetup.SelectMail(addin, 2)
            CrmSetup.FileMail(addin, DialogResult.OK, Function() CrmSetup.Prop(mail2, "cRM") IsNot Nothing)
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Blob' AND DATEI LIKE '%.msg' AND BLOB IS NOT NULL"))
            Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), CStr(CrmSetup.Exec(db, "SELECT DATEI FROM KOMMUNIKATION WHERE BETREFF = 'Blob'")))))

            ' filed before: the question comes first; Cancel files nothing, Yes replaces the old row
            Dim sid As String = CrmSetup.Prop(mail, "cRMSID")
            CrmSetup.SelectMail(addin, 1)
            Dim lst As List(Of String) = CrmSetup.FileMail(addin, DialogResult.Cancel, Function() CrmSetup.Prop(mail, "cRM") = GetCultureString("000430"))
            Assert.Contains(lst, Function(m) m.Contains("Datei"))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Datei' AND SID_KOMMUNIKATION = @p0", New Guid(sid)))
            CrmSetup.FileMail(addin, DialogResult.Yes, Function() CrmSetup.Prop(mail, "cRMSID") <> sid)
            Assert.Equal(0, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE SID_KOMMUNIKATION = @p0", New Guid(sid)))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM KOMMUNIKATION WHERE BETREFF = 'Datei'"))
        Finally
            objConnector.Settings.DumpMode_Net = 0
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>Categories asked on filing (folder UseCategories, a mail without any): the user ticks one in
    ''' frmSelectCategories and clicks its OK button; the row and the mail get it. The explorer, disabled while the
    ''' worker's dialog was open, takes clicks again: a click in its folder tree switches the folder.</summary>
    <Fact>
    Public Sub CategoryDialog_OkClicked_ExplorerTakesClicksAgain()
        Dim db As String = CrmSetup.NewDb("catdlg")
        CrmSetup.Exec(db, "INSERT INTO KATEGORIEN (BEZEICHNUNG, MAILKATEGORIE) VALUES ('Wichtig', 1), ('Intern', 1)")
        Dim addin As AddinModule = CrmSetup.StartFiling(db, CrmSetup.MailXml("Angebot", CrmSetup.PersonMail, "me@firma.de"))
        Try
            Dim fs As New clsFolderSettings(addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).EntryID)
            fs("UseCategories") = "1"
            fs.Save()
            Dim wnd As Form = addin.OutlookApp.ActiveExplorer().Window
            Dim mail As Object = CrmSetup.SelectMail(addin, 1)
            Using New DialogAnswerer(Function(frm) If(TypeOf frm Is frmSelectCategories, TickAndOk(frm, "Intern"), DialogResult.OK))
                ClickButton(wnd, addin.AdxRibbonButton3.Caption)
                Assert.True(WaitFor(Function() CrmSetup.Prop(mail, "cRM") IsNot Nothing, 30))
            End Using
            Assert.Equal("Intern", mail.Categories)
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM zKATEGORIEN z JOIN KATEGORIEN c ON c.SID_KATEGORIEN = z.RECID_KATEGORIEN " &
                "JOIN KOMMUNIKATION k ON k.SID_KOMMUNIKATION = z.RECID_KOMMUNIKATION WHERE k.BETREFF = 'Angebot' AND c.BEZEICHNUNG = 'Intern'"))

            Assert.True(wnd.Enabled)
            Dim sent As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
            Dim tvw As TreeView = FindControls(Of TreeView)(wnd).Single
            Dim node As TreeNode = tvw.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Tag Is sent)
            UserClick(tvw, New Drawing.Point(node.Bounds.X + 5, node.Bounds.Y + node.Bounds.Height \ 2), Sub() tvw.SelectedNode = node)
            Assert.Equal(sent.EntryID, addin.OutlookApp.ActiveExplorer().CurrentFolder.EntryID)
        Finally
            CrmSetup.Finish(addin)
        End Try
    End Sub

    ''' <summary>The user's tick at the category in frmSelectCategories, then a click on its OK button (which hides the
    ''' dialog); a click that can't reach the button closes the dialog without a choice.</summary>
    Private Shared Function TickAndOk(Dialog As frmSelectCategories, Category As String) As DialogResult
        Try
            Dialog.Invoke(New MethodInvoker(Sub()
                                                For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In Dialog.UltraGrid1.Rows
                                                    If row.Cells("Category").Value.ToString = Category Then row.Cells("Check").Value = True
                                                Next
                                            End Sub))
            UserClick(Dialog.Button3)
            Return DialogResult.None
        Catch
            Return DialogResult.Cancel
        End Try
    End Function

    ''' <summary>The user's pick in frmSelectcRMRecord: the row of that SID, then OK.</summary>
    Private Shared Function PickRecord(Dialog As frmSelectcRMRecord, Sid As String) As DialogResult
        Dialog.Invoke(New MethodInvoker(Sub()
                                            Dim grd As Infragistics.Win.UltraWinGrid.UltraGrid = FindControls(Of Infragistics.Win.UltraWinGrid.UltraGrid)(Dialog).Single
                                            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In grd.Rows
                                                If row.Cells("SID").Value.ToString.ToUpper = Sid.ToUpper Then grd.ActiveRow = row
                                            Next
                                            Dialog.Button1.PerformClick()
                                        End Sub))
        Return DialogResult.OK
    End Function

End Class

''' <summary>Set-up for the filing and pane tests: a cRM with an employee (the user), a company and its person,
''' a store with mails, network mode, the data model from the options dialog, the inbox set up for filing.</summary>
Friend Module CrmSetup

    Public Const PersonMail As String = "max@kunde.de"

    Public Function NewDb(Name As String) As String
        Return "crm_" & Name & "_" & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    Public Function Exec(Db As String, Sql As String, ParamArray Values() As Object) As Object
        Using cn As New SqlConnection("Data Source=" & SqlServer & ";Initial Catalog=" & Db & ";User ID=" & SqlUser & ";Password=" & SqlPassword)
            cn.Open()
            Using cmd As New SqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Function Count(Db As String, Sql As String, ParamArray Values() As Object) As Integer
        Return CInt(Exec(Db, Sql, Values))
    End Function

    ''' <summary>The user (employee "tester", me@firma.de), Kunde GmbH (info@kunde.de) and Max Muster (max@kunde.de).</summary>
    Public Sub Seed(Db As String)
        Exec(Db, "INSERT INTO MITARBEITER (CRMUSERNAME, VORNAME, NAME, EMAIL1) VALUES (@p0, @p1, @p2, @p3)", "tester", "Tea", "Tester", "me@firma.de")
        Dim sidFirm As Guid = Guid.NewGuid
        Exec(Db, "INSERT INTO FIRMEN (SID_FIRMEN, FIRMA, EMAIL1) VALUES (@p0, @p1, @p2)", sidFirm, "Kunde GmbH", "info@kunde.de")
        Exec(Db, "INSERT INTO PERSONEN (RECID_FIRMEN, VORNAME, NAME, EMAIL1) VALUES (@p0, @p1, @p2, @p3)", sidFirm, "Max", "Muster", PersonMail)
    End Sub

    ''' <summary>A user property's value, Nothing while it is missing (or being rewritten by the filing worker).</summary>
    Public Function Prop(Item As Object, Name As String) As String
        Try
            Dim p As Object = Item.UserProperties.Find(Name)
            Return If(p Is Nothing, Nothing, p.Value.ToString)
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    Public Function PersonSid(Db As String, Name As String) As String
        Return Exec(Db, "SELECT CAST(SID_PERSONEN AS nvarchar(40)) FROM PERSONEN WHERE NAME = @p0", Name).ToString
    End Function

    ''' <summary>Selects the inbox's mail number Index in the explorer, as the user's click does.</summary>
    Public Function SelectMail(Addin As AddinModule, Index As Integer) As Object
        Dim inbox As Outlook.MAPIFolder = Addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        Addin.OutlookApp.ActiveExplorer().ClearSelection()
        Addin.OutlookApp.ActiveExplorer().AddToSelection(inbox.Items(Index))
        Application.DoEvents()
        Return inbox.Items(Index)
    End Function

    ''' <summary>Ribbon button 3 on the selection, the questions answered so, until Done; the questions' texts.</summary>
    Public Function FileMail(Addin As AddinModule, Answer As DialogResult, Done As Func(Of Boolean)) As List(Of String)
        Using d As New DialogAnswerer(Answer)
            ClickButton(Addin.OutlookApp.ActiveExplorer().Window, Addin.AdxRibbonButton3.Caption)
            Assert.True(WaitFor(Done, 30))
            Return d.Messages
        End Using
    End Function

    Public Function MailXml(Subject As String, Sender As String, Recipient As String) As String
        Return "<MailItem><Subject>" & Subject & "</Subject><Body>Text</Body><SenderName>" & Sender & "</SenderName>" &
               "<SenderEmailAddress>" & Sender & "</SenderEmailAddress><ReceivedTime>2026-12-01T10:00:00</ReceivedTime>" &
               "<SentOn>2026-12-01T09:59:00</SentOn><Recipient Name=""" & Recipient & """ Address=""" & Recipient & """ Type=""1"" /></MailItem>"
    End Function

    ''' <summary>A store whose inbox holds the mails.</summary>
    Public Function StoreWith(ParamArray Mails() As String) As String
        Dim strPath As String = NewStorePath()
        File.WriteAllText(strPath, "<OutlookStore><Folder Name=""Personal Folders""><Folder Name=""Inbox"" DefaultFolder=""6"">" &
                          String.Join("", Mails) & "</Folder></Folder></OutlookStore>")
        Return strPath
    End Function

    ''' <summary>Network mode on a seeded cRM, the data model made by the options dialog's button, the inbox filed.</summary>
    Public Function StartFiling(Db As String, ParamArray Mails() As String) As AddinModule
        Exec(Db, "SELECT 1")
        Seed(Db)
        Dim addin As AddinModule = StartActive(Db, StoreWith(Mails))
        objConnector.Settings.cRM_NetUser = "tester"
        AutoModel(addin)
        Dim inbox As Outlook.MAPIFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        Dim fs As New clsFolderSettings(inbox.EntryID)
        fs("IncludeFolder") = "1"
        fs("Mode") = "1"
        fs("FolderType") = "Mail"
        fs.Save()
        ' the filing commands follow the folder settings when the user comes back to the folder
        addin.OutlookApp.ActiveExplorer().CurrentFolder = addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        addin.OutlookApp.ActiveExplorer().CurrentFolder = inbox
        Application.DoEvents()
        Return addin
    End Function

    ''' <summary>Back to inactive mode (the next start stays inactive), then Outlook closed.</summary>
    Public Sub Finish(Addin As AddinModule)
        PickMode(Addin, clsConnector.ConnectorMode.InActive)
        CloseOutlook(Addin)
    End Sub

    ''' <summary>The full comparison's closing report: 000410 when it ran through, 000409 when cancelled.</summary>
    Public Function SyncReport(Status As String) As String
        Return GetCultureString("000396").Replace("@status", GetCultureString(Status))
    End Function

    ''' <summary>The options dialog from the ribbon, its data model button, Yes to its question, closed with OK.</summary>
    Public Sub AutoModel(Addin As AddinModule)
        Using New DialogAnswerer(Function(frm)
                                     If TypeOf frm Is frmOptions Then
                                         Dim btn As Button = DirectCast(frm, frmOptions).btnAutoModel
                                         Threading.Thread.Sleep(1000)
                                         frm.Invoke(Sub() GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(btn, {EventArgs.Empty}))
                                         Return DialogResult.OK
                                     End If
                                     Return DialogResult.Yes
                                 End Function)
            ClickButton(Addin.OutlookApp.ActiveExplorer().Window, Addin.AdxRibbonButton9.Caption)
        End Using
    End Sub

End Module
