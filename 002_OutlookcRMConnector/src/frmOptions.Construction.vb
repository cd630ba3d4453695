' Declares the options form's shared state along with its construction and disposal: a property
' grid whose events the form can handle, a set of boolean flags, and a set of Infragistics
' ValueList fields that each start empty. The constructor only builds the designer controls, and
' disposal releases the designer component container before the base form cleans up.
Imports System.ComponentModel
Imports Redemption
Imports System.Data.Odbc
Imports outl = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms

Imports Microsoft.Office.Interop
Imports Infragistics
Imports System.Deployment.Application
Imports Outlook_cRMConnector.MDIParent
Imports Outlook_cRMConnector.Config
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this grid's events; it starts as Nothing, so no grid
    ''' events arrive until an instance is assigned.
    ''' </summary>
    Private WithEvents objPropertyGrid As clsPropertyGrid = Nothing

    Private bolReloadDatamodel As Boolean = True
    ''' <summary>
    ''' Starts True, so the form is in its loading state from construction onward until other code
    ''' clears it.
    ''' </summary>
    Private bolLoading As Boolean = True
    Private bolClosing As Boolean = False
    Private bolManual_Server_Net As Boolean = False
    Private bolManual_Db_Net As Boolean = False
    Private bolManual_SQLUser_Net As Boolean = False
    Private bolManual_Server_Local As Boolean = False
    Private bolManual_Db_Local As Boolean = False
    Private bolManual_SQLUser_Local As Boolean = False
    Private bolManual_cRMUser_Net As Boolean = False
    Private bolManual_cRMUser_Local As Boolean = False


    Private vlcRMViews As New Infragistics.Win.ValueList
    Private vlDbProcedures As New Infragistics.Win.ValueList
    Private vlDbTables As New Infragistics.Win.ValueList
    Private vlTypFields As New Infragistics.Win.ValueList
    Private vlTypes As New Infragistics.Win.ValueList
    Private vlDirFields As New Infragistics.Win.ValueList
    Private vlDirections As New Infragistics.Win.ValueList
    Private vlCatFields As New Infragistics.Win.ValueList
    Private vlCatAssFields As New Infragistics.Win.ValueList
    Private vlEmpFields As New Infragistics.Win.ValueList
    Private vlCountryFields As New Infragistics.Win.ValueList
    Private vlMailAddrFields As New Infragistics.Win.ValueList
    Private vlPrioFields As New Infragistics.Win.ValueList
    Private vlPrios As New Infragistics.Win.ValueList
    Private vlStateFields As New Infragistics.Win.ValueList
    Private vlStates As New Infragistics.Win.ValueList
    Private vlPersFields As New Infragistics.Win.ValueList
    Private vlFirmFields As New Infragistics.Win.ValueList
    Private vlKommFields As New Infragistics.Win.ValueList
    Private vlMeetingFields As New Infragistics.Win.ValueList
    Private vlVertFields As New Infragistics.Win.ValueList
    Private vlVertAssFields As New Infragistics.Win.ValueList
    Private bolBaseSettingsChanged As Boolean = False

    ''' <summary>
    ''' VB runs the field initializers above before this body, so every ValueList already exists
    ''' when InitializeComponent executes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the components throws.
        Try
            ' Finalizer calls pass disposing False and skip managed components, and components is
            ' Nothing when the designer created none.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
