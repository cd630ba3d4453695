Partial Class clsPropPage_Mails
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents rbIgnoreFolder As System.Windows.Forms.RadioButton
    Friend WithEvents rbIncludeFolder As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkMultiDump As System.Windows.Forms.CheckBox
    Friend WithEvents chkForceCategories As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseCategories As System.Windows.Forms.CheckBox
    Friend WithEvents rbAskEmployee As System.Windows.Forms.RadioButton
    Friend WithEvents rbAlwaysEmployee As System.Windows.Forms.RadioButton
    Friend WithEvents lblEmployeeMode As System.Windows.Forms.Label
    Friend WithEvents chkAddEmployee As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDefaultState As System.Windows.Forms.ComboBox
    Friend WithEvents cmbToMode As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblDefaultState As System.Windows.Forms.Label
    Friend WithEvents lblToMode As System.Windows.Forms.Label
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents chkAutoContact As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents lblNotSupported As System.Windows.Forms.Label

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(clsPropPage_Mails))
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo13 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Me.rbIgnoreFolder = New System.Windows.Forms.RadioButton()
        Me.rbIncludeFolder = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkAutoContact = New System.Windows.Forms.CheckBox()
        Me.chkMultiDump = New System.Windows.Forms.CheckBox()
        Me.chkForceCategories = New System.Windows.Forms.CheckBox()
        Me.chkUseCategories = New System.Windows.Forms.CheckBox()
        Me.rbAskEmployee = New System.Windows.Forms.RadioButton()
        Me.rbAlwaysEmployee = New System.Windows.Forms.RadioButton()
        Me.lblEmployeeMode = New System.Windows.Forms.Label()
        Me.chkAddEmployee = New System.Windows.Forms.CheckBox()
        Me.cmbDefaultState = New System.Windows.Forms.ComboBox()
        Me.cmbToMode = New System.Windows.Forms.ComboBox()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.lblDefaultState = New System.Windows.Forms.Label()
        Me.lblToMode = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.lblNotSupported = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbIgnoreFolder
        '
        Me.rbIgnoreFolder.AutoSize = True
        Me.rbIgnoreFolder.Checked = True
        Me.rbIgnoreFolder.Location = New System.Drawing.Point(19, 1)
        Me.rbIgnoreFolder.Name = "rbIgnoreFolder"
        Me.rbIgnoreFolder.Size = New System.Drawing.Size(218, 17)
        Me.rbIgnoreFolder.TabIndex = 0
        Me.rbIgnoreFolder.TabStop = True
        Me.rbIgnoreFolder.Text = "Elemente in diesem Ordner nicht ablegen"
        UltraToolTipInfo1.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um die Mail-Ablage für diesen Ordner zu deaktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIgnoreFolder, UltraToolTipInfo1)
        Me.rbIgnoreFolder.UseVisualStyleBackColor = True
        '
        'rbIncludeFolder
        '
        Me.rbIncludeFolder.AutoSize = True
        Me.rbIncludeFolder.Location = New System.Drawing.Point(19, 24)
        Me.rbIncludeFolder.Name = "rbIncludeFolder"
        Me.rbIncludeFolder.Size = New System.Drawing.Size(218, 17)
        Me.rbIncludeFolder.TabIndex = 1
        Me.rbIncludeFolder.TabStop = True
        Me.rbIncludeFolder.Text = "Ablegen gemäß folgenden Einstellungen:"
        UltraToolTipInfo2.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option um die Mail-Ablage für diesen Ordner zu aktivieren</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbIncludeFolder, UltraToolTipInfo2)
        Me.rbIncludeFolder.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkAutoContact)
        Me.GroupBox1.Controls.Add(Me.chkMultiDump)
        Me.GroupBox1.Controls.Add(Me.chkForceCategories)
        Me.GroupBox1.Controls.Add(Me.chkUseCategories)
        Me.GroupBox1.Controls.Add(Me.rbAskEmployee)
        Me.GroupBox1.Controls.Add(Me.rbAlwaysEmployee)
        Me.GroupBox1.Controls.Add(Me.lblEmployeeMode)
        Me.GroupBox1.Controls.Add(Me.chkAddEmployee)
        Me.GroupBox1.Controls.Add(Me.cmbDefaultState)
        Me.GroupBox1.Controls.Add(Me.cmbToMode)
        Me.GroupBox1.Controls.Add(Me.cmbMode)
        Me.GroupBox1.Controls.Add(Me.lblDefaultState)
        Me.GroupBox1.Controls.Add(Me.lblToMode)
        Me.GroupBox1.Controls.Add(Me.lblMode)
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.GroupBox1.Location = New System.Drawing.Point(13, 27)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(386, 317)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'chkAutoContact
        '
        Me.chkAutoContact.AutoSize = True
        Me.chkAutoContact.Location = New System.Drawing.Point(9, 104)
        Me.chkAutoContact.Name = "chkAutoContact"
        Me.chkAutoContact.Size = New System.Drawing.Size(216, 17)
        Me.chkAutoContact.TabIndex = 5
        Me.chkAutoContact.Text = "Immer ersten Kontakt-Treffer verwenden"
        UltraToolTipInfo3.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo2.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkAutoContact, UltraToolTipInfo3)
        Me.chkAutoContact.UseVisualStyleBackColor = True
        Me.chkAutoContact.Visible = False
        '
        'chkMultiDump
        '
        Me.chkMultiDump.Location = New System.Drawing.Point(9, 221)
        Me.chkMultiDump.Name = "chkMultiDump"
        Me.chkMultiDump.Size = New System.Drawing.Size(371, 39)
        Me.chkMultiDump.TabIndex = 9
        Me.chkMultiDump.Text = "Mail nur als erster Beteiligter ablegen"
        UltraToolTipInfo4.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn Mails nur ein Mal je Mail-Beteiligtem im cRM abgelegt werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkMultiDump, UltraToolTipInfo4)
        Me.chkMultiDump.UseVisualStyleBackColor = True
        Me.chkMultiDump.Visible = False
        '
        'chkForceCategories
        '
        Me.chkForceCategories.Enabled = False
        Me.chkForceCategories.Location = New System.Drawing.Point(29, 285)
        Me.chkForceCategories.Name = "chkForceCategories"
        Me.chkForceCategories.Size = New System.Drawing.Size(339, 17)
        Me.chkForceCategories.TabIndex = 11
        Me.chkForceCategories.Text = "jede Mail-Ablage muss mindestens einer Kategorie zugeordnet sein"
        UltraToolTipInfo5.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren Sie diese Option, wenn die Zuordnung mindestens einer Kategorie bei der Ablage erzwungen werden soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkForceCategories, UltraToolTipInfo5)
        Me.chkForceCategories.UseVisualStyleBackColor = True
        Me.chkForceCategories.Visible = False
        '
        'chkUseCategories
        '
        Me.chkUseCategories.AutoSize = True
        Me.chkUseCategories.Location = New System.Drawing.Point(9, 263)
        Me.chkUseCategories.Name = "chkUseCategories"
        Me.chkUseCategories.Size = New System.Drawing.Size(124, 17)
        Me.chkUseCategories.TabIndex = 10
        Me.chkUseCategories.Text = "Kategorien zuordnen"
        UltraToolTipInfo6.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Aktivieren SIe diese Option, wenn den Mails bei der Ablage im cRM eine Kategorie zugeordnet werden&edsp;&edsp;können soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkUseCategories, UltraToolTipInfo6)
        Me.chkUseCategories.UseVisualStyleBackColor = True
        Me.chkUseCategories.Visible = False
        '
        'rbAskEmployee
        '
        Me.rbAskEmployee.AutoSize = True
        Me.rbAskEmployee.Enabled = False
        Me.rbAskEmployee.Location = New System.Drawing.Point(28, 200)
        Me.rbAskEmployee.Name = "rbAskEmployee"
        Me.rbAskEmployee.Size = New System.Drawing.Size(191, 17)
        Me.rbAskEmployee.TabIndex = 8
        Me.rbAskEmployee.TabStop = True
        Me.rbAskEmployee.Text = "Fundstellen zeigen und nachfragen"
        UltraToolTipInfo7.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn die Zuordnung von Fall zu Fall unterschiedlich ist</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbAskEmployee, UltraToolTipInfo7)
        Me.rbAskEmployee.UseVisualStyleBackColor = True
        Me.rbAskEmployee.Visible = False
        '
        'rbAlwaysEmployee
        '
        Me.rbAlwaysEmployee.AutoSize = True
        Me.rbAlwaysEmployee.Enabled = False
        Me.rbAlwaysEmployee.Location = New System.Drawing.Point(28, 182)
        Me.rbAlwaysEmployee.Name = "rbAlwaysEmployee"
        Me.rbAlwaysEmployee.Size = New System.Drawing.Size(234, 17)
        Me.rbAlwaysEmployee.TabIndex = 7
        Me.rbAlwaysEmployee.TabStop = True
        Me.rbAlwaysEmployee.Text = "Beteiligten IMMER als Mitarbeiter behandeln"
        UltraToolTipInfo8.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie diese Option, wenn Mitarbeiter nie als Kontakte behandelt werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.rbAlwaysEmployee, UltraToolTipInfo8)
        Me.rbAlwaysEmployee.UseVisualStyleBackColor = True
        Me.rbAlwaysEmployee.Visible = False
        '
        'lblEmployeeMode
        '
        Me.lblEmployeeMode.Enabled = False
        Me.lblEmployeeMode.Location = New System.Drawing.Point(26, 153)
        Me.lblEmployeeMode.Name = "lblEmployeeMode"
        Me.lblEmployeeMode.Size = New System.Drawing.Size(350, 30)
        Me.lblEmployeeMode.TabIndex = 6
        Me.lblEmployeeMode.Text = "Wenn ein Mail-Beteiligter sowohl in den Kontakten als auch in der Mitarbeitertabel" &
    "le gefunden wurde, dann..."
        Me.lblEmployeeMode.Visible = False
        '
        'chkAddEmployee
        '
        Me.chkAddEmployee.AutoSize = True
        Me.chkAddEmployee.Location = New System.Drawing.Point(9, 133)
        Me.chkAddEmployee.Name = "chkAddEmployee"
        Me.chkAddEmployee.Size = New System.Drawing.Size(122, 17)
        Me.chkAddEmployee.TabIndex = 6
        Me.chkAddEmployee.Text = "Mitarbeiter zuordnen"
        UltraToolTipInfo9.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, ob cRM-Benutzer überhaupt zugeordnet werden sollen</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.chkAddEmployee, UltraToolTipInfo9)
        Me.chkAddEmployee.UseVisualStyleBackColor = True
        Me.chkAddEmployee.Visible = False
        '
        'cmbDefaultState
        '
        Me.cmbDefaultState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefaultState.FormattingEnabled = True
        Me.cmbDefaultState.Location = New System.Drawing.Point(131, 73)
        Me.cmbDefaultState.Name = "cmbDefaultState"
        Me.cmbDefaultState.Size = New System.Drawing.Size(245, 21)
        Me.cmbDefaultState.TabIndex = 4
        UltraToolTipInfo10.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier die Statusvorgabe aus, den die Mail bei der Ablage erhalten soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbDefaultState, UltraToolTipInfo10)
        Me.cmbDefaultState.Visible = False
        '
        'cmbToMode
        '
        Me.cmbToMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToMode.FormattingEnabled = True
        Me.cmbToMode.Location = New System.Drawing.Point(131, 49)
        Me.cmbToMode.Name = "cmbToMode"
        Me.cmbToMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbToMode.TabIndex = 3
        UltraToolTipInfo11.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus, ob jede Mail nur ein Mal oder zu jedem Beteiligten abgelegt werden soll</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbToMode, UltraToolTipInfo11)
        Me.cmbToMode.Visible = False
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.FormattingEnabled = True
        Me.cmbMode.Location = New System.Drawing.Point(131, 25)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(245, 21)
        Me.cmbMode.TabIndex = 2
        UltraToolTipInfo12.ToolTipTextFormatted = "<span style=""font-family:Verdana;"">Wählen Sie hier aus,&edsp;&edsp;wie die Ablage ausgelöst wird</span>"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.cmbMode, UltraToolTipInfo12)
        '
        'lblDefaultState
        '
        Me.lblDefaultState.AutoSize = True
        Me.lblDefaultState.Location = New System.Drawing.Point(6, 76)
        Me.lblDefaultState.Name = "lblDefaultState"
        Me.lblDefaultState.Size = New System.Drawing.Size(76, 13)
        Me.lblDefaultState.TabIndex = 5
        Me.lblDefaultState.Text = "Statusvorgabe"
        Me.lblDefaultState.Visible = False
        '
        'lblToMode
        '
        Me.lblToMode.AutoSize = True
        Me.lblToMode.Location = New System.Drawing.Point(6, 52)
        Me.lblToMode.Name = "lblToMode"
        Me.lblToMode.Size = New System.Drawing.Size(94, 13)
        Me.lblToMode.TabIndex = 4
        Me.lblToMode.Text = "Kontaktzuordnung"
        Me.lblToMode.Visible = False
        '
        'lblMode
        '
        Me.lblMode.AutoSize = True
        Me.lblMode.Location = New System.Drawing.Point(6, 28)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(84, 13)
        Me.lblMode.TabIndex = 3
        Me.lblMode.Text = "Ablageverhalten"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(9, 229)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(124, 17)
        Me.CheckBox2.TabIndex = 9
        Me.CheckBox2.Text = "Kategorien zuordnen"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'UltraToolTipManager1
        '
        Appearance1.BackColor = System.Drawing.Color.Khaki
        Appearance1.TextTrimming = Infragistics.Win.TextTrimming.EllipsisPath
        Me.UltraToolTipManager1.Appearance = Appearance1
        Me.UltraToolTipManager1.ContainingControl = Me
        Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007
        Me.UltraToolTipManager1.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        Me.UltraToolTipManager1.ToolTipTitle = "Info:"
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.UnderlineAsString = "True"
        Me.UltraToolTipManager1.ToolTipTitleAppearance = Appearance2
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(9, 104)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(216, 17)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "Immer ersten Kontakt-Treffer verwenden"
        UltraToolTipInfo13.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo13.ToolTipTextFormatted")
        Me.UltraToolTipManager1.SetUltraToolTip(Me.CheckBox1, UltraToolTipInfo13)
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Visible = False
        '
        'lblNotSupported
        '
        Me.lblNotSupported.AutoSize = True
        Me.lblNotSupported.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotSupported.ForeColor = System.Drawing.Color.Red
        Me.lblNotSupported.Location = New System.Drawing.Point(51, 3)
        Me.lblNotSupported.Name = "lblNotSupported"
        Me.lblNotSupported.Size = New System.Drawing.Size(291, 13)
        Me.lblNotSupported.TabIndex = 4
        Me.lblNotSupported.Text = "Diese Outlook-Version wird nicht mehr unterstützt!"
        Me.lblNotSupported.Visible = False
        '
        'clsPropPage_Mails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lblNotSupported)
        Me.Controls.Add(Me.rbIncludeFolder)
        Me.Controls.Add(Me.rbIgnoreFolder)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "clsPropPage_Mails"
        Me.Size = New System.Drawing.Size(413, 358)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
