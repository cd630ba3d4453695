' Backs an Outlook property page where the user sets how one appointment folder takes part in
' syncing: whether it is included, its entry sync mode, how Outlook and cRM changes flow, the
' default-folder and category options, and a manual basic sync. On Load, ConfigurePage binds a
' clsFolderSettings object to the current folder. Language_Changed then fills texts, tooltips and
' combo items and calls DisplaySettings to copy the stored values into the controls. Control
' handlers write back into the settings object only while bolChangesFromCode is False, and
' SignalizeChanges flags the page dirty; Apply persists through SaveSettings. Combo handlers map
' localized item text back to numeric codes, so items and comparisons must use the same culture
' strings.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("14D8F4CE-65C6-4D62-B993-60ADB82BC652"), _
 System.Runtime.InteropServices.ProgId("clsPropPage_Appts.OutlookPage")> _
Partial Public Class clsPropPage_Appts
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    ''' <summary>
    ''' Created in ConfigurePage and read or written by string key with string values; the handlers
    ''' and DisplaySettings index it directly and do not check for Nothing.
    ''' </summary>
    Dim objFolderSettings As clsFolderSettings

    Dim strCurrentFolder_Name As String = String.Empty
    Dim strCurrentFolder_Path As String = String.Empty
    Dim strCurrentFolder_EntryID As String = String.Empty
    ''' <summary>
    ''' Written as the FolderType setting on save and passed to Reset_DefaultFolder, so
    ''' default-folder resets only touch appointment folders.
    ''' </summary>
    Dim strCurrentFolder_Type As String = "Appointment"

    ''' <summary>
    ''' Reported to the host through the Dirty event; set only by SignalizeChanges and cleared after
    ''' SaveSettings.
    ''' </summary>
    Dim bolChanges As Boolean = False

    ''' <summary>
    ''' Starts True so that control events raised while the designer builds the page, before
    ''' DisplaySettings has run, neither write settings nor mark the page dirty.
    ''' </summary>
    Dim bolChangesFromCode As Boolean = True

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Enabled is tested after ConfigurePage because that call disables the page when there is no
    ''' folder path or no connector, and then nothing is localized or displayed.
    ''' </summary>
    Private Sub clsPropPage_Appts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If objOLAddinModule.AdxRibbonTab1.Visible Then

            Call ConfigurePage()

            If Me.Enabled Then
                ' Subscribed only after a successful configure and removed in Disposed, so a
                ' language switch relabels the live page and reloads its values.
                AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed

                Call Language_Changed()

                With UltraToolTipManager1
                    .InitialDelay = objConnector.Settings.TooltippDelay
                    .AutoPopDelay = objConnector.Settings.TooltippDuration
                End With

            End If
        Else
            rbIgnoreFolder.Visible = False
            rbIncludeFolder.Visible = False
            GroupBox1.Visible = False
            lblNotSupported.Visible = True

            Me.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Combo items are cleared and refilled in the new language, which drops their selection;
    ''' DisplaySettings at the end re-selects items by their new text.
    ''' </summary>
    Private Sub Language_Changed()

        rbIgnoreFolder.Text = GetCultureString("000299")

        Dim UltItem1 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem1.ToolTipTextFormatted = GetCultureString("000300")
        UltraToolTipManager1.SetUltraToolTip(Me.rbIgnoreFolder, UltItem1)

        rbIncludeFolder.Text = GetCultureString("000301")

        Dim UltItem2 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem2.ToolTipTextFormatted = GetCultureString("000302")
        UltraToolTipManager1.SetUltraToolTip(Me.rbIncludeFolder, UltItem2)

        lblMode.Text = GetCultureString("000303")
        lblOLMode.Text = GetCultureString("000304")
        lblcRMMode.Text = GetCultureString("000305")

        chkDefaultFolder.Text = GetCultureString("000306")

        Dim UltItem5 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem5.ToolTipTextFormatted = GetCultureString("000307")
        UltraToolTipManager1.SetUltraToolTip(Me.chkDefaultFolder, UltItem5)

        chkUseCategories.Text = GetCultureString("000308")

        Dim UltItem6 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem6.ToolTipTextFormatted = GetCultureString("000309")
        UltraToolTipManager1.SetUltraToolTip(Me.chkUseCategories, UltItem6)

        btnBasicSync.Text = GetCultureString("000310")

        Dim UltItem7 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem7.ToolTipTextFormatted = GetCultureString("000311")
        UltraToolTipManager1.SetUltraToolTip(Me.btnBasicSync, UltItem7)

        With cmbMode.Items

            'clear combo-box
            .Clear()

            ' Item order matters to DisplaySettings: stored Mode 2 selects 000314, Mode 3 selects
            ' 000315, and any other value selects 000313.
            .Add(GetCultureString("000313"))
            .Add(GetCultureString("000314"))
            .Add(GetCultureString("000315"))

        End With

        Dim UltItem3 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem3.ToolTipTextFormatted = GetCultureString("000312")
        UltraToolTipManager1.SetUltraToolTip(Me.cmbMode, UltItem3)

        With cmbOLMode.Items

            'clear combo-box
            .Clear()

            ' Stored SyncMode 2 selects 000317; any other value, including the default 3, selects
            ' 000318.
            .Add(GetCultureString("000317"))
            .Add(GetCultureString("000318"))

        End With

        Dim UltItem4 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem4.ToolTipTextFormatted = GetCultureString("000316")
        UltraToolTipManager1.SetUltraToolTip(Me.cmbOLMode, UltItem4)


        With cmbcRMMode.Items

            'clear combo-box
            .Clear()

            ' 000320 corresponds to cRMReadOnly set, 000322 to DeleteTocRM set, and 000321 to
            ' neither flag set.
            .Add(GetCultureString("000320"))
            .Add(GetCultureString("000321"))
            .Add(GetCultureString("000322"))

        End With

        Dim UltItem8 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        UltItem8.ToolTipTextFormatted = GetCultureString("000319")
        UltraToolTipManager1.SetUltraToolTip(Me.cmbcRMMode, UltItem8)

        'display all settings
        Call DisplaySettings()

    End Sub

    ''' <summary>
    ''' The language event is raised by a module, so removing the handler stops it from calling into
    ''' the disposed page.
    ''' </summary>
    Private Sub clsPropPage_Appts_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        objFolderSettings = Nothing

    End Sub
    ''' <summary>
    ''' The host asks here whether Apply is needed; the answer is the flag kept by SignalizeChanges
    ''' and SaveSettings.
    ''' </summary>
    Private Sub clsPropPage_Appts_Dirty(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXDirtyEventArgs) Handles Me.Dirty
        e.Dirty = bolChanges
    End Sub
    Private Sub clsPropPage_Appts_Apply(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Apply
        Call SaveSettings()
    End Sub

#Region "Form Control Events"

    ''' <summary>
    ''' Both radio buttons share this handler, so one click runs it twice, once for each button,
    ''' writing the same value. Val of a Boolean yields -1 or 0, so IncludeFolder is stored as "-1"
    ''' or "0", and readers test only for non-zero.
    ''' </summary>
    Private Sub rbFolderInclusion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbIgnoreFolder.CheckedChanged, rbIncludeFolder.CheckedChanged

        If objOLAddinModule.AdxRibbonTab1.Visible Then

            GroupBox1.Enabled = rbIncludeFolder.Checked
            ' Basic sync needs both a non-zero connector mode and an included folder;
            ' DisplaySettings applies the same rule.
            btnBasicSync.Enabled = (objConnector.CurrentMode <> 0) AndAlso rbIncludeFolder.Checked

            If Not bolChangesFromCode Then
                Try
                    ' Any error while writing is swallowed, yet the page is still marked dirty
                    ' below.
                    objFolderSettings("IncludeFolder") = Val(rbIncludeFolder.Checked).ToString
                Catch
                End Try
                Call SignalizeChanges()
            End If
        End If

    End Sub
    ''' <summary>
    ''' The selected text is compared with culture strings fetched now, so it matches only while
    ''' items and lookups use the same language. With no selection strTemp stays empty and Mode
    ''' becomes ""; DisplaySettings later reads Val("") = 0 and resets it to "1".
    ''' </summary>
    Private Sub cmbMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbMode.SelectedIndexChanged

        Dim strTemp As String = String.Empty

        If Not bolChangesFromCode Then
            With cmbMode
                Try
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000314")
                                strTemp = Val(EntrySyncMode.Request).ToString
                            Case GetCultureString("000315")
                                strTemp = Val(EntrySyncMode.Automatic).ToString
                            Case Else
                                strTemp = Val(EntrySyncMode.ManualOnly).ToString
                        End Select
                    End If

                Catch
                End Try
                objFolderSettings("Mode") = strTemp
                Call SignalizeChanges()
            End With
        End If

    End Sub
    ''' <summary>
    ''' Only 000317 maps to EntryRecognition.All; every other selected item maps to ByCategory.
    ''' </summary>
    Private Sub cmbOLMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbOLMode.SelectedIndexChanged

        Dim strTemp As String = String.Empty

        If Not bolChangesFromCode Then
            With cmbOLMode
                Try
                    If .SelectedIndex >= 0 Then
                        If .SelectedItem.ToString = GetCultureString("000317") Then
                            strTemp = Val(EntryRecognition.All).ToString
                        Else
                            strTemp = Val(EntryRecognition.ByCategory).ToString
                        End If
                    End If

                Catch
                End Try
                objFolderSettings("SyncMode") = strTemp
                Call SignalizeChanges()
            End With
        End If

    End Sub
    ''' <summary>
    ''' Writes two flags instead of one code, and no branch sets both to "-1". With no selection
    ''' nothing is written, but the page is still flagged dirty.
    ''' </summary>
    Private Sub cmbcRMMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbcRMMode.SelectedIndexChanged
        Dim strTemp As String = String.Empty

        If Not bolChangesFromCode Then
            With cmbcRMMode
                Try
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000321")
                                objFolderSettings("cRMReadOnly") = "0"
                                objFolderSettings("DeleteTocRM") = "0"
                            Case GetCultureString("000322")
                                objFolderSettings("cRMReadOnly") = "0"
                                objFolderSettings("DeleteTocRM") = "-1"
                            Case Else
                                objFolderSettings("cRMReadOnly") = "-1"
                                objFolderSettings("DeleteTocRM") = "0"
                        End Select
                    End If

                Catch
                End Try
                Call SignalizeChanges()
            End With
        End If

    End Sub
    ''' <summary>
    ''' The flag is only stored here; the reset of any other default folder happens in SaveSettings.
    ''' </summary>
    Private Sub chkDefaultFolder_CheckedChanged(sender As Object, e As EventArgs) Handles chkDefaultFolder.CheckedChanged
        If Not bolChangesFromCode Then

            objFolderSettings("IsDefaultSyncFolder") = Val(chkDefaultFolder.Checked).ToString

            Call SignalizeChanges()
        End If
    End Sub

    Private Sub chkUseCategories_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseCategories.CheckedChanged
        If Not bolChangesFromCode Then

            objFolderSettings("UseCategories") = Val(chkUseCategories.Checked).ToString

            Call SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Runs at once, outside Apply. After a Yes/No prompt that defaults to No, it queues a
    ''' pipe-delimited event on objEventBuffer: "0|", the appointment data type, the BasicSync
    ''' action, and "|#||".
    ''' </summary>
    Private Sub btnBasicSync_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBasicSync.Click

        If objConnector.CurrentMode <> 0 Then
            If MyMsgBox(GetCultureString("000323") & vbLf &
                        GetCultureString("000324") & vbLf &
                        GetCultureString("000325") & vbLf &
                        GetCultureString("000326") & vbLf & vbLf &
                        GetCultureString("000327"),
                        MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal,
                        GetCultureString("000328")) = DialogResult.Yes Then

                ' The data type and action enums are passed through Val(...).ToString, so the
                ' event carries their numeric values.
                objEventBuffer.SetEvent("0|" & Val(EventDataType.Appointment).ToString &
                                             "|" & Val(EventActionType.BasicSync).ToString &
                                             "|#||")

            End If
        Else
            MyMsgBox(GetCultureString("000329"), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000330"))
        End If

    End Sub

#End Region

#Region "Configure Page, display Settings"
    ''' <summary>
    ''' A path of zero or one character is treated as no folder. The entry ID is passed to
    ''' clsFolderSettings only if the connector already knows the folder; otherwise an empty ID is
    ''' used, and SaveSettings assigns the real ID later.
    ''' </summary>
    Private Sub ConfigurePage()

        If OptPageCurrFolder_Path.Length > 1 Then
            strCurrentFolder_Name = OptPageCurrFolder_Name
            strCurrentFolder_Path = OptPageCurrFolder_Path
            strCurrentFolder_EntryID = OptPageCurrFolder_EntryID

            If Not objConnector Is Nothing Then
                If objConnector.Settings.OLFolderExists(strCurrentFolder_EntryID, "") Then
                    objFolderSettings = New clsFolderSettings(strCurrentFolder_EntryID)
                Else
                    objFolderSettings = New clsFolderSettings("")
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
    ''' bolChangesFromCode is True for the whole method, so selecting items here does not write back
    ''' through the handlers. The SignalizeChanges calls after writing defaults do nothing while it
    ''' is True; those defaults stay in objFolderSettings until the next Apply saves them.
    ''' </summary>
    Private Sub DisplaySettings()
        Dim strTemp As String = String.Empty

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        'display settings
        bolChangesFromCode = True
        'folder inclusion state
        If Val(objFolderSettings("IncludeFolder")) <> 0 Then
            rbIncludeFolder.Checked = True
        Else
            rbIgnoreFolder.Checked = True
        End If

        'entry sync mode
        If Val(objFolderSettings("Mode")) = 0 Then
            'set default
            objFolderSettings("Mode") = "1"
            Call SignalizeChanges()
        End If
        ' Example: a folder with no stored Mode reads Val("") = 0, gets the default "1", falls to
        ' Case Else and selects 000313.
        Select Case Val(objFolderSettings("Mode"))
            Case 2
                strTemp = GetCultureString("000314")
            Case 3
                strTemp = GetCultureString("000315")
            Case Else
                strTemp = GetCultureString("000313")
        End Select
        With cmbMode
            ' If the text is not in the list, for example because the combo was not filled, the
            ' selection is cleared instead of raising an error.
            If .Items.Contains(strTemp) Then
                .SelectedIndex = .Items.IndexOf(strTemp)
            Else
                .SelectedIndex = -1
            End If
        End With

        chkDefaultFolder.Visible = True
        chkDefaultFolder.Checked = (Val(objFolderSettings("IsDefaultSyncFolder")) <> 0)

        ' The Outlook and cRM mode controls, and the category checkbox, are made visible only on
        ' this branch.
        If objConnector.Settings.SettingsEditable Then
            lblOLMode.Visible = True
            cmbOLMode.Visible = True
            'outlook changes sync mode
            If Val(objFolderSettings("SyncMode")) = 0 Then
                'set default - by category
                objFolderSettings("SyncMode") = "3"
                Call SignalizeChanges()
            End If
            Select Case Val(objFolderSettings("SyncMode"))
                Case 2
                    strTemp = GetCultureString("000317")
                Case Else
                    strTemp = GetCultureString("000318")
            End Select
            With cmbOLMode
                If .Items.Contains(strTemp) Then
                    .SelectedIndex = .Items.IndexOf(strTemp)
                Else
                    .SelectedIndex = -1
                End If
            End With

            lblcRMMode.Visible = True
            cmbcRMMode.Visible = True

            'crm changes sync mode
            If Val(objFolderSettings("cRMReadOnly")) <> 0 Then
                strTemp = GetCultureString("000320")
            Else

                ' Only reached when cRMReadOnly is zero: read-only wins, and the delete flag is
                ' not consulted when both are set.
                If Val(objFolderSettings("DeleteTocRM")) <> 0 Then
                    strTemp = GetCultureString("000322")
                Else
                    strTemp = GetCultureString("000321")
                End If

            End If

            With cmbcRMMode
                If .Items.Contains(strTemp) Then
                    .SelectedIndex = .Items.IndexOf(strTemp)
                Else
                    .SelectedIndex = -1
                End If
            End With

            ' Category model 1 or a non-empty KOMM_Kategorie is enough to offer the
            ' folder-specific category option.
            If objConnector.Settings.CategoryModel = 1 OrElse objConnector.Settings.KOMM_Kategorie.Length > 0 Then
                chkUseCategories.Visible = True

                'folder specific: use categories
                chkUseCategories.Checked = (Val(objFolderSettings("UseCategories")) <> 0)
            End If
        End If

        ' Recomputed here because the inclusion radio may not have changed state while loading, so
        ' its handler might not have run.
        btnBasicSync.Enabled = (objConnector.CurrentMode <> 0) AndAlso rbIncludeFolder.Checked

        Me.Enabled = True

        Me.Refresh()
        ' Cleared last, so only user edits after loading reach the settings object and the dirty
        ' flag.
        bolChangesFromCode = False

        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Notifies the host only on the first change after a load or save; later changes find
    ''' bolChanges already True and do nothing until SaveSettings clears it.
    ''' </summary>
    Private Sub SignalizeChanges()

        If Not bolChangesFromCode Then
            If Not bolChanges Then
                bolChanges = True
                OnStatusChange()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Stamps the folder identity on every save, which also gives an object created with an empty
    ''' ID the folder's current entry ID.
    ''' </summary>
    Private Sub SaveSettings()

        'save settings
        With objFolderSettings
            .Folder_ID = strCurrentFolder_EntryID
            .Item("FolderPath") = strCurrentFolder_Path
            .Item("FolderName") = strCurrentFolder_Name
            .Item("FolderType") = strCurrentFolder_Type

            'reset default folder setting: if set
            If Val(.Item("IsDefaultSyncFolder")) <> 0 Then
                ' Called before Save when this folder is marked as default, so the connector's
                ' default-folder setting for the appointment type is reset first.
                objConnector.Settings.Reset_DefaultFolder(strCurrentFolder_Type)
            End If

            .Save()
        End With

        bolChanges = False

    End Sub

#End Region


End Class
