' Form-event handlers for an Outlook add-in panel: they localize its captions and tooltips, decide
' on showing whether the panel is used, and poll through a timer. Folder switches and selection
' changes only raise the shared flag bolSelChange. Timer1 later checks that flag and the connector
' mode, and may start a background thread that runs ConnectFolder. On disposal the handlers unhook
' the language event, stop the timer, abort any watcher thread and clear the shared
' objFormMailAssignment reference.
Imports System.Threading
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolTip

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Reassigns every caption and tooltip from culture string keys. When ActiveLanguage is empty
    ''' nothing changes, so the controls keep their existing texts. Disposed detaches this handler
    ''' from modLanguage.LanguageChanged.
    ''' </summary>
    Private Sub Language_Changed()
        If ActiveLanguage.Length > 0 Then
            Me.Text = GetCultureString("000075")
            UltraToolTipManager1.ToolTipTitle = GetCultureString("000097")
            uddbSearch.Text = GetCultureString("000076")
            ' Each tooltip uses a new UltraToolTipInfo that is given formatted text and attached
            ' to exactly one control through the shared tooltip manager.
            Dim toolTipInfo1 As New UltraToolTipInfo()
            toolTipInfo1.ToolTipTextFormatted = GetCultureString("000077")
            UltraToolTipManager1.SetUltraToolTip(uddbSearch, toolTipInfo1)
            btnLoad.Text = GetCultureString("001122")
            Dim toolTipInfo6 As New UltraToolTipInfo()
            toolTipInfo6.ToolTipTextFormatted = GetCultureString("001123")
            UltraToolTipManager1.SetUltraToolTip(btnLoad, toolTipInfo6)
            btnAssign.Text = GetCultureString("000078")
            Dim toolTipInfo2 As New UltraToolTipInfo()
            toolTipInfo2.ToolTipTextFormatted = GetCultureString("000079")
            UltraToolTipManager1.SetUltraToolTip(btnAssign, toolTipInfo2)
            btnShowMails.Text = GetCultureString("000080")
            Dim toolTipInfo3 As New UltraToolTipInfo()
            toolTipInfo3.ToolTipTextFormatted = GetCultureString("000081")
            UltraToolTipManager1.SetUltraToolTip(btnShowMails, toolTipInfo3)

            With Me.utpCategories.Tab
                ' Tab headers are upper-cased, while their tooltip texts are used as returned.
                .Text = GetCultureString("000082").ToUpper
                .ToolTipText = GetCultureString("000083")
            End With

            Dim toolTipInfo4 As New UltraToolTipInfo()
            toolTipInfo4.ToolTipTextFormatted = GetCultureString("000092")
            UltraToolTipManager1.SetUltraToolTip(grdCategories, toolTipInfo4)

            With Me.utpContacts.Tab
                .Text = GetCultureString("000084").ToUpper
                .ToolTipText = GetCultureString("000085")
            End With

            grpContacts.Text = GetCultureString("000086")
            Dim toolTipInfo9 As New UltraToolTipInfo()
            toolTipInfo9.ToolTipTextFormatted = GetCultureString("000093")
            UltraToolTipManager1.SetUltraToolTip(grdContacts, toolTipInfo9)

            grpSearchContacts.Text = GetCultureString("000087")
            Dim toolTipInfo5 As New UltraToolTipInfo()
            toolTipInfo5.ToolTipTextFormatted = GetCultureString("000094")
            UltraToolTipManager1.SetUltraToolTip(grdcRMContacts, toolTipInfo5)
            With Me.utpLinks.Tab
                .Text = GetCultureString("000088").ToUpper
                .ToolTipText = GetCultureString("000089")
            End With
            grpLinks.Text = GetCultureString("000090")
            Dim toolTipInfo8 As New UltraToolTipInfo()
            toolTipInfo8.ToolTipTextFormatted = GetCultureString("000095")
            UltraToolTipManager1.SetUltraToolTip(grdLinks, toolTipInfo8)

            ' The contacts and links search groups share the same caption key.
            grpSearchLinks.Text = GetCultureString("000087")
            Dim toolTipInfo7 As New UltraToolTipInfo()
            toolTipInfo7.ToolTipTextFormatted = GetCultureString("000096")
            UltraToolTipManager1.SetUltraToolTip(grdcRMLinks, toolTipInfo7)

        End If
    End Sub

    ''' <summary>
    ''' When the panel is disabled in settings, the form is hidden and Timer1 is never enabled here,
    ''' so no watcher thread is started from this form. btnLoad is visible only when automatic
    ''' loading is off.
    ''' </summary>
    Private Sub ADXOlForm_MailAssignment_ADXBeforeFormShow() Handles Me.ADXBeforeFormShow
        If objConnector.Settings.Use_MailAssignmentPanel Then
            Me.BackColor = objOLAddinModule.ThemeBackColor
            btnLoad.Visible = Not objConnector.Settings.Auto_MailAssignmentPanel
            Timer1.Enabled = True
        Else
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Setting BackColor in ADXBeforeFormShow also fires this handler, so the four group boxes take
    ''' the theme color together with the form.
    ''' </summary>
    Private Sub ADXOlForm_MailAssignment_BackColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BackColorChanged
        Me.grpContacts.BackColor = objOLAddinModule.ThemeBackColor
        Me.grpSearchContacts.BackColor = objOLAddinModule.ThemeBackColor
        Me.grpLinks.BackColor = objOLAddinModule.ThemeBackColor
        Me.grpSearchLinks.BackColor = objOLAddinModule.ThemeBackColor

    End Sub

    Private Sub ADXOlForm_MailAssignment_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus

        ' Closes the search drop-down so it does not stay open once the panel loses focus.
        uddbSearch.CloseUp()
    End Sub

    Private Sub ADXOlForm_MailAssignment_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        ' The timer is stopped before the thread is aborted, so no tick can start a new watcher
        ' after that thread is cleared.
        Timer1.Enabled = False

        objLogger.Write("Releasing COM-Objects...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, _
            System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
        If thrdWatcher IsNot Nothing Then
            thrdWatcher.Abort()
            thrdWatcher = Nothing
        End If
        objFormMailAssignment = Nothing
        GC.Collect()
        objLogger.Write("COM-Objects released", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, _
            System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
    End Sub

    Private Sub ADXOlForm_MailAssignment_ADXFolderSwitch(ByVal sender As System.Object, ByVal args As AddinExpress.OL.ADXOlForm.ADXFolderSwitchEventArgs) Handles Me.ADXFolderSwitch
        ' Only marks the change; Timer1_Tick decides later whether to act on it.
        bolSelChange = True
    End Sub

    Private Sub ADXOlForm_MailAssignment_ADXSelectionChange() Handles Me.ADXSelectionChange
        bolSelChange = True
    End Sub

    ''' <summary>
    ''' Any exception raised during a tick is discarded, so the timer keeps running.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try

            ' Example: with mode 0 the interval becomes 5000 ms. With a nonzero mode, the flag set
            ' and auto mode on, it becomes 1000 ms and a watcher starts. With a nonzero mode and
            ' the flag unset, the interval is left unchanged.
            If objConnector.CurrentMode <> 0 Then
                If bolSelChange AndAlso objConnector.Settings.Auto_MailAssignmentPanel Then

                    Timer1.Interval = 1000

                    StartWatcher()
                End If

            Else
                Timer1.Interval = 5000
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Sub StartWatcher()
        ' Every call creates a new thread and overwrites thrdWatcher, so Disposed can abort only
        ' the most recently started one. The thread uses the STA apartment for COM access, runs at
        ' lower priority, and is a background thread so it does not keep the process alive.
        thrdWatcher = New Thread(AddressOf StartConnect)
        thrdWatcher.SetApartmentState(ApartmentState.STA)
        thrdWatcher.Priority = ThreadPriority.BelowNormal
        thrdWatcher.IsBackground = True
        thrdWatcher.Start()
    End Sub

    ''' <summary>
    ''' Thread entry point. The ThreadAbortException raised by Disposed's Abort ends the thread
    ''' quietly, while other exceptions are logged with the thread id.
    ''' </summary>
    Public Sub StartConnect()
        Try
            ConnectFolder()

        Catch threx As System.Threading.ThreadAbortException
            Exit Sub
        Catch ex As System.Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString())
            Exit Sub
        End Try
    End Sub


End Class
