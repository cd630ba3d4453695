Imports Microsoft.Win32

''' <summary>The folder property pages; the ribbon follows the folder's settings on folder switch.</summary>
Public Class FolderPageTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test starts with its own
    ''' NewProcess call.
    ''' </summary>
    Public Sub New()
        NewProcess()
    End Sub

    <Fact>
    Public Sub MailPage_IncludesFolder_RibbonFollowsOnSwitch()
        Dim db As String = CrmSetup.NewDb("fpage")
        Dim addin As AddinModule = StartActive(db, CrmSetup.StoreWith(CrmSetup.MailXml("Angebot", "max@kunde.de", "me@firma.de")))
        Dim ns As Outlook.NameSpace = addin.OutlookApp.Session
        Dim inbox As Outlook.MAPIFolder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        SwitchTo(addin, inbox)
        Assert.True(addin.AdxRibbonButton3.Visible)
        Assert.False(addin.AdxRibbonButton3.Enabled)
        ' the folder's Properties, the cRM page: file this folder, OK
        ShowPage(Of clsPropPage_Mails)(addin, inbox, Sub(page)
                                                         Assert.False(page.rbIncludeFolder.Checked)
                                                         ' Ticking the radio button is the only change.
                                                         ' ShowPage then clicks OK, which is what stores
                                                         ' IncludeFolder.
                                                         page.rbIncludeFolder.Checked = True
                                                     End Sub)
        ' Val turns the stored string into a number, so any nonzero number passes, while a missing
        ' or non-numeric value gives 0 and fails.
        Assert.NotEqual(0.0, Val(New clsFolderSettings(inbox.EntryID).Item("IncludeFolder")))
        ' Reopening the page checks that it reads the saved setting back into its radio button.
        ShowPage(Of clsPropPage_Mails)(addin, inbox, Sub(page) Assert.True(page.rbIncludeFolder.Checked))
        ' the ribbon follows: the contacts folder shows its own sync button, back in the inbox filing is on
        SwitchTo(addin, ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts))
        ' In the contacts folder the filing button is hidden and button 6 is shown instead.
        Assert.False(addin.AdxRibbonButton3.Visible)
        Assert.True(addin.AdxRibbonButton6.Visible)
        SwitchTo(addin, inbox)
        Assert.True(addin.AdxRibbonButton3.Visible)
        Assert.True(addin.AdxRibbonButton3.Enabled)
        ' the tasks folder's page: "alle Elemente" is kept as all items
        Dim tasks As Outlook.MAPIFolder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
        ' Choosing index 0 in the mode list is expected to be stored as the number of
        ' EntryRecognition.All, written as a string.
        ShowPage(Of clsPropPage_Tasks)(addin, tasks, Sub(page) page.cmbOLMode.SelectedIndex = 0)
        Assert.Equal(CInt(EntryRecognition.All).ToString, New clsFolderSettings(tasks.EntryID).Item("SyncMode"))
        ' Going back to inactive mode before closing, as CrmSetup.Finish does, so the next start
        ' stays inactive.
        PickMode(addin, clsConnector.ConnectorMode.InActive)
        CloseOutlook(addin)
    End Sub

    <Fact>
    Public Sub FolderSettings_KeptPerFolder_TemplateDoesNotMixThem()
        Dim addin As AddinModule = StartAddin()
        Dim ns As Outlook.NameSpace = addin.OutlookApp.Session
        Dim idA As String = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).EntryID
        Dim idB As String = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).EntryID
        ' Each entry holds a folder id, a sync mode and a folder name. Both folders get the type
        ' Contact, so only the id and the name tell them apart.
        For Each entry In {({idA, "1", "Kontakte"}), ({idB, "2", "Kalender"})}
            Dim fs As New clsFolderSettings(entry(0))
            fs("SyncMode") = entry(1)
            fs("FolderType") = "Contact"
            fs("FolderName") = entry(2)
            fs.Save()
        Next
        ' a template from the same mailbox: its section is folder B's, its type and name fit folder A
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\WELROTRA\" & New ApplicationServices.ApplicationBase().Info.ProductName & "\Template\FLDR_" & idB)
            ' The template's section is named after folder B's id, while its type and name match
            ' folder A. Its SyncMode of 3 differs from both folders' values.
            key.SetValue("FolderType", "Contact")
            key.SetValue("FolderName", "Kontakte")
            key.SetValue("SyncMode", "3")
        End Using
        ' Restarting Outlook makes the add-in load the stored settings again, which is where the
        ' template could take effect.
        CloseOutlook(addin)
        addin = StartAddin()
        ' Each folder keeps its own value, 1 and 2, and neither takes the template's 3.
        Assert.Equal("1", New clsFolderSettings(idA).Item("SyncMode"))
        Assert.Equal("2", New clsFolderSettings(idB).Item("SyncMode"))
        Assert.Equal("0", New clsFolderSettings("").Item("SyncMode"))
        CloseOutlook(addin)
    End Sub

    Private Shared Sub SwitchTo(Addin As AddinModule, Folder As Outlook.MAPIFolder)
        ' Setting CurrentFolder raises the folder switch, and DoEvents lets the add-in handle it
        ' before the caller asserts anything.
        Addin.OutlookApp.ActiveExplorer().CurrentFolder = Folder
        Application.DoEvents()
    End Sub

    ''' <summary>The folder's Properties from the explorer's File menu, the add-in's page of type T, Check in it, then OK.</summary>
    Private Shared Sub ShowPage(Of T As Control)(Addin As AddinModule, Folder As Outlook.MAPIFolder, Check As Action(Of T))
        SwitchTo(Addin, Folder)
        Dim wnd As Form = Addin.OutlookApp.ActiveExplorer().Window
        ' The first menu item of the explorer's first MenuStrip is taken as the File menu. Its
        ' item starting with "Folder &prop" opens the folder's properties.
        Dim mnu As ToolStripMenuItem = FindControls(Of MenuStrip)(wnd).First.Items.OfType(Of ToolStripMenuItem).First
        Dim cmd As ToolStripItem = mnu.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text.StartsWith("Folder &prop"))
        OptionsTests.OnModal(Of Form)(Sub() cmd.PerformClick(),
            Sub(dlg)
                Dim tabs As TabControl = FindControls(Of TabControl)(dlg).First
                ' The page is found by the type of the tab's first control, so the add-in's page
                ' must be that control itself.
                tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage).First(Function(p) TypeOf p.Controls(0) Is T)
                Application.DoEvents()
                Check(DirectCast(tabs.SelectedTab.Controls(0), T))
                ' Exactly one OK button must exist. Clicking it applies the page and closes the
                ' dialog.
                FindControls(Of Button)(dlg, Function(b) b.Text = "OK").Single.PerformClick()
            End Sub)
    End Sub

End Class
