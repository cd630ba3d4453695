' Prepares the options form when it loads, behind a topmost wait dialog whose progress goes 0, 2,
' 99 and 100 as the base, local/network and general settings are loaded and the window position is
' restored. Loading runs only when the connector and its settings exist and report Ready;
' otherwise an error is logged and a critical message box is shown. The language-change
' subscription made on load is removed again on dispose.
Imports Microsoft.Win32
Imports System.Security.AccessControl

Imports Outlook_cRMConnector.DMSObjects
Imports UNI_Logger
Imports UNI_Logger.Log
Imports Infragistics.Win.UltraWinGrid
Imports System.Threading
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win

Partial Public Class frmOptions
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Subscribes to LanguageChanged before anything else, so it runs even when the settings check
    ''' fails; the Disposed handler below undoes it.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        objLogger.Write("Einstellungen laden...", UNILOG_MSGLEVEL.UNILOG_MESSAGEDETAIL, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
        dlgWaitForOpts = New Outlook_cRMConnector.frmWaitMsg
        With dlgWaitForOpts
            .TopMost = True
            .ShowMessage(GetCultureString("000099"))
            .Refresh()
        End With
        Try
            ' Language_Changed is called once directly so captions are set before the settings are
            ' loaded.
            If Not objConnector Is Nothing AndAlso Not objConnector.Settings Is Nothing AndAlso objConnector.Settings.Ready Then
                Language_Changed()
                If Not dlgWaitForOpts Is Nothing Then dlgWaitForOpts.Percent = 0

                ' ReDim(10) gives indices 0 to 10, but the loop fills only 1 to 10, so index 0 of
                ' each value-list array stays Nothing.
                ReDim vlLinkMainFields(10)
                ReDim vlLinkSubFields(10)
                ReDim vlLinkIDFields(10)
                With UltraToolTipManager1
                    .InitialDelay = objConnector.Settings.TooltippDelay
                    .AutoPopDelay = objConnector.Settings.TooltippDuration
                End With
                For i = 1 To 10
                    vlLinkMainFields(i) = New ValueList
                    vlLinkSubFields(i) = New ValueList
                    vlLinkIDFields(i) = New ValueList
                Next
                objLogger.Write("Grundeinstellungen laden...", UNILOG_MSGLEVEL.UNILOG_MESSAGEDETAIL, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
                ' The loaders run in this fixed order: base settings, then LoadOptions, then
                ' general options, each preceded by a detail log entry.
                SetBaseSettings()
                objLogger.Write("Lokale und Netzwerkeinstellungen laden...", UNILOG_MSGLEVEL.UNILOG_MESSAGEDETAIL, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
                LoadOptions()
                If Not dlgWaitForOpts Is Nothing Then dlgWaitForOpts.Percent = 2
                objLogger.Write("Allgemeine und Datenmodelleinstellungen laden...", UNILOG_MSGLEVEL.UNILOG_MESSAGEDETAIL, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
                Load_GeneralOptions()

                If Not dlgWaitForOpts Is Nothing Then dlgWaitForOpts.Percent = 99

                objLogger.Write("Optionen-Fenster wiederherstellen...", UNILOG_MSGLEVEL.UNILOG_MESSAGEDETAIL, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
                ' The position is restored after the controls are filled and before the list width
                ' is applied.
                objConnector.Settings.Form_SetPosition(Me, "")
                If Not dlgWaitForOpts Is Nothing Then dlgWaitForOpts.Percent = 100

                ' The stored value is converted to Integer; 0 falls back to three quarters of the
                ' form width. For example, 800 gives 600, while 802 gives CInt(601.5) = 602
                ' because CInt rounds halves to even.
                Dim bolListWidth As Integer = objConnector.Settings("Optionen.Allgemein")
                If bolListWidth = 0 Then
                    bolListWidth = CInt(Me.Width * 0.75)
                End If

                'Set width of List-Control
                grdGeneral.Width = bolListWidth
            Else
                objLogger.Write("objConnector oder Settings-Objekt ist Nothing", UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
                MyMsgBox(GetCultureString("000481"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, GetCultureString("000482"))
            End If

        Catch ex As System.Exception
            ' Exceptions are only logged, so the form still opens with whatever was loaded.
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            ' bolLoading is cleared and the wait dialog is closed even when loading throws or the
            ' settings are not ready.
            bolLoading = False
            If Not dlgWaitForOpts Is Nothing Then
                If Not dlgWaitForOpts Is Nothing Then
                    dlgWaitForOpts.Close()
                    dlgWaitForOpts = Nothing
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The LanguageChanged event belongs to a module, so it would otherwise keep referencing this
    ''' form and call Language_Changed after disposal.
    ''' </summary>
    Private Sub frmOptions_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub
End Class
