' Partial Windows Forms class that declares form state: two event-capable radio buttons, a SQL
' configuration object, one text box reference, three arrays of grid value lists and a
' wait-message dialog.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports SK.Utilities
Imports Infragistics.Win.UltraWinGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in other parts of this partial class handle these buttons' events
    ''' through Handles clauses.
    ''' </summary>
    Friend WithEvents rbDump_DMS_Net As System.Windows.Forms.RadioButton
    Friend WithEvents rbDump_DMS_Local As System.Windows.Forms.RadioButton

    'property to support the propertygrid

	Private objDb_Config As clsDb_SQL
	Private txtCurrentCtl As TextBox
	''' <summary>
	''' These three arrays are declared without bounds, so each stays Nothing until it is assigned
	''' or ReDim'd, and must be sized before indexing.
	''' </summary>
	Private vlLinkMainFields() As Infragistics.Win.ValueList
	Private vlLinkSubFields() As Infragistics.Win.ValueList
	Private vlLinkIDFields() As Infragistics.Win.ValueList
	Private dlgWaitForOpts As frmWaitMsg
End Class
