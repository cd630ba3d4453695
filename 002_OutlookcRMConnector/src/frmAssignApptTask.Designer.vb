<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAssignApptTask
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer


    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridBand4 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
        Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Subject")
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RECID_Comp", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Descending, False)
        Dim UltraGridColumn12 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RECID_Pers")
        Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RECID_Emp")
        Dim UltraGridColumn18 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Contact")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance77 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance49 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance46 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance65 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance74 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance59 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraDataColumn18 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
        Dim UltraDataColumn25 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Subject")
        Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RECID_Comp")
        Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RECID_Pers")
        Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RECID_Emp")
        Dim UltraDataColumn26 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Contact")
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance75 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAssignApptTask))
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.grdDumps = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.udsDumps = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbUser = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.udtStart = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.udtEnd = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbDel = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPrio = New System.Windows.Forms.ComboBox()
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel()
        Me.btnExit = New Infragistics.Win.Misc.UltraButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSaveAndNew = New Infragistics.Win.Misc.UltraButton()
        Me.btnSaveAndClose = New Infragistics.Win.Misc.UltraButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.uegMailBody = New Infragistics.Win.Misc.UltraExpandableGroupBox()
        Me.UltraExpandableGroupBoxPanel1 = New Infragistics.Win.Misc.UltraExpandableGroupBoxPanel()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        CType(Me.grdDumps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udsDumps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udtStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udtEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel1.ClientArea.SuspendLayout()
        Me.UltraPanel1.SuspendLayout()
        CType(Me.uegMailBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uegMailBody.SuspendLayout()
        Me.UltraExpandableGroupBoxPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdDumps
        '
        Me.grdDumps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdDumps.DataSource = Me.udsDumps
        Appearance30.BackColor = System.Drawing.SystemColors.Window
        Appearance30.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Appearance30.FontData.BoldAsString = "True"
        Appearance30.FontData.SizeInPoints = 9.0!
        Appearance30.TextHAlignAsString = "Left"
        Me.grdDumps.DisplayLayout.Appearance = Appearance30
        Me.grdDumps.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
        UltraGridColumn3.Header.Editor = Nothing
        UltraGridColumn3.Header.VisiblePosition = 0
        UltraGridColumn3.Hidden = True
        UltraGridColumn11.Header.Editor = Nothing
        UltraGridColumn11.Header.VisiblePosition = 1
        UltraGridColumn11.Hidden = True
        UltraGridColumn1.Header.Editor = Nothing
        UltraGridColumn1.Header.VisiblePosition = 2
        UltraGridColumn1.Hidden = True
        UltraGridColumn12.Header.Editor = Nothing
        UltraGridColumn12.Header.VisiblePosition = 3
        UltraGridColumn12.Hidden = True
        UltraGridColumn4.Header.Editor = Nothing
        UltraGridColumn4.Header.VisiblePosition = 4
        UltraGridColumn4.Hidden = True
        UltraGridColumn18.Header.Editor = Nothing
        UltraGridColumn18.Header.VisiblePosition = 5
        UltraGridBand4.Columns.AddRange(New Object() {UltraGridColumn3, UltraGridColumn11, UltraGridColumn1, UltraGridColumn12, UltraGridColumn4, UltraGridColumn18})
        Me.grdDumps.DisplayLayout.BandsSerializer.Add(UltraGridBand4)
        Me.grdDumps.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance1.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance1.BorderColor = System.Drawing.SystemColors.Window
        Me.grdDumps.DisplayLayout.GroupByBox.Appearance = Appearance1
        Appearance77.ForeColor = System.Drawing.SystemColors.GrayText
        Me.grdDumps.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance77
        Me.grdDumps.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.grdDumps.DisplayLayout.GroupByBox.Hidden = True
        Appearance49.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance49.BackColor2 = System.Drawing.SystemColors.Control
        Appearance49.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance49.ForeColor = System.Drawing.SystemColors.GrayText
        Me.grdDumps.DisplayLayout.GroupByBox.PromptAppearance = Appearance49
        Me.grdDumps.DisplayLayout.MaxColScrollRegions = 1
        Me.grdDumps.DisplayLayout.MaxRowScrollRegions = 1
        Appearance4.BackColor = System.Drawing.SystemColors.Window
        Appearance4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grdDumps.DisplayLayout.Override.ActiveCellAppearance = Appearance4
        Appearance27.BackColor = System.Drawing.SystemColors.Highlight
        Appearance27.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdDumps.DisplayLayout.Override.ActiveRowAppearance = Appearance27
        Me.grdDumps.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.grdDumps.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance24.BackColor = System.Drawing.SystemColors.Window
        Me.grdDumps.DisplayLayout.Override.CardAreaAppearance = Appearance24
        Appearance46.BorderColor = System.Drawing.Color.Silver
        Appearance46.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.grdDumps.DisplayLayout.Override.CellAppearance = Appearance46
        Me.grdDumps.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.grdDumps.DisplayLayout.Override.CellPadding = 0
        Appearance65.BackColor = System.Drawing.SystemColors.Control
        Appearance65.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance65.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance65.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance65.BorderColor = System.Drawing.SystemColors.Window
        Me.grdDumps.DisplayLayout.Override.GroupByRowAppearance = Appearance65
        Appearance74.TextHAlignAsString = "Left"
        Me.grdDumps.DisplayLayout.Override.HeaderAppearance = Appearance74
        Me.grdDumps.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.grdDumps.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance59.BackColor = System.Drawing.SystemColors.Window
        Appearance59.BorderColor = System.Drawing.Color.Silver
        Me.grdDumps.DisplayLayout.Override.RowAppearance = Appearance59
        Me.grdDumps.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdDumps.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdDumps.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdDumps.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
        Appearance35.BackColor = System.Drawing.SystemColors.ControlLight
        Me.grdDumps.DisplayLayout.Override.TemplateAddRowAppearance = Appearance35
        Me.grdDumps.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
        Me.grdDumps.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.grdDumps.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdDumps.Location = New System.Drawing.Point(0, 93)
        Me.grdDumps.Name = "grdDumps"
        Me.grdDumps.Size = New System.Drawing.Size(784, 148)
        Me.grdDumps.TabIndex = 0
        Me.grdDumps.Text = "Für die Mail ''"
        '
        'udsDumps
        '
        Me.udsDumps.AllowDelete = False
        UltraDataColumn18.AllowDBNull = Infragistics.Win.DefaultableBoolean.[False]
        UltraDataColumn18.DataType = GetType(System.Guid)
        UltraDataColumn18.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn25.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn25.DefaultValue = """"""
        UltraDataColumn25.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn5.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn5.DataType = GetType(System.Guid)
        UltraDataColumn5.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn6.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn6.DataType = GetType(System.Guid)
        UltraDataColumn6.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn7.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn7.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn26.AllowDBNull = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn26.DefaultValue = """"""
        UltraDataColumn26.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        Me.udsDumps.Band.Columns.AddRange(New Object() {UltraDataColumn18, UltraDataColumn25, UltraDataColumn5, UltraDataColumn6, UltraDataColumn7, UltraDataColumn26})
        Me.udsDumps.ReadOnly = True
        '
        'cmbType
        '
        Me.cmbType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbType.FormattingEnabled = True
        Me.cmbType.Location = New System.Drawing.Point(14, 250)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(178, 23)
        Me.cmbType.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(198, 253)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "erstellen für"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmbUser
        '
        Me.cmbUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbUser.FormattingEnabled = True
        Me.cmbUser.Location = New System.Drawing.Point(288, 250)
        Me.cmbUser.Name = "cmbUser"
        Me.cmbUser.Size = New System.Drawing.Size(199, 23)
        Me.cmbUser.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 285)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Betreff"
        '
        'txtSubject
        '
        Me.txtSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubject.Location = New System.Drawing.Point(62, 282)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(707, 21)
        Me.txtSubject.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 318)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Beginn"
        '
        'udtStart
        '
        Me.udtStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.udtStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.udtStart.Location = New System.Drawing.Point(62, 313)
        Me.udtStart.MaskInput = "{date} {time}"
        Me.udtStart.Name = "udtStart"
        Me.udtStart.Size = New System.Drawing.Size(168, 23)
        Me.udtStart.TabIndex = 5
        '
        'udtEnd
        '
        Me.udtEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.udtEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.udtEnd.Location = New System.Drawing.Point(319, 312)
        Me.udtEnd.MaskInput = "{date} {time}"
        Me.udtEnd.Name = "udtEnd"
        Me.udtEnd.Size = New System.Drawing.Size(168, 23)
        Me.udtEnd.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(277, 317)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 15)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Ende"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbDel
        '
        Me.cmbDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDel.FormattingEnabled = True
        Me.cmbDel.Location = New System.Drawing.Point(570, 250)
        Me.cmbDel.Name = "cmbDel"
        Me.cmbDel.Size = New System.Drawing.Size(199, 23)
        Me.cmbDel.TabIndex = 3
        Me.cmbDel.Visible = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(492, 253)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 15)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "delegiert an"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label5.Visible = False
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(520, 318)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 15)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Priorität"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbPrio
        '
        Me.cmbPrio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPrio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPrio.FormattingEnabled = True
        Me.cmbPrio.Items.AddRange(New Object() {"einen Termin", "eine Aufgabe"})
        Me.cmbPrio.Location = New System.Drawing.Point(576, 313)
        Me.cmbPrio.Name = "cmbPrio"
        Me.cmbPrio.Size = New System.Drawing.Size(193, 23)
        Me.cmbPrio.TabIndex = 7
        '
        'UltraPanel1
        '
        '
        'UltraPanel1.ClientArea
        '
        Me.UltraPanel1.ClientArea.Controls.Add(Me.btnExit)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.btnSaveAndNew)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.btnSaveAndClose)
        Me.UltraPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraPanel1.Location = New System.Drawing.Point(0, 0)
        Me.UltraPanel1.Name = "UltraPanel1"
        Me.UltraPanel1.Size = New System.Drawing.Size(784, 87)
        Me.UltraPanel1.TabIndex = 17
        '
        'btnExit
        '
        Appearance17.Image = "Close_32x32.png"
        Appearance17.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance17.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance17.TextHAlignAsString = "Center"
        Appearance17.TextVAlignAsString = "Bottom"
        Me.btnExit.Appearance = Appearance17
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Appearance16.Image = "Close_32x32.png"
        Appearance16.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance16.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance16.TextHAlignAsString = "Center"
        Appearance16.TextVAlignAsString = "Bottom"
        Me.btnExit.HotTrackAppearance = Appearance16
        Me.btnExit.ImageList = Me.ImageList1
        Me.btnExit.ImageSize = New System.Drawing.Size(32, 32)
        Me.btnExit.Location = New System.Drawing.Point(260, 3)
        Me.btnExit.Name = "btnExit"
        Appearance75.Image = "Close_32x32.png"
        Appearance75.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance75.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance75.TextHAlignAsString = "Center"
        Appearance75.TextVAlignAsString = "Bottom"
        Me.btnExit.PressedAppearance = Appearance75
        Me.btnExit.Size = New System.Drawing.Size(124, 80)
        Me.btnExit.TabIndex = 11
        Me.btnExit.Text = "Schließen"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "save&close_32x32.png")
        Me.ImageList1.Images.SetKeyName(1, "Save_32x32.png")
        Me.ImageList1.Images.SetKeyName(2, "Close_32x32.png")
        '
        'btnSaveAndNew
        '
        Appearance9.Image = "save_32x32.png"
        Appearance9.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance9.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance9.TextHAlignAsString = "Center"
        Appearance9.TextVAlignAsString = "Bottom"
        Me.btnSaveAndNew.Appearance = Appearance9
        Me.btnSaveAndNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Appearance14.Image = "save_32x32.png"
        Appearance14.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance14.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance14.TextHAlignAsString = "Center"
        Appearance14.TextVAlignAsString = "Bottom"
        Me.btnSaveAndNew.HotTrackAppearance = Appearance14
        Me.btnSaveAndNew.ImageList = Me.ImageList1
        Me.btnSaveAndNew.ImageSize = New System.Drawing.Size(32, 32)
        Me.btnSaveAndNew.Location = New System.Drawing.Point(6, 3)
        Me.btnSaveAndNew.Name = "btnSaveAndNew"
        Appearance11.Image = "save_32x32.png"
        Appearance11.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance11.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance11.TextHAlignAsString = "Center"
        Appearance11.TextVAlignAsString = "Bottom"
        Me.btnSaveAndNew.PressedAppearance = Appearance11
        Me.btnSaveAndNew.Size = New System.Drawing.Size(124, 80)
        Me.btnSaveAndNew.TabIndex = 9
        Me.btnSaveAndNew.Text = "Speichern && Neu"
        '
        'btnSaveAndClose
        '
        Appearance10.Image = "save&close_32x32.png"
        Appearance10.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance10.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance10.TextHAlignAsString = "Center"
        Appearance10.TextVAlignAsString = "Bottom"
        Me.btnSaveAndClose.Appearance = Appearance10
        Me.btnSaveAndClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Appearance12.Image = "save&close_32x32.png"
        Appearance12.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance12.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance12.TextHAlignAsString = "Center"
        Appearance12.TextVAlignAsString = "Bottom"
        Me.btnSaveAndClose.HotTrackAppearance = Appearance12
        Me.btnSaveAndClose.ImageList = Me.ImageList1
        Me.btnSaveAndClose.ImageSize = New System.Drawing.Size(32, 32)
        Me.btnSaveAndClose.Location = New System.Drawing.Point(133, 3)
        Me.btnSaveAndClose.Name = "btnSaveAndClose"
        Appearance15.Image = "save&close_32x32.png"
        Appearance15.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance15.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance15.TextHAlignAsString = "Center"
        Appearance15.TextVAlignAsString = "Bottom"
        Me.btnSaveAndClose.PressedAppearance = Appearance15
        Me.btnSaveAndClose.Size = New System.Drawing.Size(124, 80)
        Me.btnSaveAndClose.TabIndex = 10
        Me.btnSaveAndClose.Text = "Speichern && Schließen"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(10, 349)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(53, 15)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Bemerk."
        '
        'txtNotes
        '
        Me.txtNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNotes.Location = New System.Drawing.Point(62, 349)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtNotes.Size = New System.Drawing.Size(707, 131)
        Me.txtNotes.TabIndex = 8
        '
        'uegMailBody
        '
        Me.uegMailBody.Controls.Add(Me.UltraExpandableGroupBoxPanel1)
        Me.uegMailBody.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.uegMailBody.Expanded = False
        Me.uegMailBody.ExpandedSize = New System.Drawing.Size(784, 264)
        Appearance13.FontData.StrikeoutAsString = "False"
        Me.uegMailBody.HeaderAppearance = Appearance13
        Me.uegMailBody.Location = New System.Drawing.Point(0, 494)
        Me.uegMailBody.Name = "uegMailBody"
        Me.uegMailBody.Size = New System.Drawing.Size(784, 21)
        Me.uegMailBody.TabIndex = 19
        Me.uegMailBody.Text = "Mail-Text"
        '
        'UltraExpandableGroupBoxPanel1
        '
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.WebBrowser1)
        Me.UltraExpandableGroupBoxPanel1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraExpandableGroupBoxPanel1.Name = "UltraExpandableGroupBoxPanel1"
        Me.UltraExpandableGroupBoxPanel1.Size = New System.Drawing.Size(200, 100)
        Me.UltraExpandableGroupBoxPanel1.TabIndex = 0
        Me.UltraExpandableGroupBoxPanel1.Visible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(200, 100)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.WebBrowserShortcutsEnabled = False
        '
        'frmAssignApptTask
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(784, 515)
        Me.Controls.Add(Me.uegMailBody)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.UltraPanel1)
        Me.Controls.Add(Me.cmbPrio)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbDel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.udtEnd)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.udtStart)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbUser)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.grdDumps)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(800, 550)
        Me.Name = "frmAssignApptTask"
        Me.Text = "Termine und/oder Aufgaben zur Mail erstellen"
        CType(Me.grdDumps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udsDumps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udtStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udtEnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel1.ClientArea.ResumeLayout(False)
        Me.UltraPanel1.ResumeLayout(False)
        CType(Me.uegMailBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uegMailBody.ResumeLayout(False)
        Me.UltraExpandableGroupBoxPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbUser As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbDel As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbPrio As System.Windows.Forms.ComboBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Private WithEvents grdDumps As Infragistics.Win.UltraWinGrid.UltraGrid
    Private WithEvents udsDumps As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Private WithEvents udtStart As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private WithEvents udtEnd As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Private WithEvents btnSaveAndClose As Infragistics.Win.Misc.UltraButton
    Private WithEvents btnExit As Infragistics.Win.Misc.UltraButton
    Private WithEvents btnSaveAndNew As Infragistics.Win.Misc.UltraButton
    Private WithEvents uegMailBody As Infragistics.Win.Misc.UltraExpandableGroupBox
    Private WithEvents UltraExpandableGroupBoxPanel1 As Infragistics.Win.Misc.UltraExpandableGroupBoxPanel
End Class
