Imports System.Data.SqlClient

''' <summary>Jobs 15/16, 18, 27: contacts synced both ways, full comparison, contact details pane.</summary>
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
            ' job 27: the opened contact's details pane shows its cRM person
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

    ''' <summary>Network mode on a seeded cRM, the data model from the options dialog, the contacts folder synced
    ''' (settings as its folder page writes them) and shown.</summary>
    Private Shared Function StartContacts(Db As String, Store As String, Optional Mode As EntrySyncMode = EntrySyncMode.ManualOnly) As AddinModule
        CrmSetup.Exec(Db, "SELECT 1")
        CrmSetup.Seed(Db)
        CrmSetup.Exec(Db, "INSERT INTO KATEGORIEN (BEZEICHNUNG, KONTAKTKATEGORIE) VALUES ('Kunde', @p0)", True)
        Dim addin As AddinModule = StartActive(Db, Store)
        objConnector.Settings.cRM_NetUser = "tester"
        CrmSetup.AutoModel(addin)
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

    Private Shared Function ContactFolder(Addin As AddinModule) As Outlook.MAPIFolder
        Return Addin.OutlookApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
    End Function

    Private Shared Sub Finish(Addin As AddinModule)
        PickMode(Addin, clsConnector.ConnectorMode.InActive)
        CloseOutlook(Addin)
    End Sub

#End Region

End Class
