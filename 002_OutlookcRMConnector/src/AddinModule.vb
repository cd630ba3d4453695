' Connects Outlook, through the Add-in Express framework, to a cRM back end so that mails can be
' filed and appointments, tasks and contacts synchronised, using ribbon buttons, an item context
' menu, a Ctrl+F2 shortcut, folder property pages and form regions. AddinInitialize creates the
' shared forms manager and connector only for Outlook versions 14 to 17. AddinStartupComplete then
' attaches item and network events, fills the mode drop-down and restores the last mode. Quit runs
' TerminateAddIn, which undoes that work in reverse order. Handlers share objConnector,
' objFormsManager and objLogger, and they check the bolClosing and bolTerminating flags. A mode
' change always passes through ToggleMode into the connector, and Reflect_CurrentMode copies the
' connector's mode back to the drop-down and the sync buttons.
Imports System.Net.NetworkInformation
Imports AddinExpress.MSO
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

'''-----------------------------------------------------------------------------
'''<summary>
'''  Add-in Express outlook add-in module
'''</summary>
<System.Runtime.InteropServices.ProgId("Outlook_cRMConnector.AddinModule")> _
<System.Runtime.InteropServices.Guid("60D29BFC-539E-4AE1-90BF-D4FA755CA262")> _
Public Class AddinModule
	Inherits AddinExpress.MSO.ADXAddinModule

#Region " Add-in Express automatic code "

	''' <summary>
	''' 16-pixel images addressed by index, for example Image = 10 on AdxRibbonButton9 picks
	''' Options_16x16.png; inserting an image shifts every later index.
	''' </summary>
	Friend WithEvents ImageList_16 As System.Windows.Forms.ImageList
	''' <summary>
	''' Folder property pages, one per item kind: mail/post folders get page 1, while task,
	''' appointment and contact folders get pages 2 to 4.
	''' </summary>
	Friend WithEvents AdxOlFolderPage1 As AddinExpress.MSO.ADXOlFolderPage
	Friend WithEvents AdxOlFolderPage2 As AddinExpress.MSO.ADXOlFolderPage
	Friend WithEvents AdxOlFolderPage3 As AddinExpress.MSO.ADXOlFolderPage
	Friend WithEvents AdxOlFolderPage4 As AddinExpress.MSO.ADXOlFolderPage
	''' <summary>
	''' Source of the Outlook application events handled below: Quit, CommandBarsUpdate,
	''' InspectorActivate, ExplorerActivate and NamespaceOptionPagesAdd.
	''' </summary>
	Friend WithEvents adxOutlookEvents As AddinExpress.MSO.ADXOutlookAppEvents
	''' <summary>
	''' Registered for 32- or 64-bit Office in AddinInitialize; a failed registration is only
	''' logged.
	''' </summary>
	Friend WithEvents SecurityManager1 As AddinExpress.Outlook.SecurityManager
	''' <summary>
	''' Context menu for calendar, contact, task, mail and multi-item selections; it holds
	''' AdxRibbonButton1, whose caption and enabled state ExtendContextMenu rewrites on every folder
	''' change.
	''' </summary>
	Friend WithEvents AdxRibbonContextMenu1 As AddinExpress.MSO.ADXRibbonContextMenu
	Friend WithEvents AdxRibbonButton1 As AddinExpress.MSO.ADXRibbonButton
	''' <summary>
	''' Ctrl+F2 handler target; it runs the same DoDumpSync as the context menu button and is
	''' disabled when the Outlook version is unsupported.
	''' </summary>
	Friend WithEvents AdxKeyboardShortcut_Sync As AddinExpress.MSO.ADXKeyboardShortcut
	Friend WithEvents AdxRibbonTab1 As AddinExpress.MSO.ADXRibbonTab
	Friend WithEvents AdxRibbonGroup1 As AddinExpress.MSO.ADXRibbonGroup
	''' <summary>
	''' Mode selector whose items are rebuilt by Toolbar_LoadModes; items are matched by caption,
	''' not by position, because the set of items depends on AllowedModes.
	''' </summary>
	Friend WithEvents AdxRibbonDropDown1 As AddinExpress.MSO.ADXRibbonDropDown
	Friend WithEvents AdxRibbonButton3 As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents AdxRibbonButton4 As AddinExpress.MSO.ADXRibbonButton
	''' <summary>
	''' Buttons 3 to 6 are the mail, appointment, task and contact sync buttons; ExtendContextMenu
	''' shows only the one that matches the current folder's item type.
	''' </summary>
	Friend WithEvents AdxRibbonButton5 As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents AdxRibbonButton6 As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents AdxRibbonButton7 As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents AdxRibbonButton8 As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents AdxRibbonGroup2 As AddinExpress.MSO.ADXRibbonGroup
	Friend WithEvents AdxRibbonGroup3 As AddinExpress.MSO.ADXRibbonGroup
	''' <summary>
	''' Replaced with new instances every time Toolbar_LoadModes runs, so a reference held elsewhere
	''' can point to an item no longer in the drop-down.
	''' </summary>
	Friend WithEvents AdxRibbonItem1 As AddinExpress.MSO.ADXRibbonItem
	Friend WithEvents AdxRibbonItem2 As AddinExpress.MSO.ADXRibbonItem
	Friend WithEvents AdxRibbonItem3 As AddinExpress.MSO.ADXRibbonItem

	Private bolIsInitialized As Boolean = False
	''' <summary>
	''' Set False on a successful start and True at termination; CommandBarsUpdate stops touching
	''' the ribbon once it is True.
	''' </summary>
	Private bolClosing As Boolean = False
	''' <summary>
	''' Makes TerminateAddIn run its teardown only once, and makes the explorer, inspector, options
	''' and network handlers return early during shutdown.
	''' </summary>
	Private bolTerminating As Boolean = False
	''' <summary>
	''' Created in AddinStartupComplete and fed single items by the inspector and explorer handlers;
	''' TerminateAddIn calls RemoveConnection on it.
	''' </summary>
	Private objItemEvents As clsEvents_Item = Nothing
	''' <summary>
	''' Inclusive supported range, compared against Val(OutlookApp.Version): "16.0.4266" gives 16
	''' because Val stops at the second dot, and 16 is inside 14..17.
	''' </summary>
	Private intOLMinVersion As Integer = 14
	Private intOLMaxVersion As Integer = 17

	''' <summary>
	''' Default back colour; GetColorScheme overwrites it for each Office colour scheme, and the
	''' theme handler applies it to mail assignment form instances.
	''' </summary>
	Friend ThemeBackColor As Color = Color.LightSteelBlue

	''' <summary>
	''' Hosts the six form definitions below; every instance it would create first passes through
	''' ADXBeforeFormInstanceCreate, which may cancel it.
	''' </summary>
	Friend WithEvents AdxOlFormsManager1 As AddinExpress.OL.ADXOlFormsManager
	Friend WithEvents AdxOlFormsCollectionItem1 As AddinExpress.OL.ADXOlFormsCollectionItem
	''' <summary>
	''' Backstage command that opens the options dialog, inserted before the close-and-log-off
	''' command.
	''' </summary>
	Friend WithEvents AdxBackstageView1 As AddinExpress.MSO.ADXBackstageView
	Friend WithEvents AdxBackstageFastCommandButton1 As AddinExpress.MSO.ADXBackstageFastCommandButton
	Friend WithEvents AdxRibbonButton9 As AddinExpress.MSO.ADXRibbonButton
	''' <summary>
	''' 32-pixel images for the large ribbon buttons, for example index 2 SyncMail_32x32.png for the
	''' mail sync button and index 12 for the history button.
	''' </summary>
	Friend WithEvents ImageList_32 As System.Windows.Forms.ImageList
	''' <summary>
	''' Item 1 is the explorer-side mail assignment form; items 2 to 6 are inspector-side detail
	''' forms for mail, appointment, task, contact and report/post items.
	''' </summary>
	Friend WithEvents AdxOlFormsCollectionItem2 As AddinExpress.OL.ADXOlFormsCollectionItem
	Friend WithEvents AdxOlFormsCollectionItem3 As AddinExpress.OL.ADXOlFormsCollectionItem
	Friend WithEvents AdxOlFormsCollectionItem4 As AddinExpress.OL.ADXOlFormsCollectionItem
	Friend WithEvents AdxOlFormsCollectionItem5 As AddinExpress.OL.ADXOlFormsCollectionItem
	''' <summary>
	''' Runs CheckForUpdate with UserRequest = True, so a "no newer version" result is also reported
	''' to the user.
	''' </summary>
	Friend WithEvents AdxRibbonButton2 As AddinExpress.MSO.ADXRibbonButton
	Friend WithEvents AdxOlFormsCollectionItem6 As AddinExpress.OL.ADXOlFormsCollectionItem
	''' <summary>
	''' Opens the PDF manual from the documentation folder.
	''' </summary>
	Friend WithEvents AdxRibbonButton10 As AddinExpress.MSO.ADXRibbonButton
	''' <summary>
	''' Second tab, registered for a different ribbon set from tab 1; its only button reads the
	''' clicked ribbon's context as an Inspector.
	''' </summary>
	Friend WithEvents AdxRibbonTab2 As AddinExpress.MSO.ADXRibbonTab
	Friend WithEvents AdxRibbonGroup4 As AddinExpress.MSO.ADXRibbonGroup
	''' <summary>
	''' Opens the communication history for the mail shown in the current inspector.
	''' </summary>
	Friend WithEvents AdxRibbonButton11 As AddinExpress.MSO.ADXRibbonButton

	''' <summary>
	''' Container for the designer components and also for the drop-down items created at run time
	''' by Toolbar_LoadModes.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
		Me.adxOutlookEvents = New AddinExpress.MSO.ADXOutlookAppEvents(Me.components)
		Me.ImageList_16 = New System.Windows.Forms.ImageList(Me.components)
		Me.AdxOlFolderPage1 = New AddinExpress.MSO.ADXOlFolderPage(Me.components)
		Me.AdxOlFolderPage2 = New AddinExpress.MSO.ADXOlFolderPage(Me.components)
		Me.AdxOlFolderPage3 = New AddinExpress.MSO.ADXOlFolderPage(Me.components)
		Me.AdxOlFolderPage4 = New AddinExpress.MSO.ADXOlFolderPage(Me.components)
		Me.SecurityManager1 = New AddinExpress.Outlook.SecurityManager()
		Me.AdxRibbonContextMenu1 = New AddinExpress.MSO.ADXRibbonContextMenu(Me.components)
		Me.AdxRibbonButton1 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxKeyboardShortcut_Sync = New AddinExpress.MSO.ADXKeyboardShortcut(Me.components)
		Me.ImageList_32 = New System.Windows.Forms.ImageList(Me.components)
		Me.AdxRibbonTab1 = New AddinExpress.MSO.ADXRibbonTab(Me.components)
		Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
		Me.AdxRibbonDropDown1 = New AddinExpress.MSO.ADXRibbonDropDown(Me.components)
		Me.AdxRibbonButton9 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonGroup2 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
		Me.AdxRibbonButton3 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonButton4 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonButton5 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonButton6 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonGroup3 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
		Me.AdxRibbonButton7 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonButton2 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonButton8 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxRibbonButton10 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		Me.AdxOlFormsManager1 = New AddinExpress.OL.ADXOlFormsManager(Me.components)
		Me.AdxOlFormsCollectionItem1 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
		Me.AdxOlFormsCollectionItem2 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
		Me.AdxOlFormsCollectionItem3 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
		Me.AdxOlFormsCollectionItem4 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
		Me.AdxOlFormsCollectionItem5 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
		Me.AdxOlFormsCollectionItem6 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
		Me.AdxBackstageView1 = New AddinExpress.MSO.ADXBackstageView(Me.components)
		Me.AdxBackstageFastCommandButton1 = New AddinExpress.MSO.ADXBackstageFastCommandButton(Me.components)
		Me.AdxRibbonTab2 = New AddinExpress.MSO.ADXRibbonTab(Me.components)
		Me.AdxRibbonGroup4 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
		Me.AdxRibbonButton11 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
		'
		'ImageList_16
		'
		Me.ImageList_16.ImageStream = CType(resources.GetObject("ImageList_16.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList_16.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageList_16.Images.SetKeyName(0, "cRM.ico")
		Me.ImageList_16.Images.SetKeyName(1, "cRM_gray.ico")
		Me.ImageList_16.Images.SetKeyName(2, "SyncMail_16x16.png")
		Me.ImageList_16.Images.SetKeyName(3, "Sync_All.ico")
		Me.ImageList_16.Images.SetKeyName(4, "SyncAppt_16x16.png")
		Me.ImageList_16.Images.SetKeyName(5, "SyncTask_16x16.png")
		Me.ImageList_16.Images.SetKeyName(6, "SyncContact_16x16.png")
		Me.ImageList_16.Images.SetKeyName(7, "Close.ico")
		Me.ImageList_16.Images.SetKeyName(8, "DebLog_16x16.png")
		Me.ImageList_16.Images.SetKeyName(9, "Info_16x16.png")
		Me.ImageList_16.Images.SetKeyName(10, "Options_16x16.png")
		Me.ImageList_16.Images.SetKeyName(11, "Options2_16.ico")
		Me.ImageList_16.Images.SetKeyName(12, "Sync_Dump.ico")
		Me.ImageList_16.Images.SetKeyName(13, "SearchUpdate_16x16.png")
		Me.ImageList_16.Images.SetKeyName(14, "manual_16x16.png")
		'
		'AdxOlFolderPage1
		'
		Me.AdxOlFolderPage1.ItemTypes = CType((AddinExpress.MSO.ADXOlExplorerItemTypes.olMailItem Or AddinExpress.MSO.ADXOlExplorerItemTypes.olPostItem), AddinExpress.MSO.ADXOlExplorerItemTypes)
		Me.AdxOlFolderPage1.PageControl = Nothing
		Me.AdxOlFolderPage1.PageTitle = "cRM-Ablage"
		Me.AdxOlFolderPage1.PageType = "Outlook_cRMConnector.clsPropPage_Mails"
		'
		'AdxOlFolderPage2
		'
		Me.AdxOlFolderPage2.ItemTypes = AddinExpress.MSO.ADXOlExplorerItemTypes.olTaskItem
		Me.AdxOlFolderPage2.PageControl = Nothing
		Me.AdxOlFolderPage2.PageTitle = "cRM-Abgleich"
		Me.AdxOlFolderPage2.PageType = "Outlook_cRMConnector.clsPropPage_Tasks"
		'
		'AdxOlFolderPage3
		'
		Me.AdxOlFolderPage3.ItemTypes = AddinExpress.MSO.ADXOlExplorerItemTypes.olAppointmentItem
		Me.AdxOlFolderPage3.PageControl = Nothing
		Me.AdxOlFolderPage3.PageTitle = "cRM-Abgleich"
		Me.AdxOlFolderPage3.PageType = "Outlook_cRMConnector.clsPropPage_Appts"
		'
		'AdxOlFolderPage4
		'
		Me.AdxOlFolderPage4.ItemTypes = AddinExpress.MSO.ADXOlExplorerItemTypes.olContactItem
		Me.AdxOlFolderPage4.PageControl = Nothing
		Me.AdxOlFolderPage4.PageTitle = "cRM-Abgleich"
		Me.AdxOlFolderPage4.PageType = "Outlook_cRMConnector.clsPropPage_Contacts"
		'
		'AdxRibbonContextMenu1
		'
		Me.AdxRibbonContextMenu1.ContextMenuNames.AddRange(New String() {"Outlook.Explorer.ContextMenuCalendarItem", "Outlook.Explorer.ContextMenuContactItem", "Outlook.Explorer.ContextMenuTaskItem", "Outlook.Explorer.ContextMenuMailItem", "Outlook.Explorer.ContextMenuMultipleItems"})
		Me.AdxRibbonContextMenu1.Controls.Add(Me.AdxRibbonButton1)
		Me.AdxRibbonContextMenu1.Ribbons = CType(16810161L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonButton1
		'
		Me.AdxRibbonButton1.Caption = "Im cRM ablegen    Strg+F2"
		Me.AdxRibbonButton1.Id = "adxRibbonButton_176a7a332e644f4290d187b864758584"
		Me.AdxRibbonButton1.Image = 12
		Me.AdxRibbonButton1.ImageTransparentColor = System.Drawing.Color.White
		Me.AdxRibbonButton1.Ribbons = CType(16810161L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxKeyboardShortcut_Sync
		'
		Me.AdxKeyboardShortcut_Sync.ShortcutText = "Ctrl+F2"
		Me.AdxKeyboardShortcut_Sync.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook
		'
		'ImageList_32
		'
		Me.ImageList_32.ImageStream = CType(resources.GetObject("ImageList_32.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList_32.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageList_32.Images.SetKeyName(0, "cRM.ico")
		Me.ImageList_32.Images.SetKeyName(1, "cRM_gray.ico")
		Me.ImageList_32.Images.SetKeyName(2, "SyncMail_32x32.png")
		Me.ImageList_32.Images.SetKeyName(3, "SyncAppt_32x32.png")
		Me.ImageList_32.Images.SetKeyName(4, "SyncTask_32x32.png")
		Me.ImageList_32.Images.SetKeyName(5, "SyncContact_32x32.png")
		Me.ImageList_32.Images.SetKeyName(6, "Options_32x32.png")
		Me.ImageList_32.Images.SetKeyName(7, "DebLog_32x32.png")
		Me.ImageList_32.Images.SetKeyName(8, "Info_32x32.png")
		Me.ImageList_32.Images.SetKeyName(9, "Close.ico")
		Me.ImageList_32.Images.SetKeyName(10, "SearchUpdate_32x32.png")
		Me.ImageList_32.Images.SetKeyName(11, "manual_32x32.png")
		Me.ImageList_32.Images.SetKeyName(12, "KommHistory_32x32.png")
		'
		'AdxRibbonTab1
		'
		Me.AdxRibbonTab1.Caption = "cRM-Synchronisation"
		Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup1)
		Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup2)
		Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup3)
		Me.AdxRibbonTab1.Id = "adxRibbonTab_77a2173e92d94708a50f0e27fafad06a"
		Me.AdxRibbonTab1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonGroup1
		'
		Me.AdxRibbonGroup1.Caption = "Funktion"
		Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonDropDown1)
		Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton9)
		Me.AdxRibbonGroup1.Id = "adxRibbonGroup_86eb14b05b9a47f7820624d0093104f0"
		Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonGroup1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonDropDown1
		'
		Me.AdxRibbonDropDown1.Caption = "Betriebsart"
		Me.AdxRibbonDropDown1.Id = "adxRibbonDropDown_4b3aed782dc94859996c682307d7bde8"
		Me.AdxRibbonDropDown1.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonDropDown1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonDropDown1.ScreenTip = "Betriebsart des cRM Connectors Outlook"
		Me.AdxRibbonDropDown1.SelectedItemIndex = 0
		'
		'AdxRibbonButton9
		'
		Me.AdxRibbonButton9.Caption = "Einstellungen"
		Me.AdxRibbonButton9.Id = "adxRibbonButton_2663607071ea4afa926ada0e0698a870"
		Me.AdxRibbonButton9.Image = 10
		Me.AdxRibbonButton9.ImageList = Me.ImageList_16
		Me.AdxRibbonButton9.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton9.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton9.ScreenTip = "Alle Grundeinstellungen des cRM Connectors Outlook bearbeiten"
		'
		'AdxRibbonGroup2
		'
		Me.AdxRibbonGroup2.Caption = "Synchronisation"
		Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonButton3)
		Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonButton4)
		Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonButton5)
		Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonButton6)
		Me.AdxRibbonGroup2.Id = "adxRibbonGroup_b5951134c98648809ca6c4fa75e17210"
		Me.AdxRibbonGroup2.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonGroup2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonButton3
		'
		Me.AdxRibbonButton3.Caption = "Mail-Ablage"
		Me.AdxRibbonButton3.Id = "adxRibbonButton_c66a55d3581f4f02bd2c1ae6c0adbe1e"
		Me.AdxRibbonButton3.Image = 2
		Me.AdxRibbonButton3.ImageList = Me.ImageList_32
		Me.AdxRibbonButton3.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton3.ScreenTip = "Ausgewählte Mail(s) im cRM (erneut) ablegen"
		Me.AdxRibbonButton3.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonButton4
		'
		Me.AdxRibbonButton4.Caption = "Termin-Abgleich"
		Me.AdxRibbonButton4.Id = "adxRibbonButton_1b5cc4c5d9b249dca63220bda9453333"
		Me.AdxRibbonButton4.Image = 3
		Me.AdxRibbonButton4.ImageList = Me.ImageList_32
		Me.AdxRibbonButton4.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton4.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton4.ScreenTip = "Synchronisiert den/die ausgewählten Termin(e) mit dem cRM"
		Me.AdxRibbonButton4.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonButton5
		'
		Me.AdxRibbonButton5.Caption = "Aufgaben-Abgleich"
		Me.AdxRibbonButton5.Id = "adxRibbonButton_c7c4203e3141479bb0ae6ebeb2c016f8"
		Me.AdxRibbonButton5.Image = 4
		Me.AdxRibbonButton5.ImageList = Me.ImageList_32
		Me.AdxRibbonButton5.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton5.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton5.ScreenTip = "Synchronisiert die ausgewählte(n) Aufgabe(n) mit dem cRM"
		Me.AdxRibbonButton5.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonButton6
		'
		Me.AdxRibbonButton6.Caption = "Kontakt-Abgleich"
		Me.AdxRibbonButton6.Id = "adxRibbonButton_b4664f4613124c2d920bf3c766d276d7"
		Me.AdxRibbonButton6.Image = 5
		Me.AdxRibbonButton6.ImageList = Me.ImageList_32
		Me.AdxRibbonButton6.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton6.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton6.ScreenTip = "Synchronisiert den/die ausgewählten Kontakt(e) mit dem cRM"
		Me.AdxRibbonButton6.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonGroup3
		'
		Me.AdxRibbonGroup3.Caption = "Info"
		Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton7)
		Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton2)
		Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton8)
		Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton10)
		Me.AdxRibbonGroup3.Id = "adxRibbonGroup_7e6d38df56234ee88bd643d15df019c1"
		Me.AdxRibbonGroup3.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonGroup3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonButton7
		'
		Me.AdxRibbonButton7.Caption = "Ereignis-Protokoll"
		Me.AdxRibbonButton7.Id = "adxRibbonButton_8cd87dbaf7a744799e46d1c366c19373"
		Me.AdxRibbonButton7.Image = 7
		Me.AdxRibbonButton7.ImageList = Me.ImageList_32
		Me.AdxRibbonButton7.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton7.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton7.ScreenTip = "Zeigt das Ereignisprotokoll des cRM Connectors Outlook"
		Me.AdxRibbonButton7.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonButton2
		'
		Me.AdxRibbonButton2.Caption = "Updates Suchen"
		Me.AdxRibbonButton2.Id = "adxRibbonButton_3d84a18f0b794f8fad7e606cae2b881e"
		Me.AdxRibbonButton2.Image = 10
		Me.AdxRibbonButton2.ImageList = Me.ImageList_32
		Me.AdxRibbonButton2.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonButton2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton2.ScreenTip = "cRM Connector Outlook auf Updates überprüfen"
		Me.AdxRibbonButton2.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonButton8
		'
		Me.AdxRibbonButton8.Caption = "Info"
		Me.AdxRibbonButton8.Id = "adxRibbonButton_b8d8bedbdf844385b0a4a4d55f69ea5d"
		Me.AdxRibbonButton8.Image = 8
		Me.AdxRibbonButton8.ImageList = Me.ImageList_32
		Me.AdxRibbonButton8.ImageTransparentColor = System.Drawing.Color.LightGray
		Me.AdxRibbonButton8.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton8.ScreenTip = "Über den WELROTRA cRM Connector Outlook..."
		Me.AdxRibbonButton8.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxRibbonButton10
		'
		Me.AdxRibbonButton10.Caption = "Handbuch"
		Me.AdxRibbonButton10.Id = "adxRibbonButton_f626394addf547d6b1e387b83d4c6562"
		Me.AdxRibbonButton10.Image = 11
		Me.AdxRibbonButton10.ImageList = Me.ImageList_32
		Me.AdxRibbonButton10.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonButton10.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton10.ScreenTip = "Benutzerhandbuch (PDF)"
		Me.AdxRibbonButton10.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AdxOlFormsManager1
		'
		Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem1)
		Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem2)
		Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem3)
		Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem4)
		Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem5)
		Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem6)
		Me.AdxOlFormsManager1.SetOwner(Me)
		'
		'AdxOlFormsCollectionItem1
		'
		Me.AdxOlFormsCollectionItem1.AlwaysShowHeader = True
		Me.AdxOlFormsCollectionItem1.DefaultRegionState = CType(3, AddinExpress.OL.ADXRegionState)
		Me.AdxOlFormsCollectionItem1.ExplorerAllowedDropRegions = CType(131071, AddinExpress.OL.ADXOlExplorerAllowedDropRegions)
		Me.AdxOlFormsCollectionItem1.ExplorerItemTypes = CType((AddinExpress.OL.ADXOlExplorerItemTypes.olMailItem Or AddinExpress.OL.ADXOlExplorerItemTypes.olPostItem), AddinExpress.OL.ADXOlExplorerItemTypes)
		Me.AdxOlFormsCollectionItem1.ExplorerLayout = CType(2, AddinExpress.OL.ADXOlExplorerLayout)
		Me.AdxOlFormsCollectionItem1.ExplorerMessageClass = "IPM.Post"
		Me.AdxOlFormsCollectionItem1.FolderName = "*"
		Me.AdxOlFormsCollectionItem1.FormClassName = "Outlook_cRMConnector.ADXOlForm_MailAssignment"
		Me.AdxOlFormsCollectionItem1.IsDragDropAllowed = True
		'
		'AdxOlFormsCollectionItem2
		'
		Me.AdxOlFormsCollectionItem2.AlwaysShowHeader = True
		Me.AdxOlFormsCollectionItem2.FolderName = "*"
		Me.AdxOlFormsCollectionItem2.FormClassName = "Outlook_cRMConnector.ADXOlForm_MailDetails"
		Me.AdxOlFormsCollectionItem2.InspectorAllowedDropRegions = CType(31, AddinExpress.OL.ADXOlInspectorAllowedDropRegions)
		Me.AdxOlFormsCollectionItem2.InspectorItemTypes = CType(1536, AddinExpress.OL.ADXOlInspectorItemTypes)
		Me.AdxOlFormsCollectionItem2.InspectorLayout = CType(3, AddinExpress.OL.ADXOlInspectorLayout)
		Me.AdxOlFormsCollectionItem2.InspectorMessageClass = "IPM.Post"
		Me.AdxOlFormsCollectionItem2.IsDragDropAllowed = True
		'
		'AdxOlFormsCollectionItem3
		'
		Me.AdxOlFormsCollectionItem3.AlwaysShowHeader = True
		Me.AdxOlFormsCollectionItem3.FolderName = "*"
		Me.AdxOlFormsCollectionItem3.FormClassName = "Outlook_cRMConnector.ADXOlForm_ApptDetails"
		Me.AdxOlFormsCollectionItem3.InspectorAllowedDropRegions = CType(31, AddinExpress.OL.ADXOlInspectorAllowedDropRegions)
		Me.AdxOlFormsCollectionItem3.InspectorItemTypes = CType(2, AddinExpress.OL.ADXOlInspectorItemTypes)
		Me.AdxOlFormsCollectionItem3.InspectorLayout = CType(3, AddinExpress.OL.ADXOlInspectorLayout)
		Me.AdxOlFormsCollectionItem3.InspectorMessageClass = "IPM.Appointment"
		Me.AdxOlFormsCollectionItem3.IsDragDropAllowed = True
		'
		'AdxOlFormsCollectionItem4
		'
		Me.AdxOlFormsCollectionItem4.AlwaysShowHeader = True
		Me.AdxOlFormsCollectionItem4.FolderName = "*"
		Me.AdxOlFormsCollectionItem4.FormClassName = "Outlook_cRMConnector.ADXOlForm_TaskDetails"
		Me.AdxOlFormsCollectionItem4.InspectorAllowedDropRegions = CType(31, AddinExpress.OL.ADXOlInspectorAllowedDropRegions)
		Me.AdxOlFormsCollectionItem4.InspectorItemTypes = CType(2048, AddinExpress.OL.ADXOlInspectorItemTypes)
		Me.AdxOlFormsCollectionItem4.InspectorLayout = CType(3, AddinExpress.OL.ADXOlInspectorLayout)
		Me.AdxOlFormsCollectionItem4.InspectorMessageClass = "IPM.Task"
		Me.AdxOlFormsCollectionItem4.IsDragDropAllowed = True
		'
		'AdxOlFormsCollectionItem5
		'
		Me.AdxOlFormsCollectionItem5.AlwaysShowHeader = True
		Me.AdxOlFormsCollectionItem5.FolderName = "*"
		Me.AdxOlFormsCollectionItem5.FormClassName = "Outlook_cRMConnector.ADXOlForm_ContactDetails"
		Me.AdxOlFormsCollectionItem5.InspectorAllowedDropRegions = CType(31, AddinExpress.OL.ADXOlInspectorAllowedDropRegions)
		Me.AdxOlFormsCollectionItem5.InspectorItemTypes = CType(128, AddinExpress.OL.ADXOlInspectorItemTypes)
		Me.AdxOlFormsCollectionItem5.InspectorLayout = CType(3, AddinExpress.OL.ADXOlInspectorLayout)
		Me.AdxOlFormsCollectionItem5.InspectorMessageClass = "IPM.Contact"
		Me.AdxOlFormsCollectionItem5.IsDragDropAllowed = True
		'
		'AdxOlFormsCollectionItem6
		'
		Me.AdxOlFormsCollectionItem6.AlwaysShowHeader = True
		Me.AdxOlFormsCollectionItem6.FolderName = "*"
		Me.AdxOlFormsCollectionItem6.FormClassName = "Outlook_cRMConnector.ADXOlForm_ReportDetails"
		Me.AdxOlFormsCollectionItem6.InspectorAllowedDropRegions = CType(31, AddinExpress.OL.ADXOlInspectorAllowedDropRegions)
		Me.AdxOlFormsCollectionItem6.InspectorItemTypes = CType(193660, AddinExpress.OL.ADXOlInspectorItemTypes)
		Me.AdxOlFormsCollectionItem6.InspectorLayout = CType(3, AddinExpress.OL.ADXOlInspectorLayout)
		Me.AdxOlFormsCollectionItem6.IsDragDropAllowed = True
		'
		'AdxBackstageView1
		'
		Me.AdxBackstageView1.Controls.Add(Me.AdxBackstageFastCommandButton1)
		Me.AdxBackstageView1.Id = "adxBackstageView_e28ae224fe9142b985983edc20f611f2"
		Me.AdxBackstageView1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxBackstageFastCommandButton1
		'
		Me.AdxBackstageFastCommandButton1.Caption = "cRM Connector Outlook"
		Me.AdxBackstageFastCommandButton1.Id = "adxBackstageFastCommandButton_618fe5c211064286b9b1331c81da7e81"
		Me.AdxBackstageFastCommandButton1.Image = 0
		Me.AdxBackstageFastCommandButton1.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxBackstageFastCommandButton1.InsertBeforeIdMso = "FileCloseAndLogOff"
		Me.AdxBackstageFastCommandButton1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonTab2
		'
		Me.AdxRibbonTab2.Caption = "cRM-Synchronisation"
		Me.AdxRibbonTab2.Controls.Add(Me.AdxRibbonGroup4)
		Me.AdxRibbonTab2.Id = "adxRibbonTab_e620d4e9c0b4432097c877e7b117c77d"
		Me.AdxRibbonTab2.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonGroup4
		'
		Me.AdxRibbonGroup4.Caption = "Kommunikation"
		Me.AdxRibbonGroup4.Controls.Add(Me.AdxRibbonButton11)
		Me.AdxRibbonGroup4.Id = "adxRibbonGroup_9051f92089b743b486e1eee7ac651300"
		Me.AdxRibbonGroup4.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonGroup4.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
		'
		'AdxRibbonButton11
		'
		Me.AdxRibbonButton11.Caption = "Historie zeigen"
		Me.AdxRibbonButton11.Description = "Verknüpfte Dateien aus der Kommmunikationshistorie eines Mail-Beteiligten anzeig" & _
	"en"
		Me.AdxRibbonButton11.Id = "adxRibbonButton_89cc4919a25f474fab2e437b9790590b"
		Me.AdxRibbonButton11.Image = 12
		Me.AdxRibbonButton11.ImageList = Me.ImageList_32
		Me.AdxRibbonButton11.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.AdxRibbonButton11.Ribbons = CType(2L, AddinExpress.MSO.ADXRibbons)
		Me.AdxRibbonButton11.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
		'
		'AddinModule
		'
		Me.AddinName = "cRM Connector Outlook"
		Me.Description = "WELROTRA cRM Connector Outlook"
		Me.FolderPages.Add(Me.AdxOlFolderPage1)
		Me.FolderPages.Add(Me.AdxOlFolderPage2)
		Me.FolderPages.Add(Me.AdxOlFolderPage3)
		Me.FolderPages.Add(Me.AdxOlFolderPage4)
		Me.HandleShortcuts = True
		Me.Images = Me.ImageList_16
		Me.PageTitle = "WELROTRA cRM Connector Outlook"
		Me.RegisterForAllUsers = True
		Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook

	End Sub

	''' <summary>
	''' Add-in Express asks for the container; it is created on demand so a non-null container
	''' exists even if InitializeComponent has not run yet.
	''' </summary>
	Public Overrides Function GetContainer() As System.ComponentModel.IContainer

		If Me.components Is Nothing Then
			Me.components = New System.ComponentModel.Container()
		End If

		GetContainer = Me.components
	End Function

	''' <summary>
	''' Called during COM registration of the assembly; the framework writes the Office add-in
	''' registration for this type.
	''' </summary>
	<System.Runtime.InteropServices.ComRegisterFunction()> _
	Public Shared Sub AddinRegister(ByVal t As Type)
		AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
	End Sub

	''' <summary>
	''' Counterpart to AddinRegister, called when the assembly is unregistered from COM.
	''' </summary>
	<System.Runtime.InteropServices.ComUnregisterFunction()> _
	Public Shared Sub AddinUnregister(ByVal t As Type)
		AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
	End Sub

	Public Overrides Sub UninstallControls()
		MyBase.UninstallControls()
	End Sub

#End Region

	''' <summary>
	''' The language-change subscription is added after InitializeComponent because Language_Changed
	''' writes to controls that InitializeComponent creates.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Add-in Express add-in template loader
		InitializeComponent()

		AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed

		'Add your own initialization code after the InitializeComponent() call

	End Sub

	''' <summary>
	''' Initializes all stuff
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="e">EventArgs</param>
	Private Sub AddinModule_AddinInitialize(sender As System.Object, e As System.EventArgs) Handles Me.AddinInitialize

		' Publishes this instance for shared code; TerminateAddIn sets it back to Nothing.
		objOLAddinModule = Me

		' The full range is checked here; outside it no connector or forms manager is created, and
		' the UI entry points are hidden or disabled in the Else branch.
		If Val(OutlookApp.Version) >= intOLMinVersion AndAlso _
		   Val(OutlookApp.Version) <= intOLMaxVersion Then

			bolClosing = False
			objFormsManager = New clsFormsManager()

			'----------------------------------------------------------------------------------------------------------
			'System language
			SetCulture(SystemLanguage)

			'Pre-register the SecurityManager
			Try

				' The SecurityManager server is registered for the bitness of the running Office;
				' a failure is logged and start-up continues without it.
				If OfficeBitness = 64 Then
					AddinExpress.Outlook.SecurityManager.SecManRegisterServer64()
				Else
					AddinExpress.Outlook.SecurityManager.SecManRegisterServer()
				End If

			Catch ex As Exception
				objLogger.Write(ex, "Failed to register SecurityManager.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

			'Create connector object
			Try
				' The profile name is stored before clsConnector is constructed, so it is already
				' set during construction.
				strUserSubst = Modules.Owner.OutlookProfileName
				objLogger.Write("Loading cRM connector " & App_Version() & "...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
												System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				objConnector = New clsConnector

				' Ready decides the start-up path: when it is False, AddinStartupComplete later
				' shows the failure message instead of loading the modes.
				If objConnector.Ready Then

					' - Connector object is initialized -------------------------------------------------------------
					objLogger.Write("Checking network availability...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
												System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
					' Records the initial network state; later changes reach
					' NetworkAvailabilityChanged, which stores them in the same setting before
					' calling Toggle_Network.
					objConnector.Settings.NetworkAvailable = System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()

				Else
					objLogger.Write("Failed to initialize connector object", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
												System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				End If

			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

		Else
			' Unsupported version: every entry point is switched off, so none of the click
			' handlers, which assume a connector, can be reached.
			AdxRibbonTab1.Visible = False
			AdxRibbonTab2.Visible = False
			AdxBackstageView1.Enabled = False
			AdxRibbonContextMenu1.Enabled = False
			AdxKeyboardShortcut_Sync.Enabled = False
			modStandard.objLogger.Write("Die Outlook-Version " & OutlookApp.Version & " wird nicht unterstützt", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End If

	End Sub

	''' <summary>
	''' Initializes and starts connector object after all controls and add-ins have been initialized
	''' </summary>
	''' <param name="Sender">Sender</param>
	''' <param name="e">EventArgs</param>
	Private Sub AddinModule_AddinStartupComplete(Sender As Object, e As System.EventArgs) Handles Me.AddinStartupComplete

		' Only the lower bound is tested here, so for a version above intOLMaxVersion start-up
		' continues with objConnector still Nothing and ends in the failure message below.
		If Val(OutlookApp.Version) < intOLMinVersion Then Return

		objLogger.Write("cRM connector loaded", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

		Try
			' Item events exist from here on; the explorer and inspector handlers call ConnectTo
			' on this object.
			objItemEvents = New clsEvents_Item(Me)

			objLogger.Write("Connecting network availability event", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			' Attached only after start-up, and removed again in TerminateAddIn before the
			' connector is disposed.
			AddHandler System.Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged, AddressOf NetworkAvailabilityChanged

			objLogger.Write("Connecting connector mode change event", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			' Stores a delegate to AllowedModes_Changed in a shared variable so other code can
			' trigger a mode reload; TerminateAddIn clears it.
			AllowedModes_EventAddress = AddressOf AllowedModes_Changed

			If Not objConnector Is Nothing AndAlso _
			   objConnector.Ready Then

				' - Connector object is initialized -------------------------------------------------------------

				'Set up command toolbar
				objLogger.Write("Initializing toolbar...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				' Must run before ToggleMode, because ModeEnumToModeComboIndex looks up the
				' drop-down item by caption and finds nothing in an empty list.
				Toolbar_LoadModes()

				objLogger.Write("Restoring last work mode...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				' Restores the stored mode through the normal ToggleMode path, so the ShowOptions
				' check and the toolbar update also apply at start-up.
				ToggleMode(objConnector.Settings.LastMode)

				'Set look & feel setting
				AddinModule_OfficeColorSchemeChanged(Me.OutlookApp, MyBase.OfficeColorScheme)

				'Check for update
				CheckForUpdate()

			Else
				objLogger.Write("Failed to initialize the connector object - cRM synchronisation not available!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				' Shown system-modal, because without a ready connector none of the sync functions
				' work for this session.
				MyMsgBox(GetCultureString("000028"), _
					 vbCritical Or vbSystemModal, _
					 GetCultureString("000027"))
			End If

		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

	End Sub

	''' <summary>
	''' Decides whether a form may be created for the current item or folder
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="args">Event arguments</param>
	Private Sub AdxOlFormsManager1_ADXBeforeFormInstanceCreate(ByVal sender As Object, ByVal args As AddinExpress.OL.BeforeFormInstanceCreateEventArgs) Handles AdxOlFormsManager1.ADXBeforeFormInstanceCreate

		'Allow form creation
		Dim bolAllow As Boolean = False
		' bolAllow starts False and any exception is swallowed, so a form is created only when a
		' check below explicitly succeeds; args.Cancel is the inverse.
		Try
			Dim myCurrentFolder As Outlook.MAPIFolder = TryCast(args.FolderObj, Outlook.MAPIFolder)

			' No form of any kind is created while the connector is missing or inactive.
			If Not objConnector Is Nothing AndAlso objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then

				Dim myInspector As Outlook.Inspector = TryCast(args.InspectorObj, Outlook.Inspector)

				' Inspector case: the form's class name is mapped to a comma list of eligible
				' lower-case TypeName values, and the current item's type is looked up in that
				' list.
				If Not myInspector Is Nothing AndAlso Not myInspector.CurrentItem Is Nothing Then

					' - Inspector is open and an item is displayed ------------------------------------------------------------------------------------------------

					Dim strEligible As String = String.Empty
					Dim strCurrentItemClass As String = String.Empty

					' Forms not listed here, such as the explorer-side mail assignment form, keep
					' an empty list, and an empty string never contains the item type, so they are
					' refused inside an inspector.
					Select Case args.Item.FormClassName
						Case "Outlook_cRMConnector.ADXOlForm_TaskDetails"
							strEligible = "taskitem"
						Case "Outlook_cRMConnector.ADXOlForm_ApptDetails"
							strEligible = "appointmentitem"
						Case "Outlook_cRMConnector.ADXOlForm_ContactDetails"
							strEligible = "contactitem"
						Case "Outlook_cRMConnector.ADXOlForm_MailDetails"
							strEligible = "mailitem"
						Case "Outlook_cRMConnector.ADXOlForm_ReportDetails"

							' Report forms always accept report and post items; the two settings
							' can widen this, and the check below keeps "taskrequestitem" from
							' being added twice when both settings are on.
							strEligible = "reportitem,postitem"
							If objConnector.Settings.DumpMeetingItems Then strEligible &= ",meetingitem,taskrequestitem"
							If objConnector.Settings.DumpTaskRequestItems AndAlso Not strEligible.Contains("taskrequestitem") Then strEligible &= ",taskrequestitem"
					End Select

					Dim objTestItem As Object = myInspector.CurrentItem
					' Example: an inspector showing a MailItem gives "mailitem", which is found in
					' the list built for ADXOlForm_MailDetails but not in "reportitem,postitem".
					strCurrentItemClass = TypeName(objTestItem).ToLower

					' - Get current item's parent folder ----------------------------------------------------------------------------------------------------------

					Do
						' Walks up Parent until a MAPIFolder is found; a non-folder parent
						' continues the walk, and Nothing or a COM error stops it, leaving the
						' folder from the event arguments.
						Try
							objTestItem = objTestItem.Parent
							If objTestItem Is Nothing Then Exit Do
							If TypeOf objTestItem Is Outlook.MAPIFolder Then myCurrentFolder = DirectCast(objTestItem, Outlook.MAPIFolder) Else Continue Do
							Exit Do
						Catch
							Exit Do
						End Try
					Loop

					' - Allow form ? ------------------------------------------------------------------------------------------------------------------------------

					If Not myCurrentFolder Is Nothing Then
						' Without a folder from either the arguments or the parent walk, the form
						' stays refused even if the item type matches.
						bolAllow = strEligible.Contains(strCurrentItemClass)
					End If

				ElseIf Not myCurrentFolder Is Nothing AndAlso myCurrentFolder.Items.Count > 0 Then

					' - No inspector is open ----------------------------------------------------------------------------------------------------------------------

					bolAllow = IsFolderSynced(myCurrentFolder.EntryID, "")

				End If

				' Drops the local COM references before the handler returns.
				myInspector = Nothing

			End If

			myCurrentFolder = Nothing

		Catch
		End Try

		' Setting Cancel to True stops the forms manager from creating this form instance.
		args.Cancel = Not bolAllow

	End Sub

	''' <summary>
	''' Handles connector fatal error events
	''' </summary>
	''' <param name="e">Error event arguments</param>
	Private Sub AddinModule_OnError(e As AddinExpress.MSO.ADXErrorEventArgs) Handles Me.OnError

		' The inner exception text is appended only when an inner exception exists and its message
		' is not empty.
		objLogger.Write(e.ADXError.Message & If(Not e.ADXError.InnerException Is Nothing AndAlso e.ADXError.InnerException.Message.Length > 0, ", Inner Exception: " & e.ADXError.InnerException.Message, ""), UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
									System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

	End Sub

	''' <summary>
	''' Terminates the add-in at the quit event
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="e">EventArgs</param>
	Private Sub adxOutlookEvents_Quit(sender As System.Object, e As System.EventArgs) Handles adxOutlookEvents.Quit

		' Guards the teardown for unsupported versions, where start-up created neither the
		' connector nor the forms manager.
		If Val(OutlookApp.Version) < intOLMinVersion Then Return

		Call TerminateAddIn()

	End Sub

	''' <summary>
	''' Terminates the add-in
	''' </summary>
	Private Sub TerminateAddIn()

		' Logged on every call, including repeated ones that the guard below turns into no-ops.
		objLogger.Write("Terminating cRM connector add-in", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		' Both flags are set first, so event handlers that fire during the teardown return early
		' instead of using objects being released.
		If Not bolTerminating Then

			bolClosing = True
			bolTerminating = True

			objLogger.Write("Disconnecting event handlers", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			' Event sources are detached before the connector is deactivated and disposed, so no
			' item or network event reaches a connector being torn down.
			If Not objItemEvents Is Nothing Then objItemEvents.RemoveConnection()
			RemoveHandler System.Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged, AddressOf NetworkAvailabilityChanged
			AllowedModes_EventAddress = Nothing

			Try
				objLogger.Write("Releasing mail assignment panel...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				' Only the shared reference is cleared here; the form instance itself belongs to
				' the forms manager.
				If Not objFormMailAssignment Is Nothing Then objFormMailAssignment = Nothing

			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

			Try
				objLogger.Write("Releasing forms manager...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				If Not objFormsManager Is Nothing Then objFormsManager = Nothing

			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

			Try
				objLogger.Write("Releasing connector object...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				' An active connector is switched to InActive before Dispose; NoModeSaving is
				' raised only on this shutdown path, right before that switch.
				If Not objConnector Is Nothing Then
					If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
						objLogger.Write("Deactivating connector object...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
						NoModeSaving = True
						objConnector.SetMode(clsConnector.ConnectorMode.InActive)
					End If
					objLogger.Write("Disposing connector object...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
					objConnector.Dispose()
					objConnector = Nothing
				End If

			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

			Try
				objLogger.Write("Disposing application", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				' App_Dispose runs after the connector is gone, and objOLAddinModule is cleared
				' last so shared code can reach this module until then.
				App_Dispose()
				objOLAddinModule = Nothing
			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			Finally
				' In Finally, so a collection is forced and the final log line is written even
				' when App_Dispose throws.
				System.GC.Collect()
				objLogger.Write("Outlook-Connector beendet.", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELINFO, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

		End If
	End Sub

	Public ReadOnly Property OutlookApp() As Outlook._Application
		Get
			Try
				' Casts the framework's host object; on failure the error is logged and Nothing is
				' returned to the caller.
				Return DirectCast(Me.HostApplication, Outlook._Application)
			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				Return Nothing
			End Try
		End Get
	End Property

	''' <summary>
	''' Gets the bitness of the current Oulook instance
	''' </summary>
	''' <value>32 or 64</value>
	Public ReadOnly Property OfficeBitness() As Integer
		Get
			' Cached across calls: an Integer initialised to Nothing is 0, so the registry is read
			' only until a bitness has been stored.
			Static intBitness As Integer = Nothing

			If intBitness = Nothing Then

				Dim intOfficeVersion As Integer = Val(OutlookApp.Version)

				' Versions above 13 read the value from the registry; 13 and below are always
				' treated as 32-bit.
				If intOfficeVersion > 13 Then

					'Office 2010+
					Dim objReg As Microsoft.Win32.RegistryKey
					Dim strBitness As String = String.Empty

					Try

						'Check if we can find "Bitness" directly under the Outlook key
						objReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\" & intOfficeVersion.ToString & ".0\Outlook")
						If Not objReg Is Nothing Then strBitness = objReg.GetValue("Bitness", "")

						If strBitness = "" Then
							'Check the install root
							objReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\" & intOfficeVersion.ToString & ".0\Outlook\InstallRoot")
							If Not objReg Is Nothing Then strBitness = objReg.GetValue("Bitness", "")
						End If

					Catch ex As Exception
						objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
					End Try

					' Only the exact text "x64" gives 64; a missing key, an empty value or a
					' registry error all give 32.
					intBitness = IIf(strBitness = "x64", 64, 32)

				Else

					'Office 2007-
					intBitness = 32

				End If

			End If

			' The property only ever returns 32 or 64.
			Return IIf(intBitness = 64, 64, 32)
		End Get
	End Property

	''' <summary>
	''' Also called directly from AddinStartupComplete, because this event fires only when the
	''' scheme changes after Outlook has started.
	''' </summary>
	Private Sub AddinModule_OfficeColorSchemeChanged(ByVal sender As System.Object, ByVal theme As AddinExpress.MSO.OfficeColorScheme) Handles Me.OfficeColorSchemeChanged
		If Val(OutlookApp.Version) < intOLMinVersion Then Return
		' GetColorScheme also sets ThemeBackColor as a side effect, so it has to run before the
		' loop below applies that colour.
		Dim stlStyle As String = GetColorScheme()
		' An empty result, meaning the style file is missing, leaves the current Infragistics
		' style in place.
		If stlStyle.Length > 0 Then Infragistics.Win.AppStyling.StyleManager.Load(stlStyle)
		' Only instances of the mail assignment form (collection item 1) are recoloured; the
		' inspector detail forms are not changed here.
		For i = 0 To AdxOlFormsCollectionItem1.FormInstanceCount - 1
			CType(AdxOlFormsCollectionItem1.FormInstances(i), System.Windows.Forms.Form).BackColor = ThemeBackColor
		Next
	End Sub

	''' <summary>
	''' Loads the Infragistics style settings
	''' according to the current color scheme
	''' </summary>
	Public Function GetColorScheme() As String
		Dim strResult As String = String.Empty
		' Style files are looked up in the shared Styles folder, with a separator appended so the
		' file name can be concatenated directly.
		Dim strFolder As String = App_CommonPath(AppDataPath.Styles) & IO.Path.DirectorySeparatorChar
		If strFolder.Length = 0 Then Return strResult
		If Val(OutlookApp.Version) >= intOLMinVersion Then

			' For supported versions, the white and both gray schemes reuse the Silver style file
			' and differ only in ThemeBackColor; unknown values fall back to Silver with the
			' system control colour.
			Select Case MyBase.OfficeColorScheme
				Case 3  ' Black
					strResult = strFolder & "Office2010Black.isl"
					ThemeBackColor = Color.FromArgb(235, 235, 235)
				Case 1  ' Blue
					strResult = strFolder & "Office2010Blue.isl"
					ThemeBackColor = Color.FromArgb(213, 228, 242)
				Case 2 ' Silver
					strResult = strFolder & "Office2010Silver.isl"
					ThemeBackColor = Color.FromArgb(238, 238, 244)
				Case 7  ' Office 2013 - White
					strResult = strFolder & "Office2010Silver.isl"
					ThemeBackColor = Color.FromArgb(255, 255, 255)
				Case 4  ' Office 2013 - Dark Gray
					strResult = strFolder & "Office2010Silver.isl"
					ThemeBackColor = Color.FromArgb(241, 241, 241)
				Case 6  ' Office 2013 - Light Gray
					strResult = strFolder & "Office2010Silver.isl"
					ThemeBackColor = Color.FromArgb(222, 222, 222)
				Case Else
					strResult = strFolder & "Office2010Silver.isl"
					ThemeBackColor = Color.FromKnownColor(KnownColor.Control)
			End Select

		Else

			' Branch for versions below intOLMinVersion, which uses the 2007 style files and only
			' the black, blue and silver cases.
			Select Case MyBase.OfficeColorScheme
				Case 3  ' Black
					strResult = strFolder & "Office2007Black.isl"
					ThemeBackColor = Color.FromArgb(235, 235, 235)
				Case 1  ' Blue
					strResult = strFolder & "Office2007Blue.isl"
					ThemeBackColor = Color.FromArgb(213, 228, 242)
				Case 2 ' Silver
					strResult = strFolder & "Office2007Silver.isl"
					ThemeBackColor = Color.FromArgb(238, 238, 244)
				Case Else
					strResult = strFolder & "Office2007Silver.isl"
					ThemeBackColor = Color.FromKnownColor(KnownColor.Control)
			End Select

		End If

		' ThemeBackColor keeps the value set above even when the file is missing and an empty path
		' is returned.
		If Not My.Computer.FileSystem.FileExists(strResult) Then strResult = ""
		Return strResult
	End Function

	''' <summary>
	''' Refreshes the context menu and the sync buttons when the current folder has changed
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="e">EventArgs</param>
	Private Sub adxOutlookEvents_CommandBarsUpdate(sender As Object, e As System.EventArgs) Handles adxOutlookEvents.CommandBarsUpdate

		' Remembers the last folder so ExtendContextMenu runs once per folder switch, not on every
		' CommandBarsUpdate, which Outlook raises often.
		Static strLastFolderId As String = String.Empty

		' Skipped while closing and when there is no active explorer or folder, for example when
		' only an inspector window is open.
		If Val(OutlookApp.Version) >= intOLMinVersion AndAlso _
		   Not bolClosing AndAlso _
		   Not OutlookApp.ActiveExplorer Is Nothing AndAlso _
		   Not OutlookApp.ActiveExplorer.CurrentFolder Is Nothing Then

			Try
				' Example: switching from Inbox to Calendar changes the EntryID, so the menu and
				' buttons are rebuilt for appointment items; clicking inside the same folder does
				' nothing.
				If OutlookApp.ActiveExplorer.CurrentFolder.EntryID.ToString <> strLastFolderId Then
					strLastFolderId = OutlookApp.ActiveExplorer.CurrentFolder.EntryID.ToString
					ExtendContextMenu(Me, OutlookApp.ActiveExplorer.CommandBars, OutlookApp.ActiveExplorer.CurrentFolder.DefaultItemType)
				End If
			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			End Try

		End If

	End Sub

	''' <summary>
	''' Extend the ItemContextMenu of the Outlook UI interface
	''' </summary>
	''' <param name="sender">MAPIFolder when called from an AddinExpress event handler</param>
	''' <param name="OLCommandBars">CommmandBars collection of the Outlook object model</param>
	''' <param name="ItemType">ItemType of the respective folder</param>
	Private Sub ExtendContextMenu(ByVal [Sender] As Object, ByVal OLCommandBars As Office.CommandBars, ByVal ItemType As Outlook.OlItemType)

		Dim strDumpMenuName As String = ""
		Dim strDumpItemTypeName As String = ""
		Dim bolDomInternal As Boolean = False

		' Maps the folder's item type to a localized menu caption and to the type name understood
		' by DumpCmd_Enabled; any other item type leaves both empty.
		Select Case ItemType

			Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
				strDumpMenuName = GetCultureString("000024") 'Muss mit dem Menu-Text der Mail-Ablage übereinstimmen
				strDumpItemTypeName = "Mail"

			Case Outlook.OlItemType.olAppointmentItem
				strDumpMenuName = GetCultureString("000025") 'Muss mit dem Menu-Text der Termin-Synchronisation übereinstimmen
				strDumpItemTypeName = "Appointment"

			Case Outlook.OlItemType.olTaskItem
				strDumpMenuName = GetCultureString("000025") 'Muss mit dem Menu-Text der Aufgaben-Synchronisation übereinstimmen
				strDumpItemTypeName = "Task"

			Case Outlook.OlItemType.olContactItem
				strDumpMenuName = GetCultureString("000025") 'Muss mit dem Menu-Text der Kontake-Synchronisation übereinstimmen
				strDumpItemTypeName = "Contact"
		End Select

		'Get dump button state
		bolDomInternal = DumpCmd_Enabled(strDumpItemTypeName)

		' Exactly one of the four sync buttons is visible for the listed types; for other types
		' the buttons keep the visibility from the previous folder.
		Select Case ItemType
			Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
				AdxRibbonButton3.Visible = True
				AdxRibbonButton4.Visible = False
				AdxRibbonButton5.Visible = False
				AdxRibbonButton6.Visible = False
				AdxRibbonButton3.Enabled = bolDomInternal

			Case Outlook.OlItemType.olAppointmentItem
				AdxRibbonButton3.Visible = False
				AdxRibbonButton4.Visible = True
				AdxRibbonButton5.Visible = False
				AdxRibbonButton6.Visible = False
				AdxRibbonButton4.Enabled = bolDomInternal

			Case Outlook.OlItemType.olTaskItem
				AdxRibbonButton3.Visible = False
				AdxRibbonButton4.Visible = False
				AdxRibbonButton5.Visible = True
				AdxRibbonButton6.Visible = False
				AdxRibbonButton5.Enabled = bolDomInternal

			Case Outlook.OlItemType.olContactItem
				AdxRibbonButton3.Visible = False
				AdxRibbonButton4.Visible = False
				AdxRibbonButton5.Visible = False
				AdxRibbonButton6.Visible = True
				AdxRibbonButton6.Enabled = bolDomInternal
		End Select

		'Set context menu item
		With AdxRibbonButton1
			' For an unmatched folder type the caption becomes empty, because strDumpMenuName was
			' never set.
			.Caption = strDumpMenuName
			.Enabled = bolDomInternal
		End With

	End Sub

	''' <summary>
	''' Event handler activated when an inspector window has been opened
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="inspector">The inspector object</param>
	''' <param name="folderName">Name of the folder that holds the inspected item</param>
	''' <remarks></remarks>
	Private Sub adxOutlookEvents_InspectorActivate(sender As Object, inspector As Object, folderName As String) Handles adxOutlookEvents.InspectorActivate

		' Once termination has started, inspector activations are ignored.
		If Val(OutlookApp.Version) < intOLMinVersion OrElse bolTerminating Then Return

		' Pending dialogs take priority: they are shown and the item is not connected during this
		' activation.
		If objFormsManager.HasPendingDialogs Then
			objFormsManager.ShowPendingDialogs()
			Return
		End If

		'Connect items to the item events object
		Try

			Dim myInspector As Outlook.Inspector = TryCast(inspector, Outlook.Inspector)
			If Not myInspector Is Nothing Then
				Dim myItem As Object = myInspector.CurrentItem
				If Not myItem Is Nothing Then

					' Compares numeric class values as text; for example an appointment's Class
					' gives "26", the same as Val(OlObjectClass.olAppointment).ToString.
					Dim strItemType As String = myItem.Class.ToString
					If strItemType = Val(Outlook.OlObjectClass.olAppointment).ToString OrElse
					   strItemType = Val(Outlook.OlObjectClass.olTask).ToString OrElse
					   strItemType = Val(Outlook.OlObjectClass.olContact).ToString Then

						' Only appointments, tasks and contacts are hooked; mails opened in an
						' inspector are not connected to the item events.
						objItemEvents.ConnectTo(myItem, True)
					End If
				End If
			End If

		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

	End Sub

	''' <summary>
	''' Event activated whenever a new object in explorer has been selected
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="explorer">The ext. explorer object</param>
	Private Sub adxOutlookEvents_ExplorerActivate(sender As Object, explorer As Object) Handles adxOutlookEvents.ExplorerActivate

		If Val(OutlookApp.Version) < intOLMinVersion OrElse bolTerminating Then Return

		If objFormsManager.HasPendingDialogs Then
			objFormsManager.ShowPendingDialogs()
			Return
		End If

		' Keeps the EntryID of the last connected item so that reselecting the same item does not
		' connect it again.
		Static strLastItemId As String = String.Empty

		'Connect to the events of the selected item
		Try
			Dim myExplorer As Outlook.Explorer = TryCast(explorer, Outlook.Explorer)
			If Not myExplorer Is Nothing Then
				Dim mySelection As Outlook.Selection = myExplorer.Selection
				' Multiple or empty selections are ignored; only a single selected item is
				' connected.
				If Not mySelection Is Nothing AndAlso _
				   mySelection.Count = 1 Then
					Dim myItem As Object = mySelection.Item(1)
					If Not myItem Is Nothing Then

						Dim strItemType As String = myItem.Class.ToString
						If strItemType = Val(Outlook.OlObjectClass.olAppointment).ToString OrElse
						   strItemType = Val(Outlook.OlObjectClass.olTask).ToString OrElse
						   strItemType = Val(Outlook.OlObjectClass.olContact).ToString Then

							' Unlike the inspector path, an item whose EntryID equals the last one
							' is skipped, which is also the case when the item was first hooked
							' from an inspector.
							If myItem.EntryID.ToString <> strLastItemId Then
								strLastItemId = myItem.EntryID.ToString
								objItemEvents.ConnectTo(myItem, True)
							End If
						End If
					End If
				End If
			End If
		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

	End Sub

	''' <summary>
	''' Adds all settings for this add-in into the namespace pages list
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="optionPages">Options page collection</param>
	''' <param name="folder">MAPI folder object to which the pages of the folder collection belongs to</param>
	Private Sub adxOutlookEvents_NamespaceOptionPagesAdd(sender As Object, optionPages As Object, folder As Object) Handles adxOutlookEvents.NamespaceOptionPagesAdd

		If Val(OutlookApp.Version) < intOLMinVersion OrElse bolTerminating Then Return

		'At this point we reach the file|tools|options menu action and we cannot determine which folder has been right-clicked
		'So lets gather the folder properties and store them for use when adding any additional settings pages.

		objLogger.Write("Caching current folder properties...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
									System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		' Implicit conversion of the folder argument; a non-folder object would throw here and end
		' the handler.
		Dim objParent As Outlook.MAPIFolder = folder
		OptPageCurrFolder_Name = objParent.Name
		OptPageCurrFolder_StoreID = objParent.StoreID
		OptPageCurrFolder_EntryID = objParent.EntryID
		' These shared values are read later by the option pages that get added, so they must be
		' written before those pages are built.
		OptPageCurrFolder_Path = GetFolderPath(objParent)

	End Sub

	''' <summary>
	''' After the allowed modes change, the drop-down is rebuilt and the connector is switched to
	''' InActive, because the previous mode may no longer be offered.
	''' </summary>
	Private Sub AllowedModes_Changed()

		Try
			'Refresh mode info for the toolbar
			Call Toolbar_LoadModes()

			'Set mode back to inactive
			Call ToggleMode(clsConnector.ConnectorMode.InActive)

		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

	End Sub

	''' <summary>
	''' Callback when the language has been changed
	''' </summary>
	Private Sub Language_Changed()
		' A non-zero length counts as True, so an empty language name leaves every caption
		' unchanged.
		If ActiveLanguage.Length Then
			'This will reflect the new language state to the toolbar and also
			'changes the Outlook context menu
			Call Toolbar_LoadModes()

			'ADX settings
			AddinName = GetCultureString("001086")
			Me.Description = "WELROTRA " & GetCultureString("001086")
			Me.PageTitle = "WELROTRA " & GetCultureString("001086")

			'Ribbon elements
			Me.AdxRibbonTab1.Caption = GetCultureString("000000")

			Me.AdxRibbonGroup1.Caption = GetCultureString("000001")
			Me.AdxRibbonGroup2.Caption = GetCultureString("000002")
			Me.AdxRibbonGroup3.Caption = GetCultureString("000003")

			With Me.AdxRibbonDropDown1
				.Caption = GetCultureString("000004")
				.ScreenTip = GetCultureString("000005")
			End With

			With Me.AdxRibbonButton9
				.Caption = GetCultureString("000006")
				.ScreenTip = GetCultureString("000007")
			End With

			With Me.AdxRibbonButton3
				.Caption = GetCultureString("000008")
				.ScreenTip = GetCultureString("000009")
			End With

			With Me.AdxRibbonButton4
				.Caption = GetCultureString("000010")
				.ScreenTip = GetCultureString("000011")
			End With

			With Me.AdxRibbonButton5
				.Caption = GetCultureString("000012")
				.ScreenTip = GetCultureString("000013")
			End With

			With Me.AdxRibbonButton6
				.Caption = GetCultureString("000014")
				.ScreenTip = GetCultureString("000015")
			End With

			With Me.AdxRibbonButton7
				.Caption = GetCultureString("000016")
				.ScreenTip = GetCultureString("000017")
			End With

			With Me.AdxRibbonButton2
				.Caption = GetCultureString("000018")
				.ScreenTip = GetCultureString("000019")
			End With

			With Me.AdxRibbonButton8
				.Caption = GetCultureString("000020")
				.ScreenTip = GetCultureString("000021")
			End With

			With Me.AdxRibbonButton10
				.Caption = GetCultureString("000022")
				.ScreenTip = GetCultureString("000023")
			End With

			Me.AdxRibbonTab2.Caption = GetCultureString("000000")
			Me.AdxRibbonGroup4.Caption = GetCultureString("000584")
			With Me.AdxRibbonButton11
				.Caption = GetCultureString("000585")
				.ScreenTip = GetCultureString("000586")
			End With

			With Me.AdxRibbonButton1
				' Resets the context menu caption to the mail text; ExtendContextMenu replaces it
				' again on the next folder switch.
				.Caption = GetCultureString("000024")
			End With

			'Folder pages
			Me.AdxOlFolderPage1.PageTitle = GetCultureString("000331")
			' Task, appointment and contact pages share one title key, matching their shared title
			' in InitializeComponent.
			Me.AdxOlFolderPage2.PageTitle = GetCultureString("000332")
			Me.AdxOlFolderPage3.PageTitle = GetCultureString("000332")
			Me.AdxOlFolderPage4.PageTitle = GetCultureString("000332")

		End If

	End Sub

	''' <summary>
	''' Checks if dump/sync commands are enabled
	''' </summary>
	''' <param name="DumpType">Item based dump type</param>
	''' <returns>Boolean, command enabled or disabled</returns>
	Private Function DumpCmd_Enabled(ByVal DumpType As String) As Boolean

		' Stays False when the connector is inactive, when the type name is unknown, or when the
		' folder's default item type does not match the requested type.
		Dim bolIsDomAndInternal As Boolean = False

		If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then

			Dim objFolder As Outlook.MAPIFolder

			' Both the EntryID and the folder path are passed, so IsFolderSynced can match the
			' folder either way; an empty folder never enables the button.
			Dim strFolderPath As String = GetFolderPath(OutlookApp.ActiveExplorer.CurrentFolder)

			objFolder = OutlookApp.ActiveExplorer.CurrentFolder

			Select Case DumpType
				Case "Mail"

					'Mail dump is currently possible for Mail folders
					Select Case objFolder.DefaultItemType

						' Example: "Mail" on a folder holding post items is accepted; "Mail" on a
						' calendar folder is only logged and returns False.
						Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem

							bolIsDomAndInternal = IsFolderSynced(objFolder.EntryID.ToString, strFolderPath) AndAlso objFolder.Items.Count > 0

						Case Else

							objLogger.Write("Mail dump button not active because default item type for current folder not recognized", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
										System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

					End Select

				Case "Contact"

					'Contact dump is currently possible for Contact folders

					If objFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
						bolIsDomAndInternal = IsFolderSynced(objFolder.EntryID.ToString, strFolderPath) AndAlso objFolder.Items.Count > 0
					End If

				Case "Appointment"

					'Appointment synchronisation is currently possible for calendar folders

					If objFolder.DefaultItemType = Outlook.OlItemType.olAppointmentItem Then
						bolIsDomAndInternal = IsFolderSynced(objFolder.EntryID.ToString, strFolderPath) AndAlso objFolder.Items.Count > 0
					End If

				Case "Task"

					' Task folders follow the same rule: matching item type, synced folder and at
					' least one item.
					If objFolder.DefaultItemType = Outlook.OlItemType.olTaskItem Then
						bolIsDomAndInternal = IsFolderSynced(objFolder.EntryID.ToString, strFolderPath) AndAlso objFolder.Items.Count > 0
					End If

			End Select

			objFolder = Nothing

		End If

		Return bolIsDomAndInternal

	End Function

	''' <summary>
	''' Handles the network availability state change event
	''' </summary>
	''' <param name="sender">Sender</param>
	''' <param name="e">Network availability event args</param>
	Private Sub NetworkAvailabilityChanged(sender As Object, e As System.Net.NetworkInformation.NetworkAvailabilityEventArgs)
		' NetworkChange raises this event on a background thread, not on the Outlook UI thread. It
		' can still arrive until TerminateAddIn removes the handler, or after a failed start.
		If Val(OutlookApp.Version) < intOLMinVersion OrElse bolTerminating OrElse objConnector Is Nothing OrElse Not objConnector.Ready Then Return
		' Stored before the hand-off, so Toggle_Network reads the new state when it runs on the UI
		' thread.
		objConnector.Settings.NetworkAvailable = e.IsAvailable
		' The mode switch, its question and the ribbon run on the UI thread.
		objFormsManager.RunOnUIThread(Sub() If Not bolTerminating Then Toggle_Network())
	End Sub

	''' <summary>
	''' Handle toolbar mode change
	''' </summary>
	Private Sub AdxRibbonDropDown1_OnAction(sender As Object, Control As IRibbonControl, selectedId As String, selectedIndex As Integer) Handles AdxRibbonDropDown1.OnAction
		If Val(OutlookApp.Version) < intOLMinVersion Then Return
		Try
			' The caption of the chosen item, not its index, selects the mode, since the order
			' depends on AllowedModes (InActive, then Network, then Local, with missing ones left
			' out); errors are swallowed.
			ToggleMode(ModeComboIndexToModeEnum(TryCast(AdxRibbonDropDown1.Items.Item(selectedIndex), ADXRibbonItem).Caption))
		Catch
		End Try
	End Sub

	''' <summary>
	''' Both this context menu button and the Ctrl+F2 shortcut run DoDumpSync.
	''' </summary>
	Private Sub AdxRibbonButton1_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton1.OnClick
		DoDumpSync()
	End Sub

	Private Sub AdxKeyboardShortcut_Sync_Click(ByVal sender As Object) Handles AdxKeyboardShortcut_Sync.Action
		DoDumpSync()
	End Sub

	''' <summary>
	''' Calls the matching button handler directly with a null control; each handler checks the
	''' connector mode again before it starts the sync. Other folder types do nothing.
	''' </summary>
	Private Sub DoDumpSync()

		If objConnector.CurrentMode = clsConnector.ConnectorMode.InActive Then Return

		objLogger.Write("Starting dump/sync by user request...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
									System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

		Select Case OutlookApp.ActiveExplorer.CurrentFolder.DefaultItemType
			Case Outlook.OlItemType.olMailItem, Outlook.OlItemType.olPostItem
				AdxRibbonButton3_OnClick(AdxRibbonButton3, Nothing, True)
			Case Outlook.OlItemType.olAppointmentItem
				AdxRibbonButton4_OnClick(AdxRibbonButton4, Nothing, True)
			Case Outlook.OlItemType.olTaskItem
				AdxRibbonButton5_OnClick(AdxRibbonButton5, Nothing, True)
			Case Outlook.OlItemType.olContactItem
				AdxRibbonButton6_OnClick(AdxRibbonButton6, Nothing, True)
		End Select

	End Sub

	''' <summary>
	''' Mail dump
	''' </summary>
	Private Sub AdxRibbonButton3_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton3.OnClick
		' Does nothing while inactive; the connector decides what is filed.
		If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
			objLogger.Write("Starting mail dump by user request...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			objConnector.MailDeposition()
		End If
	End Sub

	''' <summary>
	''' Appointment sync is started only while the connector is active.
	''' </summary>
	Private Sub AdxRibbonButton4_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton4.OnClick
		If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
			objLogger.Write("Starting appointment sync by user request...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			objConnector.Sync_Appts()
		End If
	End Sub

	''' <summary>
	''' Task sync is started only while the connector is active.
	''' </summary>
	Private Sub AdxRibbonButton5_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton5.OnClick
		If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
			objLogger.Write("Starting task sync by user request...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			objConnector.Sync_Tasks()
		End If
	End Sub

	''' <summary>
	''' Contact sync is started only while the connector is active.
	''' </summary>
	Private Sub AdxRibbonButton6_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton6.OnClick
		If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
			objLogger.Write("Starting contact sync by user request...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELNOTE, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			objConnector.Sync_Contacts()
		End If
	End Sub

	Private Sub AdxRibbonButton7_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton7.OnClick
		' Key/value pairs describing the current mode are passed to the log viewer; in local or
		' network mode the matching SQL server and database settings are added.
		Dim objList As New List(Of KeyValuePair(Of String, String))
		With objList
			Select Case objConnector.CurrentMode
				Case clsConnector.ConnectorMode.InActive
					.Add(New KeyValuePair(Of String, String)("Aktueller Modus", "inaktiv"))
				Case clsConnector.ConnectorMode.Local
					.Add(New KeyValuePair(Of String, String)("Aktueller Modus", "lokal"))
					.Add(New KeyValuePair(Of String, String)("SQL-Server", objConnector.Settings.SQL_LocalServer))
					.Add(New KeyValuePair(Of String, String)("Datenbank", objConnector.Settings.SQL_LocalDb))
				Case clsConnector.ConnectorMode.Network
					.Add(New KeyValuePair(Of String, String)("Aktueller Modus", "Netzwerk"))
					.Add(New KeyValuePair(Of String, String)("SQL-Server", objConnector.Settings.SQL_NetServer))
					.Add(New KeyValuePair(Of String, String)("Datenbank", objConnector.Settings.SQL_NetDb))
			End Select
		End With
		objLogger.Show(objList, False, Nothing)
	End Sub

	''' <summary>
	''' The backstage command and AdxRibbonButton9 both open the same options dialog.
	''' </summary>
	Private Sub AdxBackstageFastCommandButton1_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl) Handles AdxBackstageFastCommandButton1.OnClick
		Call ShowOptionsDialog()
	End Sub

	Private Sub AdxRibbonButton9_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton9.OnClick
		Call ShowOptionsDialog()
	End Sub

	''' <summary>
	''' Shows the settings dialog
	''' </summary>
	Public Sub ShowOptionsDialog()
		' A new options form is created on each call and handed to the forms manager.
		objFormsManager.ShowForm(New frmOptions, True)
	End Sub

	''' <summary>
	''' Passes True so that "no update" and read failures are reported to the user.
	''' </summary>
	Private Sub AdxRibbonButton2_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton2.OnClick
		Call CheckForUpdate(True)
	End Sub

	Private Sub AdxRibbonButton8_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton8.OnClick

		Dim objAbout As New frmAboutBox

		' License and version text is filled in only when the connector and its license object
		' exist; otherwise the about box shows only the web address.
		If Not objConnector Is Nothing AndAlso _
		   Not objConnector.objLic Is Nothing Then

			Dim strLicInfo As String = GetCultureString("000033") & vbNewLine
			With objConnector.objLic
				If .IsValid Then

					If .ValidUntil.HasValue Then
						' An expiry year of 2100 or later is handled like a missing expiry date:
						' both take text key 000037 and no date is shown.
						If .ValidUntil.Value.Year < 2100 Then
							strLicInfo &= GetCultureString("000034") & " " & .MainVersion.ToString & ".x" & vbNewLine
							strLicInfo &= GetCultureString("000035") & " " & .ValidUntil.Value.ToString(GetCultureString("000036")) & vbNewLine
						Else
							strLicInfo &= GetCultureString("000037") & " " & .MainVersion.ToString & ".x" & vbNewLine
						End If
					Else
						strLicInfo &= GetCultureString("000037") & " " & .MainVersion.ToString & ".x" & vbNewLine
					End If

					strLicInfo &= GetCultureString("000038") & " " & .ConcurrentUsers.ToString & vbNewLine

				' An exceeded license shows the major version and its date placed into the @date
				' slot of the localized text; any other invalid state gets a single fixed text.
				ElseIf .IsExceeded Then
					strLicInfo &= GetCultureString("000039") & " " & .MainVersion.ToString & ".x" & vbNewLine
					strLicInfo &= GetCultureString("000040").Replace("@date", .ValidUntil.Value.ToString(GetCultureString("000036"))) & vbNewLine
				Else
					strLicInfo &= GetCultureString("000042")
				End If
			End With
			objAbout.LicenseInfo = strLicInfo

			' The displayed version (major.minor.build) is skipped on one fixed computer name
			' only.
			If My.Computer.Name.ToUpper <> ("BUILD-SRV") Then
				With My.Application.Info.Version
					objAbout.DisplayVersion = .Major.ToString & "." & .Minor.ToString & "." & .Build.ToString
				End With
			End If
		End If

		' The address ends with the application's major version, the same way CheckForUpdate
		' builds its download folder.
		objAbout.DisplayWebSite = "http://www.software-vendor.example/download/olc" & My.Application.Info.Version.Major.ToString

		objFormsManager.ShowForm(objAbout, False)

	End Sub

	Private Sub AdxRibbonButton10_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton10.OnClick

		' An empty documentation path means nothing is launched and no message is shown.
		Dim strDocumentationPath As String = App_CommonPath(AppDataPath.Documentation)
		Dim objStartInfo As New ProcessStartInfo

		If strDocumentationPath.Length > 0 Then
			objStartInfo.WorkingDirectory = strDocumentationPath
			' The PDF name comes from a culture string, so each language can point to its own
			' manual file.
			objStartInfo.FileName = My.Computer.FileSystem.CombinePath(strDocumentationPath, GetCultureString("000041") & ".pdf")
			objStartInfo.Arguments = ""
			objStartInfo.WindowStyle = ProcessWindowStyle.Normal
			Try
				Process.Start(objStartInfo)
			Catch ex As Exception
				objLogger.Write(ex, "Failed to launch " & GetCultureString("000041") & ".pdf.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				MyMsgBox(GetCultureString("000043"), vbExclamation, GetCultureString("000022"))
			End Try
		End If

	End Sub

	Private Sub AdxRibbonButton11_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton11.OnClick
		Try
			' The ribbon context is expected to be an Inspector; anything that is not an inspector
			' showing a MailItem gets message 001078.
			Dim objInspector As Outlook.Inspector = TryCast(control.Context, Outlook.Inspector)
			If Not objInspector Is Nothing AndAlso _
			   Not objInspector.CurrentItem Is Nothing AndAlso _
			   TypeName(objInspector.CurrentItem).ToLower = "mailitem" Then
				Dim objMail As Outlook.MailItem = TryCast(objInspector.CurrentItem, Outlook.MailItem)
				If Not objMail Is Nothing Then
					' The history form receives the mail through its objMail field and is shown
					' through the forms manager.
					Dim objJournal As New frmJournal With {.objMail = objMail}
					objFormsManager.ShowForm(objJournal, False)
				Else
					MyMsgBox(GetCultureString("001079"), vbExclamation, GetCultureString("001075"))
				End If
			Else
				MyMsgBox(GetCultureString("001078"), vbExclamation, GetCultureString("001075"))
			End If
		Catch
		End Try
	End Sub

	''' <summary>
	''' Toggles to the selected mode in the toolbar
	''' </summary>
	''' <param name="NewMode">ConnectorMode enum</param>
	''' <remarks></remarks>
	Private Sub ToggleMode(ByVal NewMode As clsConnector.ConnectorMode)

		' Without a connector, the drop-down is set to InActive and the sync buttons are disabled
		' (the else branch).
		If Not objConnector Is Nothing Then

			With objConnector

				' While ShowOptions is set, the requested mode is ignored: the toolbar shows the
				' current mode, the info text is shown, and then the options dialog opens.
				If objConnector.Settings.ShowOptions Then

					' - Show options dialog --------------------------------------------------------------

					Dim strMsg As String = objConnector.Settings.ShowInfotext & vbLf
					If strMsg Is Nothing Then strMsg = ""

					Reflect_CurrentMode()
					Call MyMsgBox(strMsg, _
							 vbCritical Or vbQuestion Or vbSystemModal, _
							 My.Application.Info.ProductName)

					Call ShowOptionsDialog()

				ElseIf Not .CurrentMode = NewMode Then

					' - Set the selected mode ------------------------------------------------------------

					Try
						.SetMode(NewMode)

					Catch ex As Exception
						objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
					End Try

				Else

					' - Reflect toolbar with current mode ------------------------------------------------

					Call Reflect_CurrentMode()
				End If

			End With

		Else

			'------------------------------------------------------------------------------------------------------------
			' Connector object not initialized
			'------------------------------------------------------------------------------------------------------------

			Call ModeEnumToModeComboIndex(clsConnector.ConnectorMode.InActive)
			Call Toolbar_ToggleState(False)
			objLogger.Write("Connector object not initialized", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
				System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End If
	End Sub

	''' <summary>
	''' Public so that other code can refresh the drop-down, the sync buttons and the mail
	''' assignment panel after the connector's mode has changed.
	''' </summary>
	Public Sub Reflect_CurrentMode()

		Call ModeEnumToModeComboIndex(objConnector.CurrentMode)
		Call Toolbar_ToggleState(objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive)

		' The mail assignment panel is disabled while inactive and enabled in every other mode.
		If Not objFormMailAssignment Is Nothing Then
			If objConnector.CurrentMode = clsConnector.ConnectorMode.InActive Then
				objFormMailAssignment.Enabled = False
			Else
				objFormMailAssignment.Enabled = True
			End If
		End If

	End Sub

	''' <summary>
	''' Toggles the mode combo box index to the respective ConnectorMode enum
	''' </summary>
	''' <param name="Mode">Mode name (language based)</param>
	''' <returns>ConnectorMode enum</returns>
	''' <remarks></remarks>
	Private Function ModeComboIndexToModeEnum(ByVal Mode As String) As clsConnector.ConnectorMode

		' Anything other than the local or network caption, including the InActive caption, maps
		' to InActive.
		Dim intMode As clsConnector.ConnectorMode = clsConnector.ConnectorMode.InActive

		Try
			' Compared case-insensitively; for example a caption equal to culture string 000045 in
			' different case still gives Network.
			Select Case Mode.ToLower
				Case GetCultureString("000044").ToLower
					intMode = clsConnector.ConnectorMode.Local
				Case GetCultureString("000045").ToLower
					intMode = clsConnector.ConnectorMode.Network
			End Select
		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

		Return intMode

	End Function

	''' <summary>
	''' Toggles the ConnectorMode enum value to the respective mode combo index
	''' </summary>
	''' <param name="Mode">Connector mode enum</param>
	Private Sub ModeEnumToModeComboIndex(ByVal Mode As clsConnector.ConnectorMode)

		Dim intIndex As Integer
		Dim strMode As String = String.Empty

		Try

			Select Case Mode
				Case clsConnector.ConnectorMode.InActive
					strMode = GetCultureString("000046").ToLower
				Case clsConnector.ConnectorMode.Local
					strMode = GetCultureString("000044").ToLower
				Case clsConnector.ConnectorMode.Network
					strMode = GetCultureString("000045").ToLower
			End Select

			' A mode outside the three cases leaves strMode empty and the selection unchanged.
			If strMode.Length > 0 Then

				With AdxRibbonDropDown1

					' The first item whose lower-cased caption matches is selected; when none
					' matches, SelectedItemIndex keeps its old value. A failing item is logged and
					' the search goes on.
					For intIndex = 0 To .Items.Count - 1
						Dim boolIsEq As Boolean = False
						Try
							If TryCast(.Items.Item(intIndex), ADXRibbonItem).Caption.ToLower = strMode Then
								.SelectedItemIndex = intIndex
								boolIsEq = True
							End If
							If boolIsEq Then Exit For
						Catch ex As Exception
							objLogger.Write(ex, "Error at index " & intIndex.ToString, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
						End Try
					Next

				End With

			End If

		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

	End Sub

	''' <summary>
	''' Loads the allowed work modes into the mode drop-down of the toolbar
	''' </summary>
	Public Sub Toolbar_LoadModes()

		Try

			'Delete the dropdown items
			With AdxRibbonDropDown1
				' Cleared and rebuilt on every call, including language changes and AllowedModes
				' changes.
				.Items.Clear()
			End With

			'Add InActive state mode
			AdxRibbonItem1 = New AddinExpress.MSO.ADXRibbonItem(Me.components)

			With AdxRibbonItem1
				.Caption = GetCultureString("000046")
				.Id = "adxRibbonItem_7b5b3f47ede84fa4aa87ae7badf11898"
				.ImageTransparentColor = System.Drawing.Color.Transparent
			End With
			' Each item gets a fixed Id, so the ribbon sees the same control Ids after each
			' rebuild.
			AdxRibbonDropDown1.Items.Add(AdxRibbonItem1)

			'Network mode allowed ?
			If objConnector.Settings.AllowedModes = clsConnector.ConnectorModes.Both Or _
			   objConnector.Settings.AllowedModes = clsConnector.ConnectorModes.NetworkOnly Then

				AdxRibbonItem2 = New AddinExpress.MSO.ADXRibbonItem(Me.components)

				With AdxRibbonItem2
					.Caption = GetCultureString("000045")
					.Id = "adxRibbonItem_cf67a83d8d8242548a69650cdb85c5ba"
					.ImageTransparentColor = System.Drawing.Color.Transparent
				End With
				AdxRibbonDropDown1.Items.Add(AdxRibbonItem2)

			End If

			'Local mode allowed ?
			If objConnector.Settings.AllowedModes = clsConnector.ConnectorModes.Both Or _
			   objConnector.Settings.AllowedModes = clsConnector.ConnectorModes.LocalOnly Then

				AdxRibbonItem3 = New AddinExpress.MSO.ADXRibbonItem(Me.components)

				With AdxRibbonItem3
					.Caption = GetCultureString("000044")
					.Id = "adxRibbonItem_7f603ac004f04fe0b7b43aa981e63a11"
					.ImageTransparentColor = System.Drawing.Color.Transparent
				End With
				AdxRibbonDropDown1.Items.Add(AdxRibbonItem3)

			End If

		Catch
		End Try

	End Sub

	''' <summary>
	''' Toggles the toolbar button state
	''' </summary>
	''' <param name="Active">Boolean</param>
	Private Sub Toolbar_ToggleState(ByVal Active As Boolean)

		' Errors from any DumpCmd_Enabled call end up here and are logged, leaving the remaining
		' buttons unchanged.
		Try

			'Dump commands
			With AdxRibbonButton3
				' IIf evaluates both branches, so DumpCmd_Enabled runs even when Active is False;
				' its result is then discarded.
				.Enabled = IIf(Active, DumpCmd_Enabled("Mail"), False)
			End With

			With AdxRibbonButton4
				.Enabled = IIf(Active, DumpCmd_Enabled("Appointment"), False)
			End With

			With AdxRibbonButton5
				.Enabled = IIf(Active, DumpCmd_Enabled("Task"), False)
			End With

			With AdxRibbonButton6
				.Enabled = IIf(Active, DumpCmd_Enabled("Contact"), False)
			End With

		Catch ex As Exception
			objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try

	End Sub

	''' <summary>
	''' Toggles from network or local version
	''' </summary>
	''' <remarks></remarks>
	Private Sub Toggle_Network()

		' Runs on the UI thread through RunOnUIThread from the network handler, because it may
		' show message boxes and change the ribbon.
		Dim boolToggle As Boolean = False

		'Connector object available ?
		With objConnector

			' With LocalOnly there is no network mode to switch to or away from, so network
			' changes are ignored.
			If .Settings.AllowedModes = clsConnector.ConnectorModes.LocalOnly Then Exit Sub

			' Network came back and the connector is not in network mode: with Mode_AutoSwitch it
			' switches without asking, otherwise only after the user answers Yes.
			If .Settings.NetworkAvailable Then

				'Network available
				If .CurrentMode <> clsConnector.ConnectorMode.Network Then

					'Current mode is local -> toggle to network|offer to toggle:
					If .Settings.Mode_AutoSwitch Then
						'No dialog -> switch automatically
						boolToggle = True
					Else
						'Show dialog box to toggle modes
						boolToggle = (MyMsgBox(GetCultureString("000047"), _
							vbQuestion Or vbSystemModal Or vbYesNo, _
							GetCultureString("000027")) = DialogResult.Yes)
					End If

					If boolToggle Then ToggleMode(clsConnector.ConnectorMode.Network)
				End If

			Else

				' Network lost while in network mode: the connector ends up Local or InActive,
				' depending on the settings and the user's answer; in other modes a lost network
				' changes nothing.
				If .CurrentMode = clsConnector.ConnectorMode.Network Then

					If .Settings.AllowedModes = False Then
						'Network down
						'Current mode is network and network down -> switch to local|offer to toggle:

						If .Settings.Mode_AutoSwitch Then
							'No dialog -> switch automatically
							boolToggle = True
						Else
							'Show dialog box to toggle modes
							boolToggle = (MyMsgBox(GetCultureString("000048"), _
								vbQuestion Or vbSystemModal Or vbYesNo, _
								GetCultureString("000027")) = DialogResult.Yes)
						End If

						' Declining the switch to local does not keep network mode; the connector
						' goes InActive.
						If boolToggle Then
							ToggleMode(clsConnector.ConnectorMode.Local)
						Else
							ToggleMode(clsConnector.ConnectorMode.InActive)
						End If
					Else
						ToggleMode(clsConnector.ConnectorMode.InActive)
					End If

				End If
			End If

		End With

	End Sub

	''' <summary>
	''' Started silently at start-up and with UserRequest = True from the update button; without a
	''' user request only a newer version produces a message.
	''' </summary>
	Private Sub CheckForUpdate(Optional ByVal UserRequest As Boolean = False)
		'Zugriff auf Update-Ordner im Web
		Dim strWebFolder As String = "http://www.software-vendor.example/download/olc" & My.Application.Info.Version.Major.ToString
		Dim strVersion As String = String.Empty
		Try
			' The version text is read from the web folder of the current major version; network
			' errors are logged and leave strVersion empty, which skips the rest.
			Using objResponse As System.Net.WebResponse = System.Net.WebRequest.Create(strWebFolder & "\currentversion.txt").GetResponse,
				  objReader As New System.IO.StreamReader(objResponse.GetResponseStream)
				strVersion = objReader.ReadToEnd.Trim
			End Using
		Catch ex As Exception
			objLogger.Write(ex, "Failed to request current version number from product website.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
		End Try
		If strVersion.Length > 0 Then
			Dim intMajor As Integer = 0
			Dim intMinor As Integer = 0
			Dim intBuild As Integer = 0
			' Each dot-separated part is parsed on its own, and a part that is missing or not a
			' number stays 0, so "5.2" reads as 5.2.0.
			Dim strParts() As String = strVersion.Split(New Char() {"."c})
			If strParts.Length > 0 Then
				Try
					intMajor = Integer.Parse(strParts(0))
				Catch ex As Exception
					objLogger.Write(ex, "Failed to read major version number.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				End Try
			End If
			If strParts.Length > 1 Then
				Try
					intMinor = Integer.Parse(strParts(1))
				Catch ex As Exception
					objLogger.Write(ex, "Failed to read minor version number.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				End Try
			End If
			If strParts.Length > 2 Then
				Try
					intBuild = Integer.Parse(strParts(2))
				Catch ex As Exception
					objLogger.Write(ex, "Failed to read build number.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				End Try
			End If
			' 0.0.0 counts as unreadable, whether the text was empty of numbers or only zeros.
			If intMajor = 0 AndAlso intMinor = 0 AndAlso intBuild = 0 Then
				objLogger.Write("Failed to read current version number: " & strVersion, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				If UserRequest Then MyMsgBox(GetCultureString("001132"), vbExclamation, GetCultureString("001131"))
			Else
				Dim boolStartDownload As Boolean = False
				' A newer major version only produces an information message; no download is
				' offered for it.
				If intMajor > My.Application.Info.Version.Major Then
					MyMsgBox(GetCultureString("001133").Replace("@majorversion", intMajor.ToString), vbInformation, GetCultureString("001131"))
				ElseIf intMajor = My.Application.Info.Version.Major Then
					' Example: running 5.1.30 and reading "5.2.0" or "5.1.31" offers the download;
					' reading "5.1.30" reports "no update" only when the user asked.
					If intMinor > My.Application.Info.Version.Minor OrElse _
					   (intMinor = My.Application.Info.Version.Minor AndAlso intBuild > My.Application.Info.Version.Build) Then
						If MyMsgBox(GetCultureString("001134").Replace("@newversion", strVersion), vbQuestion Or vbYesNo, GetCultureString("001131")) = DialogResult.Yes Then
							boolStartDownload = True
						End If
					Else
						If UserRequest Then
							MyMsgBox(GetCultureString("001135"), vbInformation, GetCultureString("001131"))
						End If
					End If
				Else
					' A lower major version than the running one is logged as an error and
					' reported only when the user asked.
					objLogger.Write("Got old version number from product website: " & strVersion, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVELERROR, _
											System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
					If UserRequest Then MyMsgBox(GetCultureString("001132"), vbExclamation, GetCultureString("001131"))
				End If
				If boolStartDownload Then
					Try
						' The web folder is opened with the system's default handler; a failure is
						' logged and shown in a system-modal message.
						Process.Start(strWebFolder)
					Catch ex As Exception
						objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
						MyMsgBox(GetCultureString("001136"), vbCritical Or vbSystemModal, GetCultureString("001137"))
					End Try
				End If
			End If

		End If

	End Sub

End Class
