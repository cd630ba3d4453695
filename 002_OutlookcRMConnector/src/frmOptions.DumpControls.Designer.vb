Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents rbAuth_Win_Local As System.Windows.Forms.RadioButton
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents grpDump_Net As System.Windows.Forms.GroupBox
    Friend WithEvents rbDump_Folder_Net As System.Windows.Forms.RadioButton
    Friend WithEvents rbDump_None_Net As System.Windows.Forms.RadioButton
    Friend WithEvents btnDumpPath_Net As System.Windows.Forms.Button
    Friend WithEvents txtDumpPath_Net As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents rbDump_Database_Net As System.Windows.Forms.RadioButton
    Friend WithEvents grpDump_Local As System.Windows.Forms.GroupBox
    Friend WithEvents rbDump_Database_Local As System.Windows.Forms.RadioButton
    Friend WithEvents rbDump_Folder_Local As System.Windows.Forms.RadioButton
    Friend WithEvents rbDump_None_Local As System.Windows.Forms.RadioButton
    Friend WithEvents btnDumpPath_Local As System.Windows.Forms.Button
    Friend WithEvents txtDumpPath_Local As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip_PathVars As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents BenutzervariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BenutzernameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BenutzerIDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsBenutzernameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DatumsvariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TagToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KalenderwocheToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JahrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KontaktvariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersonNachnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersonIDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirmaFirmennameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirmaIDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZuordnungsvariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZusatzBezeichnungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZusatzIDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemvariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cRMProjektverzeichnisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TempverzeichnisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EigeneDateienToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProfilverzeichnisAktBenutzerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProfilverzeichnisAlleBenutzerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
