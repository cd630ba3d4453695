' Declares the designer-managed half of an Add-in Express Outlook form. The form has a tab control
' with category, contact and link pages, built from Infragistics grids and UltraDataSource
' objects. It also carries toolbar dock areas, two context menus, buttons, a tooltip manager and a
' timer. Every control field is declared WithEvents, so Handles clauses in the class can bind to
' their events. Dispose releases the designer component container before the base form cleans up.
' The Globals region holds folder settings and a thread reference shared by the rest of the class.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinToolbars
Imports System.Threading
Imports Outlook_cRMConnector.ADXOlForm_MailAssignment

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is non-Nothing only once the designer has created components. Managed
        ' members are released only on an explicit Dispose, not on the finalizer path where
        ' disposing is False.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether disposing is True or False, so the Add-in Express and Windows
        ' Forms base classes can release their own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As Label
    Friend WithEvents CategoryDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents UltraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utpCategories As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents grdCategories As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents utpLinks As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utpContacts As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents grpSearchContacts As GroupBox
    Friend WithEvents grpContacts As GroupBox
    Friend WithEvents grdContacts As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraSplitter1 As Infragistics.Win.Misc.UltraSplitter
    Friend WithEvents ContactDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    ''' <summary>
    ''' The contacts page declares a second grid with its own UltraDataSource beside grdContacts and
    ''' ContactDataSource, and the links page declares the same pairing for links.
    ''' </summary>
    Friend WithEvents grdcRMContacts As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents cRMContactsDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents UltraSplitter2 As Infragistics.Win.Misc.UltraSplitter
    Friend WithEvents grpSearchLinks As GroupBox
    Friend WithEvents grdcRMLinks As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents grpLinks As GroupBox
    Friend WithEvents grdLinks As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents LinkDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents cRMLinksDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents btnShowMails As Button
    Friend WithEvents btnAssign As Button
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents ADXOlFolderForm_Fill_Panel As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents _ADXOlFolderForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _ADXOlFolderForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ADXOlFolderForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ADXOlFolderForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents ContactContextMenu As ContextMenuStrip
    Friend WithEvents cRMContact_Remove As ToolStripMenuItem
    Friend WithEvents LinksContextMenu As ContextMenuStrip
    Friend WithEvents cRMLink_Remove As ToolStripMenuItem
    Friend WithEvents uddbSearch As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnLoad As Button
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so code in its handler may touch
    ''' controls directly, unlike code running on thrdWatcher.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

#Region "Globals"

    Private objFolderSettings As clsFolderSettings

    ''' <summary>
    ''' Code running on this thread executes off the UI thread. Any access it makes to the form's
    ''' controls must be marshalled through Invoke or BeginInvoke.
    ''' </summary>
    Private thrdWatcher As Thread

#End Region

End Class
