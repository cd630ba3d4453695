Partial Class ADXOlForm_MailAssignment
  Inherits AddinExpress.OL.ADXOlForm

  'WICHTIG: Der folgende Code ist für den Windows Form-Designer erforderlich.
  'Er kann mit dem Windows Form-Designer modifiziert werden.
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
    Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Check")
    Dim UltraGridColumn12 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Category")
    Dim UltraGridColumn13 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
    Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Check")
    Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Category")
    Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
    Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
    Dim UltraGridColumn14 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
    Dim UltraGridColumn15 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Table")
    Dim UltraGridColumn16 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Quelle")
    Dim UltraGridColumn17 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Info", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, False)
    Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraDataColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
    Dim UltraDataColumn9 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Table")
    Dim UltraDataColumn10 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Quelle")
    Dim UltraDataColumn11 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Info")
    Dim UltraGridBand3 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
    Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Check")
    Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
    Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Mail")
    Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Table")
    Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
    Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Check")
    Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
    Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Mail")
    Dim UltraDataColumn4 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Table")
    Dim UltraDataColumn12 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
    Dim UltraGridBand4 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
    Dim UltraGridColumn18 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
    Dim UltraGridColumn19 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Table")
    Dim UltraGridColumn20 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Quelle")
    Dim UltraGridColumn21 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Info", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, False)
    Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ADXOlForm_MailAssignment))
    Dim UltraDataColumn13 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
    Dim UltraDataColumn14 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Table")
    Dim UltraDataColumn15 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Quelle")
    Dim UltraDataColumn16 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Info")
    Dim UltraGridBand5 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
    Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Check")
    Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
    Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Table")
    Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
    Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SubTable")
    Dim UltraGridColumn22 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SubSID")
    Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraDataColumn17 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Check")
    Dim UltraDataColumn18 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
    Dim UltraDataColumn19 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Table")
    Dim UltraDataColumn20 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
    Dim UltraDataColumn21 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SubTable")
    Dim UltraDataColumn22 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SubSID")
    Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraTab14 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
    Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraTab15 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
    Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
    Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
    Me.utpCategories = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
    Me.grdCategories = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.CategoryDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    Me.utpContacts = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
    Me.UltraSplitter1 = New Infragistics.Win.Misc.UltraSplitter()
    Me.grpSearchContacts = New System.Windows.Forms.GroupBox()
    Me.grdcRMContacts = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.cRMContactsDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    Me.grpContacts = New System.Windows.Forms.GroupBox()
    Me.grdContacts = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.ContactDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    Me.utpLinks = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
    Me.UltraSplitter2 = New Infragistics.Win.Misc.UltraSplitter()
    Me.grpSearchLinks = New System.Windows.Forms.GroupBox()
    Me.grdcRMLinks = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.cRMLinksDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    Me.grpLinks = New System.Windows.Forms.GroupBox()
    Me.grdLinks = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.LinkDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    Me.ContactContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.cRMContact_Remove = New System.Windows.Forms.ToolStripMenuItem()
    Me.LinksContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.cRMLink_Remove = New System.Windows.Forms.ToolStripMenuItem()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
    Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
    Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
    Me.uddbSearch = New Infragistics.Win.Misc.UltraDropDownButton()
    Me.btnLoad = New System.Windows.Forms.Button()
    Me.btnAssign = New System.Windows.Forms.Button()
    Me.btnShowMails = New System.Windows.Forms.Button()
    Me.ADXOlFolderForm_Fill_Panel = New Infragistics.Win.Misc.UltraPanel()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.utpCategories.SuspendLayout()
    CType(Me.grdCategories, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CategoryDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.utpContacts.SuspendLayout()
    Me.grpSearchContacts.SuspendLayout()
    CType(Me.grdcRMContacts, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.cRMContactsDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.grpContacts.SuspendLayout()
    CType(Me.grdContacts, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.ContactDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.utpLinks.SuspendLayout()
    Me.grpSearchLinks.SuspendLayout()
    CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.cRMLinksDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.grpLinks.SuspendLayout()
    CType(Me.grdLinks, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.LinkDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.ContactContextMenu.SuspendLayout()
    Me.LinksContextMenu.SuspendLayout()
    CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.UltraTabControl1.SuspendLayout()
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.SuspendLayout()
    Me.ADXOlFolderForm_Fill_Panel.SuspendLayout()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'utpCategories
    '
    Me.utpCategories.Controls.Add(Me.grdCategories)
    Me.utpCategories.Location = New System.Drawing.Point(-10000, -10000)
    Me.utpCategories.Name = "utpCategories"
    Me.utpCategories.Size = New System.Drawing.Size(670, 139)
    '
    'grdCategories
    '
    Me.grdCategories.DataMember = "Band 0"
    Me.grdCategories.DataSource = Me.CategoryDataSource
    Me.grdCategories.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
    UltraGridBand1.ColHeadersVisible = False
    UltraGridColumn11.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn11.Header.Editor = Nothing
    UltraGridColumn11.Header.VisiblePosition = 0
    UltraGridColumn11.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TriStateCheckBox
    UltraGridColumn12.Header.Editor = Nothing
    UltraGridColumn12.Header.VisiblePosition = 1
    UltraGridColumn13.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn13.Header.Editor = Nothing
    UltraGridColumn13.Header.VisiblePosition = 2
    UltraGridColumn13.Hidden = True
    UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn11, UltraGridColumn12, UltraGridColumn13})
    UltraGridBand1.Header.Editor = Nothing
    UltraGridBand1.Header.Enabled = False
    UltraGridBand1.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
    UltraGridBand1.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
    Me.grdCategories.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
    Me.grdCategories.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
    Me.grdCategories.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.None
    Appearance1.FontData.BoldAsString = "True"
    Appearance1.FontData.SizeInPoints = 10.0!
    Appearance1.TextHAlignAsString = "Left"
    Appearance1.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
    Appearance1.TextVAlignAsString = "Top"
    Me.grdCategories.DisplayLayout.CaptionAppearance = Appearance1
    Appearance3.FontData.SizeInPoints = 10.0!
    Me.grdCategories.DisplayLayout.Override.ActiveRowAppearance = Appearance3
    Me.grdCategories.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
    Me.grdCategories.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
    Me.grdCategories.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
    Me.grdCategories.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
    Me.grdCategories.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdCategories.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
    Me.grdCategories.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
    Me.grdCategories.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
    Me.grdCategories.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
    Appearance4.BackColor = System.Drawing.Color.LightCyan
    Appearance4.FontData.SizeInPoints = 10.0!
    Me.grdCategories.DisplayLayout.Override.RowAlternateAppearance = Appearance4
    Appearance5.FontData.SizeInPoints = 10.0!
    Me.grdCategories.DisplayLayout.Override.RowAppearance = Appearance5
    Me.grdCategories.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdCategories.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
    Appearance6.FontData.SizeInPoints = 10.0!
    Me.grdCategories.DisplayLayout.Override.SelectedRowAppearance = Appearance6
    Me.grdCategories.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdCategories.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdCategories.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
    Me.grdCategories.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
    Me.grdCategories.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdCategories.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.grdCategories.Location = New System.Drawing.Point(0, 0)
    Me.grdCategories.Name = "grdCategories"
    Me.grdCategories.Size = New System.Drawing.Size(670, 139)
    Me.grdCategories.TabIndex = 5
    UltraToolTipInfo9.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo9.ToolTipTextFormatted")
    Me.UltraToolTipManager1.SetUltraToolTip(Me.grdCategories, UltraToolTipInfo9)
    '
    'CategoryDataSource
    '
    Me.CategoryDataSource.AllowAdd = False
    Me.CategoryDataSource.AllowDelete = False
    Me.CategoryDataSource.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.[False]
    Me.CategoryDataSource.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn5.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn5.DataType = GetType(Boolean)
    UltraDataColumn5.ReadOnly = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn6.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn7.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    Me.CategoryDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn5, UltraDataColumn6, UltraDataColumn7})
    '
    'utpContacts
    '
    Me.utpContacts.Controls.Add(Me.UltraSplitter1)
    Me.utpContacts.Controls.Add(Me.grpSearchContacts)
    Me.utpContacts.Controls.Add(Me.grpContacts)
    Me.utpContacts.Location = New System.Drawing.Point(1, 23)
    Me.utpContacts.Name = "utpContacts"
    Me.utpContacts.Size = New System.Drawing.Size(670, 139)
    '
    'UltraSplitter1
    '
    Me.UltraSplitter1.DragIndicatorColor = System.Drawing.Color.Blue
    Me.UltraSplitter1.DragIndicatorOpacity = 0.5R
    Me.UltraSplitter1.Location = New System.Drawing.Point(267, 0)
    Me.UltraSplitter1.Name = "UltraSplitter1"
    Me.UltraSplitter1.RestoreExtent = 0
    Me.UltraSplitter1.Size = New System.Drawing.Size(6, 139)
    Me.UltraSplitter1.TabIndex = 3
    '
    'grpSearchContacts
    '
    Me.grpSearchContacts.BackColor = System.Drawing.Color.LightSteelBlue
    Me.grpSearchContacts.Controls.Add(Me.grdcRMContacts)
    Me.grpSearchContacts.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpSearchContacts.Location = New System.Drawing.Point(267, 0)
    Me.grpSearchContacts.Name = "grpSearchContacts"
    Me.grpSearchContacts.Size = New System.Drawing.Size(403, 139)
    Me.grpSearchContacts.TabIndex = 2
    Me.grpSearchContacts.TabStop = False
    Me.grpSearchContacts.Text = "Aus cRM hinzufügen"
    '
    'grdcRMContacts
    '
    Me.grdcRMContacts.DataSource = Me.cRMContactsDataSource
    Me.grdcRMContacts.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
    UltraGridColumn14.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn14.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn14.Header.Editor = Nothing
    UltraGridColumn14.Header.Fixed = True
    UltraGridColumn14.Header.VisiblePosition = 0
    UltraGridColumn14.Hidden = True
    UltraGridColumn14.Width = 43
    UltraGridColumn15.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn15.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn15.Header.Editor = Nothing
    UltraGridColumn15.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.None
    UltraGridColumn15.Header.VisiblePosition = 1
    UltraGridColumn15.Hidden = True
    UltraGridColumn15.Width = 89
    UltraGridColumn16.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn16.Header.Editor = Nothing
    UltraGridColumn16.Header.VisiblePosition = 2
    UltraGridColumn17.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn17.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn17.Header.Editor = Nothing
    UltraGridColumn17.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.None
    UltraGridColumn17.Header.VisiblePosition = 3
    UltraGridColumn17.Width = 43
    UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn14, UltraGridColumn15, UltraGridColumn16, UltraGridColumn17})
    Me.grdcRMContacts.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
    Me.grdcRMContacts.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
    Me.grdcRMContacts.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.None
    Me.grdcRMContacts.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
    Me.grdcRMContacts.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
    Me.grdcRMContacts.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdcRMContacts.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdcRMContacts.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
    Me.grdcRMContacts.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
    Me.grdcRMContacts.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.HeaderIcons
    Me.grdcRMContacts.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
    Me.grdcRMContacts.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
    Me.grdcRMContacts.DisplayLayout.Override.RowFilterMode = Infragistics.Win.UltraWinGrid.RowFilterMode.AllRowsInBand
    Me.grdcRMContacts.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdcRMContacts.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdcRMContacts.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdcRMContacts.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
    Me.grdcRMContacts.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
    Me.grdcRMContacts.DisplayLayout.UseFixedHeaders = True
    Me.grdcRMContacts.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdcRMContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.grdcRMContacts.Location = New System.Drawing.Point(3, 16)
    Me.grdcRMContacts.Name = "grdcRMContacts"
    Me.grdcRMContacts.Size = New System.Drawing.Size(397, 120)
    Me.grdcRMContacts.TabIndex = 5
    Me.grdcRMContacts.ContextMenuStrip = Me.ContactContextMenu
    UltraToolTipInfo7.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo7.ToolTipTextFormatted")
    Me.UltraToolTipManager1.SetUltraToolTip(Me.grdcRMContacts, UltraToolTipInfo7)
    '
    'cRMContactsDataSource
    '
    UltraDataColumn8.AllowDBNull = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn8.DefaultValue = ""
    UltraDataColumn8.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn9.AllowDBNull = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn9.DefaultValue = ""
    UltraDataColumn9.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn10.DefaultValue = ""
    UltraDataColumn10.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn11.DefaultValue = ""
    UltraDataColumn11.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    Me.cRMContactsDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn8, UltraDataColumn9, UltraDataColumn10, UltraDataColumn11})
    '
    'grpContacts
    '
    Me.grpContacts.BackColor = System.Drawing.Color.LightSteelBlue
    Me.grpContacts.Controls.Add(Me.grdContacts)
    Me.grpContacts.Dock = System.Windows.Forms.DockStyle.Left
    Me.grpContacts.Location = New System.Drawing.Point(0, 0)
    Me.grpContacts.Name = "grpContacts"
    Me.grpContacts.Size = New System.Drawing.Size(267, 139)
    Me.grpContacts.TabIndex = 1
    Me.grpContacts.TabStop = False
    Me.grpContacts.Text = "cRM-Beteiligte der Mail"
    '
    'grdContacts
    '
    Me.grdContacts.DataMember = "Band 0"
    Me.grdContacts.DataSource = Me.ContactDataSource
    Me.grdContacts.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
    UltraGridBand3.ColHeadersVisible = False
    UltraGridColumn1.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn1.Header.Editor = Nothing
    UltraGridColumn1.Header.VisiblePosition = 0
    UltraGridColumn1.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TriStateCheckBox
    UltraGridColumn2.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn2.Header.Editor = Nothing
    UltraGridColumn2.Header.VisiblePosition = 1
    UltraGridColumn3.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn3.Header.Editor = Nothing
    UltraGridColumn3.Header.VisiblePosition = 3
    UltraGridColumn3.Hidden = True
    UltraGridColumn4.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn4.Header.Editor = Nothing
    UltraGridColumn4.Header.VisiblePosition = 4
    UltraGridColumn4.Hidden = True
    UltraGridColumn5.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn5.Header.Editor = Nothing
    UltraGridColumn5.Header.VisiblePosition = 2
    UltraGridColumn5.Hidden = True
    UltraGridBand3.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4, UltraGridColumn5})
    UltraGridBand3.Header.Editor = Nothing
    UltraGridBand3.Header.Enabled = False
    UltraGridBand3.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
    UltraGridBand3.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
    Me.grdContacts.DisplayLayout.BandsSerializer.Add(UltraGridBand3)
    Me.grdContacts.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
    Me.grdContacts.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.None
    Appearance7.FontData.BoldAsString = "True"
    Appearance7.FontData.SizeInPoints = 10.0!
    Appearance7.TextHAlignAsString = "Left"
    Appearance7.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
    Appearance7.TextVAlignAsString = "Top"
    Me.grdContacts.DisplayLayout.CaptionAppearance = Appearance7
    Appearance8.FontData.SizeInPoints = 10.0!
    Me.grdContacts.DisplayLayout.Override.ActiveRowAppearance = Appearance8
    Me.grdContacts.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
    Me.grdContacts.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
    Me.grdContacts.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
    Me.grdContacts.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
    Me.grdContacts.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdContacts.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
    Me.grdContacts.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
    Me.grdContacts.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
    Me.grdContacts.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
    Appearance9.BackColor = System.Drawing.Color.LightCyan
    Appearance9.FontData.SizeInPoints = 10.0!
    Me.grdContacts.DisplayLayout.Override.RowAlternateAppearance = Appearance9
    Appearance10.FontData.SizeInPoints = 10.0!
    Me.grdContacts.DisplayLayout.Override.RowAppearance = Appearance10
    Me.grdContacts.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdContacts.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
    Appearance11.FontData.SizeInPoints = 10.0!
    Me.grdContacts.DisplayLayout.Override.SelectedRowAppearance = Appearance11
    Me.grdContacts.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdContacts.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdContacts.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdContacts.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
    Me.grdContacts.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.grdContacts.Location = New System.Drawing.Point(3, 16)
    Me.grdContacts.Name = "grdContacts"
    Me.grdContacts.Size = New System.Drawing.Size(261, 120)
    Me.grdContacts.TabIndex = 6
    UltraToolTipInfo8.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo8.ToolTipTextFormatted")
    Me.UltraToolTipManager1.SetUltraToolTip(Me.grdContacts, UltraToolTipInfo8)
    '
    'ContactDataSource
    '
    Me.ContactDataSource.AllowAdd = False
    Me.ContactDataSource.AllowDelete = False
    Me.ContactDataSource.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.[False]
    Me.ContactDataSource.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn1.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn1.DataType = GetType(Boolean)
    UltraDataColumn1.ReadOnly = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn2.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn3.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn4.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn12.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    Me.ContactDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2, UltraDataColumn3, UltraDataColumn4, UltraDataColumn12})
    '
    'utpLinks
    '
    Me.utpLinks.Controls.Add(Me.UltraSplitter2)
    Me.utpLinks.Controls.Add(Me.grpSearchLinks)
    Me.utpLinks.Controls.Add(Me.grpLinks)
    Me.utpLinks.Location = New System.Drawing.Point(-10000, -10000)
    Me.utpLinks.Name = "utpLinks"
    Me.utpLinks.Size = New System.Drawing.Size(670, 139)
    '
    'UltraSplitter2
    '
    Me.UltraSplitter2.DragIndicatorColor = System.Drawing.Color.Blue
    Me.UltraSplitter2.DragIndicatorOpacity = 0.5R
    Me.UltraSplitter2.Location = New System.Drawing.Point(267, 0)
    Me.UltraSplitter2.Name = "UltraSplitter2"
    Me.UltraSplitter2.RestoreExtent = 0
    Me.UltraSplitter2.Size = New System.Drawing.Size(6, 139)
    Me.UltraSplitter2.TabIndex = 6
    '
    'grpSearchLinks
    '
    Me.grpSearchLinks.BackColor = System.Drawing.Color.LightSteelBlue
    Me.grpSearchLinks.Controls.Add(Me.grdcRMLinks)
    Me.grpSearchLinks.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpSearchLinks.Location = New System.Drawing.Point(267, 0)
    Me.grpSearchLinks.Name = "grpSearchLinks"
    Me.grpSearchLinks.Size = New System.Drawing.Size(403, 139)
    Me.grpSearchLinks.TabIndex = 5
    Me.grpSearchLinks.TabStop = False
    Me.grpSearchLinks.Text = "Aus cRM hinzufügen"
    '
    'grdcRMLinks
    '
    Me.grdcRMLinks.DataSource = Me.cRMLinksDataSource
    Me.grdcRMLinks.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
    UltraGridColumn18.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn18.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn18.Header.Editor = Nothing
    UltraGridColumn18.Header.Fixed = True
    UltraGridColumn18.Header.VisiblePosition = 0
    UltraGridColumn18.Hidden = True
    UltraGridColumn18.Width = 43
    UltraGridColumn19.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn19.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn19.Header.Editor = Nothing
    UltraGridColumn19.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.None
    UltraGridColumn19.Header.VisiblePosition = 1
    UltraGridColumn19.Hidden = True
    UltraGridColumn19.Width = 89
    UltraGridColumn20.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn20.Header.Editor = Nothing
    UltraGridColumn20.Header.VisiblePosition = 2
    UltraGridColumn21.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn21.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn21.Header.Editor = Nothing
    UltraGridColumn21.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.None
    UltraGridColumn21.Header.VisiblePosition = 3
    UltraGridColumn21.Width = 42
    UltraGridBand4.Columns.AddRange(New Object() {UltraGridColumn18, UltraGridColumn19, UltraGridColumn20, UltraGridColumn21})
    Me.grdcRMLinks.DisplayLayout.BandsSerializer.Add(UltraGridBand4)
    Me.grdcRMLinks.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
    Me.grdcRMLinks.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.None
    Me.grdcRMLinks.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
    Me.grdcRMLinks.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
    Me.grdcRMLinks.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdcRMLinks.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdcRMLinks.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
    Me.grdcRMLinks.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
    Me.grdcRMLinks.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.HeaderIcons
    Me.grdcRMLinks.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
    Me.grdcRMLinks.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
    Me.grdcRMLinks.DisplayLayout.Override.RowFilterMode = Infragistics.Win.UltraWinGrid.RowFilterMode.AllRowsInBand
    Me.grdcRMLinks.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdcRMLinks.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdcRMLinks.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdcRMLinks.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
    Me.grdcRMLinks.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
    Me.grdcRMLinks.DisplayLayout.UseFixedHeaders = True
    Me.grdcRMLinks.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdcRMLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.grdcRMLinks.Location = New System.Drawing.Point(3, 16)
    Me.grdcRMLinks.Name = "grdcRMLinks"
    Me.grdcRMLinks.Size = New System.Drawing.Size(397, 120)
    Me.grdcRMLinks.TabIndex = 5
    Me.grdcRMLinks.ContextMenuStrip = Me.LinksContextMenu
    UltraToolTipInfo5.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo5.ToolTipTextFormatted")
    Me.UltraToolTipManager1.SetUltraToolTip(Me.grdcRMLinks, UltraToolTipInfo5)
    '
    'cRMLinksDataSource
    '
    UltraDataColumn13.AllowDBNull = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn13.DefaultValue = ""
    UltraDataColumn13.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn14.AllowDBNull = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn14.DefaultValue = ""
    UltraDataColumn14.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn15.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn15.DefaultValue = ""
    UltraDataColumn15.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn16.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn16.DefaultValue = ""
    UltraDataColumn16.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    Me.cRMLinksDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn13, UltraDataColumn14, UltraDataColumn15, UltraDataColumn16})
    '
    'grpLinks
    '
    Me.grpLinks.BackColor = System.Drawing.Color.LightSteelBlue
    Me.grpLinks.Controls.Add(Me.grdLinks)
    Me.grpLinks.Dock = System.Windows.Forms.DockStyle.Left
    Me.grpLinks.Location = New System.Drawing.Point(0, 0)
    Me.grpLinks.Name = "grpLinks"
    Me.grpLinks.Size = New System.Drawing.Size(267, 139)
    Me.grpLinks.TabIndex = 4
    Me.grpLinks.TabStop = False
    Me.grpLinks.Text = "cRM-Zusatzablagen der Mail"
    '
    'grdLinks
    '
    Me.grdLinks.DataMember = "Band 0"
    Me.grdLinks.DataSource = Me.LinkDataSource
    Me.grdLinks.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
    UltraGridBand5.ColHeadersVisible = False
    UltraGridColumn6.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn6.Header.Editor = Nothing
    UltraGridColumn6.Header.VisiblePosition = 0
    UltraGridColumn6.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.TriStateCheckBox
    UltraGridColumn7.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn7.Header.Editor = Nothing
    UltraGridColumn7.Header.VisiblePosition = 1
    UltraGridColumn8.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn8.Header.Editor = Nothing
    UltraGridColumn8.Header.VisiblePosition = 3
    UltraGridColumn8.Hidden = True
    UltraGridColumn9.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn9.Header.Editor = Nothing
    UltraGridColumn9.Header.VisiblePosition = 2
    UltraGridColumn9.Hidden = True
    UltraGridColumn10.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn10.Header.Editor = Nothing
    UltraGridColumn10.Header.VisiblePosition = 4
    UltraGridColumn10.Hidden = True
    UltraGridColumn22.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.None
    UltraGridColumn22.Header.Editor = Nothing
    UltraGridColumn22.Header.VisiblePosition = 5
    UltraGridColumn22.Hidden = True
    UltraGridBand5.Columns.AddRange(New Object() {UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn9, UltraGridColumn10, UltraGridColumn22})
    UltraGridBand5.Header.Editor = Nothing
    UltraGridBand5.Header.Enabled = False
    UltraGridBand5.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
    UltraGridBand5.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
    Me.grdLinks.DisplayLayout.BandsSerializer.Add(UltraGridBand5)
    Me.grdLinks.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
    Me.grdLinks.DisplayLayout.BorderStyleCaption = Infragistics.Win.UIElementBorderStyle.None
    Appearance12.FontData.BoldAsString = "True"
    Appearance12.FontData.SizeInPoints = 10.0!
    Appearance12.TextHAlignAsString = "Left"
    Appearance12.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
    Appearance12.TextVAlignAsString = "Top"
    Me.grdLinks.DisplayLayout.CaptionAppearance = Appearance12
    Appearance13.FontData.SizeInPoints = 10.0!
    Me.grdLinks.DisplayLayout.Override.ActiveRowAppearance = Appearance13
    Me.grdLinks.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
    Me.grdLinks.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
    Me.grdLinks.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
    Me.grdLinks.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
    Me.grdLinks.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdLinks.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
    Me.grdLinks.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
    Me.grdLinks.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
    Me.grdLinks.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
    Appearance14.BackColor = System.Drawing.Color.LightCyan
    Appearance14.FontData.SizeInPoints = 10.0!
    Me.grdLinks.DisplayLayout.Override.RowAlternateAppearance = Appearance14
    Appearance15.FontData.SizeInPoints = 10.0!
    Me.grdLinks.DisplayLayout.Override.RowAppearance = Appearance15
    Me.grdLinks.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Me.grdLinks.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
    Appearance16.FontData.SizeInPoints = 10.0!
    Me.grdLinks.DisplayLayout.Override.SelectedRowAppearance = Appearance16
    Me.grdLinks.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdLinks.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdLinks.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.grdLinks.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
    Me.grdLinks.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.grdLinks.Location = New System.Drawing.Point(3, 16)
    Me.grdLinks.Name = "grdLinks"
    Me.grdLinks.Size = New System.Drawing.Size(261, 120)
    Me.grdLinks.TabIndex = 6
    UltraToolTipInfo6.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo6.ToolTipTextFormatted")
    Me.UltraToolTipManager1.SetUltraToolTip(Me.grdLinks, UltraToolTipInfo6)
    '
    'LinkDataSource
    '
    Me.LinkDataSource.AllowAdd = False
    Me.LinkDataSource.AllowDelete = False
    Me.LinkDataSource.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.[False]
    Me.LinkDataSource.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn17.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn17.DataType = GetType(Boolean)
    UltraDataColumn17.ReadOnly = Infragistics.Win.DefaultableBoolean.[False]
    UltraDataColumn18.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn19.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn20.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn21.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    UltraDataColumn22.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
    Me.LinkDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn17, UltraDataColumn18, UltraDataColumn19, UltraDataColumn20, UltraDataColumn21, UltraDataColumn22})
    '
    'ContactContextMenu
    '
    Me.ContactContextMenu.AutoSize = False
    Me.ContactContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cRMContact_Remove})
    Me.ContactContextMenu.Name = "ContactContextMenu"
    Me.ContactContextMenu.Size = New System.Drawing.Size(153, 48)
    '
    'cRMContact_Remove
    '
    Me.cRMContact_Remove.AutoSize = False
    Me.cRMContact_Remove.Name = "cRMContact_Remove"
    Me.cRMContact_Remove.Size = New System.Drawing.Size(125, 22)
    Me.cRMContact_Remove.Text = "Entfernen"
    '
    'LinksContextMenu
    '
    Me.LinksContextMenu.AutoSize = False
    Me.LinksContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cRMLink_Remove})
    Me.LinksContextMenu.Name = "ContactContextMenu"
    Me.LinksContextMenu.Size = New System.Drawing.Size(153, 48)
    '
    'cRMLink_Remove
    '
    Me.cRMLink_Remove.AutoSize = False
    Me.cRMLink_Remove.Name = "cRMLink_Remove"
    Me.cRMLink_Remove.Size = New System.Drawing.Size(125, 22)
    Me.cRMLink_Remove.Text = "Entfernen"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label1.Location = New System.Drawing.Point(6, 18)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(267, 13)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "Selektierte Mail(s) wie folgt im cRM zuordnen:"
    '
    'UltraTabControl1
    '
    Me.UltraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Appearance17.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer))
    Me.UltraTabControl1.Appearance = Appearance17
    Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
    Me.UltraTabControl1.Controls.Add(Me.utpCategories)
    Me.UltraTabControl1.Controls.Add(Me.utpLinks)
    Me.UltraTabControl1.Controls.Add(Me.utpContacts)
    Me.UltraTabControl1.Location = New System.Drawing.Point(0, 45)
    Me.UltraTabControl1.Name = "UltraTabControl1"
    Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
    Me.UltraTabControl1.Size = New System.Drawing.Size(674, 165)
    Me.UltraTabControl1.TabIndex = 3
    Me.UltraTabControl1.TabPageMargins.Bottom = 0
    Me.UltraTabControl1.TabPageMargins.Left = 0
    Me.UltraTabControl1.TabPageMargins.Right = 0
    Me.UltraTabControl1.TabPageMargins.Top = 0
    Appearance20.BackColor = System.Drawing.Color.FromArgb(CType(CType(243, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(243, Byte), Integer))
    Appearance20.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(198, Byte), Integer))
    UltraTab14.ActiveAppearance = Appearance20
    Appearance18.ForeColor = System.Drawing.Color.Black
    UltraTab14.Appearance = Appearance18
    Appearance19.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Appearance19.ForeColor = System.Drawing.Color.Black
    UltraTab14.HotTrackAppearance = Appearance19
    UltraTab14.Key = "Categories"
    UltraTab14.TabPage = Me.utpCategories
    UltraTab14.Text = "Kategorien"
    UltraTab14.ToolTipText = "Mail-Kategorien zuordnen"
    Appearance23.BackColor = System.Drawing.Color.FromArgb(CType(CType(243, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(243, Byte), Integer))
    Appearance23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(198, Byte), Integer))
    UltraTab15.ActiveAppearance = Appearance23
    Appearance21.ForeColor = System.Drawing.Color.Black
    UltraTab15.Appearance = Appearance21
    Appearance22.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Appearance22.ForeColor = System.Drawing.Color.Black
    UltraTab15.HotTrackAppearance = Appearance22
    UltraTab15.Key = "Contacts"
    UltraTab15.TabPage = Me.utpContacts
    UltraTab15.Text = "Kontakte"
    Appearance28.BackColor = System.Drawing.Color.FromArgb(CType(CType(243, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(243, Byte), Integer))
    Appearance28.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(198, Byte), Integer))
    UltraTab1.ActiveAppearance = Appearance28
    Appearance24.ForeColor = System.Drawing.Color.Black
    UltraTab1.Appearance = Appearance24
    Appearance26.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Appearance26.ForeColor = System.Drawing.Color.Black
    UltraTab1.HotTrackAppearance = Appearance26
    UltraTab1.Key = "Links"
    UltraTab1.TabPage = Me.utpLinks
    UltraTab1.Text = "Zusatzablagen"
    Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab14, UltraTab15, UltraTab1})
    Me.UltraTabControl1.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
    Me.UltraTabControl1.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005
    '
    'UltraTabSharedControlsPage1
    '
    Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
    Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
    Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(670, 139)
    '
    'UltraToolTipManager1
    '
    Appearance27.BackColor = System.Drawing.Color.Khaki
    Appearance27.TextTrimming = Infragistics.Win.TextTrimming.None
    Me.UltraToolTipManager1.Appearance = Appearance27
    Me.UltraToolTipManager1.ContainingControl = Me
    Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.BalloonTip
    Me.UltraToolTipManager1.ToolTipImage = Infragistics.Win.ToolTipImage.Info
    Me.UltraToolTipManager1.ToolTipTitle = "Info:"
    Appearance25.FontData.BoldAsString = "True"
    Appearance25.FontData.UnderlineAsString = "True"
    Me.UltraToolTipManager1.ToolTipTitleAppearance = Appearance25
    '
    'uddbSearch
    '
    Me.uddbSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Appearance29.BackColor = System.Drawing.Color.Transparent
    Appearance29.BorderAlpha = Infragistics.Win.Alpha.Transparent
    Appearance29.BorderColor = System.Drawing.Color.Transparent
    Appearance29.BorderColor2 = System.Drawing.Color.Transparent
    Appearance29.BorderColor3DBase = System.Drawing.Color.Transparent
    Appearance29.FontData.BoldAsString = "False"
    Appearance29.Image = My.Resources.Resources.Search_16x16
    Appearance29.ImageHAlign = Infragistics.Win.HAlign.Center
    Appearance29.ImageVAlign = Infragistics.Win.VAlign.Top
    Appearance29.TextHAlignAsString = "Center"
    Appearance29.TextVAlignAsString = "Bottom"
    Me.uddbSearch.Appearance = Appearance29
    Me.uddbSearch.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPToolbarItem
    Me.uddbSearch.Enabled = False
    Appearance30.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Appearance30.BorderAlpha = Infragistics.Win.Alpha.Transparent
    Appearance30.BorderColor = System.Drawing.Color.Transparent
    Appearance30.BorderColor2 = System.Drawing.Color.Transparent
    Appearance30.BorderColor3DBase = System.Drawing.Color.Transparent
    Me.uddbSearch.HotTrackAppearance = Appearance30
    Me.uddbSearch.Location = New System.Drawing.Point(424, 6)
    Me.uddbSearch.Name = "uddbSearch"
    Appearance31.BorderAlpha = Infragistics.Win.Alpha.Transparent
    Appearance31.BorderColor = System.Drawing.Color.Transparent
    Appearance31.BorderColor2 = System.Drawing.Color.Transparent
    Appearance31.BorderColor3DBase = System.Drawing.Color.Transparent
    Me.uddbSearch.PressedAppearance = Appearance31
    Me.uddbSearch.Size = New System.Drawing.Size(75, 38)
    Me.uddbSearch.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnRightWithDivider
    Me.uddbSearch.TabIndex = 6
    Me.uddbSearch.Text = "Suchen"
    UltraToolTipInfo3.ToolTipTextFormatted = "Wählen Sie einen der Suchbereiche aus"
    Me.UltraToolTipManager1.SetUltraToolTip(Me.uddbSearch, UltraToolTipInfo3)
    Me.uddbSearch.UseAppStyling = False
    Me.uddbSearch.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
    '
    'btnLoad
    '
    Me.btnLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnLoad.BackColor = System.Drawing.Color.Transparent
    Me.btnLoad.FlatAppearance.BorderSize = 0
    Me.btnLoad.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Me.btnLoad.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnLoad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.btnLoad.Image = My.Resources.Resources.Refresh_16x16
    Me.btnLoad.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.btnLoad.Location = New System.Drawing.Point(348, 6)
    Me.btnLoad.Name = "btnLoad"
    Me.btnLoad.Size = New System.Drawing.Size(73, 38)
    Me.btnLoad.TabIndex = 8
    Me.btnLoad.Text = "Laden"
    Me.btnLoad.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    UltraToolTipInfo1.ToolTipTextFormatted = "Diese Funktion lädt die Zuordnungsinformationen für den/die ausgewählten Mail(s) " & _
    "aus der cRM-Datenbank."
    Me.UltraToolTipManager1.SetUltraToolTip(Me.btnLoad, UltraToolTipInfo1)
    Me.btnLoad.UseVisualStyleBackColor = False
    '
    'btnAssign
    '
    Me.btnAssign.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnAssign.BackColor = System.Drawing.Color.Transparent
    Me.btnAssign.Enabled = False
    Me.btnAssign.FlatAppearance.BorderSize = 0
    Me.btnAssign.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Me.btnAssign.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnAssign.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.btnAssign.Image = My.Resources.Resources.Assign_16x16
    Me.btnAssign.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.btnAssign.Location = New System.Drawing.Point(505, 6)
    Me.btnAssign.Name = "btnAssign"
    Me.btnAssign.Size = New System.Drawing.Size(73, 38)
    Me.btnAssign.TabIndex = 5
    Me.btnAssign.Text = "Zuordnen"
    Me.btnAssign.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    UltraToolTipInfo2.ToolTipTextFormatted = "Mit dieser Funktion werden die gemachten Zuordnungsänderungen im cRM gespeichert"
    Me.UltraToolTipManager1.SetUltraToolTip(Me.btnAssign, UltraToolTipInfo2)
    Me.btnAssign.UseVisualStyleBackColor = False
    '
    'btnShowMails
    '
    Me.btnShowMails.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnShowMails.BackColor = System.Drawing.Color.Transparent
    Me.btnShowMails.Enabled = False
    Me.btnShowMails.FlatAppearance.BorderSize = 0
    Me.btnShowMails.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(247, Byte), Integer))
    Me.btnShowMails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnShowMails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.btnShowMails.Image = My.Resources.Resources.ShowIncRM_16x16
    Me.btnShowMails.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.btnShowMails.Location = New System.Drawing.Point(584, 6)
    Me.btnShowMails.Name = "btnShowMails"
    Me.btnShowMails.Size = New System.Drawing.Size(87, 38)
    Me.btnShowMails.TabIndex = 4
    Me.btnShowMails.Text = "Im cRM zeigen"
    Me.btnShowMails.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    UltraToolTipInfo4.ToolTipTextFormatted = "Diese Funktion zeigt den der Mail zugehörigen Kommunikationsdatensatz direkt im c" & _
    "RM an"
    Me.UltraToolTipManager1.SetUltraToolTip(Me.btnShowMails, UltraToolTipInfo4)
    Me.btnShowMails.UseVisualStyleBackColor = False
    '
    'ADXOlFolderForm_Fill_Panel
    '
    Me.ADXOlFolderForm_Fill_Panel.AutoScroll = True
    '
    'ADXOlFolderForm_Fill_Panel.ClientArea
    '
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.btnLoad)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.GroupBox1)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.uddbSearch)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.btnAssign)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.btnShowMails)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.UltraTabControl1)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.Controls.Add(Me.Label1)
    Me.ADXOlFolderForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
    Me.ADXOlFolderForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ADXOlFolderForm_Fill_Panel.Location = New System.Drawing.Point(0, 0)
    Me.ADXOlFolderForm_Fill_Panel.Name = "ADXOlFolderForm_Fill_Panel"
    Me.ADXOlFolderForm_Fill_Panel.Size = New System.Drawing.Size(674, 210)
    Me.ADXOlFolderForm_Fill_Panel.TabIndex = 0
    '
    'GroupBox1
    '
    Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupBox1.BackColor = System.Drawing.Color.Black
    Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.GroupBox1.Location = New System.Drawing.Point(0, 4)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(674, 1)
    Me.GroupBox1.TabIndex = 7
    Me.GroupBox1.TabStop = False
    '
    '_ADXOlFolderForm_Toolbars_Dock_Area_Left
    '
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.Name = "_ADXOlFolderForm_Toolbars_Dock_Area_Left"
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 210)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
    '
    'UltraToolbarsManager1
    '
    Me.UltraToolbarsManager1.DesignerFlags = 1
    Me.UltraToolbarsManager1.DockWithinContainer = Me
    Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(AddinExpress.OL.ADXOlForm)
    '
    '_ADXOlFolderForm_Toolbars_Dock_Area_Right
    '
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(674, 0)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.Name = "_ADXOlFolderForm_Toolbars_Dock_Area_Right"
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 210)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_ADXOlFolderForm_Toolbars_Dock_Area_Top
    '
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.Name = "_ADXOlFolderForm_Toolbars_Dock_Area_Top"
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(674, 0)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_ADXOlFolderForm_Toolbars_Dock_Area_Bottom
    '
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 210)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.Name = "_ADXOlFolderForm_Toolbars_Dock_Area_Bottom"
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(674, 0)
    Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
    '
    'Timer1
    '
    Me.Timer1.Interval = 1000
    '
    'ADXOlForm_MailAssignment
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScroll = False
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(674, 210)
    Me.Controls.Add(Me.ADXOlFolderForm_Fill_Panel)
    Me.Controls.Add(Me._ADXOlFolderForm_Toolbars_Dock_Area_Left)
    Me.Controls.Add(Me._ADXOlFolderForm_Toolbars_Dock_Area_Right)
    Me.Controls.Add(Me._ADXOlFolderForm_Toolbars_Dock_Area_Bottom)
    Me.Controls.Add(Me._ADXOlFolderForm_Toolbars_Dock_Area_Top)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Name = "ADXOlForm_MailAssignment"
    Me.Text = "cRM Mail-Zuordnung"
    Me.utpCategories.ResumeLayout(False)
    CType(Me.grdCategories, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CategoryDataSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.utpContacts.ResumeLayout(False)
    Me.grpSearchContacts.ResumeLayout(False)
    CType(Me.grdcRMContacts, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cRMContactsDataSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.grpContacts.ResumeLayout(False)
    CType(Me.grdContacts, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.ContactDataSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.utpLinks.ResumeLayout(False)
    Me.grpSearchLinks.ResumeLayout(False)
    CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.cRMLinksDataSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.grpLinks.ResumeLayout(False)
    CType(Me.grdLinks, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.LinkDataSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ContactContextMenu.ResumeLayout(False)
    Me.LinksContextMenu.ResumeLayout(False)
    CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.UltraTabControl1.ResumeLayout(False)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.ResumeLayout(False)
    Me.ADXOlFolderForm_Fill_Panel.ClientArea.PerformLayout()
    Me.ADXOlFolderForm_Fill_Panel.ResumeLayout(False)
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
