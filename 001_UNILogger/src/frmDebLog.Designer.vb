<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebLog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabQuick = New System.Windows.Forms.TabPage()
        Me.lvwQuick = New System.Windows.Forms.ListView()
        Me.tabLog = New System.Windows.Forms.TabPage()
        Me.lvwLog = New System.Windows.Forms.ListView()
        Me.pnlLog = New System.Windows.Forms.Panel()
        Me.cmbLogFile = New System.Windows.Forms.ComboBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.tabMain.SuspendLayout()
        Me.tabQuick.SuspendLayout()
        Me.tabLog.SuspendLayout()
        Me.pnlLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabQuick)
        Me.tabMain.Controls.Add(Me.tabLog)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Name = "tabMain"
        '
        'tabQuick
        '
        Me.tabQuick.Controls.Add(Me.lvwQuick)
        Me.tabQuick.Name = "tabQuick"
        Me.tabQuick.Text = "Quick"
        '
        'lvwQuick
        '
        Me.lvwQuick.Columns.Add("Einstellung", 180)
        Me.lvwQuick.Columns.Add("Wert", 500)
        Me.lvwQuick.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwQuick.FullRowSelect = True
        Me.lvwQuick.Name = "lvwQuick"
        Me.lvwQuick.View = System.Windows.Forms.View.Details
        '
        'tabLog
        '
        Me.tabLog.Controls.Add(Me.lvwLog)
        Me.tabLog.Controls.Add(Me.pnlLog)
        Me.tabLog.Name = "tabLog"
        Me.tabLog.Text = "Log"
        '
        'lvwLog
        '
        Me.lvwLog.Columns.Add("Zeit", 150)
        Me.lvwLog.Columns.Add("Nr.", 50)
        Me.lvwLog.Columns.Add("Thread", 50)
        Me.lvwLog.Columns.Add("Rechner/Benutzer", 120)
        Me.lvwLog.Columns.Add("Modul", 150)
        Me.lvwLog.Columns.Add("Stufe", 70)
        Me.lvwLog.Columns.Add("Meldung", 400)
        Me.lvwLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwLog.FullRowSelect = True
        Me.lvwLog.Name = "lvwLog"
        Me.lvwLog.View = System.Windows.Forms.View.Details
        '
        'pnlLog
        '
        Me.pnlLog.Controls.Add(Me.cmbLogFile)
        Me.pnlLog.Controls.Add(Me.btnRefresh)
        Me.pnlLog.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLog.Height = 30
        Me.pnlLog.Name = "pnlLog"
        '
        'cmbLogFile
        '
        Me.cmbLogFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLogFile.Location = New System.Drawing.Point(3, 4)
        Me.cmbLogFile.Name = "cmbLogFile"
        Me.cmbLogFile.Width = 400
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(410, 3)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Text = "Aktualisieren"
        Me.btnRefresh.Width = 100
        '
        'frmDebLog
        '
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.tabMain)
        Me.Name = "frmDebLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.tabMain.ResumeLayout(False)
        Me.tabQuick.ResumeLayout(False)
        Me.tabLog.ResumeLayout(False)
        Me.pnlLog.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabQuick As System.Windows.Forms.TabPage
    Friend WithEvents lvwQuick As System.Windows.Forms.ListView
    Friend WithEvents tabLog As System.Windows.Forms.TabPage
    Friend WithEvents lvwLog As System.Windows.Forms.ListView
    Friend WithEvents pnlLog As System.Windows.Forms.Panel
    Friend WithEvents cmbLogFile As System.Windows.Forms.ComboBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
End Class
