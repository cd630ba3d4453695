Imports System.Data.SqlClient

''' <summary>Contacts synced both ways, full comparison, contact details pane.</summary>
Public Class ContactSyncTests

    Public Sub New()
        NewProcess()
    End Sub

    <Fact>
    Public Sub RibbonButton6_SendsSelectedContactToTheCrm()
        Dim db As String = CrmSetup.NewDb("cont")
        Dim store As String = StoreWith(ContactXml("Erika", "Beispiel", "erika@beispiel.de", "Kunde"))
        Dim addin As AddinModule = StartContacts(db, store)
        Try
            addin.OutlookApp.ActiveExplorer().AddToSelection(ContactFolder(addin).Items(1))
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton6.Caption)
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM PERSONEN WHERE NAME = 'Beispiel' AND EMAIL1 = 'erika@beispiel.de'") = 1, 30))
                ' the user is told the contact was synced (000420)
                Assert.True(WaitFor(Function() d.Messages.ToArray.Any(Function(m) m.Contains("Erika Beispiel")), 30))
            End Using
            Dim sid As String = CrmSetup.Exec(db, "SELECT SID_PERSONEN FROM PERSONEN WHERE NAME = 'Beispiel'").ToString
            Assert.True(WaitFor(Function() DirectCast(ContactFolder(addin).Items(1), Outlook.ContactItem).UserProperties.Find("cRMSIDP") IsNot Nothing, 20))
            Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM zKATEGORIEN z JOIN KATEGORIEN k ON k.SID_KATEGORIEN = z.RECID_KATEGORIEN WHERE k.BEZEICHNUNG = 'Kunde' AND z.RECID_PERSONEN = @p0", New Guid(sid)))
            ' the store file, loaded again, holds the link the sync wrote on the contact, and its categories
            Dim ct As Outlook.ContactItem = New Outlook.Application(store).Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Items(1)
            Assert.Equal(sid.ToUpper, ct.UserProperties.Find("cRMSIDP").Value.ToString.Trim("{"c, "}"c).ToUpper)
            Assert.Contains("Kunde", ct.Categories)
            ' the opened contact's details pane shows its cRM person
            DirectCast(ContactFolder(addin).Items(1), Outlook.ContactItem).Display()
            Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of ADXOlForm_ContactDetails).Any(Function(f) f.cRMLinksDataSource.Rows.Count > 0), 20))
            Dim pane As ADXOlForm_ContactDetails = Application.OpenForms.OfType(Of ADXOlForm_ContactDetails).First
            Assert.Contains(Enumerable.Range(0, pane.cRMLinksDataSource.Rows.Count), Function(i) Convert.ToString(pane.cRMLinksDataSource.Rows(i).GetCellValue("Name")).Contains("Beispiel"))
        Finally
            Finish(addin)
        End Try
    End Sub

    <Fact>
    Public Sub CrmChanges_ReachOutlookThroughTheSyncLog()
        Dim db As String = CrmSetup.NewDb("cont")
        Dim addin As AddinModule = StartContacts(db, StoreWith())
        Try
            Dim fld As Outlook.MAPIFolder = ContactFolder(addin)
            Dim sid As Guid = Guid.NewGuid
            CrmSetup.Exec(db, "INSERT INTO PERSONEN (SID_PERSONEN, VORNAME, NAME, EMAIL1, LASTUSER) VALUES (@p0, 'Hans', 'Neu', 'hans@neu.de', 'other')", sid)
            CrmSetup.Exec(db, "INSERT INTO zKATEGORIEN (RECID_KATEGORIEN, RECID_PERSONEN) SELECT SID_KATEGORIEN, @p0 FROM KATEGORIEN WHERE BEZEICHNUNG = 'Kunde'", sid)
            Using New DialogAnswerer(DialogResult.OK)
                ' the tracing's first look at an empty log takes the newest row as its starting point
                LogChange(db, EventActionType.EntryEdited, Guid.NewGuid)
                Dim lc As Double = objConnector.LastCheckValue
                Assert.True(WaitFor(Function() objConnector.LastCheckValue <> lc, 30))
                LogChange(db, EventActionType.EntryAdded, sid)
                Assert.True(WaitFor(Function() fld.Items.Count = 1, 30))
                Assert.Equal("Neu", DirectCast(fld.Items(1), Outlook.ContactItem).LastName)
                Assert.Contains("Kunde", DirectCast(fld.Items(1), Outlook.ContactItem).Categories)
                CrmSetup.Exec(db, "UPDATE PERSONEN SET NAME = 'Neumann', LASTDAT = @p1 WHERE SID_PERSONEN = @p0", sid, Now.AddMinutes(1))
                LogChange(db, EventActionType.EntryEdited, sid)
                Assert.True(WaitFor(Function() DirectCast(fld.Items(1), Outlook.ContactItem).LastName = "Neumann", 30))
                CrmSetup.Exec(db, "DELETE FROM PERSONEN WHERE SID_PERSONEN = @p0", sid)
                LogChange(db, EventActionType.EntryDeleted, sid)
                Assert.True(WaitFor(Function() fld.Items.Count = 0, 30))
            End Using
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>A contact saved in a folder bound to a distribution list (cRMSyncMode 5): its company and person
    ''' with the link, the photo file, the user's abos, the list row and the change log; a change is logged; deleted,
    ''' it leaves the list.</summary>
    <Fact>
    Public Sub NewContact_WithCompanyAndPhoto_InADistributionFolder()
        Dim db As String = CrmSetup.NewDb("cont")
        Dim addin As AddinModule = StartContacts(db, StoreWith(), EntrySyncMode.Automatic)
        Try
            Dim fld As Outlook.MAPIFolder = ContactFolder(addin)
            Dim sidVert As Guid = BindToDistribution(db, fld)
            Dim jpg As String = Path.GetTempFileName
            File.WriteAllBytes(jpg, {&HFF, &HD8, &HFF, &HE0, 1, 2, 3})
            ' the cRM search for a matching person and company: OK without a pick makes new records; Yes to questions
            Using answers As New DialogAnswerer(Function(frm) If(TypeOf frm Is frmSelectcRMRecord, DialogResult.OK, DialogResult.Yes))
                Dim ct As Outlook.ContactItem = fld.Items.Add(Outlook.OlItemType.olContactItem)
                ct.FirstName = "Paula" : ct.LastName = "Bild" : ct.Email1Address = "paula@bild.de" : ct.CompanyName = "Bild AG"
                ct.AddPicture(jpg)
                ct.Save()
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM PERSONEN p JOIN FIRMEN f ON f.SID_FIRMEN = p.RECID_FIRMEN WHERE p.NAME = 'Bild' AND f.FIRMA = 'Bild AG'") = 1, 40))
                Dim sidP As Guid = New Guid(CrmSetup.PersonSid(db, "Bild"))
                Dim sidF As Guid = CrmSetup.Exec(db, "SELECT SID_FIRMEN FROM FIRMEN WHERE FIRMA = 'Bild AG'")
                Assert.Equal(File.ReadAllBytes(jpg), File.ReadAllBytes(CrmSetup.Exec(db, "SELECT FOTO FROM PERSONEN WHERE SID_PERSONEN = @p0", sidP).ToString))
                ' the cRM user of both rows: the user's employee row
                Assert.Equal("tester", CrmSetup.Exec(db, "SELECT CRMUSERNAME FROM PERSONEN WHERE SID_PERSONEN = @p0", sidP))
                Assert.Equal("tester", CrmSetup.Exec(db, "SELECT CRMUSERNAME FROM FIRMEN WHERE SID_FIRMEN = @p0", sidF))
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM zVERTEILER WHERE RECID_VERTEILER = @p0 AND RECID_PERSONEN = @p1 AND RECID_FIRMEN = @p2", sidVert, sidP, sidF) = 1, 20))
                Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM [" & strTABLE_ABOS & "] WHERE RECID_PERSONEN = @p0 AND CRMUSERNAME = 'tester'", sidP))
                Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM [" & strTABLE_ABOS & "] WHERE [" & strABOS_SID_Firma & "] = @p0 AND CRMUSERNAME = 'tester'", sidF))
                Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM PERSONENÄNDERUNGEN WHERE RECID_PERSONEN = @p0 AND RECID_ADRESSEN = @p1 AND FELD = 'NAME' AND NEUER_WERT = 'Bild' AND ÄNDERUNGSGRUND = 'Neuerfassung in Outlook'", sidP, sidF))

                ' the user changes the mail address (after the cRM's save stamp, kept to the second): the person's row
                ' and one change-log row with both values
                Threading.Thread.Sleep(1100)
                ct.Email1Address = "paula@neu.de"
                ct.Save()
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM PERSONENÄNDERUNGEN WHERE RECID_PERSONEN = @p0 AND FELD = 'EMAIL1' AND ALTER_WERT = 'paula@bild.de' AND NEUER_WERT = 'paula@neu.de' AND ÄNDERUNGSGRUND = 'Änderung in Outlook'", sidP) = 1, 40))
                Assert.Equal("paula@neu.de", CrmSetup.Exec(db, "SELECT EMAIL1 FROM PERSONEN WHERE SID_PERSONEN = @p0", sidP))
                ' deleted in the folder: the person leaves the list (the user agrees), the cRM keeps the person
                ct.Delete()
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM zVERTEILER WHERE RECID_PERSONEN = @p0", sidP) = 0, 30))
                Assert.Contains(answers.Messages, Function(m) m.Contains(GetCultureString("000415")))
                Assert.Equal(1, CrmSetup.Count(db, "SELECT COUNT(*) FROM PERSONEN WHERE SID_PERSONEN = @p0", sidP))
            End Using
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>A cRM person of the folder's distribution list (its sync-log row) comes into the folder with its
    ''' company and its photo.</summary>
    <Fact>
    Public Sub CrmPersonOfTheDistributionList_ComesWithPhoto()
        Dim db As String = CrmSetup.NewDb("cont")
        Dim addin As AddinModule = StartContacts(db, StoreWith(), EntrySyncMode.Automatic)
        Try
            Dim fld As Outlook.MAPIFolder = ContactFolder(addin)
            Dim sidVert As Guid = BindToDistribution(db, fld)
            Dim jpg As String = Path.Combine(objConnector.Settings.PicDir_Net, "foto.jpg")
            File.WriteAllBytes(jpg, {&HFF, &HD8, &HFF, &HE0, 4, 5, 6})
            Dim sid As Guid = Guid.NewGuid
            CrmSetup.Exec(db, "INSERT INTO PERSONEN (SID_PERSONEN, RECID_FIRMEN, VORNAME, NAME, FOTO, LASTUSER) SELECT @p0, SID_FIRMEN, 'Frida', 'Foto', @p1, 'other' FROM FIRMEN WHERE FIRMA = 'Kunde GmbH'", sid, jpg)
            CrmSetup.Exec(db, "INSERT INTO zVERTEILER (RECID_VERTEILER, RECID_PERSONEN) VALUES (@p0, @p1)", sidVert, sid)
            Using New DialogAnswerer(DialogResult.OK)
                LogChange(db, EventActionType.EntryEdited, Guid.NewGuid)
                Dim lc As Double = objConnector.LastCheckValue
                Assert.True(WaitFor(Function() objConnector.LastCheckValue <> lc, 30))
                LogChange(db, EventActionType.EntryAdded, sid)
                Assert.True(WaitFor(Function() fld.Items.Count = 1 AndAlso DirectCast(fld.Items(1), Outlook.ContactItem).HasPicture, 30))
            End Using
            Dim ct As Outlook.ContactItem = fld.Items(1)
            Assert.Equal("Foto", ct.LastName)
            Assert.Equal("Kunde GmbH", ct.CompanyName)
            Dim copy As String = Path.GetTempFileName
            ct.Attachments("ContactPicture.jpg").SaveAsFile(copy)
            Assert.Equal(File.ReadAllBytes(jpg), File.ReadAllBytes(copy))
        Finally
            Finish(addin)
        End Try
    End Sub

    <Fact>
    Public Sub BasicSync_FromTheFolderPage_ComparesBothWays()
        Dim db As String = CrmSetup.NewDb("cont")
        Dim addin As AddinModule = StartContacts(db, StoreWith(ContactXml("Erika", "Beispiel", "erika@beispiel.de", "")))
        Try
            Dim fld As Outlook.MAPIFolder = ContactFolder(addin)
            Using d As New DialogAnswerer(Function(frm)
                                              If TypeOf frm Is frmSelectcRMRecord Then Return DialogResult.OK
                                              If Not frm.Text.StartsWith("Properties") Then Return DialogResult.Yes
                                              frm.BeginInvoke(New MethodInvoker(Sub()
                                                                                    ' the user opens the folder's cRM tab and clicks the full comparison
                                                                                    Dim page As clsPropPage_Contacts = FindControls(Of clsPropPage_Contacts)(frm).Single
                                                                                    Dim tab As Control = page
                                                                                    Do Until TypeOf tab Is TabPage : tab = tab.Parent : Loop
                                                                                    DirectCast(tab.Parent, TabControl).SelectedTab = DirectCast(tab, TabPage)
                                                                                    Application.DoEvents()
                                                                                    page.btnBasicSync.PerformClick()
                                                                                End Sub))
                                              Return DialogResult.Cancel
                                          End Function)
                Dim mnu As MenuStrip = FindControls(Of MenuStrip)(addin.OutlookApp.ActiveExplorer().Window).Single
                DirectCast(mnu.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text.StartsWith("Folder &prop")).PerformClick()
                Assert.True(WaitFor(Function() CrmSetup.Count(db, "SELECT COUNT(*) FROM PERSONEN WHERE NAME = 'Beispiel'") = 1 AndAlso
                                        fld.Items.Cast(Of Object).Any(Function(i) TypeOf i Is Outlook.ContactItem AndAlso DirectCast(i, Outlook.ContactItem).LastName = "Muster"), 60))
                WaitFor(Function() d.Messages.ToArray.Any(Function(m) m.Contains("Erika Beispiel")), 10)
                ' the comparison ends with its report
                Assert.True(WaitFor(Function() d.Messages.ToArray.Contains(CrmSetup.SyncReport("000410")), 60))
            End Using
        Finally
            Finish(addin)
        End Try
    End Sub

    ''' <summary>A full comparison before the data model is set: without match criteria no contact matches, the
    ''' comparison ends with its report and the program runs on.</summary>
    <Fact>
    Public Sub BasicSync_WithoutMatchCriteria_EndsWithItsReport()
        Dim db As String = CrmSetup.NewDb("cont")
        Dim addin As AddinModule = StartContacts(db, StoreWith(ContactXml("Erika", "Beispiel", "erika@beispiel.de", "")), DataModel:=False)
        Try
            Using d As DialogAnswerer = ApptTaskSyncTests.BasicSync(addin)
                Assert.True(WaitFor(Function() d.Messages.ToArray.Contains(CrmSetup.SyncReport("000410")), 60))
            End Using
        Finally
            Finish(addin)
        End Try
    End Sub

    <Fact>
    Public Sub EventQueue_MergesEventsOfOneItem()
        If objLogger Is Nothing Then objLogger = New UNI_Logger.Log
        Using eb As New clsEventBuffer
            eb.SetEvent("0|2|2|F|E1|")
            eb.SetEvent("0|2|2|F|E1|")
            Assert.Equal(1, eb.EventCount)
            ' a user request replaces the queued change of the same item; another item stays
            eb.SetEvent("0|2|2|F|E2|")
            eb.SetEvent("0|2|4|F|E1|")
            Assert.Equal({"0|2|2|F|E2||1", "0|2|4|F|E1||1"}, eb.Events.Cast(Of String).ToArray)
            ' a delete drops what was queued for the item; a delete of a new item drops both
            eb.SetEvent("0|2|3|F|E1|S1")
            eb.SetEvent("0|2|1|F|E3|")
            eb.SetEvent("0|2|3|F|E3|S3")
            Assert.Equal({"0|2|2|F|E2||1", "0|2|3|F|E1|S1|1"}, eb.Events.Cast(Of String).ToArray)
        End Using
    End Sub

#Region "Set-up"

    ''' <summary>The sync-log row the cRM's person trigger writes (modDb_UNIModel); the serial is the time in days since 1900.</summary>
    Private Shared Sub LogChange(Db As String, Action As EventActionType, Sid As Guid)
        Threading.Thread.Sleep(20)
        CrmSetup.Exec(Db, "INSERT INTO [dbo].[" & strTABLE_SYNCLOG & "] ([SID], [EventSerial], [EventDate], [DataType], [ActionType], [TableName], [SID_TblRec], [Owner], [Last_User]) " &
                      "VALUES (newid(), @p0, @p1, 'Contact', @p2, 'PERSONEN', @p3, NULL, 'other')", (Now - #1/1/1900#).TotalDays, Now, CInt(Action), Sid)
    End Sub

    Private Shared Function ContactXml(First As String, Last As String, Mail As String, Categories As String) As String
        Return "<ContactItem><FirstName>" & First & "</FirstName><LastName>" & Last & "</LastName><Email1Address>" & Mail &
               "</Email1Address><Categories>" & Categories & "</Categories></ContactItem>"
    End Function

    ''' <summary>A store whose contacts folder holds the contacts.</summary>
    Private Shared Function StoreWith(ParamArray Contacts() As String) As String
        Dim strPath As String = NewStorePath()
        File.WriteAllText(strPath, "<OutlookStore><Folder Name=""Personal Folders""><Folder Name=""Inbox"" DefaultFolder=""6"" ItemType=""0"" />" &
                          "<Folder Name=""Contacts"" DefaultFolder=""10"" ItemType=""2"">" & String.Join("", Contacts) & "</Folder></Folder></OutlookStore>")
        Return strPath
    End Function

    ''' <summary>Network mode on a seeded cRM, the data model from the options dialog (unless not wanted), the contacts
    ''' folder synced (settings as its folder page writes them) and shown.</summary>
    Private Shared Function StartContacts(Db As String, Store As String, Optional Mode As EntrySyncMode = EntrySyncMode.ManualOnly, Optional DataModel As Boolean = True) As AddinModule
        CrmSetup.Exec(Db, "SELECT 1")
        CrmSetup.Seed(Db)
        CrmSetup.Exec(Db, "INSERT INTO KATEGORIEN (BEZEICHNUNG, KONTAKTKATEGORIE) VALUES ('Kunde', @p0)", True)
        Dim addin As AddinModule = StartActive(Db, Store)
        objConnector.Settings.cRM_NetUser = "tester"
        If DataModel Then CrmSetup.AutoModel(addin)
        Dim fld As Outlook.MAPIFolder = ContactFolder(addin)
        Dim fs As New clsFolderSettings(fld.EntryID)
        fs("FolderType") = "Contact" : fs("FolderName") = fld.Name
        fs("Mode") = CInt(Mode).ToString : fs("SyncMode") = "2" : fs("cRMSyncMode") = "2"
        fs("UseCategories") = "1" : fs("CategoryMode") = "3" : fs("IsDefaultSyncFolder") = "1" : fs("IncludeFolder") = "1"
        fs.Save()
        ' the cRM tracing takes the synced folders when the mode starts: the user picks the mode again
        PickMode(addin, clsConnector.ConnectorMode.InActive)
        UseNetworkDb(Db)
        Using New DialogAnswerer(DialogResult.Yes)
            PickMode(addin, clsConnector.ConnectorMode.Network)
        End Using
        addin.OutlookApp.ActiveExplorer().CurrentFolder = fld
        Application.DoEvents()
        Return addin
    End Function

    ''' <summary>The data model of a cRM with a distribution view and the photo folder, as the options dialog
    ''' sets them; the folder bound to a new distribution list (its folder page: cRMSyncMode 5).</summary>
    Private Shared Function BindToDistribution(Db As String, Folder As Outlook.MAPIFolder) As Guid
        Dim sidVert As Guid = Guid.NewGuid
        CrmSetup.Exec(Db, "INSERT INTO VERTEILER (SID_VERTEILER, VERTEILERBEZEICHNUNG) VALUES (@p0, 'Newsletter')", sidVert)
        With objConnector.Settings
            .Table_VERTEILER = "VERTEILER" : .VERT_SID = "SID_VERTEILER" : .VERT_Name = "VERTEILERBEZEICHNUNG"
            .Table_zVERTEILER = "zVERTEILER" : .zVERT_SID = "SID_zVERTEILER" : .zVERT_RECID_Vert = "RECID_VERTEILER"
            .zVERT_SID_Firma = "RECID_FIRMEN" : .zVERT_SID_Pers = "RECID_PERSONEN"
            .zVERT_ErfDat = "ERFDAT" : .zVERT_ErfUser = "ERFUSER" : .zVERT_LastDat = "LASTDAT" : .zVERT_LastUser = "LASTUSER"
            .PicDir_Net = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "pics_" & Db)).FullName
        End With
        Dim fs As New clsFolderSettings(Folder.EntryID)
        fs("cRMSyncMode") = "5" : fs("Distribution") = sidVert.ToString
        fs.Save()
        Return sidVert
    End Function

    Private Shared Function ContactFolder(Addin As AddinModule) As Outlook.MAPIFolder
        Return Addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
    End Function

#End Region

End Class
