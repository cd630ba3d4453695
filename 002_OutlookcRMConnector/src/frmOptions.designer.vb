Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim UltraToolTipInfo31 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo32 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo33 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo34 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo35 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo36 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo37 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo38 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo39 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo40 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo41 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo42 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo43 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo44 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo45 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo46 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Dim UltraToolTipInfo47 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo48 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo49 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo13 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo14 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo15 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo16 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo17 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo18 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo19 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo20 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo21 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo22 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo23 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo24 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo25 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo26 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo27 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo28 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo29 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo30 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], "", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Panel_Net = New System.Windows.Forms.Panel
        Me.grpDump_Net = New System.Windows.Forms.GroupBox
        Me.rbDump_DMS_Net = New System.Windows.Forms.RadioButton
        Me.rbDump_Database_Net = New System.Windows.Forms.RadioButton
        Me.rbDump_Folder_Net = New System.Windows.Forms.RadioButton
        Me.rbDump_None_Net = New System.Windows.Forms.RadioButton
        Me.btnDumpPath_Net = New System.Windows.Forms.Button
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.txtDumpPath_Net = New System.Windows.Forms.TextBox
        Me.ContextMenuStrip_PathVars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BenutzervariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BenutzernameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BenutzerIDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowsBenutzernameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DatumsvariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TagToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.KalenderwocheToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MonatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.JahrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.KontaktvariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PersonNachnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PersonKennungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PersonIDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FirmaFirmennameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FirmaKennungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FirmaIDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZuordnungsvariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZusatzBezeichnungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZusatzIDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SystemvariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cRMProjektverzeichnisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TempverzeichnisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EigeneDateienToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ProfilverzeichnisAktBenutzerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProfilverzeichnisAlleBenutzerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OeffentlicherOrdnerabVistaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GemeinsameDateienToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnwendungsdatenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HomeVerzeichnisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HomeLaufwerkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowsLaufwerkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DomaenennameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DomaenenservernameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ComputernameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.grpcRM_Net = New System.Windows.Forms.GroupBox
        Me.txtcRMPW_Net = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnPhotoPath_Net = New System.Windows.Forms.Button
        Me.cmbcRMUser_Net = New System.Windows.Forms.ComboBox
        Me.txtPhotoPath_Net = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnProjectPath_Net = New System.Windows.Forms.Button
        Me.txtProjectPath_Net = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.grpConnection_Net = New System.Windows.Forms.GroupBox
        Me.cmbDatabase_Net = New System.Windows.Forms.ComboBox
        Me.cmbServer_Net = New System.Windows.Forms.ComboBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.cmbSQLUser_Net = New System.Windows.Forms.ComboBox
        Me.btnConnTest_Net = New System.Windows.Forms.Button
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.txtSQLPassword_Net = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.rbAuth_SQL_Net = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.rbAuth_Win_Net = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Panel_Local = New System.Windows.Forms.Panel
        Me.grpDump_Local = New System.Windows.Forms.GroupBox
        Me.rbDump_DMS_Local = New System.Windows.Forms.RadioButton
        Me.rbDump_Database_Local = New System.Windows.Forms.RadioButton
        Me.rbDump_Folder_Local = New System.Windows.Forms.RadioButton
        Me.rbDump_None_Local = New System.Windows.Forms.RadioButton
        Me.btnDumpPath_Local = New System.Windows.Forms.Button
        Me.txtDumpPath_Local = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.grpcRM_Local = New System.Windows.Forms.GroupBox
        Me.txtcRMPW_Local = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.cmbcRMUser_Local = New System.Windows.Forms.ComboBox
        Me.btnPhotoPath_Local = New System.Windows.Forms.Button
        Me.txtPhotoPath_Local = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnProjectPath_Local = New System.Windows.Forms.Button
        Me.txtProjectPath_Local = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.grpConnection_Local = New System.Windows.Forms.GroupBox
        Me.cmbDatabase_Local = New System.Windows.Forms.ComboBox
        Me.cmbServer_Local = New System.Windows.Forms.ComboBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.cmbSQLUser_Local = New System.Windows.Forms.ComboBox
        Me.btnConnTest_Local = New System.Windows.Forms.Button
        Me.txtSQLPassword_Local = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.rbAuth_SQL_Local = New System.Windows.Forms.RadioButton
        Me.Label14 = New System.Windows.Forms.Label
        Me.rbAuth_Win_Local = New System.Windows.Forms.RadioButton
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.UltraSplitter1 = New Infragistics.Win.Misc.UltraSplitter
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblGeneralHelp = New System.Windows.Forms.Label
        Me.grdGeneral = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.lblWorkmode = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.lblView = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.cmbWorkMode = New System.Windows.Forms.ComboBox
        Me.chkAutoSwitch = New System.Windows.Forms.CheckBox
        Me.UltraTabPageControl6 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblSettings = New System.Windows.Forms.Label
        Me.lblLicense = New System.Windows.Forms.Label
        Me.btnSaveSettings = New System.Windows.Forms.Button
        Me.btnLicense = New System.Windows.Forms.Button
        Me.btnLoadSettings = New System.Windows.Forms.Button
        Me.UltraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.btnForceTriggers = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.lblDatamodel = New System.Windows.Forms.Label
        Me.lblStructure = New System.Windows.Forms.Label
        Me.btnCollapseProps = New System.Windows.Forms.Button
        Me.btnAutoModel = New System.Windows.Forms.Button
        Me.btnExpandProps = New System.Windows.Forms.Button
        Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.UltraTabControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraTabPageControl1.SuspendLayout()
        Me.Panel_Net.SuspendLayout()
        Me.grpDump_Net.SuspendLayout()
        Me.ContextMenuStrip_PathVars.SuspendLayout()
        Me.grpcRM_Net.SuspendLayout()
        Me.grpConnection_Net.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.Panel_Local.SuspendLayout()
        Me.grpDump_Local.SuspendLayout()
        Me.grpcRM_Local.SuspendLayout()
        Me.grpConnection_Local.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.grdGeneral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl4.SuspendLayout()
        Me.UltraTabPageControl6.SuspendLayout()
        Me.UltraTabPageControl5.SuspendLayout()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabControl1.SuspendLayout()
        CType(Me.UltraTabControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabControl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.Panel_Net)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(1, 23)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(771, 392)
        '
        'Panel_Net
        '
        Me.Panel_Net.Controls.Add(Me.grpDump_Net)
        Me.Panel_Net.Controls.Add(Me.grpcRM_Net)
        Me.Panel_Net.Controls.Add(Me.grpConnection_Net)
        Me.Panel_Net.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Net.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Net.Name = "Panel_Net"
        Me.Panel_Net.Size = New System.Drawing.Size(771, 392)
        Me.Panel_Net.TabIndex = 1
        '
        'grpDump_Net
        '
        Me.grpDump_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDump_Net.Controls.Add(Me.rbDump_DMS_Net)
        Me.grpDump_Net.Controls.Add(Me.rbDump_Database_Net)
        Me.grpDump_Net.Controls.Add(Me.rbDump_Folder_Net)
        Me.grpDump_Net.Controls.Add(Me.rbDump_None_Net)
        Me.grpDump_Net.Controls.Add(Me.btnDumpPath_Net)
        Me.grpDump_Net.Controls.Add(Me.txtDumpPath_Net)
        Me.grpDump_Net.Controls.Add(Me.Label18)
        Me.grpDump_Net.Controls.Add(Me.Label19)
        Me.grpDump_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDump_Net.ForeColor = System.Drawing.Color.Blue
        Me.grpDump_Net.Location = New System.Drawing.Point(11, 303)
        Me.grpDump_Net.Name = "grpDump_Net"
        Me.grpDump_Net.Size = New System.Drawing.Size(749, 82)
        Me.grpDump_Net.TabIndex = 3
        Me.grpDump_Net.TabStop = False
        Me.grpDump_Net.Text = "Mail-Ablage"
        '
        'rbDump_DMS_Net
        '
        Me.rbDump_DMS_Net.AutoSize = True
        Me.rbDump_DMS_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_DMS_Net.ForeColor = System.Drawing.Color.Black
        Me.rbDump_DMS_Net.Location = New System.Drawing.Point(592, 26)
        Me.rbDump_DMS_Net.Name = "rbDump_DMS_Net"
        Me.rbDump_DMS_Net.Size = New System.Drawing.Size(98, 17)
        Me.rbDump_DMS_Net.TabIndex = 18
        Me.rbDump_DMS_Net.TabStop = True
        Me.rbDump_DMS_Net.Text = "Ablage im DMS"
        UltraToolTipInfo31.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo31.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_DMS_Net, UltraToolTipInfo31)
        Me.rbDump_DMS_Net.UseVisualStyleBackColor = True
        Me.rbDump_DMS_Net.Visible = False
        '
        'rbDump_Database_Net
        '
        Me.rbDump_Database_Net.AutoSize = True
        Me.rbDump_Database_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_Database_Net.ForeColor = System.Drawing.Color.Black
        Me.rbDump_Database_Net.Location = New System.Drawing.Point(436, 26)
        Me.rbDump_Database_Net.Name = "rbDump_Database_Net"
        Me.rbDump_Database_Net.Size = New System.Drawing.Size(143, 17)
        Me.rbDump_Database_Net.TabIndex = 15
        Me.rbDump_Database_Net.TabStop = True
        Me.rbDump_Database_Net.Text = "Ablage in der Datenbank"
        UltraToolTipInfo32.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo32.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_Database_Net, UltraToolTipInfo32)
        Me.rbDump_Database_Net.UseVisualStyleBackColor = True
        '
        'rbDump_Folder_Net
        '
        Me.rbDump_Folder_Net.AutoSize = True
        Me.rbDump_Folder_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_Folder_Net.ForeColor = System.Drawing.Color.Black
        Me.rbDump_Folder_Net.Location = New System.Drawing.Point(258, 26)
        Me.rbDump_Folder_Net.Name = "rbDump_Folder_Net"
        Me.rbDump_Folder_Net.Size = New System.Drawing.Size(141, 17)
        Me.rbDump_Folder_Net.TabIndex = 14
        Me.rbDump_Folder_Net.TabStop = True
        Me.rbDump_Folder_Net.Text = "Ablage auf Netzlaufwerk"
        UltraToolTipInfo33.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo33.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_Folder_Net, UltraToolTipInfo33)
        Me.rbDump_Folder_Net.UseVisualStyleBackColor = True
        '
        'rbDump_None_Net
        '
        Me.rbDump_None_Net.AutoSize = True
        Me.rbDump_None_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_None_Net.ForeColor = System.Drawing.Color.Black
        Me.rbDump_None_Net.Location = New System.Drawing.Point(127, 26)
        Me.rbDump_None_Net.Name = "rbDump_None_Net"
        Me.rbDump_None_Net.Size = New System.Drawing.Size(109, 17)
        Me.rbDump_None_Net.TabIndex = 13
        Me.rbDump_None_Net.TabStop = True
        Me.rbDump_None_Net.Text = "keine Mail-Ablage"
        UltraToolTipInfo34.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Mails nicht auß" & _
            "erhalb von Outlook abgelegt werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_None_Net, UltraToolTipInfo34)
        Me.rbDump_None_Net.UseVisualStyleBackColor = True
        '
        'btnDumpPath_Net
        '
        Me.btnDumpPath_Net.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDumpPath_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDumpPath_Net.ImageIndex = 0
        Me.btnDumpPath_Net.ImageList = Me.ImageList2
        Me.btnDumpPath_Net.Location = New System.Drawing.Point(718, 45)
        Me.btnDumpPath_Net.Name = "btnDumpPath_Net"
        Me.btnDumpPath_Net.Size = New System.Drawing.Size(25, 25)
        Me.btnDumpPath_Net.TabIndex = 17
        UltraToolTipInfo35.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Ablageverzeichnis suchen...</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnDumpPath_Net, UltraToolTipInfo35)
        Me.btnDumpPath_Net.UseVisualStyleBackColor = True
        Me.btnDumpPath_Net.Visible = False
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "Open_16x16.png")
        '
        'txtDumpPath_Net
        '
        Me.txtDumpPath_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDumpPath_Net.ContextMenuStrip = Me.ContextMenuStrip_PathVars
        Me.txtDumpPath_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDumpPath_Net.Location = New System.Drawing.Point(124, 47)
        Me.txtDumpPath_Net.Name = "txtDumpPath_Net"
        Me.txtDumpPath_Net.Size = New System.Drawing.Size(592, 20)
        Me.txtDumpPath_Net.TabIndex = 16
        UltraToolTipInfo36.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Geben Sie das Ablageverzeichnis ein, wenn Si" & _
            "e die Ablage als Datei verwenden.<br/>Rechtsklick um Pfad-Variablen einzufügen</s" & _
            "pan>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtDumpPath_Net, UltraToolTipInfo36)
        Me.txtDumpPath_Net.Visible = False
        '
        'ContextMenuStrip_PathVars
        '
        Me.ContextMenuStrip_PathVars.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BenutzervariablenToolStripMenuItem, Me.DatumsvariablenToolStripMenuItem, Me.KontaktvariablenToolStripMenuItem, Me.ZuordnungsvariablenToolStripMenuItem, Me.SystemvariablenToolStripMenuItem})
        Me.ContextMenuStrip_PathVars.Name = "ContextMenuStrip_PathVars"
        Me.ContextMenuStrip_PathVars.Size = New System.Drawing.Size(188, 114)
        '
        'BenutzervariablenToolStripMenuItem
        '
        Me.BenutzervariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BenutzernameToolStripMenuItem, Me.BenutzerIDToolStripMenuItem, Me.WindowsBenutzernameToolStripMenuItem})
        Me.BenutzervariablenToolStripMenuItem.Name = "BenutzervariablenToolStripMenuItem"
        Me.BenutzervariablenToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.BenutzervariablenToolStripMenuItem.Text = "Benutzervariablen"
        '
        'BenutzernameToolStripMenuItem
        '
        Me.BenutzernameToolStripMenuItem.Name = "BenutzernameToolStripMenuItem"
        Me.BenutzernameToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.BenutzernameToolStripMenuItem.Text = "cRM, Benutzername"
        '
        'BenutzerIDToolStripMenuItem
        '
        Me.BenutzerIDToolStripMenuItem.Name = "BenutzerIDToolStripMenuItem"
        Me.BenutzerIDToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.BenutzerIDToolStripMenuItem.Text = "cRM, Benutzer-ID"
        '
        'WindowsBenutzernameToolStripMenuItem
        '
        Me.WindowsBenutzernameToolStripMenuItem.Name = "WindowsBenutzernameToolStripMenuItem"
        Me.WindowsBenutzernameToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.WindowsBenutzernameToolStripMenuItem.Text = "Windows, Benutzername"
        '
        'DatumsvariablenToolStripMenuItem
        '
        Me.DatumsvariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TagToolStripMenuItem, Me.KalenderwocheToolStripMenuItem, Me.MonatToolStripMenuItem, Me.JahrToolStripMenuItem})
        Me.DatumsvariablenToolStripMenuItem.Name = "DatumsvariablenToolStripMenuItem"
        Me.DatumsvariablenToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.DatumsvariablenToolStripMenuItem.Text = "Datumsvariablen"
        '
        'TagToolStripMenuItem
        '
        Me.TagToolStripMenuItem.Name = "TagToolStripMenuItem"
        Me.TagToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.TagToolStripMenuItem.Text = "Tag"
        '
        'KalenderwocheToolStripMenuItem
        '
        Me.KalenderwocheToolStripMenuItem.Name = "KalenderwocheToolStripMenuItem"
        Me.KalenderwocheToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.KalenderwocheToolStripMenuItem.Text = "Kalenderwoche"
        '
        'MonatToolStripMenuItem
        '
        Me.MonatToolStripMenuItem.Name = "MonatToolStripMenuItem"
        Me.MonatToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.MonatToolStripMenuItem.Text = "Monat"
        '
        'JahrToolStripMenuItem
        '
        Me.JahrToolStripMenuItem.Name = "JahrToolStripMenuItem"
        Me.JahrToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.JahrToolStripMenuItem.Text = "Jahr"
        '
        'KontaktvariablenToolStripMenuItem
        '
        Me.KontaktvariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PersonNachnameToolStripMenuItem, Me.PersonKennungToolStripMenuItem, Me.PersonIDToolStripMenuItem, Me.FirmaFirmennameToolStripMenuItem, Me.FirmaKennungToolStripMenuItem, Me.FirmaIDToolStripMenuItem})
        Me.KontaktvariablenToolStripMenuItem.Name = "KontaktvariablenToolStripMenuItem"
        Me.KontaktvariablenToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.KontaktvariablenToolStripMenuItem.Text = "Kontaktvariablen"
        '
        'PersonNachnameToolStripMenuItem
        '
        Me.PersonNachnameToolStripMenuItem.Name = "PersonNachnameToolStripMenuItem"
        Me.PersonNachnameToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.PersonNachnameToolStripMenuItem.Text = "Person, Nachname"
        '
        'PersonKennungToolStripMenuItem
        '
        Me.PersonKennungToolStripMenuItem.Name = "PersonKennungToolStripMenuItem"
        Me.PersonKennungToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.PersonKennungToolStripMenuItem.Text = "Person, Kennung"
        '
        'PersonIDToolStripMenuItem
        '
        Me.PersonIDToolStripMenuItem.Name = "PersonIDToolStripMenuItem"
        Me.PersonIDToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.PersonIDToolStripMenuItem.Text = "Person, ID"
        '
        'FirmaFirmennameToolStripMenuItem
        '
        Me.FirmaFirmennameToolStripMenuItem.Name = "FirmaFirmennameToolStripMenuItem"
        Me.FirmaFirmennameToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.FirmaFirmennameToolStripMenuItem.Text = "Firma, Firmenname"
        '
        'FirmaKennungToolStripMenuItem
        '
        Me.FirmaKennungToolStripMenuItem.Name = "FirmaKennungToolStripMenuItem"
        Me.FirmaKennungToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.FirmaKennungToolStripMenuItem.Text = "Firma, Kennung"
        '
        'FirmaIDToolStripMenuItem
        '
        Me.FirmaIDToolStripMenuItem.Name = "FirmaIDToolStripMenuItem"
        Me.FirmaIDToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.FirmaIDToolStripMenuItem.Text = "Firma, ID"
        '
        'ZuordnungsvariablenToolStripMenuItem
        '
        Me.ZuordnungsvariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZusatzBezeichnungToolStripMenuItem, Me.ZusatzIDToolStripMenuItem})
        Me.ZuordnungsvariablenToolStripMenuItem.Name = "ZuordnungsvariablenToolStripMenuItem"
        Me.ZuordnungsvariablenToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.ZuordnungsvariablenToolStripMenuItem.Text = "Zuordnungsvariablen"
        '
        'ZusatzBezeichnungToolStripMenuItem
        '
        Me.ZusatzBezeichnungToolStripMenuItem.Name = "ZusatzBezeichnungToolStripMenuItem"
        Me.ZusatzBezeichnungToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ZusatzBezeichnungToolStripMenuItem.Text = "Zusatz, Bezeichnung"
        '
        'ZusatzIDToolStripMenuItem
        '
        Me.ZusatzIDToolStripMenuItem.Name = "ZusatzIDToolStripMenuItem"
        Me.ZusatzIDToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ZusatzIDToolStripMenuItem.Text = "Zusatz, ID"
        '
        'SystemvariablenToolStripMenuItem
        '
        Me.SystemvariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cRMProjektverzeichnisToolStripMenuItem, Me.TempverzeichnisToolStripMenuItem, Me.EigeneDateienToolStripMenuItem1, Me.ProfilverzeichnisAktBenutzerToolStripMenuItem, Me.ProfilverzeichnisAlleBenutzerToolStripMenuItem, Me.OeffentlicherOrdnerabVistaToolStripMenuItem, Me.GemeinsameDateienToolStripMenuItem, Me.AnwendungsdatenToolStripMenuItem, Me.HomeVerzeichnisToolStripMenuItem, Me.HomeLaufwerkToolStripMenuItem, Me.WindowsLaufwerkToolStripMenuItem, Me.DomaenennameToolStripMenuItem, Me.DomaenenservernameToolStripMenuItem, Me.ComputernameToolStripMenuItem})
        Me.SystemvariablenToolStripMenuItem.Name = "SystemvariablenToolStripMenuItem"
        Me.SystemvariablenToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.SystemvariablenToolStripMenuItem.Text = "Systemvariablen"
        '
        'cRMProjektverzeichnisToolStripMenuItem
        '
        Me.cRMProjektverzeichnisToolStripMenuItem.Name = "cRMProjektverzeichnisToolStripMenuItem"
        Me.cRMProjektverzeichnisToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.cRMProjektverzeichnisToolStripMenuItem.Text = "cRM-Projektverzeichnis"
        '
        'TempverzeichnisToolStripMenuItem
        '
        Me.TempverzeichnisToolStripMenuItem.Name = "TempverzeichnisToolStripMenuItem"
        Me.TempverzeichnisToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.TempverzeichnisToolStripMenuItem.Text = "Temp-Verzeichnis"
        '
        'EigeneDateienToolStripMenuItem1
        '
        Me.EigeneDateienToolStripMenuItem1.Name = "EigeneDateienToolStripMenuItem1"
        Me.EigeneDateienToolStripMenuItem1.Size = New System.Drawing.Size(234, 22)
        Me.EigeneDateienToolStripMenuItem1.Text = "Eigene Dateien"
        '
        'ProfilverzeichnisAktBenutzerToolStripMenuItem
        '
        Me.ProfilverzeichnisAktBenutzerToolStripMenuItem.Name = "ProfilverzeichnisAktBenutzerToolStripMenuItem"
        Me.ProfilverzeichnisAktBenutzerToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.ProfilverzeichnisAktBenutzerToolStripMenuItem.Text = "Profilverzeichnis, akt. Benutzer"
        '
        'ProfilverzeichnisAlleBenutzerToolStripMenuItem
        '
        Me.ProfilverzeichnisAlleBenutzerToolStripMenuItem.Name = "ProfilverzeichnisAlleBenutzerToolStripMenuItem"
        Me.ProfilverzeichnisAlleBenutzerToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.ProfilverzeichnisAlleBenutzerToolStripMenuItem.Text = "Profilverzeichnis, alle Benutzer"
        '
        'OeffentlicherOrdnerabVistaToolStripMenuItem
        '
        Me.OeffentlicherOrdnerabVistaToolStripMenuItem.Name = "OeffentlicherOrdnerabVistaToolStripMenuItem"
        Me.OeffentlicherOrdnerabVistaToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.OeffentlicherOrdnerabVistaToolStripMenuItem.Text = "Öffentlicher Ordner (ab Vista)"
        '
        'GemeinsameDateienToolStripMenuItem
        '
        Me.GemeinsameDateienToolStripMenuItem.Name = "GemeinsameDateienToolStripMenuItem"
        Me.GemeinsameDateienToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.GemeinsameDateienToolStripMenuItem.Text = "Gemeinsame Dateien"
        '
        'AnwendungsdatenToolStripMenuItem
        '
        Me.AnwendungsdatenToolStripMenuItem.Name = "AnwendungsdatenToolStripMenuItem"
        Me.AnwendungsdatenToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.AnwendungsdatenToolStripMenuItem.Text = "Anwendungsdaten"
        '
        'HomeVerzeichnisToolStripMenuItem
        '
        Me.HomeVerzeichnisToolStripMenuItem.Name = "HomeVerzeichnisToolStripMenuItem"
        Me.HomeVerzeichnisToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.HomeVerzeichnisToolStripMenuItem.Text = "Home-Verzeichnis"
        '
        'HomeLaufwerkToolStripMenuItem
        '
        Me.HomeLaufwerkToolStripMenuItem.Name = "HomeLaufwerkToolStripMenuItem"
        Me.HomeLaufwerkToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.HomeLaufwerkToolStripMenuItem.Text = "Home-Laufwerk"
        '
        'WindowsLaufwerkToolStripMenuItem
        '
        Me.WindowsLaufwerkToolStripMenuItem.Name = "WindowsLaufwerkToolStripMenuItem"
        Me.WindowsLaufwerkToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.WindowsLaufwerkToolStripMenuItem.Text = "Windows-Laufwerk"
        '
        'DomaenennameToolStripMenuItem
        '
        Me.DomaenennameToolStripMenuItem.Name = "DomaenennameToolStripMenuItem"
        Me.DomaenennameToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.DomaenennameToolStripMenuItem.Text = "Domänenname"
        '
        'DomaenenservernameToolStripMenuItem
        '
        Me.DomaenenservernameToolStripMenuItem.Name = "DomaenenservernameToolStripMenuItem"
        Me.DomaenenservernameToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.DomaenenservernameToolStripMenuItem.Text = "Domänenservername"
        '
        'ComputernameToolStripMenuItem
        '
        Me.ComputernameToolStripMenuItem.Name = "ComputernameToolStripMenuItem"
        Me.ComputernameToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.ComputernameToolStripMenuItem.Text = "Computername"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.Black
        Me.Label18.Location = New System.Drawing.Point(15, 50)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(93, 13)
        Me.Label18.TabIndex = 9
        Me.Label18.Text = "Ablageverzeichnis"
        Me.Label18.Visible = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.Black
        Me.Label19.Location = New System.Drawing.Point(15, 28)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(52, 13)
        Me.Label19.TabIndex = 7
        Me.Label19.Text = "Ablageart"
        '
        'grpcRM_Net
        '
        Me.grpcRM_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpcRM_Net.Controls.Add(Me.txtcRMPW_Net)
        Me.grpcRM_Net.Controls.Add(Me.Label21)
        Me.grpcRM_Net.Controls.Add(Me.Label6)
        Me.grpcRM_Net.Controls.Add(Me.btnPhotoPath_Net)
        Me.grpcRM_Net.Controls.Add(Me.cmbcRMUser_Net)
        Me.grpcRM_Net.Controls.Add(Me.txtPhotoPath_Net)
        Me.grpcRM_Net.Controls.Add(Me.Label8)
        Me.grpcRM_Net.Controls.Add(Me.btnProjectPath_Net)
        Me.grpcRM_Net.Controls.Add(Me.txtProjectPath_Net)
        Me.grpcRM_Net.Controls.Add(Me.Label7)
        Me.grpcRM_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpcRM_Net.ForeColor = System.Drawing.Color.Blue
        Me.grpcRM_Net.Location = New System.Drawing.Point(11, 12)
        Me.grpcRM_Net.Name = "grpcRM_Net"
        Me.grpcRM_Net.Size = New System.Drawing.Size(749, 100)
        Me.grpcRM_Net.TabIndex = 2
        Me.grpcRM_Net.TabStop = False
        Me.grpcRM_Net.Text = "cRM-Anbindung"
        '
        'txtcRMPW_Net
        '
        Me.txtcRMPW_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcRMPW_Net.Location = New System.Drawing.Point(464, 70)
        Me.txtcRMPW_Net.Name = "txtcRMPW_Net"
        Me.txtcRMPW_Net.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtcRMPW_Net.Size = New System.Drawing.Size(252, 20)
        Me.txtcRMPW_Net.TabIndex = 5
        UltraToolTipInfo37.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Geben Sie hier das Passwort ein, das Sie auch" & _
            " bei der Anmeldung im cRM verwenden</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtcRMPW_Net, UltraToolTipInfo37)
        Me.txtcRMPW_Net.UseSystemPasswordChar = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.Color.Black
        Me.Label21.Location = New System.Drawing.Point(408, 73)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(50, 13)
        Me.Label21.TabIndex = 13
        Me.Label21.Text = "Passwort"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(15, 73)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "cRM-Benutzername"
        '
        'btnPhotoPath_Net
        '
        Me.btnPhotoPath_Net.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPhotoPath_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPhotoPath_Net.ImageIndex = 0
        Me.btnPhotoPath_Net.ImageList = Me.ImageList2
        Me.btnPhotoPath_Net.Location = New System.Drawing.Point(718, 45)
        Me.btnPhotoPath_Net.Name = "btnPhotoPath_Net"
        Me.btnPhotoPath_Net.Size = New System.Drawing.Size(25, 25)
        Me.btnPhotoPath_Net.TabIndex = 3
        UltraToolTipInfo38.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Fotoverzeichnis suchen...</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnPhotoPath_Net, UltraToolTipInfo38)
        Me.btnPhotoPath_Net.UseVisualStyleBackColor = True
        '
        'cmbcRMUser_Net
        '
        Me.cmbcRMUser_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbcRMUser_Net.FormattingEnabled = True
        Me.cmbcRMUser_Net.Location = New System.Drawing.Point(124, 70)
        Me.cmbcRMUser_Net.Name = "cmbcRMUser_Net"
        Me.cmbcRMUser_Net.Size = New System.Drawing.Size(275, 21)
        Me.cmbcRMUser_Net.Sorted = True
        Me.cmbcRMUser_Net.TabIndex = 4
        UltraToolTipInfo39.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo39.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMUser_Net, UltraToolTipInfo39)
        '
        'txtPhotoPath_Net
        '
        Me.txtPhotoPath_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPhotoPath_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPhotoPath_Net.Location = New System.Drawing.Point(124, 47)
        Me.txtPhotoPath_Net.Name = "txtPhotoPath_Net"
        Me.txtPhotoPath_Net.Size = New System.Drawing.Size(592, 20)
        Me.txtPhotoPath_Net.TabIndex = 2
        UltraToolTipInfo40.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Dieses Verzeichnis muss nur angegeben werden," & _
            " wenn im Datenmodell für Personen ein Foto-Feld spezifiziert wurde</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtPhotoPath_Net, UltraToolTipInfo40)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(15, 50)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(81, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Fotoverzeichnis"
        '
        'btnProjectPath_Net
        '
        Me.btnProjectPath_Net.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProjectPath_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProjectPath_Net.ImageIndex = 0
        Me.btnProjectPath_Net.ImageList = Me.ImageList2
        Me.btnProjectPath_Net.Location = New System.Drawing.Point(718, 22)
        Me.btnProjectPath_Net.Name = "btnProjectPath_Net"
        Me.btnProjectPath_Net.Size = New System.Drawing.Size(25, 25)
        Me.btnProjectPath_Net.TabIndex = 1
        UltraToolTipInfo41.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Projektverzeichnis suchen...</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnProjectPath_Net, UltraToolTipInfo41)
        Me.btnProjectPath_Net.UseVisualStyleBackColor = True
        '
        'txtProjectPath_Net
        '
        Me.txtProjectPath_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectPath_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProjectPath_Net.Location = New System.Drawing.Point(124, 24)
        Me.txtProjectPath_Net.Name = "txtProjectPath_Net"
        Me.txtProjectPath_Net.Size = New System.Drawing.Size(592, 20)
        Me.txtProjectPath_Net.TabIndex = 0
        UltraToolTipInfo42.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo42.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtProjectPath_Net, UltraToolTipInfo42)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(15, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(93, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Projektverzeichnis"
        '
        'grpConnection_Net
        '
        Me.grpConnection_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpConnection_Net.Controls.Add(Me.cmbDatabase_Net)
        Me.grpConnection_Net.Controls.Add(Me.cmbServer_Net)
        Me.grpConnection_Net.Controls.Add(Me.GroupBox4)
        Me.grpConnection_Net.Controls.Add(Me.Label2)
        Me.grpConnection_Net.Controls.Add(Me.Label1)
        Me.grpConnection_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpConnection_Net.ForeColor = System.Drawing.Color.Blue
        Me.grpConnection_Net.Location = New System.Drawing.Point(11, 124)
        Me.grpConnection_Net.Name = "grpConnection_Net"
        Me.grpConnection_Net.Size = New System.Drawing.Size(749, 173)
        Me.grpConnection_Net.TabIndex = 1
        Me.grpConnection_Net.TabStop = False
        Me.grpConnection_Net.Text = "Datenbank-Verbindung"
        '
        'cmbDatabase_Net
        '
        Me.cmbDatabase_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDatabase_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDatabase_Net.FormattingEnabled = True
        Me.cmbDatabase_Net.Location = New System.Drawing.Point(124, 44)
        Me.cmbDatabase_Net.Name = "cmbDatabase_Net"
        Me.cmbDatabase_Net.Size = New System.Drawing.Size(605, 21)
        Me.cmbDatabase_Net.Sorted = True
        Me.cmbDatabase_Net.TabIndex = 7
        UltraToolTipInfo43.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo43.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbDatabase_Net, UltraToolTipInfo43)
        '
        'cmbServer_Net
        '
        Me.cmbServer_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbServer_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbServer_Net.FormattingEnabled = True
        Me.cmbServer_Net.Location = New System.Drawing.Point(124, 20)
        Me.cmbServer_Net.Name = "cmbServer_Net"
        Me.cmbServer_Net.Size = New System.Drawing.Size(605, 21)
        Me.cmbServer_Net.Sorted = True
        Me.cmbServer_Net.TabIndex = 6
        UltraToolTipInfo44.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo44.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbServer_Net, UltraToolTipInfo44)
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.cmbSQLUser_Net)
        Me.GroupBox4.Controls.Add(Me.btnConnTest_Net)
        Me.GroupBox4.Controls.Add(Me.txtSQLPassword_Net)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.rbAuth_SQL_Net)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.rbAuth_Win_Net)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.ForeColor = System.Drawing.Color.Black
        Me.GroupBox4.Location = New System.Drawing.Point(18, 70)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(711, 93)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Anmeldung"
        '
        'cmbSQLUser_Net
        '
        Me.cmbSQLUser_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSQLUser_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSQLUser_Net.FormattingEnabled = True
        Me.cmbSQLUser_Net.Location = New System.Drawing.Point(106, 43)
        Me.cmbSQLUser_Net.Name = "cmbSQLUser_Net"
        Me.cmbSQLUser_Net.Size = New System.Drawing.Size(339, 21)
        Me.cmbSQLUser_Net.Sorted = True
        Me.cmbSQLUser_Net.TabIndex = 10
        UltraToolTipInfo45.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier den Namen des SQL-Benutzerkont" & _
            "os aus, über das Sie sich <br/>am SQL-Server anmelden, oder geben Sie den Namen d" & _
            "irekt ein</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbSQLUser_Net, UltraToolTipInfo45)
        '
        'btnConnTest_Net
        '
        Me.btnConnTest_Net.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConnTest_Net.Enabled = False
        Me.btnConnTest_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnTest_Net.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConnTest_Net.ImageIndex = 3
        Me.btnConnTest_Net.ImageList = Me.ImageList1
        Me.btnConnTest_Net.Location = New System.Drawing.Point(562, 29)
        Me.btnConnTest_Net.Name = "btnConnTest_Net"
        Me.btnConnTest_Net.Size = New System.Drawing.Size(136, 40)
        Me.btnConnTest_Net.TabIndex = 12
        Me.btnConnTest_Net.Text = "Verbindung testen"
        Me.btnConnTest_Net.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        UltraToolTipInfo46.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Prüfen, ob die Datenbankverbindung erreichbar" & _
            " ist</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnConnTest_Net, UltraToolTipInfo46)
        Me.btnConnTest_Net.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Open_32x32.png")
        Me.ImageList1.Images.SetKeyName(1, "save_32x32.png")
        Me.ImageList1.Images.SetKeyName(2, "License_32x32.png")
        Me.ImageList1.Images.SetKeyName(3, "Checkmark_32x32.png")
        Me.ImageList1.Images.SetKeyName(4, "AutoSettings32x32.png")
        Me.ImageList1.Images.SetKeyName(5, "Minus_32x32.png")
        Me.ImageList1.Images.SetKeyName(6, "Plus_32x32.png")
        Me.ImageList1.Images.SetKeyName(7, "Close_32x32.png")
        Me.ImageList1.Images.SetKeyName(8, "Refresh_32x32.png")
        '
        'txtSQLPassword_Net
        '
        Me.txtSQLPassword_Net.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSQLPassword_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSQLPassword_Net.Location = New System.Drawing.Point(106, 66)
        Me.txtSQLPassword_Net.Name = "txtSQLPassword_Net"
        Me.txtSQLPassword_Net.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSQLPassword_Net.Size = New System.Drawing.Size(339, 20)
        Me.txtSQLPassword_Net.TabIndex = 11
        UltraToolTipInfo47.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Geben Sie hier das Passwort des SQL-Kontos ei" & _
            "n</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtSQLPassword_Net, UltraToolTipInfo47)
        Me.txtSQLPassword_Net.UseSystemPasswordChar = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(15, 71)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Passwort"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(15, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Benutzername"
        '
        'rbAuth_SQL_Net
        '
        Me.rbAuth_SQL_Net.AutoSize = True
        Me.rbAuth_SQL_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAuth_SQL_Net.Location = New System.Drawing.Point(240, 22)
        Me.rbAuth_SQL_Net.Name = "rbAuth_SQL_Net"
        Me.rbAuth_SQL_Net.Size = New System.Drawing.Size(118, 17)
        Me.rbAuth_SQL_Net.TabIndex = 9
        Me.rbAuth_SQL_Net.TabStop = True
        Me.rbAuth_SQL_Net.Text = "SQL Benutzerkonto"
        UltraToolTipInfo48.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Sie sich über e" & _
            "in spezielles Konto am SQL-Server anmelden</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbAuth_SQL_Net, UltraToolTipInfo48)
        Me.rbAuth_SQL_Net.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(15, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Authentifizierung"
        '
        'rbAuth_Win_Net
        '
        Me.rbAuth_Win_Net.AutoSize = True
        Me.rbAuth_Win_Net.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAuth_Win_Net.Location = New System.Drawing.Point(109, 22)
        Me.rbAuth_Win_Net.Name = "rbAuth_Win_Net"
        Me.rbAuth_Win_Net.Size = New System.Drawing.Size(125, 17)
        Me.rbAuth_Win_Net.TabIndex = 8
        Me.rbAuth_Win_Net.TabStop = True
        Me.rbAuth_Win_Net.Text = "Windows-Anmeldung"
        UltraToolTipInfo49.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Sie sich am SQL" & _
            "-Server mit Ihrer Windows-Anmeldung legitimieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbAuth_Win_Net, UltraToolTipInfo49)
        Me.rbAuth_Win_Net.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(15, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Datenbank"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(15, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "SQL-Server"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.Panel_Local)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(771, 392)
        '
        'Panel_Local
        '
        Me.Panel_Local.Controls.Add(Me.grpDump_Local)
        Me.Panel_Local.Controls.Add(Me.grpcRM_Local)
        Me.Panel_Local.Controls.Add(Me.grpConnection_Local)
        Me.Panel_Local.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Local.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Local.Name = "Panel_Local"
        Me.Panel_Local.Size = New System.Drawing.Size(771, 392)
        Me.Panel_Local.TabIndex = 2
        '
        'grpDump_Local
        '
        Me.grpDump_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDump_Local.Controls.Add(Me.rbDump_DMS_Local)
        Me.grpDump_Local.Controls.Add(Me.rbDump_Database_Local)
        Me.grpDump_Local.Controls.Add(Me.rbDump_Folder_Local)
        Me.grpDump_Local.Controls.Add(Me.rbDump_None_Local)
        Me.grpDump_Local.Controls.Add(Me.btnDumpPath_Local)
        Me.grpDump_Local.Controls.Add(Me.txtDumpPath_Local)
        Me.grpDump_Local.Controls.Add(Me.Label17)
        Me.grpDump_Local.Controls.Add(Me.Label20)
        Me.grpDump_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDump_Local.ForeColor = System.Drawing.Color.Blue
        Me.grpDump_Local.Location = New System.Drawing.Point(11, 303)
        Me.grpDump_Local.Name = "grpDump_Local"
        Me.grpDump_Local.Size = New System.Drawing.Size(749, 82)
        Me.grpDump_Local.TabIndex = 4
        Me.grpDump_Local.TabStop = False
        Me.grpDump_Local.Text = "Mail-Ablage"
        '
        'rbDump_DMS_Local
        '
        Me.rbDump_DMS_Local.AutoSize = True
        Me.rbDump_DMS_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_DMS_Local.ForeColor = System.Drawing.Color.Black
        Me.rbDump_DMS_Local.Location = New System.Drawing.Point(592, 26)
        Me.rbDump_DMS_Local.Name = "rbDump_DMS_Local"
        Me.rbDump_DMS_Local.Size = New System.Drawing.Size(98, 17)
        Me.rbDump_DMS_Local.TabIndex = 19
        Me.rbDump_DMS_Local.TabStop = True
        Me.rbDump_DMS_Local.Text = "Ablage im DMS"
        UltraToolTipInfo11.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo11.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_DMS_Local, UltraToolTipInfo11)
        Me.rbDump_DMS_Local.UseVisualStyleBackColor = True
        Me.rbDump_DMS_Local.Visible = False
        '
        'rbDump_Database_Local
        '
        Me.rbDump_Database_Local.AutoSize = True
        Me.rbDump_Database_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_Database_Local.ForeColor = System.Drawing.Color.Black
        Me.rbDump_Database_Local.Location = New System.Drawing.Point(436, 26)
        Me.rbDump_Database_Local.Name = "rbDump_Database_Local"
        Me.rbDump_Database_Local.Size = New System.Drawing.Size(143, 17)
        Me.rbDump_Database_Local.TabIndex = 15
        Me.rbDump_Database_Local.TabStop = True
        Me.rbDump_Database_Local.Text = "Ablage in der Datenbank"
        UltraToolTipInfo12.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo12.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_Database_Local, UltraToolTipInfo12)
        Me.rbDump_Database_Local.UseVisualStyleBackColor = True
        '
        'rbDump_Folder_Local
        '
        Me.rbDump_Folder_Local.AutoSize = True
        Me.rbDump_Folder_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_Folder_Local.ForeColor = System.Drawing.Color.Black
        Me.rbDump_Folder_Local.Location = New System.Drawing.Point(258, 26)
        Me.rbDump_Folder_Local.Name = "rbDump_Folder_Local"
        Me.rbDump_Folder_Local.Size = New System.Drawing.Size(162, 17)
        Me.rbDump_Folder_Local.TabIndex = 14
        Me.rbDump_Folder_Local.TabStop = True
        Me.rbDump_Folder_Local.Text = "Ablage auf lokalem Laufwerk"
        UltraToolTipInfo13.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo13.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_Folder_Local, UltraToolTipInfo13)
        Me.rbDump_Folder_Local.UseVisualStyleBackColor = True
        '
        'rbDump_None_Local
        '
        Me.rbDump_None_Local.AutoSize = True
        Me.rbDump_None_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDump_None_Local.ForeColor = System.Drawing.Color.Black
        Me.rbDump_None_Local.Location = New System.Drawing.Point(127, 26)
        Me.rbDump_None_Local.Name = "rbDump_None_Local"
        Me.rbDump_None_Local.Size = New System.Drawing.Size(109, 17)
        Me.rbDump_None_Local.TabIndex = 13
        Me.rbDump_None_Local.TabStop = True
        Me.rbDump_None_Local.Text = "keine Mail-Ablage"
        UltraToolTipInfo14.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Mails nicht auß" & _
            "erhalb von Outlook abgelegt werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbDump_None_Local, UltraToolTipInfo14)
        Me.rbDump_None_Local.UseVisualStyleBackColor = True
        '
        'btnDumpPath_Local
        '
        Me.btnDumpPath_Local.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDumpPath_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDumpPath_Local.ImageIndex = 0
        Me.btnDumpPath_Local.ImageList = Me.ImageList2
        Me.btnDumpPath_Local.Location = New System.Drawing.Point(718, 45)
        Me.btnDumpPath_Local.Name = "btnDumpPath_Local"
        Me.btnDumpPath_Local.Size = New System.Drawing.Size(25, 25)
        Me.btnDumpPath_Local.TabIndex = 17
        UltraToolTipInfo15.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Ablageverzeichnis suchen...</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnDumpPath_Local, UltraToolTipInfo15)
        Me.btnDumpPath_Local.UseVisualStyleBackColor = True
        Me.btnDumpPath_Local.Visible = False
        '
        'txtDumpPath_Local
        '
        Me.txtDumpPath_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDumpPath_Local.ContextMenuStrip = Me.ContextMenuStrip_PathVars
        Me.txtDumpPath_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDumpPath_Local.Location = New System.Drawing.Point(124, 47)
        Me.txtDumpPath_Local.Name = "txtDumpPath_Local"
        Me.txtDumpPath_Local.Size = New System.Drawing.Size(592, 20)
        Me.txtDumpPath_Local.TabIndex = 16
        UltraToolTipInfo16.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Geben Sie das Ablageverzeichnis ein, wenn Sie" & _
            " die Ablage als Datei oder <br/>in der Datenbank verwenden. Rechtsklick um Pfad-V" & _
            "ariablen einzufügen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtDumpPath_Local, UltraToolTipInfo16)
        Me.txtDumpPath_Local.Visible = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.Black
        Me.Label17.Location = New System.Drawing.Point(15, 50)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(93, 13)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "Ablageverzeichnis"
        Me.Label17.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Black
        Me.Label20.Location = New System.Drawing.Point(15, 28)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(52, 13)
        Me.Label20.TabIndex = 7
        Me.Label20.Text = "Ablageart"
        '
        'grpcRM_Local
        '
        Me.grpcRM_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpcRM_Local.Controls.Add(Me.txtcRMPW_Local)
        Me.grpcRM_Local.Controls.Add(Me.Label22)
        Me.grpcRM_Local.Controls.Add(Me.Label11)
        Me.grpcRM_Local.Controls.Add(Me.cmbcRMUser_Local)
        Me.grpcRM_Local.Controls.Add(Me.btnPhotoPath_Local)
        Me.grpcRM_Local.Controls.Add(Me.txtPhotoPath_Local)
        Me.grpcRM_Local.Controls.Add(Me.Label9)
        Me.grpcRM_Local.Controls.Add(Me.btnProjectPath_Local)
        Me.grpcRM_Local.Controls.Add(Me.txtProjectPath_Local)
        Me.grpcRM_Local.Controls.Add(Me.Label10)
        Me.grpcRM_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpcRM_Local.ForeColor = System.Drawing.Color.Blue
        Me.grpcRM_Local.Location = New System.Drawing.Point(11, 12)
        Me.grpcRM_Local.Name = "grpcRM_Local"
        Me.grpcRM_Local.Size = New System.Drawing.Size(749, 100)
        Me.grpcRM_Local.TabIndex = 2
        Me.grpcRM_Local.TabStop = False
        Me.grpcRM_Local.Text = "cRM-Anbindung"
        '
        'txtcRMPW_Local
        '
        Me.txtcRMPW_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcRMPW_Local.Location = New System.Drawing.Point(464, 70)
        Me.txtcRMPW_Local.Name = "txtcRMPW_Local"
        Me.txtcRMPW_Local.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtcRMPW_Local.Size = New System.Drawing.Size(252, 20)
        Me.txtcRMPW_Local.TabIndex = 5
        UltraToolTipInfo17.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Geben Sie hier das Passwort ein, das Sie auch" & _
            " bei der Anmeldung im cRM verwenden</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtcRMPW_Local, UltraToolTipInfo17)
        Me.txtcRMPW_Local.UseSystemPasswordChar = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.Color.Black
        Me.Label22.Location = New System.Drawing.Point(408, 73)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(50, 13)
        Me.Label22.TabIndex = 15
        Me.Label22.Text = "Passwort"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(15, 73)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(101, 13)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "cRM-Benutzername"
        '
        'cmbcRMUser_Local
        '
        Me.cmbcRMUser_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbcRMUser_Local.FormattingEnabled = True
        Me.cmbcRMUser_Local.Location = New System.Drawing.Point(124, 70)
        Me.cmbcRMUser_Local.Name = "cmbcRMUser_Local"
        Me.cmbcRMUser_Local.Size = New System.Drawing.Size(275, 21)
        Me.cmbcRMUser_Local.Sorted = True
        Me.cmbcRMUser_Local.TabIndex = 4
        UltraToolTipInfo18.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo18.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMUser_Local, UltraToolTipInfo18)
        '
        'btnPhotoPath_Local
        '
        Me.btnPhotoPath_Local.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPhotoPath_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPhotoPath_Local.ImageIndex = 0
        Me.btnPhotoPath_Local.ImageList = Me.ImageList2
        Me.btnPhotoPath_Local.Location = New System.Drawing.Point(718, 45)
        Me.btnPhotoPath_Local.Name = "btnPhotoPath_Local"
        Me.btnPhotoPath_Local.Size = New System.Drawing.Size(25, 25)
        Me.btnPhotoPath_Local.TabIndex = 3
        UltraToolTipInfo19.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Fotoverzeichnis suchen...</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnPhotoPath_Local, UltraToolTipInfo19)
        Me.btnPhotoPath_Local.UseVisualStyleBackColor = True
        '
        'txtPhotoPath_Local
        '
        Me.txtPhotoPath_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPhotoPath_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPhotoPath_Local.Location = New System.Drawing.Point(124, 47)
        Me.txtPhotoPath_Local.Name = "txtPhotoPath_Local"
        Me.txtPhotoPath_Local.Size = New System.Drawing.Size(592, 20)
        Me.txtPhotoPath_Local.TabIndex = 2
        UltraToolTipInfo20.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Dieses Verzeichnis muss nur angegeben werden," & _
            " wenn im Datenmodell für Personen ein Foto-Feld spezifiziert wurde</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtPhotoPath_Local, UltraToolTipInfo20)
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(15, 50)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(81, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Fotoverzeichnis"
        '
        'btnProjectPath_Local
        '
        Me.btnProjectPath_Local.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProjectPath_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProjectPath_Local.ImageIndex = 0
        Me.btnProjectPath_Local.ImageList = Me.ImageList2
        Me.btnProjectPath_Local.Location = New System.Drawing.Point(718, 22)
        Me.btnProjectPath_Local.Name = "btnProjectPath_Local"
        Me.btnProjectPath_Local.Size = New System.Drawing.Size(25, 25)
        Me.btnProjectPath_Local.TabIndex = 1
        UltraToolTipInfo21.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Projektverzeichnis suchen...</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnProjectPath_Local, UltraToolTipInfo21)
        Me.btnProjectPath_Local.UseVisualStyleBackColor = True
        '
        'txtProjectPath_Local
        '
        Me.txtProjectPath_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProjectPath_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProjectPath_Local.Location = New System.Drawing.Point(124, 24)
        Me.txtProjectPath_Local.Name = "txtProjectPath_Local"
        Me.txtProjectPath_Local.Size = New System.Drawing.Size(592, 20)
        Me.txtProjectPath_Local.TabIndex = 0
        UltraToolTipInfo22.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo22.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtProjectPath_Local, UltraToolTipInfo22)
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(15, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(93, 13)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "Projektverzeichnis"
        '
        'grpConnection_Local
        '
        Me.grpConnection_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpConnection_Local.Controls.Add(Me.cmbDatabase_Local)
        Me.grpConnection_Local.Controls.Add(Me.cmbServer_Local)
        Me.grpConnection_Local.Controls.Add(Me.GroupBox7)
        Me.grpConnection_Local.Controls.Add(Me.Label15)
        Me.grpConnection_Local.Controls.Add(Me.Label16)
        Me.grpConnection_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpConnection_Local.ForeColor = System.Drawing.Color.Blue
        Me.grpConnection_Local.Location = New System.Drawing.Point(11, 124)
        Me.grpConnection_Local.Name = "grpConnection_Local"
        Me.grpConnection_Local.Size = New System.Drawing.Size(749, 202)
        Me.grpConnection_Local.TabIndex = 1
        Me.grpConnection_Local.TabStop = False
        Me.grpConnection_Local.Text = "Datenbank-Verbindung"
        '
        'cmbDatabase_Local
        '
        Me.cmbDatabase_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDatabase_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDatabase_Local.FormattingEnabled = True
        Me.cmbDatabase_Local.Location = New System.Drawing.Point(124, 44)
        Me.cmbDatabase_Local.Name = "cmbDatabase_Local"
        Me.cmbDatabase_Local.Size = New System.Drawing.Size(605, 21)
        Me.cmbDatabase_Local.Sorted = True
        Me.cmbDatabase_Local.TabIndex = 7
        UltraToolTipInfo23.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo23.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbDatabase_Local, UltraToolTipInfo23)
        '
        'cmbServer_Local
        '
        Me.cmbServer_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbServer_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbServer_Local.FormattingEnabled = True
        Me.cmbServer_Local.Location = New System.Drawing.Point(124, 20)
        Me.cmbServer_Local.Name = "cmbServer_Local"
        Me.cmbServer_Local.Size = New System.Drawing.Size(605, 21)
        Me.cmbServer_Local.Sorted = True
        Me.cmbServer_Local.TabIndex = 6
        UltraToolTipInfo24.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo24.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbServer_Local, UltraToolTipInfo24)
        '
        'GroupBox7
        '
        Me.GroupBox7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox7.Controls.Add(Me.cmbSQLUser_Local)
        Me.GroupBox7.Controls.Add(Me.btnConnTest_Local)
        Me.GroupBox7.Controls.Add(Me.txtSQLPassword_Local)
        Me.GroupBox7.Controls.Add(Me.Label12)
        Me.GroupBox7.Controls.Add(Me.Label13)
        Me.GroupBox7.Controls.Add(Me.rbAuth_SQL_Local)
        Me.GroupBox7.Controls.Add(Me.Label14)
        Me.GroupBox7.Controls.Add(Me.rbAuth_Win_Local)
        Me.GroupBox7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox7.ForeColor = System.Drawing.Color.Black
        Me.GroupBox7.Location = New System.Drawing.Point(18, 70)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(711, 93)
        Me.GroupBox7.TabIndex = 3
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Anmeldung"
        '
        'cmbSQLUser_Local
        '
        Me.cmbSQLUser_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSQLUser_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSQLUser_Local.FormattingEnabled = True
        Me.cmbSQLUser_Local.Location = New System.Drawing.Point(106, 43)
        Me.cmbSQLUser_Local.Name = "cmbSQLUser_Local"
        Me.cmbSQLUser_Local.Size = New System.Drawing.Size(339, 21)
        Me.cmbSQLUser_Local.Sorted = True
        Me.cmbSQLUser_Local.TabIndex = 10
        UltraToolTipInfo25.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier den Namen des SQL-Benutzerkont" & _
            "os aus, über das Sie sich <br/>am SQL-Server anmelden, oder geben Sie den Namen d" & _
            "irekt ein</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbSQLUser_Local, UltraToolTipInfo25)
        '
        'btnConnTest_Local
        '
        Me.btnConnTest_Local.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConnTest_Local.Enabled = False
        Me.btnConnTest_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnTest_Local.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConnTest_Local.ImageIndex = 3
        Me.btnConnTest_Local.ImageList = Me.ImageList1
        Me.btnConnTest_Local.Location = New System.Drawing.Point(562, 29)
        Me.btnConnTest_Local.Name = "btnConnTest_Local"
        Me.btnConnTest_Local.Size = New System.Drawing.Size(136, 40)
        Me.btnConnTest_Local.TabIndex = 12
        Me.btnConnTest_Local.Text = "Verbindung testen"
        Me.btnConnTest_Local.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        UltraToolTipInfo26.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Prüfen, ob die Datenbankverbindung erreichbar" & _
            " ist</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnConnTest_Local, UltraToolTipInfo26)
        Me.btnConnTest_Local.UseVisualStyleBackColor = True
        '
        'txtSQLPassword_Local
        '
        Me.txtSQLPassword_Local.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSQLPassword_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSQLPassword_Local.Location = New System.Drawing.Point(106, 66)
        Me.txtSQLPassword_Local.Name = "txtSQLPassword_Local"
        Me.txtSQLPassword_Local.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSQLPassword_Local.Size = New System.Drawing.Size(339, 20)
        Me.txtSQLPassword_Local.TabIndex = 11
        UltraToolTipInfo27.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Geben Sie hier das Passwort des SQL-Kontos ei" & _
            "n</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.txtSQLPassword_Local, UltraToolTipInfo27)
        Me.txtSQLPassword_Local.UseSystemPasswordChar = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.Black
        Me.Label12.Location = New System.Drawing.Point(15, 71)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(50, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Passwort"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(15, 48)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(75, 13)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Benutzername"
        '
        'rbAuth_SQL_Local
        '
        Me.rbAuth_SQL_Local.AutoSize = True
        Me.rbAuth_SQL_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAuth_SQL_Local.Location = New System.Drawing.Point(240, 22)
        Me.rbAuth_SQL_Local.Name = "rbAuth_SQL_Local"
        Me.rbAuth_SQL_Local.Size = New System.Drawing.Size(118, 17)
        Me.rbAuth_SQL_Local.TabIndex = 9
        Me.rbAuth_SQL_Local.TabStop = True
        Me.rbAuth_SQL_Local.Text = "SQL Benutzerkonto"
        UltraToolTipInfo28.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Sie sich über e" & _
            "in spezielles Konto am SQL-Server anmelden</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbAuth_SQL_Local, UltraToolTipInfo28)
        Me.rbAuth_SQL_Local.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(15, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(85, 13)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Authentifizierung"
        '
        'rbAuth_Win_Local
        '
        Me.rbAuth_Win_Local.AutoSize = True
        Me.rbAuth_Win_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAuth_Win_Local.Location = New System.Drawing.Point(109, 22)
        Me.rbAuth_Win_Local.Name = "rbAuth_Win_Local"
        Me.rbAuth_Win_Local.Size = New System.Drawing.Size(125, 17)
        Me.rbAuth_Win_Local.TabIndex = 8
        Me.rbAuth_Win_Local.TabStop = True
        Me.rbAuth_Win_Local.Text = "Windows-Anmeldung"
        UltraToolTipInfo29.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Sie sich am SQL" & _
            "-Server mit Ihrer Windows-Anmeldung legitimieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbAuth_Win_Local, UltraToolTipInfo29)
        Me.rbAuth_Win_Local.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.Black
        Me.Label15.Location = New System.Drawing.Point(15, 49)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(60, 13)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Datenbank"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.Black
        Me.Label16.Location = New System.Drawing.Point(15, 25)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(62, 13)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "SQL-Server"
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.UltraSplitter1)
        Me.UltraTabPageControl3.Controls.Add(Me.GroupBox1)
        Me.UltraTabPageControl3.Controls.Add(Me.grdGeneral)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(771, 392)
        '
        'UltraSplitter1
        '
        Me.UltraSplitter1.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.UltraSplitter1.DragIndicatorColor = System.Drawing.Color.Blue
        Me.UltraSplitter1.DragIndicatorOpacity = 0.5
        Me.UltraSplitter1.Location = New System.Drawing.Point(462, 0)
        Me.UltraSplitter1.Name = "UltraSplitter1"
        Me.UltraSplitter1.RestoreExtent = 462
        Me.UltraSplitter1.Size = New System.Drawing.Size(6, 392)
        Me.UltraSplitter1.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblGeneralHelp)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(462, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(309, 392)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Erläuterung"
        '
        'lblGeneralHelp
        '
        Me.lblGeneralHelp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblGeneralHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGeneralHelp.Location = New System.Drawing.Point(9, 17)
        Me.lblGeneralHelp.Name = "lblGeneralHelp"
        Me.lblGeneralHelp.Size = New System.Drawing.Size(295, 349)
        Me.lblGeneralHelp.TabIndex = 4
        '
        'grdGeneral
        '
        Me.grdGeneral.Dock = System.Windows.Forms.DockStyle.Left
        Me.grdGeneral.Location = New System.Drawing.Point(0, 0)
        Me.grdGeneral.Name = "grdGeneral"
        Me.grdGeneral.Size = New System.Drawing.Size(462, 392)
        Me.grdGeneral.TabIndex = 0
        UltraToolTipInfo30.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo30.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.grdGeneral, UltraToolTipInfo30)
        '
        'UltraTabPageControl4
        '
        Me.UltraTabPageControl4.Controls.Add(Me.lblWorkmode)
        Me.UltraTabPageControl4.Controls.Add(Me.GroupBox5)
        Me.UltraTabPageControl4.Controls.Add(Me.lblView)
        Me.UltraTabPageControl4.Controls.Add(Me.btnClose)
        Me.UltraTabPageControl4.Controls.Add(Me.cmbWorkMode)
        Me.UltraTabPageControl4.Controls.Add(Me.chkAutoSwitch)
        Me.UltraTabPageControl4.Location = New System.Drawing.Point(1, 23)
        Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
        Me.UltraTabPageControl4.Size = New System.Drawing.Size(781, 88)
        '
        'lblWorkmode
        '
        Me.lblWorkmode.Location = New System.Drawing.Point(8, 72)
        Me.lblWorkmode.Name = "lblWorkmode"
        Me.lblWorkmode.Size = New System.Drawing.Size(179, 14)
        Me.lblWorkmode.TabIndex = 16
        Me.lblWorkmode.Text = "Betriebsmodi"
        Me.lblWorkmode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox5
        '
        Me.GroupBox5.Location = New System.Drawing.Point(202, 1)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(2, 86)
        Me.GroupBox5.TabIndex = 15
        Me.GroupBox5.TabStop = False
        '
        'lblView
        '
        Me.lblView.Location = New System.Drawing.Point(221, 72)
        Me.lblView.Name = "lblView"
        Me.lblView.Size = New System.Drawing.Size(103, 14)
        Me.lblView.TabIndex = 14
        Me.lblView.Text = "Ansicht"
        Me.lblView.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnClose
        '
        Me.btnClose.FlatAppearance.BorderSize = 0
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnClose.ImageIndex = 7
        Me.btnClose.ImageList = Me.ImageList1
        Me.btnClose.Location = New System.Drawing.Point(221, 3)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(103, 67)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Text = "Schließen"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo5.ToolTipTextFormatted = "Schliesst den Dialog der Einstellungen"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnClose, UltraToolTipInfo5)
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'cmbWorkMode
        '
        Me.cmbWorkMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWorkMode.FormattingEnabled = True
        Me.cmbWorkMode.Items.AddRange(New Object() {"Netzwerk und lokal", "Nur Netzwerk", "Nur lokal"})
        Me.cmbWorkMode.Location = New System.Drawing.Point(8, 9)
        Me.cmbWorkMode.Name = "cmbWorkMode"
        Me.cmbWorkMode.Size = New System.Drawing.Size(179, 21)
        Me.cmbWorkMode.TabIndex = 0
        UltraToolTipInfo6.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie aus, ob Sie nur mit einem cRM-Proj" & _
            "ekt im Netzwerk, lokal oder beidem arbeiten</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbWorkMode, UltraToolTipInfo6)
        '
        'chkAutoSwitch
        '
        Me.chkAutoSwitch.AutoSize = True
        Me.chkAutoSwitch.Location = New System.Drawing.Point(8, 36)
        Me.chkAutoSwitch.Name = "chkAutoSwitch"
        Me.chkAutoSwitch.Size = New System.Drawing.Size(140, 17)
        Me.chkAutoSwitch.TabIndex = 1
        Me.chkAutoSwitch.Text = "automatisch umschalten"
        UltraToolTipInfo7.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn der Connect" & _
            "or bei Wechsel der <br/>Netzwerkverbindung autom. die Betriebsart wechseln soll (" & _
            "empfohlen)</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkAutoSwitch, UltraToolTipInfo7)
        Me.chkAutoSwitch.UseVisualStyleBackColor = True
        Me.chkAutoSwitch.Visible = False
        '
        'UltraTabPageControl6
        '
        Me.UltraTabPageControl6.Controls.Add(Me.GroupBox2)
        Me.UltraTabPageControl6.Controls.Add(Me.lblSettings)
        Me.UltraTabPageControl6.Controls.Add(Me.lblLicense)
        Me.UltraTabPageControl6.Controls.Add(Me.btnSaveSettings)
        Me.UltraTabPageControl6.Controls.Add(Me.btnLicense)
        Me.UltraTabPageControl6.Controls.Add(Me.btnLoadSettings)
        Me.UltraTabPageControl6.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl6.Name = "UltraTabPageControl6"
        Me.UltraTabPageControl6.Size = New System.Drawing.Size(781, 88)
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(138, 1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(2, 86)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        '
        'lblSettings
        '
        Me.lblSettings.Location = New System.Drawing.Point(158, 72)
        Me.lblSettings.Name = "lblSettings"
        Me.lblSettings.Size = New System.Drawing.Size(215, 14)
        Me.lblSettings.TabIndex = 10
        Me.lblSettings.Text = "Einstellungen teilen"
        Me.lblSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLicense
        '
        Me.lblLicense.Location = New System.Drawing.Point(6, 72)
        Me.lblLicense.Name = "lblLicense"
        Me.lblLicense.Size = New System.Drawing.Size(113, 14)
        Me.lblLicense.TabIndex = 9
        Me.lblLicense.Text = "Lizensierung"
        Me.lblLicense.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSaveSettings
        '
        Me.btnSaveSettings.FlatAppearance.BorderSize = 0
        Me.btnSaveSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveSettings.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSaveSettings.ImageIndex = 1
        Me.btnSaveSettings.ImageList = Me.ImageList1
        Me.btnSaveSettings.Location = New System.Drawing.Point(158, 3)
        Me.btnSaveSettings.Name = "btnSaveSettings"
        Me.btnSaveSettings.Size = New System.Drawing.Size(103, 67)
        Me.btnSaveSettings.TabIndex = 3
        Me.btnSaveSettings.Text = "veröffentlichen"
        Me.btnSaveSettings.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo8.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo8.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnSaveSettings, UltraToolTipInfo8)
        Me.btnSaveSettings.UseVisualStyleBackColor = True
        Me.btnSaveSettings.Visible = False
        '
        'btnLicense
        '
        Me.btnLicense.Enabled = False
        Me.btnLicense.FlatAppearance.BorderSize = 0
        Me.btnLicense.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLicense.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnLicense.ImageIndex = 3
        Me.btnLicense.ImageList = Me.ImageList1
        Me.btnLicense.Location = New System.Drawing.Point(8, 3)
        Me.btnLicense.Name = "btnLicense"
        Me.btnLicense.Size = New System.Drawing.Size(111, 67)
        Me.btnLicense.TabIndex = 2
        Me.btnLicense.Text = "Lizenz eingeben"
        Me.btnLicense.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo9.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Einen neuen Lizenz-Code&edsp;&edsp;für den cRM" & _
            "-Connector für Outlook aktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnLicense, UltraToolTipInfo9)
        Me.btnLicense.UseVisualStyleBackColor = True
        '
        'btnLoadSettings
        '
        Me.btnLoadSettings.Enabled = False
        Me.btnLoadSettings.FlatAppearance.BorderSize = 0
        Me.btnLoadSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoadSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoadSettings.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnLoadSettings.ImageIndex = 0
        Me.btnLoadSettings.ImageList = Me.ImageList1
        Me.btnLoadSettings.Location = New System.Drawing.Point(270, 3)
        Me.btnLoadSettings.Name = "btnLoadSettings"
        Me.btnLoadSettings.Size = New System.Drawing.Size(103, 67)
        Me.btnLoadSettings.TabIndex = 4
        Me.btnLoadSettings.Text = "laden"
        Me.btnLoadSettings.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo10.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo10.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnLoadSettings, UltraToolTipInfo10)
        Me.btnLoadSettings.UseVisualStyleBackColor = True
        Me.btnLoadSettings.Visible = False
        '
        'UltraTabPageControl5
        '
        Me.UltraTabPageControl5.Controls.Add(Me.btnForceTriggers)
        Me.UltraTabPageControl5.Controls.Add(Me.GroupBox3)
        Me.UltraTabPageControl5.Controls.Add(Me.lblDatamodel)
        Me.UltraTabPageControl5.Controls.Add(Me.lblStructure)
        Me.UltraTabPageControl5.Controls.Add(Me.btnCollapseProps)
        Me.UltraTabPageControl5.Controls.Add(Me.btnAutoModel)
        Me.UltraTabPageControl5.Controls.Add(Me.btnExpandProps)
        Me.UltraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl5.Name = "UltraTabPageControl5"
        Me.UltraTabPageControl5.Size = New System.Drawing.Size(781, 88)
        '
        'btnForceTriggers
        '
        Me.btnForceTriggers.FlatAppearance.BorderSize = 0
        Me.btnForceTriggers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnForceTriggers.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnForceTriggers.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnForceTriggers.ImageIndex = 8
        Me.btnForceTriggers.ImageList = Me.ImageList1
        Me.btnForceTriggers.Location = New System.Drawing.Point(377, 3)
        Me.btnForceTriggers.Name = "btnForceTriggers"
        Me.btnForceTriggers.Size = New System.Drawing.Size(103, 67)
        Me.btnForceTriggers.TabIndex = 13
        Me.btnForceTriggers.Text = "Trigger aktualisieren"
        Me.btnForceTriggers.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo1.ToolTipTextFormatted = "Erzwingt eine Aktualisierung aller Datenbank-Objekte, die Änderungen überwachen u" & _
            "nd an den cRM-Connector melden"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnForceTriggers, UltraToolTipInfo1)
        Me.btnForceTriggers.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(243, 1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(2, 86)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        '
        'lblDatamodel
        '
        Me.lblDatamodel.Location = New System.Drawing.Point(262, 72)
        Me.lblDatamodel.Name = "lblDatamodel"
        Me.lblDatamodel.Size = New System.Drawing.Size(218, 14)
        Me.lblDatamodel.TabIndex = 9
        Me.lblDatamodel.Text = "Datenmodell"
        Me.lblDatamodel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStructure
        '
        Me.lblStructure.Location = New System.Drawing.Point(8, 72)
        Me.lblStructure.Name = "lblStructure"
        Me.lblStructure.Size = New System.Drawing.Size(215, 14)
        Me.lblStructure.TabIndex = 8
        Me.lblStructure.Text = "Struktur"
        Me.lblStructure.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCollapseProps
        '
        Me.btnCollapseProps.FlatAppearance.BorderSize = 0
        Me.btnCollapseProps.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCollapseProps.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCollapseProps.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCollapseProps.ImageIndex = 5
        Me.btnCollapseProps.ImageList = Me.ImageList1
        Me.btnCollapseProps.Location = New System.Drawing.Point(120, 3)
        Me.btnCollapseProps.Name = "btnCollapseProps"
        Me.btnCollapseProps.Size = New System.Drawing.Size(103, 67)
        Me.btnCollapseProps.TabIndex = 2
        Me.btnCollapseProps.Text = "Alles einklappen"
        Me.btnCollapseProps.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo2.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Alle Abschnitte der Liste einklappen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnCollapseProps, UltraToolTipInfo2)
        Me.btnCollapseProps.UseVisualStyleBackColor = True
        '
        'btnAutoModel
        '
        Me.btnAutoModel.FlatAppearance.BorderSize = 0
        Me.btnAutoModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAutoModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAutoModel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnAutoModel.ImageIndex = 4
        Me.btnAutoModel.ImageList = Me.ImageList1
        Me.btnAutoModel.Location = New System.Drawing.Point(262, 3)
        Me.btnAutoModel.Name = "btnAutoModel"
        Me.btnAutoModel.Size = New System.Drawing.Size(103, 67)
        Me.btnAutoModel.TabIndex = 3
        Me.btnAutoModel.Text = "Auto-Erkennung"
        Me.btnAutoModel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo3.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Untersucht das Datenmodell auf bekannte Tabell" & _
            "en-/Feldnamen und trägt diese automatisch ein</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnAutoModel, UltraToolTipInfo3)
        Me.btnAutoModel.UseVisualStyleBackColor = True
        '
        'btnExpandProps
        '
        Me.btnExpandProps.FlatAppearance.BorderSize = 0
        Me.btnExpandProps.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExpandProps.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExpandProps.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnExpandProps.ImageIndex = 6
        Me.btnExpandProps.ImageList = Me.ImageList1
        Me.btnExpandProps.Location = New System.Drawing.Point(8, 3)
        Me.btnExpandProps.Name = "btnExpandProps"
        Me.btnExpandProps.Size = New System.Drawing.Size(103, 67)
        Me.btnExpandProps.TabIndex = 1
        Me.btnExpandProps.Text = "Alles ausklappen"
        Me.btnExpandProps.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        UltraToolTipInfo4.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Alle Abschnitte der Liste ausklappen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnExpandProps, UltraToolTipInfo4)
        Me.btnExpandProps.UseVisualStyleBackColor = True
        '
        'UltraTabControl1
        '
        Me.UltraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl2)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl3)
        Me.UltraTabControl1.Location = New System.Drawing.Point(6, 120)
        Me.UltraTabControl1.Name = "UltraTabControl1"
        Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.UltraTabControl1.Size = New System.Drawing.Size(775, 418)
        Me.UltraTabControl1.TabIndex = 5
        Appearance1.BackColor = System.Drawing.Color.LightSteelBlue
        UltraTab1.ActiveAppearance = Appearance1
        Appearance2.BackColor = System.Drawing.Color.LightSteelBlue
        UltraTab1.Appearance = Appearance2
        Appearance3.BackColor = System.Drawing.Color.LightSteelBlue
        UltraTab1.ClientAreaAppearance = Appearance3
        UltraTab1.CloseButtonVisibility = Infragistics.Win.UltraWinTabs.TabCloseButtonVisibility.Never
        Appearance4.BackColor = System.Drawing.Color.LightSteelBlue
        UltraTab1.HotTrackAppearance = Appearance4
        UltraTab1.Key = "Net"
        Appearance5.BackColor = System.Drawing.Color.LightSteelBlue
        UltraTab1.SelectedAppearance = Appearance5
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "Netzwerk"
        UltraTab1.ToolTipText = "Einstellungen für den Betrieb im Büro-Netzwerk"
        UltraTab2.Key = "Local"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "Lokal"
        UltraTab2.ToolTipText = "Einstellungen für den Betrieb ohne Netzwerkanbindung"
        UltraTab3.Key = "General"
        UltraTab3.TabPage = Me.UltraTabPageControl3
        UltraTab3.Text = "Allgemein"
        Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(771, 392)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'UltraToolTipManager1
        '
        Appearance6.BackColor = System.Drawing.Color.Khaki
        Appearance6.TextTrimming = Infragistics.Win.TextTrimming.EllipsisPath
        Me.UltraToolTipManager1.Appearance = Appearance6
        Me.UltraToolTipManager1.ContainingControl = Me
        Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.BalloonTip
        Me.UltraToolTipManager1.ToolTipImage = Infragistics.Win.ToolTipImage.Warning
        Me.UltraToolTipManager1.ToolTipTitle = "Info:"
        Appearance7.FontData.BoldAsString = "True"
        Appearance7.FontData.UnderlineAsString = "True"
        Me.UltraToolTipManager1.ToolTipTitleAppearance = Appearance7
        '
        'UltraTabControl2
        '
        Me.UltraTabControl2.Controls.Add(Me.UltraTabSharedControlsPage2)
        Me.UltraTabControl2.Controls.Add(Me.UltraTabPageControl4)
        Me.UltraTabControl2.Controls.Add(Me.UltraTabPageControl5)
        Me.UltraTabControl2.Controls.Add(Me.UltraTabPageControl6)
        Me.UltraTabControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraTabControl2.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabControl2.Name = "UltraTabControl2"
        Me.UltraTabControl2.SharedControlsPage = Me.UltraTabSharedControlsPage2
        Me.UltraTabControl2.Size = New System.Drawing.Size(785, 114)
        Me.UltraTabControl2.TabIndex = 7
        Appearance8.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance8.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab4.ActiveAppearance = Appearance8
        Appearance9.BackColor = System.Drawing.Color.Gainsboro
        Appearance9.ForeColor = System.Drawing.Color.Black
        UltraTab4.Appearance = Appearance9
        Appearance10.BackColor = System.Drawing.Color.WhiteSmoke
        UltraTab4.ClientAreaAppearance = Appearance10
        Appearance11.BackColor = System.Drawing.Color.Gainsboro
        Appearance11.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab4.HotTrackAppearance = Appearance11
        UltraTab4.Key = "Function"
        Appearance12.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance12.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab4.SelectedAppearance = Appearance12
        UltraTab4.TabPage = Me.UltraTabPageControl4
        UltraTab4.Text = "FUNKTION"
        Appearance13.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance13.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab5.ActiveAppearance = Appearance13
        Appearance14.BackColor = System.Drawing.Color.Gainsboro
        Appearance14.ForeColor = System.Drawing.Color.Black
        UltraTab5.Appearance = Appearance14
        Appearance15.BackColor = System.Drawing.Color.WhiteSmoke
        UltraTab5.ClientAreaAppearance = Appearance15
        Appearance16.BackColor = System.Drawing.Color.Gainsboro
        Appearance16.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab5.HotTrackAppearance = Appearance16
        UltraTab5.Key = "Project"
        Appearance17.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance17.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab5.SelectedAppearance = Appearance17
        UltraTab5.TabPage = Me.UltraTabPageControl6
        UltraTab5.Text = "PROJEKT"
        Appearance18.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance18.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab6.ActiveAppearance = Appearance18
        Appearance19.BackColor = System.Drawing.Color.Gainsboro
        Appearance19.ForeColor = System.Drawing.Color.Black
        UltraTab6.Appearance = Appearance19
        Appearance20.BackColor = System.Drawing.Color.WhiteSmoke
        UltraTab6.ClientAreaAppearance = Appearance20
        Appearance21.BackColor = System.Drawing.Color.Gainsboro
        Appearance21.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab6.HotTrackAppearance = Appearance21
        UltraTab6.Key = "General"
        Appearance22.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance22.ForeColor = System.Drawing.Color.DodgerBlue
        UltraTab6.SelectedAppearance = Appearance22
        UltraTab6.TabPage = Me.UltraTabPageControl5
        UltraTab6.Text = "ALLGEMEIN"
        UltraTab6.Visible = False
        Me.UltraTabControl2.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab4, UltraTab5, UltraTab6})
        '
        'UltraTabSharedControlsPage2
        '
        Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(781, 88)
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(785, 544)
        Me.Controls.Add(Me.UltraTabControl2)
        Me.Controls.Add(Me.UltraTabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.Text = "cRM Connector Outlook Einstellungen"
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.Panel_Net.ResumeLayout(False)
        Me.grpDump_Net.ResumeLayout(False)
        Me.grpDump_Net.PerformLayout()
        Me.ContextMenuStrip_PathVars.ResumeLayout(False)
        Me.grpcRM_Net.ResumeLayout(False)
        Me.grpcRM_Net.PerformLayout()
        Me.grpConnection_Net.ResumeLayout(False)
        Me.grpConnection_Net.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.Panel_Local.ResumeLayout(False)
        Me.grpDump_Local.ResumeLayout(False)
        Me.grpDump_Local.PerformLayout()
        Me.grpcRM_Local.ResumeLayout(False)
        Me.grpcRM_Local.PerformLayout()
        Me.grpConnection_Local.ResumeLayout(False)
        Me.grpConnection_Local.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.grdGeneral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl4.ResumeLayout(False)
        Me.UltraTabPageControl4.PerformLayout()
        Me.UltraTabPageControl6.ResumeLayout(False)
        Me.UltraTabPageControl5.ResumeLayout(False)
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabControl1.ResumeLayout(False)
        CType(Me.UltraTabControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabControl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
