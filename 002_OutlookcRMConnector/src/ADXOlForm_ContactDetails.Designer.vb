<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ADXOlForm_ContactDetails
    Inherits AddinExpress.OL.ADXOlForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            DisposeObject(objInspector)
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
        Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Art")
        Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
        Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Table")
        Dim UltraDataColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SID")
        Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Art")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Table")
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SID")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ADXOlForm_ContactDetails))
        Me.cRMLinksDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.grdcRMLinks = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.cRMLinksDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cRMLinksDataSource
        '
        Me.cRMLinksDataSource.AllowAdd = False
        Me.cRMLinksDataSource.AllowDelete = False
        Me.cRMLinksDataSource.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.[True]
        Me.cRMLinksDataSource.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn6.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn7.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        UltraDataColumn8.ReadOnly = Infragistics.Win.DefaultableBoolean.[True]
        Me.cRMLinksDataSource.Band.Columns.AddRange(New Object() {UltraDataColumn5, UltraDataColumn6, UltraDataColumn7, UltraDataColumn8})
        '
        'grdcRMLinks
        '
        Me.grdcRMLinks.DataSource = Me.cRMLinksDataSource
        UltraGridBand2.ColHeadersVisible = False
        UltraGridColumn6.Header.Editor = Nothing
        UltraGridColumn6.Header.VisiblePosition = 0
        UltraGridColumn6.Hidden = True
        UltraGridColumn6.Width = 149
        UltraGridColumn7.Header.Editor = Nothing
        UltraGridColumn7.Header.VisiblePosition = 1
        UltraGridColumn7.Width = 149
        UltraGridColumn8.Header.Editor = Nothing
        UltraGridColumn8.Header.VisiblePosition = 3
        UltraGridColumn8.Hidden = True
        UltraGridColumn9.Header.Editor = Nothing
        UltraGridColumn9.Header.VisiblePosition = 2
        UltraGridColumn9.Hidden = True
        UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn9})
        UltraGridBand2.Header.Editor = Nothing
        UltraGridBand2.Header.Enabled = False
        UltraGridBand2.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Solid
        UltraGridBand2.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Solid
        Me.grdcRMLinks.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.SizeInPoints = 10.0!
        Appearance2.TextHAlignAsString = "Left"
        Appearance2.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Appearance2.TextVAlignAsString = "Top"
        Me.grdcRMLinks.DisplayLayout.CaptionAppearance = Appearance2
        Me.grdcRMLinks.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.grdcRMLinks.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        Me.grdcRMLinks.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
        Me.grdcRMLinks.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        Me.grdcRMLinks.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdcRMLinks.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
        Me.grdcRMLinks.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
        Me.grdcRMLinks.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
        Me.grdcRMLinks.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.[Default]
        Appearance3.BackColor = System.Drawing.Color.LightCyan
        Appearance3.FontData.SizeInPoints = 10.0!
        Me.grdcRMLinks.DisplayLayout.Override.RowAlternateAppearance = Appearance3
        Appearance1.FontData.SizeInPoints = 10.0!
        Me.grdcRMLinks.DisplayLayout.Override.RowAppearance = Appearance1
        Me.grdcRMLinks.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdcRMLinks.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Appearance4.FontData.SizeInPoints = 10.0!
        Me.grdcRMLinks.DisplayLayout.Override.SelectedRowAppearance = Appearance4
        Me.grdcRMLinks.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdcRMLinks.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdcRMLinks.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdcRMLinks.DisplayLayout.Override.SummaryDisplayArea = CType(0, Infragistics.Win.UltraWinGrid.SummaryDisplayAreas)
        Me.grdcRMLinks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdcRMLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdcRMLinks.Location = New System.Drawing.Point(0, 0)
        Me.grdcRMLinks.Name = "grdcRMLinks"
        Me.grdcRMLinks.Size = New System.Drawing.Size(300, 385)
        Me.grdcRMLinks.TabIndex = 10
        '
        'ADXOlForm_ContactDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(300, 385)
        Me.Controls.Add(Me.grdcRMLinks)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ADXOlForm_ContactDetails"
        Me.Text = "cRM Verknüpfungen"
        CType(Me.cRMLinksDataSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cRMLinksDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents grdcRMLinks As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
