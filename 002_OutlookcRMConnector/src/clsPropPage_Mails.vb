' Provides an Outlook folder property page where the user chooses whether a mail folder takes part
' in CRM syncing and how its mails are handled. On load, ConfigurePage reads the current folder
' from the shared OptPageCurrFolder_* values and builds a clsFolderSettings for it.
' Language_Changed then localizes the controls and calls DisplaySettings to show the stored
' values. Each control handler writes its change into objFolderSettings as a string and calls
' SignalizeChanges, which the host reads through the Dirty event. Apply persists the values
' through SaveSettings. The bolChangesFromCode flag keeps the handlers from writing back while
' DisplaySettings is filling the controls.
Imports System.Windows.Forms
Imports UNI_Logger
Imports AddinExpress.MSO
Imports System.Resources
Imports System.Reflection

<System.Runtime.InteropServices.Guid("CEBA0AB3-B247-4FE8-94A8-339DF572C2AD")> _
<System.Runtime.InteropServices.ProgId("clsPropPage_Mails.OutlookPage")> _
Public Class clsPropPage_Mails
    Inherits ADXOlPropertyPage

    ''' <summary>
    ''' Key/value store for the current folder. It is created in ConfigurePage, read by
    ''' DisplaySettings, written by every change handler and released in Disposed. The handlers
    ''' assume it is set once bolChangesFromCode is False.
    ''' </summary>
    Private objFolderSettings As clsFolderSettings

    Private strCurrentFolder_Name As String = String.Empty
    Private strCurrentFolder_Path As String = String.Empty
    Private strCurrentFolder_EntryID As String = String.Empty
    ''' <summary>
    ''' Fixed folder type that SaveSettings writes under the key "FolderType".
    ''' </summary>
    Private strCurrentFolder_Type As String = "Mail"

    ''' <summary>
    ''' Dirty flag returned to the host in the Dirty event. SignalizeChanges sets it and
    ''' SaveSettings clears it.
    ''' </summary>
    Private bolChanges As Boolean = False
    ''' <summary>
    ''' Starts True so that change events raised before ConfigurePage has created objFolderSettings
    ''' do not write to it. DisplaySettings sets it to False only when it finishes.
    ''' </summary>
    Private bolChangesFromCode As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' If the ribbon tab is hidden, the page shows only the not-supported label and disables
    ''' itself. The Me.Enabled check works because ConfigurePage disables the page on every failure
    ''' path, and only then are the language handler and tooltip delays left unwired.
    ''' </summary>
    Private Sub clsPropPage_Mails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If objOLAddinModule.AdxRibbonTab1.Visible <> True Then
            rbIgnoreFolder.Visible = False
            rbIncludeFolder.Visible = False
            GroupBox1.Visible = False
            lblNotSupported.Visible = True
            Me.Enabled = False
        Else
            ' On this first pass the combos have not yet been filled with localized items, so
            ' DisplaySettings leaves them unselected. The Language_Changed call below fills them
            ' and selects them again.
            ConfigurePage()
            If Me.Enabled = True Then
                ' The matching RemoveHandler is in the Disposed handler.
                AddHandler LanguageChanged, AddressOf Language_Changed
                Language_Changed()
                With UltraToolTipManager1
                    .InitialDelay = objConnector.Settings.TooltippDelay
                    .AutoPopDelay = objConnector.Settings.TooltippDuration
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets every caption and tooltip from GetCultureString ids and refills the combos with
    ''' localized strings. The combo items are those strings themselves, so the selection handlers
    ''' and DisplaySettings find entries by comparing text, not by index.
    ''' </summary>
    Private Sub Language_Changed()
        rbIgnoreFolder.Text = GetCultureString("000299")
        Dim mInfo As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000367")
        UltraToolTipManager1.SetUltraToolTip(rbIgnoreFolder, mInfo)

        rbIncludeFolder.Text = GetCultureString("000301")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000368")
        UltraToolTipManager1.SetUltraToolTip(rbIncludeFolder, mInfo)
        '--------------------------------------------------------------------------
        lblMode.Text = GetCultureString("000303")
        lblToMode.Text = GetCultureString("000369")
        lblDefaultState.Text = GetCultureString("000370")

        ' Entry order is manual, request, automatic. DisplaySettings selects them for stored modes
        ' 1 (or any other value), 2 and 3.
        With cmbMode.Items
            .Clear()
            .Add(GetCultureString("000313"))
            .Add(GetCultureString("000389"))
            .Add(GetCultureString("000315"))
        End With
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000312")
        UltraToolTipManager1.SetUltraToolTip(cmbMode, mInfo)

        With cmbToMode.Items
            .Clear()
            .Add(GetCultureString("000385"))
            .Add(GetCultureString("000386"))
        End With
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000387")
        UltraToolTipManager1.SetUltraToolTip(cmbToMode, mInfo)

        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000388")
        UltraToolTipManager1.SetUltraToolTip(cmbDefaultState, mInfo)
        '--------------------------------------------------------------------------
        chkAutoContact.Text = GetCultureString("000371")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000372")
        UltraToolTipManager1.SetUltraToolTip(chkAutoContact, mInfo)

        chkAddEmployee.Text = GetCultureString("000373")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000374")
        UltraToolTipManager1.SetUltraToolTip(chkAddEmployee, mInfo)

        lblEmployeeMode.Text = GetCultureString("000375")
        rbAlwaysEmployee.Text = GetCultureString("000376")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000377")
        UltraToolTipManager1.SetUltraToolTip(rbAlwaysEmployee, mInfo)

        rbAskEmployee.Text = GetCultureString("000378")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000379")
        UltraToolTipManager1.SetUltraToolTip(rbAskEmployee, mInfo)

        chkMultiDump.Text = GetCultureString("000380")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000381")
        UltraToolTipManager1.SetUltraToolTip(chkMultiDump, mInfo)

        chkUseCategories.Text = GetCultureString("000308")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000382")
        UltraToolTipManager1.SetUltraToolTip(chkUseCategories, mInfo)

        chkForceCategories.Text = GetCultureString("000383")
        mInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        mInfo.ToolTipTextFormatted = GetCultureString("000384")
        UltraToolTipManager1.SetUltraToolTip(chkForceCategories, mInfo)

        ' Clearing the combos above drops their selection, so the stored values are displayed
        ' again against the new texts.
        DisplaySettings()
    End Sub

    Private Sub clsPropPage_Mails_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler LanguageChanged, AddressOf Language_Changed
        objFolderSettings = Nothing
    End Sub

    ''' <summary>
    ''' The host asks whether the page has unsaved edits. The answer is bolChanges alone.
    ''' </summary>
    Private Sub clsPropPage_Mails_Dirty(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXDirtyEventArgs) Handles Me.Dirty
        e.Dirty = bolChanges
    End Sub

    ''' <summary>
    ''' SaveSettings also clears the dirty flag.
    ''' </summary>
    Private Sub clsPropPage_Mails_Apply(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Apply
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so one switch raises it twice. Both calls store the
    ''' same value because each reads rbIncludeFolder. The group box state is updated even during
    ''' code-driven changes so that the display stays consistent. False is stored as "0", and
    ''' DisplaySettings reads any nonzero value as included.
    ''' </summary>
    Private Sub rbFolderInclusion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbIncludeFolder.CheckedChanged, rbIgnoreFolder.CheckedChanged
        GroupBox1.Enabled = rbIncludeFolder.Checked
        If bolChangesFromCode = False Then
            Try
                objFolderSettings.Value("IncludeFolder") = Val(rbIncludeFolder.Checked).ToString
            Catch
            End Try
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' The localized entry text is mapped back to an EntrySyncMode. Unknown text falls to
    ''' ManualOnly. With no selection, strMode stays empty and is stored that way; DisplaySettings
    ''' later reads it as 0 and replaces it with "1".
    ''' </summary>
    Private Sub cmbMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.SelectedIndexChanged
        If bolChangesFromCode = False Then
            Dim strMode As String = String.Empty

            Try
                With cmbMode
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000389")
                                strMode = Val(EntrySyncMode.Request).ToString
                            Case GetCultureString("000315")
                                strMode = Val(EntrySyncMode.Automatic).ToString
                            Case Else
                                strMode = Val(EntrySyncMode.ManualOnly).ToString
                        End Select
                    End If
                End With
            Catch
            End Try
            objFolderSettings.Value("Mode") = strMode
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Only the 000386 entry maps to FirstRecipientOnly; any other selected entry maps to
    ''' AllRecipients. DisplaySettings selects 000386 only for a stored 1.
    ''' </summary>
    Private Sub cmbToMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbToMode.SelectedIndexChanged
        If bolChangesFromCode = False Then
            Dim strToMode As String = String.Empty

            Try
                With cmbToMode
                    If .SelectedIndex >= 0 Then
                        If .SelectedItem.ToString = GetCultureString("000386") Then
                            strToMode = Val(RecipientsMode.FirstRecipientOnly).ToString
                        Else
                            strToMode = Val(RecipientsMode.AllRecipients).ToString
                        End If
                    End If
                End With
            Catch
            End Try
            objFolderSettings.Value("ToMode") = strToMode
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Stores the status name itself, not an index. With nothing selected the typed text is kept,
    ''' but DisplaySettings shows a text that is not in the list as no selection.
    ''' </summary>
    Private Sub cmbDefaultState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDefaultState.SelectedIndexChanged
        If bolChangesFromCode = False Then
            Dim strDefState As String = String.Empty

            Try
                With cmbDefaultState
                    If .SelectedIndex >= 0 Then
                        strDefState = .SelectedItem.ToString
                    Else
                        strDefState = .Text
                    End If
                End With
            Catch
            End Try
            objFolderSettings.Value("DefaultState") = strDefState
            SignalizeChanges()
        End If
    End Sub

    Private Sub chkAutoContact_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoContact.CheckedChanged
        If bolChangesFromCode = False Then
            objFolderSettings.Value("AutoContact") = Val(chkAutoContact.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Enabling the employee options follows the checkbox even during code-driven fills. The stored
    ''' key is inverted: checked means employees are assigned, so checked stores "0" under
    ''' NoEmployeeAssignment.
    ''' </summary>
    Private Sub chkAddEmployee_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAddEmployee.CheckedChanged
        lblEmployeeMode.Enabled = chkAddEmployee.Checked
        rbAlwaysEmployee.Enabled = chkAddEmployee.Checked
        rbAskEmployee.Enabled = chkAddEmployee.Checked

        If bolChangesFromCode = False Then
            objFolderSettings.Value("NoEmployeeAssignment") = Val(chkAddEmployee.Checked = False).ToString
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler. A nonzero AutoEmployee value means always assign; "0"
    ''' means ask.
    ''' </summary>
    Private Sub rbAlwaysEmployee_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAskEmployee.CheckedChanged, rbAlwaysEmployee.CheckedChanged
        If bolChangesFromCode = False Then
            objFolderSettings.Value("AutoEmployee") = Val(rbAlwaysEmployee.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' The checkbox state is stored under the key "UniqueDump" as "0" or nonzero, and
    ''' DisplaySettings reads it back the same way.
    ''' </summary>
    Private Sub chkMultiDump_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMultiDump.CheckedChanged
        If bolChangesFromCode = False Then
            objFolderSettings.Value("UniqueDump") = Val(chkMultiDump.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' The force option can only be used while categories are used. Its stored value is kept when
    ''' it is disabled.
    ''' </summary>
    Private Sub chkUseCategories_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseCategories.CheckedChanged
        chkForceCategories.Enabled = chkUseCategories.Checked
        If bolChangesFromCode = False Then
            objFolderSettings.Value("UseCategories") = Val(chkUseCategories.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    Private Sub chkForceCategories_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkForceCategories.CheckedChanged
        If bolChangesFromCode = False Then
            objFolderSettings.Value("ForceCategories") = Val(chkForceCategories.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Requires a folder path longer than one character and a non-blank EntryID. A folder that is
    ''' known to the connector settings loads its stored values. An unknown folder gets a settings
    ''' object built with an empty id, so it starts from its defaults. Each failure path disables
    ''' the page and logs or shows a message instead.
    ''' </summary>
    Private Sub ConfigurePage()
        If OptPageCurrFolder_Path.Length > 1 Then
            strCurrentFolder_Name = OptPageCurrFolder_Name
            strCurrentFolder_Path = OptPageCurrFolder_Path
            strCurrentFolder_EntryID = OptPageCurrFolder_EntryID
            If Not objConnector Is Nothing Then
                If strCurrentFolder_EntryID.Trim.Length > 0 Then
                    If objConnector.Settings.OLFolderExists(strCurrentFolder_EntryID, "") = True Then
                        objFolderSettings = New clsFolderSettings(strCurrentFolder_EntryID)
                    Else
                        ' SaveSettings assigns the real EntryID to Folder_ID before saving, so
                        ' these new settings are stored under this folder.
                        objFolderSettings = New clsFolderSettings("")
                        objLogger.Write("Folder settings not found in current configuration (Folder-ID: " & strCurrentFolder_EntryID & ")", Log.UNILOG_MSGLEVEL.UNILOG_INFO_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                    ' DisplaySettings re-enables the page, so Load goes on to wire the language
                    ' handler.
                    DisplaySettings()
                Else
                    Me.Enabled = False
                    objLogger.Write("Folder not recognized (Folder-ID is empty)", Log.UNILOG_MSGLEVEL.UNILOG_ERROR_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                Me.Enabled = False
                MyMsgBox(GetCultureString("000390"), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
            End If
        Else
            Me.Enabled = False
            MyMsgBox(GetCultureString("000391"), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
        End If
    End Sub

    ''' <summary>
    ''' Fills the controls from objFolderSettings while bolChangesFromCode is True, so the handlers
    ''' only adjust enabled states. Missing Mode or ToMode values are written into objFolderSettings
    ''' as defaults, and they are saved on the next Apply.
    ''' </summary>
    Private Sub DisplaySettings()
        Dim strTemp As String = String.Empty
        Dim i As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        ' The status list is cleared here but refilled only when settings are editable, so it
        ' stays empty otherwise.
        cmbDefaultState.Items.Clear()

        bolChangesFromCode = True
        If Val(objFolderSettings.Value("IncludeFolder")) <> 0 Then
            rbIncludeFolder.Checked = True
        Else
            rbIgnoreFolder.Checked = True
        End If

        ' An empty, missing or non-numeric Mode has a Val of 0. For example, "" becomes "1", which
        ' selects the 000313 entry.
        If Val(objFolderSettings.Value("Mode")) = 0 Then
            objFolderSettings.Value("Mode") = "1"
            SignalizeChanges()
        End If
        Select Case Val(objFolderSettings.Value("Mode"))
            Case 2
                strTemp = GetCultureString("000389")
            Case 3
                strTemp = GetCultureString("000315")
            Case Else
                strTemp = GetCultureString("000313")
        End Select
        With cmbMode
            ' Selection is by text. If the combo has not been filled yet, the index is -1.
            If .Items.Contains(strTemp) Then
                .SelectedIndex = .Items.IndexOf(strTemp)
            Else
                .SelectedIndex = -1
            End If
        End With

        ' All remaining controls are shown and filled only when the connector settings are
        ' editable. Otherwise they are left as they are.
        If objConnector.Settings.SettingsEditable = True Then
            lblToMode.Visible = True
            cmbToMode.Visible = True
            ' A ToMode of 0 defaults to "2", which selects the 000385 entry.
            If Val(objFolderSettings.Value("ToMode")) = 0 Then
                objFolderSettings.Value("ToMode") = "2"
                SignalizeChanges()
            End If
            If Val(objFolderSettings.Value("ToMode")) = 1 Then
                strTemp = GetCultureString("000386")
            Else
                strTemp = GetCultureString("000385")
            End If
            With cmbToMode
                If .Items.Contains(strTemp) Then
                    .SelectedIndex = .Items.IndexOf(strTemp)
                Else
                    .SelectedIndex = -1
                End If
            End With

            lblDefaultState.Visible = True
            cmbDefaultState.Visible = True
            With objConnector.Settings
                ' Collects up to five status names from the connector settings and skips empty
                ' ones. The list can therefore be shorter than five, and positions do not match
                ' states; the stored DefaultState is matched by text.
                For i = 0 To 4
                    Select Case i
                        Case 0
                            strTemp = .State_NotStarted
                        Case 1
                            strTemp = .State_InProgress
                        Case 2
                            strTemp = .State_Complete
                        Case 3
                            strTemp = .State_Waiting
                        Case 4
                            strTemp = .State_Deferred
                        Case Else
                            strTemp = ""
                    End Select
                    If strTemp.Length > 0 Then
                        cmbDefaultState.Items.Add(strTemp)
                    End If
                Next
            End With
            strTemp = objFolderSettings.Value("DefaultState")
            With cmbDefaultState
                If .Items.Contains(strTemp) Then
                    .SelectedIndex = .Items.IndexOf(strTemp)
                Else
                    .SelectedIndex = -1
                End If
            End With

            chkAutoContact.Visible = True
            chkAddEmployee.Visible = True
            lblEmployeeMode.Visible = True
            rbAlwaysEmployee.Visible = True
            rbAskEmployee.Visible = True
            chkAutoContact.Checked = (Val(objFolderSettings.Value("AutoContact")) <> 0)
            ' Inverted key: a stored "0" means the employee checkbox is checked.
            chkAddEmployee.Checked = (Val(objFolderSettings.Value("NoEmployeeAssignment")) = 0)
            If Val(objFolderSettings.Value("AutoEmployee")) <> 0 Then
                rbAlwaysEmployee.Checked = True
            Else
                rbAskEmployee.Checked = True
            End If
            lblEmployeeMode.Enabled = chkAddEmployee.Checked
            rbAlwaysEmployee.Enabled = chkAddEmployee.Checked
            rbAskEmployee.Enabled = chkAddEmployee.Checked

            chkMultiDump.Visible = True
            chkMultiDump.Checked = (Val(objFolderSettings.Value("UniqueDump")) <> 0)
            chkUseCategories.Visible = True
            chkForceCategories.Visible = True
            chkUseCategories.Checked = (Val(objFolderSettings.Value("UseCategories")) <> 0)
            chkForceCategories.Checked = (Val(objFolderSettings.Value("ForceCategories")) <> 0)
            chkForceCategories.Enabled = chkUseCategories.Checked
        End If 'settingseditable

        Me.Enabled = True

        Me.Refresh()
        ' Cleared last, so that only edits made after this point are written back and mark the
        ' page dirty.
        bolChangesFromCode = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Only the first change after a save raises OnStatusChange, prompting the host to query Dirty.
    ''' Later changes do nothing until SaveSettings resets bolChanges. Nothing happens while
    ''' controls are being filled from code.
    ''' </summary>
    Private Sub SignalizeChanges()
        If bolChangesFromCode = False Then
            If bolChanges = False Then
                bolChanges = True
                Me.OnStatusChange()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The folder id, path, name and type are stamped before Save, so settings created with an
    ''' empty id are saved under this folder. With a blank EntryID nothing is saved and an error is
    ''' logged. bolChanges is still cleared, so the page no longer reports itself dirty.
    ''' </summary>
    Private Sub SaveSettings()
        If strCurrentFolder_EntryID.Trim.Length > 0 Then
            With objFolderSettings
                .Folder_ID = strCurrentFolder_EntryID
                .Value("FolderPath") = strCurrentFolder_Path
                .Value("FolderName") = strCurrentFolder_Name
                .Value("FolderType") = strCurrentFolder_Type
                .Save()
                objLogger.Write("Settings for folder with ID " & strCurrentFolder_EntryID & " saved to registry", Log.UNILOG_MSGLEVEL.UNILOG_INFO_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End With
        Else
            objLogger.Write("Can't save to unrecognized folder (Folder-ID is empty)", Log.UNILOG_MSGLEVEL.UNILOG_ERROR_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If
        bolChanges = False
    End Sub

End Class
