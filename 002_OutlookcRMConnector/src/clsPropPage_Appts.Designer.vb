Partial Class clsPropPage_Appts
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Der Komponenten-Designer benötigt diese Methode
    'Das Bearbeiten ist mit dem Komponenten-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsPropPage_Appts))
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.rbIncludeFolder = New System.Windows.Forms.RadioButton()
        Me.lblcRMMode = New System.Windows.Forms.Label()
        Me.cmbOLMode = New System.Windows.Forms.ComboBox()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.rbIgnoreFolder = New System.Windows.Forms.RadioButton()
        Me.lblOLMode = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmbcRMMode = New System.Windows.Forms.ComboBox()
        Me.btnBasicSync = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkUseCategories = New System.Windows.Forms.CheckBox()
        Me.chkDefaultFolder = New System.Windows.Forms.CheckBox()
        Me.FolderBrowserDialog2 = New System.Windows.Forms.FolderBrowserDialog()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.lblNotSupported = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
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
        UltraToolTipInfo3.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um den Terminabgleich f" &
    "ür diesen Ordner zu aktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIncludeFolder, UltraToolTipInfo3)
        Me.rbIncludeFolder.UseVisualStyleBackColor = True
        '
        'lblcRMMode
        '
        Me.lblcRMMode.AutoSize = True
        Me.lblcRMMode.Location = New System.Drawing.Point(8, 75)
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
        Me.cmbOLMode.Location = New System.Drawing.Point(131, 48)
        Me.cmbOLMode.Name = "cmbOLMode"
        Me.cmbOLMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbOLMode.TabIndex = 3
        UltraToolTipInfo2.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, welche Termine mit dem c" &
    "RM synchronisiert werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbOLMode, UltraToolTipInfo2)
        Me.cmbOLMode.Visible = False
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.FormattingEnabled = True
        Me.cmbMode.Location = New System.Drawing.Point(131, 24)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbMode.TabIndex = 2
        UltraToolTipInfo6.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus,&edsp;&edsp;wie die Ablag" &
    "e ausgelöst wird</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbMode, UltraToolTipInfo6)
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
        UltraToolTipInfo5.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um den Terminabgleich " &
    "für diesen Ordner zu deaktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIgnoreFolder, UltraToolTipInfo5)
        Me.rbIgnoreFolder.UseVisualStyleBackColor = True
        '
        'lblOLMode
        '
        Me.lblOLMode.AutoSize = True
        Me.lblOLMode.Location = New System.Drawing.Point(6, 51)
        Me.lblOLMode.Name = "lblOLMode"
        Me.lblOLMode.Size = New System.Drawing.Size(117, 13)
        Me.lblOLMode.TabIndex = 4
        Me.lblOLMode.Text = "Erstablage aus Outlook"
        Me.lblOLMode.Visible = False
        '
        'lblMode
        '
        Me.lblMode.AutoSize = True
        Me.lblMode.Location = New System.Drawing.Point(6, 27)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(84, 13)
        Me.lblMode.TabIndex = 3
        Me.lblMode.Text = "Ablageverhalten"
        '
        'cmbcRMMode
        '
        Me.cmbcRMMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbcRMMode.FormattingEnabled = True
        Me.cmbcRMMode.Location = New System.Drawing.Point(131, 72)
        Me.cmbcRMMode.Name = "cmbcRMMode"
        Me.cmbcRMMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbcRMMode.TabIndex = 4
        UltraToolTipInfo4.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Legen Sie hier fest, welche Zugriffsrechte die" &
    " Synchronisation auf cRM-Termine hat</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMMode, UltraToolTipInfo4)
        Me.cmbcRMMode.Visible = False
        '
        'btnBasicSync
        '
        Me.btnBasicSync.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBasicSync.Enabled = False
        Me.btnBasicSync.Location = New System.Drawing.Point(220, 189)
        Me.btnBasicSync.Name = "btnBasicSync"
        Me.btnBasicSync.Size = New System.Drawing.Size(156, 24)
        Me.btnBasicSync.TabIndex = 7
        Me.btnBasicSync.Text = "&Grundabgleich starten"
        UltraToolTipInfo1.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo3.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnBasicSync, UltraToolTipInfo1)
        Me.btnBasicSync.UseVisualStyleBackColor = True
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
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'chkUseCategories
        '
        Me.chkUseCategories.AutoSize = True
        Me.chkUseCategories.Location = New System.Drawing.Point(9, 149)
        Me.chkUseCategories.Name = "chkUseCategories"
        Me.chkUseCategories.Size = New System.Drawing.Size(132, 17)
        Me.chkUseCategories.TabIndex = 6
        Me.chkUseCategories.Text = "Kategorien abgleichen"
        UltraToolTipInfo7.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn bei der Syn" &
    "chronisation auch Kategorien abgeglichen werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkUseCategories, UltraToolTipInfo7)
        Me.chkUseCategories.UseVisualStyleBackColor = True
        Me.chkUseCategories.Visible = False
        '
        'chkDefaultFolder
        '
        Me.chkDefaultFolder.AutoSize = True
        Me.chkDefaultFolder.Location = New System.Drawing.Point(9, 116)
        Me.chkDefaultFolder.Name = "chkDefaultFolder"
        Me.chkDefaultFolder.Size = New System.Drawing.Size(286, 17)
        Me.chkDefaultFolder.TabIndex = 5
        Me.chkDefaultFolder.Text = "Neue Termine aus dem cRM in diesem Ordner erstellen"
        UltraToolTipInfo8.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn dieser Ordn" &
    "er der Standard-Ordner für neue cRM-Termine sein soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkDefaultFolder, UltraToolTipInfo8)
        Me.chkDefaultFolder.UseVisualStyleBackColor = True
        Me.chkDefaultFolder.Visible = False
        '
        'FolderBrowserDialog2
        '
        Me.FolderBrowserDialog2.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'UltraToolTipManager1
        '
        Appearance6.BackColor = System.Drawing.Color.Khaki
        Appearance6.TextTrimming = Infragistics.Win.TextTrimming.EllipsisPath
        Me.UltraToolTipManager1.Appearance = Appearance6
        Me.UltraToolTipManager1.ContainingControl = Me
        Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007
        Me.UltraToolTipManager1.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        Me.UltraToolTipManager1.ToolTipTitle = "Info:"
        Appearance3.FontData.BoldAsString = "True"
        Appearance3.FontData.UnderlineAsString = "True"
        Me.UltraToolTipManager1.ToolTipTitleAppearance = Appearance3
        '
        'lblNotSupported
        '
        Me.lblNotSupported.AutoSize = True
        Me.lblNotSupported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotSupported.ForeColor = System.Drawing.Color.Red
        Me.lblNotSupported.Location = New System.Drawing.Point(61, 9)
        Me.lblNotSupported.Name = "lblNotSupported"
        Me.lblNotSupported.Size = New System.Drawing.Size(291, 13)
        Me.lblNotSupported.TabIndex = 16
        Me.lblNotSupported.Text = "Diese Outlook-Version wird nicht mehr unterstützt!"
        Me.lblNotSupported.Visible = False
        '
        'clsPropPage_Appts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lblNotSupported)
        Me.Controls.Add(Me.rbIncludeFolder)
        Me.Controls.Add(Me.rbIgnoreFolder)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "clsPropPage_Appts"
        Me.Size = New System.Drawing.Size(413, 358)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents rbIncludeFolder As System.Windows.Forms.RadioButton
    Friend WithEvents lblcRMMode As System.Windows.Forms.Label
    Friend WithEvents cmbOLMode As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents rbIgnoreFolder As System.Windows.Forms.RadioButton
    Friend WithEvents lblOLMode As System.Windows.Forms.Label
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cmbcRMMode As System.Windows.Forms.ComboBox
    Friend WithEvents btnBasicSync As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkUseCategories As System.Windows.Forms.CheckBox
    Friend WithEvents chkDefaultFolder As System.Windows.Forms.CheckBox
    Friend WithEvents FolderBrowserDialog2 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents lblNotSupported As System.Windows.Forms.Label
End Class
