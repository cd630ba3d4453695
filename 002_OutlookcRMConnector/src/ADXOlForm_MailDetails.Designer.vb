<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ADXOlForm_MailDetails
    Inherits AddinExpress.OL.ADXOlForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ModStandard.DisposeObject(objInspector)

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If


        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn28 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Ablage")
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Art")
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Table")
        Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraDataColumn29 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Ablage")
        Dim UltraDataColumn22 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Art")
        Dim UltraDataColumn23 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
        Dim UltraDataColumn24 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Table")
        Dim UltraDataColumn25 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ADXOlForm_MailDetails))
        Me.grdcRMLinks = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.cRMLinksDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.btnApptTaskDlg = New System.Windows.Forms.Button()
        CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cRMLinksDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdcRMLinks
        '
        Me.grdcRMLinks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdcRMLinks.DataSource = Me.cRMLinksDataSource
        UltraGridBand1.ColHeadersVisible = False
        UltraGridColumn28.Header.VisiblePosition = 0
        UltraGridColumn1.Header.VisiblePosition = 1
        UltraGridColumn1.Hidden = True
        UltraGridColumn1.Width = 149
        UltraGridColumn2.Header.VisiblePosition = 2
        UltraGridColumn2.Width = 149
        UltraGridColumn3.Header.VisiblePosition = 4
        UltraGridColumn3.Hidden = True
        UltraGridColumn4.Header.VisiblePosition = 3
        UltraGridColumn4.Hidden = True
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn28, UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4})
        UltraGridBand1.Header.Enabled = False
        UltraGridBand1.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
        UltraGridBand1.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
        Me.grdcRMLinks.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Appearance8.FontData.BoldAsString = "True"
        Appearance8.FontData.SizeInPoints = 10.0!
        Appearance8.TextHAlignAsString = "Left"
        Appearance8.TextTrimming = Infragistics.Win.TextTrimming.Character
        Appearance8.TextVAlignAsString = "Top"
        Me.grdcRMLinks.DisplayLayout.CaptionAppearance = Appearance8
        Me.grdcRMLinks.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.grdcRMLinks.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        Me.grdcRMLinks.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
        Me.grdcRMLinks.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        Me.grdcRMLinks.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdcRMLinks.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
        Me.grdcRMLinks.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdcRMLinks.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.Image
        Me.grdcRMLinks.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance10.BackColor = System.Drawing.Color.LightCyan
        Appearance10.FontData.SizeInPoints = 10.0!
        Me.grdcRMLinks.DisplayLayout.Override.RowAlternateAppearance = Appearance10
        Appearance9.FontData.SizeInPoints = 10.0!
        Me.grdcRMLinks.DisplayLayout.Override.RowAppearance = Appearance9
        Me.grdcRMLinks.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdcRMLinks.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free
        Appearance11.FontData.SizeInPoints = 10.0!
        Me.grdcRMLinks.DisplayLayout.Override.SelectedRowAppearance = Appearance11
        Me.grdcRMLinks.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.Single
        Me.grdcRMLinks.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Single
        Me.grdcRMLinks.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
        Me.grdcRMLinks.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.TopFixed
        Me.grdcRMLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdcRMLinks.Location = New System.Drawing.Point(0, 30)
        Me.grdcRMLinks.Name = "grdcRMLinks"
        Me.grdcRMLinks.Size = New System.Drawing.Size(334, 270)
        Me.grdcRMLinks.TabIndex = 9
        '
        'cRMLinksDataSource
        '
        Me.cRMLinksDataSource.AllowAdd = False
        Me.cRMLinksDataSource.AllowDelete = False
        Me.cRMLinksDataSource.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.[False]
        Me.cRMLinksDataSource.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        UltraDataColumn23.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn24.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn25.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        Me.cRMLinksDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn29, UltraDataColumn22, UltraDataColumn23, UltraDataColumn24, UltraDataColumn25})
        '
        'btnApptTaskDlg
        '
        Me.btnApptTaskDlg.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnApptTaskDlg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnApptTaskDlg.Location = New System.Drawing.Point(0, 0)
        Me.btnApptTaskDlg.Name = "btnApptTaskDlg"
        Me.btnApptTaskDlg.Size = New System.Drawing.Size(334, 28)
        Me.btnApptTaskDlg.TabIndex = 10
        Me.btnApptTaskDlg.Text = "Termin(e)/Aufgabe(n) erstellen"
        Me.btnApptTaskDlg.UseVisualStyleBackColor = True
        Me.btnApptTaskDlg.Visible = False
        '
        'ADXOlForm_MailDetails
        '
        Me.ClientSize = New System.Drawing.Size(334, 300)
        Me.Controls.Add(Me.btnApptTaskDlg)
        Me.Controls.Add(Me.grdcRMLinks)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ADXOlForm_MailDetails"
        Me.Text = "cRM Verknüpfungen"
        CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cRMLinksDataSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdcRMLinks As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents cRMLinksDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents btnApptTaskDlg As Button
End Class
