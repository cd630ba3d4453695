<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsPropPage_Tasks
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    'Ersatz für Dispose überschreiben, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents btnBasicSync As Button
    Friend WithEvents chkUseCategories As CheckBox
    Friend WithEvents rbIgnoreFolder As RadioButton
    Friend WithEvents chkDefaultFolder As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cmbOLMode As ComboBox
    Friend WithEvents cmbMode As ComboBox
    Friend WithEvents lblOLMode As Label
    Friend WithEvents lblMode As Label
    Friend WithEvents rbIncludeFolder As RadioButton
    Friend WithEvents cmbcRMMode As ComboBox
    Friend WithEvents lblcRMMode As Label
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents lblNotSupported As Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsPropPage_Tasks))
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnBasicSync = New System.Windows.Forms.Button()
        Me.chkUseCategories = New System.Windows.Forms.CheckBox()
        Me.rbIgnoreFolder = New System.Windows.Forms.RadioButton()
        Me.chkDefaultFolder = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbcRMMode = New System.Windows.Forms.ComboBox()
        Me.lblcRMMode = New System.Windows.Forms.Label()
        Me.cmbOLMode = New System.Windows.Forms.ComboBox()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.lblOLMode = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.rbIncludeFolder = New System.Windows.Forms.RadioButton()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.lblNotSupported = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'btnBasicSync
        '
        Me.btnBasicSync.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBasicSync.Enabled = False
        Me.btnBasicSync.Location = New System.Drawing.Point(218, 189)
        Me.btnBasicSync.Name = "btnBasicSync"
        Me.btnBasicSync.Size = New System.Drawing.Size(156, 24)
        Me.btnBasicSync.TabIndex = 7
        Me.btnBasicSync.Text = "&Grundabgleich starten"
        UltraToolTipInfo8.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo8.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnBasicSync, UltraToolTipInfo8)
        Me.btnBasicSync.UseVisualStyleBackColor = True
        '
        'chkUseCategories
        '
        Me.chkUseCategories.AutoSize = True
        Me.chkUseCategories.Location = New System.Drawing.Point(7, 149)
        Me.chkUseCategories.Name = "chkUseCategories"
        Me.chkUseCategories.Size = New System.Drawing.Size(132, 17)
        Me.chkUseCategories.TabIndex = 6
        Me.chkUseCategories.Text = "Kategorien abgleichen"
        UltraToolTipInfo1.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn bei der Synch" &
    "ronisation auch Kategorien abgeglichen werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkUseCategories, UltraToolTipInfo1)
        Me.chkUseCategories.UseVisualStyleBackColor = True
        Me.chkUseCategories.Visible = False
        '
        'rbIgnoreFolder
        '
        Me.rbIgnoreFolder.AutoSize = True
        Me.rbIgnoreFolder.Checked = True
        Me.rbIgnoreFolder.Location = New System.Drawing.Point(19, 7)
        Me.rbIgnoreFolder.Name = "rbIgnoreFolder"
        Me.rbIgnoreFolder.Size = New System.Drawing.Size(218, 17)
        Me.rbIgnoreFolder.TabIndex = 0
        Me.rbIgnoreFolder.TabStop = True
        Me.rbIgnoreFolder.Text = "Elemente in diesem Ordner nicht ablegen"
        UltraToolTipInfo4.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um den Aufgabenabgle" &
    "ich für diesen Ordner zu deaktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIgnoreFolder, UltraToolTipInfo4)
        Me.rbIgnoreFolder.UseVisualStyleBackColor = True
        '
        'chkDefaultFolder
        '
        Me.chkDefaultFolder.AutoSize = True
        Me.chkDefaultFolder.Location = New System.Drawing.Point(7, 116)
        Me.chkDefaultFolder.Name = "chkDefaultFolder"
        Me.chkDefaultFolder.Size = New System.Drawing.Size(294, 17)
        Me.chkDefaultFolder.TabIndex = 5
        Me.chkDefaultFolder.Text = "Neue Aufgaben aus dem cRM in diesem Ordner erstellen"
        UltraToolTipInfo2.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn dieser Ordne" &
    "r der Standard-Ordner für neue cRM-Aufgaben sein soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkDefaultFolder, UltraToolTipInfo2)
        Me.chkDefaultFolder.UseVisualStyleBackColor = True
        Me.chkDefaultFolder.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbcRMMode)
        Me.GroupBox1.Controls.Add(Me.lblcRMMode)
        Me.GroupBox1.Controls.Add(Me.btnBasicSync)
        Me.GroupBox1.Controls.Add(Me.chkUseCategories)
        Me.GroupBox1.Controls.Add(Me.chkDefaultFolder)
        Me.GroupBox1.Controls.Add(Me.cmbOLMode)
        Me.GroupBox1.Controls.Add(Me.cmbMode)
        Me.GroupBox1.Controls.Add(Me.lblOLMode)
        Me.GroupBox1.Controls.Add(Me.lblMode)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 33)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(386, 317)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        '
        'cmbcRMMode
        '
        Me.cmbcRMMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbcRMMode.FormattingEnabled = True
        Me.cmbcRMMode.Location = New System.Drawing.Point(129, 72)
        Me.cmbcRMMode.Name = "cmbcRMMode"
        Me.cmbcRMMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbcRMMode.TabIndex = 4
        UltraToolTipInfo3.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Legen Sie hier fest, welche Zugriffsrechte die" &
    " Synchronisation auf cRM-Aufgaben hat</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMMode, UltraToolTipInfo3)
        Me.cmbcRMMode.Visible = False
        '
        'lblcRMMode
        '
        Me.lblcRMMode.AutoSize = True
        Me.lblcRMMode.Location = New System.Drawing.Point(6, 75)
        Me.lblcRMMode.Name = "lblcRMMode"
        Me.lblcRMMode.Size = New System.Drawing.Size(63, 13)
        Me.lblcRMMode.TabIndex = 12
        Me.lblcRMMode.Text = "cRM-Zugriff"
        Me.lblcRMMode.Visible = False
        '
        'cmbOLMode
        '
        Me.cmbOLMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOLMode.FormattingEnabled = True
        Me.cmbOLMode.Location = New System.Drawing.Point(129, 48)
        Me.cmbOLMode.Name = "cmbOLMode"
        Me.cmbOLMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbOLMode.TabIndex = 3
        UltraToolTipInfo5.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, welche Aufgaben mit dem c" &
    "RM synchronisiert werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbOLMode, UltraToolTipInfo5)
        Me.cmbOLMode.Visible = False
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.FormattingEnabled = True
        Me.cmbMode.Location = New System.Drawing.Point(129, 24)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbMode.TabIndex = 2
        UltraToolTipInfo6.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus,&edsp;&edsp;wie die Ablage a" &
    "usgelöst wird</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbMode, UltraToolTipInfo6)
        '
        'lblOLMode
        '
        Me.lblOLMode.AutoSize = True
        Me.lblOLMode.Location = New System.Drawing.Point(4, 51)
        Me.lblOLMode.Name = "lblOLMode"
        Me.lblOLMode.Size = New System.Drawing.Size(117, 13)
        Me.lblOLMode.TabIndex = 4
        Me.lblOLMode.Text = "Erstablage aus Outlook"
        Me.lblOLMode.Visible = False
        '
        'lblMode
        '
        Me.lblMode.AutoSize = True
        Me.lblMode.Location = New System.Drawing.Point(4, 27)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(84, 13)
        Me.lblMode.TabIndex = 3
        Me.lblMode.Text = "Ablageverhalten"
        '
        'rbIncludeFolder
        '
        Me.rbIncludeFolder.AutoSize = True
        Me.rbIncludeFolder.Location = New System.Drawing.Point(19, 30)
        Me.rbIncludeFolder.Name = "rbIncludeFolder"
        Me.rbIncludeFolder.Size = New System.Drawing.Size(218, 17)
        Me.rbIncludeFolder.TabIndex = 1
        Me.rbIncludeFolder.TabStop = True
        Me.rbIncludeFolder.Text = "Ablegen gemäß folgenden Einstellungen:"
        UltraToolTipInfo7.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um den Aufgabenabgle" &
    "ich für diesen Ordner zu aktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIncludeFolder, UltraToolTipInfo7)
        Me.rbIncludeFolder.UseVisualStyleBackColor = True
        '
        'UltraToolTipManager1
        '
        appearance1.BackColor = System.Drawing.Color.Khaki
        appearance1.TextTrimming = Infragistics.Win.TextTrimming.EllipsisPath
        Me.UltraToolTipManager1.Appearance = appearance1
        Me.UltraToolTipManager1.ContainingControl = Me
        Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.BalloonTip
        Me.UltraToolTipManager1.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        Me.UltraToolTipManager1.ToolTipTitle = "Info:"
        appearance2.FontData.BoldAsString = "True"
        appearance2.FontData.UnderlineAsString = "True"
        Me.UltraToolTipManager1.ToolTipTitleAppearance = appearance2
        '
        'lblNotSupported
        '
        Me.lblNotSupported.AutoSize = True
        Me.lblNotSupported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotSupported.ForeColor = System.Drawing.Color.Red
        Me.lblNotSupported.Location = New System.Drawing.Point(55, 9)
        Me.lblNotSupported.Name = "lblNotSupported"
        Me.lblNotSupported.Size = New System.Drawing.Size(291, 13)
        Me.lblNotSupported.TabIndex = 13
        Me.lblNotSupported.Text = "Diese Outlook-Version wird nicht mehr unterstützt!"
        Me.lblNotSupported.Visible = False
        '
        'clsPropPage_Tasks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lblNotSupported)
        Me.Controls.Add(Me.rbIncludeFolder)
        Me.Controls.Add(Me.rbIgnoreFolder)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "clsPropPage_Tasks"
        Me.Size = New System.Drawing.Size(413, 358)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
