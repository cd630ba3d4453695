<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsPropPage_Contacts
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents cmbcRMMode As ComboBox
    Friend WithEvents lblcRMMode As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnBasicSync As Button
    Friend WithEvents chkUseCategories As CheckBox
    Friend WithEvents chkDefaultFolder As CheckBox
    Friend WithEvents cmbOLMode As ComboBox
    Friend WithEvents cmbMode As ComboBox
    Friend WithEvents lblOLMode As Label
    Friend WithEvents lblMode As Label
    Friend WithEvents FolderBrowserDialog2 As FolderBrowserDialog
    Friend WithEvents FolderBrowserDialog3 As FolderBrowserDialog
    Friend WithEvents rbIncludeFolder As RadioButton
    Friend WithEvents rbIgnoreFolder As RadioButton
    Friend WithEvents cmbcRMItemMode As ComboBox
    Friend WithEvents lblcRMItemMode As Label
    Friend WithEvents cmbCategoryTarget As ComboBox
    Friend WithEvents lblCategoryTarget As Label
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents cmbDistribs As ComboBox
    Friend WithEvents lblDistrib As Label
    Friend WithEvents chkAutoContact As CheckBox
    Friend WithEvents lblNotSupported As Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsPropPage_Contacts))
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmbcRMMode = New System.Windows.Forms.ComboBox()
        Me.lblcRMMode = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkAutoContact = New System.Windows.Forms.CheckBox()
        Me.lblDistrib = New System.Windows.Forms.Label()
        Me.cmbDistribs = New System.Windows.Forms.ComboBox()
        Me.cmbCategoryTarget = New System.Windows.Forms.ComboBox()
        Me.lblCategoryTarget = New System.Windows.Forms.Label()
        Me.cmbcRMItemMode = New System.Windows.Forms.ComboBox()
        Me.lblcRMItemMode = New System.Windows.Forms.Label()
        Me.btnBasicSync = New System.Windows.Forms.Button()
        Me.chkUseCategories = New System.Windows.Forms.CheckBox()
        Me.chkDefaultFolder = New System.Windows.Forms.CheckBox()
        Me.cmbOLMode = New System.Windows.Forms.ComboBox()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.lblOLMode = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog2 = New System.Windows.Forms.FolderBrowserDialog()
        Me.FolderBrowserDialog3 = New System.Windows.Forms.FolderBrowserDialog()
        Me.rbIncludeFolder = New System.Windows.Forms.RadioButton()
        Me.rbIgnoreFolder = New System.Windows.Forms.RadioButton()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.lblNotSupported = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'cmbcRMMode
        '
        Me.cmbcRMMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbcRMMode.FormattingEnabled = True
        Me.cmbcRMMode.Location = New System.Drawing.Point(152, 96)
        Me.cmbcRMMode.Name = "cmbcRMMode"
        Me.cmbcRMMode.Size = New System.Drawing.Size(224, 21)
        Me.cmbcRMMode.TabIndex = 5
        UltraToolTipInfo1.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Legen Sie hier fest, welche Zugriffsrechte die S" &
    "ynchronisation auf cRM-Kontakte hat</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMMode, UltraToolTipInfo1)
        Me.cmbcRMMode.Visible = False
        '
        'lblcRMMode
        '
        Me.lblcRMMode.AutoSize = True
        Me.lblcRMMode.Location = New System.Drawing.Point(8, 99)
        Me.lblcRMMode.Name = "lblcRMMode"
        Me.lblcRMMode.Size = New System.Drawing.Size(63, 13)
        Me.lblcRMMode.TabIndex = 12
        Me.lblcRMMode.Text = "cRM-Zugriff"
        Me.lblcRMMode.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkAutoContact)
        Me.GroupBox1.Controls.Add(Me.lblDistrib)
        Me.GroupBox1.Controls.Add(Me.cmbDistribs)
        Me.GroupBox1.Controls.Add(Me.cmbCategoryTarget)
        Me.GroupBox1.Controls.Add(Me.lblCategoryTarget)
        Me.GroupBox1.Controls.Add(Me.cmbcRMItemMode)
        Me.GroupBox1.Controls.Add(Me.lblcRMItemMode)
        Me.GroupBox1.Controls.Add(Me.cmbcRMMode)
        Me.GroupBox1.Controls.Add(Me.lblcRMMode)
        Me.GroupBox1.Controls.Add(Me.btnBasicSync)
        Me.GroupBox1.Controls.Add(Me.chkUseCategories)
        Me.GroupBox1.Controls.Add(Me.chkDefaultFolder)
        Me.GroupBox1.Controls.Add(Me.cmbOLMode)
        Me.GroupBox1.Controls.Add(Me.cmbMode)
        Me.GroupBox1.Controls.Add(Me.lblOLMode)
        Me.GroupBox1.Controls.Add(Me.lblMode)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(386, 317)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        '
        'chkAutoContact
        '
        Me.chkAutoContact.AutoSize = True
        Me.chkAutoContact.Location = New System.Drawing.Point(9, 174)
        Me.chkAutoContact.Name = "chkAutoContact"
        Me.chkAutoContact.Size = New System.Drawing.Size(216, 17)
        Me.chkAutoContact.TabIndex = 7
        Me.chkAutoContact.Text = "Immer ersten Kontakt-Treffer verwenden"
        UltraToolTipInfo2.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo3.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkAutoContact, UltraToolTipInfo2)
        Me.chkAutoContact.UseVisualStyleBackColor = True
        Me.chkAutoContact.Visible = False
        '
        'lblDistrib
        '
        Me.lblDistrib.AutoSize = True
        Me.lblDistrib.Location = New System.Drawing.Point(6, 143)
        Me.lblDistrib.Name = "lblDistrib"
        Me.lblDistrib.Size = New System.Drawing.Size(129, 13)
        Me.lblDistrib.TabIndex = 17
        Me.lblDistrib.Text = "Verteiler für diesen Ordner"
        Me.lblDistrib.Visible = False
        '
        'cmbDistribs
        '
        Me.cmbDistribs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDistribs.FormattingEnabled = True
        Me.cmbDistribs.Location = New System.Drawing.Point(152, 140)
        Me.cmbDistribs.Name = "cmbDistribs"
        Me.cmbDistribs.Size = New System.Drawing.Size(224, 21)
        Me.cmbDistribs.TabIndex = 6
        UltraToolTipInfo3.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Legen Sie hier fest, welche Zugriffsrechte die S" &
    "ynchronisation auf cRM-Kontakte hat</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbDistribs, UltraToolTipInfo3)
        Me.cmbDistribs.Visible = False
        '
        'cmbCategoryTarget
        '
        Me.cmbCategoryTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoryTarget.Enabled = False
        Me.cmbCategoryTarget.FormattingEnabled = True
        Me.cmbCategoryTarget.Location = New System.Drawing.Point(152, 221)
        Me.cmbCategoryTarget.Name = "cmbCategoryTarget"
        Me.cmbCategoryTarget.Size = New System.Drawing.Size(224, 21)
        Me.cmbCategoryTarget.TabIndex = 9
        UltraToolTipInfo4.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, mit welcher Kontaktart im" &
    " cRM die Kategorien abgeglichen werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbCategoryTarget, UltraToolTipInfo4)
        Me.cmbCategoryTarget.Visible = False
        '
        'lblCategoryTarget
        '
        Me.lblCategoryTarget.AutoSize = True
        Me.lblCategoryTarget.Enabled = False
        Me.lblCategoryTarget.Location = New System.Drawing.Point(67, 224)
        Me.lblCategoryTarget.Name = "lblCategoryTarget"
        Me.lblCategoryTarget.Size = New System.Drawing.Size(71, 13)
        Me.lblCategoryTarget.TabIndex = 15
        Me.lblCategoryTarget.Text = "..und zwar an"
        Me.lblCategoryTarget.Visible = False
        '
        'cmbcRMItemMode
        '
        Me.cmbcRMItemMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbcRMItemMode.FormattingEnabled = True
        Me.cmbcRMItemMode.Location = New System.Drawing.Point(152, 72)
        Me.cmbcRMItemMode.Name = "cmbcRMItemMode"
        Me.cmbcRMItemMode.Size = New System.Drawing.Size(224, 21)
        Me.cmbcRMItemMode.TabIndex = 4
        UltraToolTipInfo5.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, welche cRM-Kontakte mit O" &
    "utlook synchronisiert werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMItemMode, UltraToolTipInfo5)
        Me.cmbcRMItemMode.Visible = False
        '
        'lblcRMItemMode
        '
        Me.lblcRMItemMode.AutoSize = True
        Me.lblcRMItemMode.Location = New System.Drawing.Point(6, 75)
        Me.lblcRMItemMode.Name = "lblcRMItemMode"
        Me.lblcRMItemMode.Size = New System.Drawing.Size(126, 13)
        Me.lblcRMItemMode.TabIndex = 14
        Me.lblcRMItemMode.Text = "Erstablage aus dem cRM"
        Me.lblcRMItemMode.Visible = False
        '
        'btnBasicSync
        '
        Me.btnBasicSync.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBasicSync.Enabled = False
        Me.btnBasicSync.Location = New System.Drawing.Point(220, 273)
        Me.btnBasicSync.Name = "btnBasicSync"
        Me.btnBasicSync.Size = New System.Drawing.Size(156, 24)
        Me.btnBasicSync.TabIndex = 10
        Me.btnBasicSync.Text = "&Grundabgleich starten"
        UltraToolTipInfo6.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo7.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.btnBasicSync, UltraToolTipInfo6)
        Me.btnBasicSync.UseVisualStyleBackColor = True
        '
        'chkUseCategories
        '
        Me.chkUseCategories.AutoSize = True
        Me.chkUseCategories.Location = New System.Drawing.Point(9, 204)
        Me.chkUseCategories.Name = "chkUseCategories"
        Me.chkUseCategories.Size = New System.Drawing.Size(132, 17)
        Me.chkUseCategories.TabIndex = 8
        Me.chkUseCategories.Text = "Kategorien abgleichen"
        UltraToolTipInfo7.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren SIe diese Option, wenn bei der Synch" &
    "ronisation auch Kategorien abgeglichen werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkUseCategories, UltraToolTipInfo7)
        Me.chkUseCategories.UseVisualStyleBackColor = True
        Me.chkUseCategories.Visible = False
        '
        'chkDefaultFolder
        '
        Me.chkDefaultFolder.AutoSize = True
        Me.chkDefaultFolder.Location = New System.Drawing.Point(9, 142)
        Me.chkDefaultFolder.Name = "chkDefaultFolder"
        Me.chkDefaultFolder.Size = New System.Drawing.Size(291, 17)
        Me.chkDefaultFolder.TabIndex = 6
        Me.chkDefaultFolder.Text = "Neue Kontakte aus dem cRM in diesem Ordner erstellen"
        UltraToolTipInfo8.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn dieser Ordne" &
    "r der Standard-Ordner für neue cRM-Kontakte sein soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkDefaultFolder, UltraToolTipInfo8)
        Me.chkDefaultFolder.UseVisualStyleBackColor = True
        Me.chkDefaultFolder.Visible = False
        '
        'cmbOLMode
        '
        Me.cmbOLMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOLMode.FormattingEnabled = True
        Me.cmbOLMode.Location = New System.Drawing.Point(152, 48)
        Me.cmbOLMode.Name = "cmbOLMode"
        Me.cmbOLMode.Size = New System.Drawing.Size(224, 21)
        Me.cmbOLMode.TabIndex = 3
        UltraToolTipInfo9.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, welche Kontakte mit dem c" &
    "RM synchronisiert werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbOLMode, UltraToolTipInfo9)
        Me.cmbOLMode.Visible = False
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.FormattingEnabled = True
        Me.cmbMode.Location = New System.Drawing.Point(152, 24)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(224, 21)
        Me.cmbMode.TabIndex = 2
        UltraToolTipInfo10.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus,&edsp;&edsp;wie die Ablage a" &
    "usgelöst wird</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbMode, UltraToolTipInfo10)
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
        'FolderBrowserDialog2
        '
        Me.FolderBrowserDialog2.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'FolderBrowserDialog3
        '
        Me.FolderBrowserDialog3.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'rbIncludeFolder
        '
        Me.rbIncludeFolder.AutoSize = True
        Me.rbIncludeFolder.Location = New System.Drawing.Point(19, 31)
        Me.rbIncludeFolder.Name = "rbIncludeFolder"
        Me.rbIncludeFolder.Size = New System.Drawing.Size(218, 17)
        Me.rbIncludeFolder.TabIndex = 1
        Me.rbIncludeFolder.TabStop = True
        Me.rbIncludeFolder.Text = "Ablegen gemäß folgenden Einstellungen:"
        UltraToolTipInfo11.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um den Kontaktabgleich" &
    " für diesen Ordner zu aktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIncludeFolder, UltraToolTipInfo11)
        Me.rbIncludeFolder.UseVisualStyleBackColor = True
        '
        'rbIgnoreFolder
        '
        Me.rbIgnoreFolder.AutoSize = True
        Me.rbIgnoreFolder.Checked = True
        Me.rbIgnoreFolder.Location = New System.Drawing.Point(19, 8)
        Me.rbIgnoreFolder.Name = "rbIgnoreFolder"
        Me.rbIgnoreFolder.Size = New System.Drawing.Size(218, 17)
        Me.rbIgnoreFolder.TabIndex = 0
        Me.rbIgnoreFolder.TabStop = True
        Me.rbIgnoreFolder.Text = "Elemente in diesem Ordner nicht ablegen"
        UltraToolTipInfo12.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um den Kontaktabgleich" &
    " für diesen Ordner zu deaktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIgnoreFolder, UltraToolTipInfo12)
        Me.rbIgnoreFolder.UseVisualStyleBackColor = True
        '
        'UltraToolTipManager1
        '
        Appearance1.BackColor = System.Drawing.Color.Khaki
        Appearance1.TextTrimming = Infragistics.Win.TextTrimming.Word
        Me.UltraToolTipManager1.Appearance = Appearance1
        Me.UltraToolTipManager1.ContainingControl = Me
        Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.BalloonTip
        Me.UltraToolTipManager1.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        Me.UltraToolTipManager1.ToolTipTitle = "Info:"
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.UnderlineAsString = "True"
        Me.UltraToolTipManager1.ToolTipTitleAppearance = Appearance2
        '
        'lblNotSupported
        '
        Me.lblNotSupported.AutoSize = True
        Me.lblNotSupported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotSupported.ForeColor = System.Drawing.Color.Red
        Me.lblNotSupported.Location = New System.Drawing.Point(57, 10)
        Me.lblNotSupported.Name = "lblNotSupported"
        Me.lblNotSupported.Size = New System.Drawing.Size(291, 13)
        Me.lblNotSupported.TabIndex = 19
        Me.lblNotSupported.Text = "Diese Outlook-Version wird nicht mehr unterstützt!"
        Me.lblNotSupported.Visible = False
        '
        'clsPropPage_Contacts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lblNotSupported)
        Me.Controls.Add(Me.rbIncludeFolder)
        Me.Controls.Add(Me.rbIgnoreFolder)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "clsPropPage_Contacts"
        Me.Size = New System.Drawing.Size(413, 358)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
