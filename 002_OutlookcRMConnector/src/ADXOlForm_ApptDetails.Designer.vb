<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ADXOlForm_ApptDetails
    Inherits AddinExpress.OL.ADXOlForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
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
        Me.grdcRMLinks = New System.Windows.Forms.DataGridView()
        CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdcRMLinks
        '
        Me.grdcRMLinks.AllowUserToAddRows = False
        Me.grdcRMLinks.AllowUserToDeleteRows = False
        Me.grdcRMLinks.AllowUserToResizeRows = False
        Me.grdcRMLinks.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdcRMLinks.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdcRMLinks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.grdcRMLinks.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdcRMLinks.ColumnHeadersVisible = False
        Me.grdcRMLinks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdcRMLinks.Location = New System.Drawing.Point(0, 0)
        Me.grdcRMLinks.MultiSelect = False
        Me.grdcRMLinks.Name = "grdcRMLinks"
        Me.grdcRMLinks.ReadOnly = True
        Me.grdcRMLinks.RowHeadersVisible = False
        Me.grdcRMLinks.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdcRMLinks.Size = New System.Drawing.Size(334, 300)
        Me.grdcRMLinks.TabIndex = 0
        Me.grdcRMLinks.Columns.Add("Name", "Name")
        Me.grdcRMLinks.Columns.Add("Art", "Art")
        Me.grdcRMLinks.Columns.Add("Table", "Table")
        Me.grdcRMLinks.Columns.Add("SID", "SID")
        Me.grdcRMLinks.Columns("Art").Visible = False
        Me.grdcRMLinks.Columns("Table").Visible = False
        Me.grdcRMLinks.Columns("SID").Visible = False
        Me.grdcRMLinks.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Underline)
        Me.grdcRMLinks.DefaultCellStyle.ForeColor = System.Drawing.Color.Blue
        '
        'ADXOlForm_ApptDetails
        '
        Me.ClientSize = New System.Drawing.Size(334, 300)
        Me.Controls.Add(Me.grdcRMLinks)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ADXOlForm_ApptDetails"
        Me.Text = "cRM Verknüpfungen"
        CType(Me.grdcRMLinks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdcRMLinks As System.Windows.Forms.DataGridView
End Class
