''' <summary>
''' Provides the Outlook folder property page for the task add-in, where a user decides whether a
''' task folder is included in synchronisation and how it syncs. On Load, ConfigurePage picks the
''' current folder and its clsFolderSettings. Language_Changed then fills the captions and combo
''' lists and calls DisplaySettings, which shows the stored values. Control events write each user
''' edit straight into objFolderSettings and mark the page dirty through SignalizeChanges. Outlook's
''' Apply then runs SaveSettings. The bolChangesFromCode flag keeps values set by code from being
''' treated as user edits.
''' </summary>
<System.Runtime.InteropServices.ProgId("clsPropPage_Tasks.OutlookPage")> _
<System.Runtime.InteropServices.Guid("391A5DD3-DC68-4E64-B67A-94FBD8B5489F")> _
Public Class clsPropPage_Tasks
    Inherits AddinExpress.MSO.ADXOlPropertyPage
    ''' <summary>
    ''' Settings of the folder being shown; set by ConfigurePage and read or written by every
    ''' handler, so it must exist before DisplaySettings runs.
    ''' </summary>
    Private objFolderSettings As clsFolderSettings

    Private strCurrentFolder_Name As String = String.Empty
    Private strCurrentFolder_Path As String = String.Empty
    Private strCurrentFolder_EntryID As String = String.Empty
    ''' <summary>
    ''' Fixed folder type; SaveSettings stores it as FolderType and passes it to
    ''' Reset_DefaultFolder.
    ''' </summary>
    Private strCurrentFolder_Type As String = "Task"

    ''' <summary>
    ''' True once the user has changed something since the last save; the Dirty handler reports it
    ''' and SaveSettings clears it.
    ''' </summary>
    Private bolChanges As Boolean = False
    ''' <summary>
    ''' Starts True so that control events raised before DisplaySettings finishes are not written to
    ''' the settings or counted as changes.
    ''' </summary>
    Private bolChangesFromCode As Boolean = True

#Region "Formular- und Steuerelement-Ereignisprozeduren"

    ''' <summary>
    ''' Runs ConfigurePage first, because it may disable the page; only an enabled page subscribes
    ''' to language changes and fills its controls. If the task ribbon tab is hidden, the page just
    ''' shows the not-supported label and disables itself.
    ''' </summary>
    Private Sub clsPropPage_Tasks_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.Load

        If objOLAddinModule.AdxRibbonTab1.Visible = True Then 'falls eine Version nicht mehr unterstützt wird, ist der Task-Ribbon nicht mehr aktiv

            ConfigurePage()
            If Me.Enabled Then
                ' Subscribes to a module-level event; the Disposed handler removes it again.
                AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
                ' Called once directly so captions, combo lists and current values appear at once,
                ' not only after the next language switch.
                Language_Changed()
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
    ''' Rebuilds every caption, tooltip and combo list from the current culture strings, then calls
    ''' DisplaySettings. The combos must be refilled before DisplaySettings, because it selects
    ''' entries by their localised text.
    ''' </summary>
    Private Sub Language_Changed()

        rbIgnoreFolder.Text = GetCultureString("000299")
        Dim objToolTipInfo1 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo1
            .ToolTipTextFormatted = GetCultureString("000334")
        End With
        UltraToolTipManager1.SetUltraToolTip(rbIgnoreFolder, objToolTipInfo1)

        rbIncludeFolder.Text = GetCultureString("000301")
        Dim objToolTipInfo2 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo2
            .ToolTipTextFormatted = GetCultureString("000335")
        End With
        UltraToolTipManager1.SetUltraToolTip(rbIncludeFolder, objToolTipInfo2)

        'Ablageverhalten-Gruppe
        lblMode.Text = GetCultureString("000303") 'Ablageverhalten:
        lblOLMode.Text = GetCultureString("000304") 'Erstablage aus Outlook:
        lblcRMMode.Text = GetCultureString("000305")

        chkDefaultFolder.Text = GetCultureString("000336")
        Dim objToolTipInfo2a As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo2a
            .ToolTipTextFormatted = GetCultureString("000337")
        End With
        UltraToolTipManager1.SetUltraToolTip(chkDefaultFolder, objToolTipInfo2a)


        chkUseCategories.Text = GetCultureString("000308") 'Kategorien synchronisieren:

        Dim objToolTipInfo3 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo3
            .ToolTipTextFormatted = GetCultureString("000309")
        End With
        UltraToolTipManager1.SetUltraToolTip(chkUseCategories, objToolTipInfo3)

        btnBasicSync.Text = GetCultureString("000310")
        Dim objToolTipInfo4 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo4
            .ToolTipTextFormatted = GetCultureString("000338")
        End With
        UltraToolTipManager1.SetUltraToolTip(btnBasicSync, objToolTipInfo4)

        ' The order of items here does not matter to the handlers, which compare the selected text
        ' with the culture strings instead of using the index.
        With cmbMode.Items
            .Clear()
            .Add(GetCultureString("000313")) 'Manuelle Ablage aus cRM
            .Add(GetCultureString("000314")) 'manuelle Ablage aus CRM mit initialem Abgleich
            .Add(GetCultureString("000315")) 'Automatische Ablage aus Outlook
        End With
        Dim objToolTipInfo5 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo5
            .ToolTipTextFormatted = GetCultureString("000312")
        End With
        UltraToolTipManager1.SetUltraToolTip(cmbMode, objToolTipInfo5)
        With cmbOLMode.Items
            .Clear()
            .Add(GetCultureString("000340")) 'alle Elemente
            .Add(GetCultureString("000341")) 'nur Elemente mit passender Kategorie
        End With
        Dim objToolTipInfo6 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo6
            .ToolTipTextFormatted = GetCultureString("000339")
        End With
        UltraToolTipManager1.SetUltraToolTip(cmbOLMode, objToolTipInfo6)
        With cmbcRMMode.Items
            .Clear()
            .Add(GetCultureString("000320")) 'beide Richtungen
            .Add(GetCultureString("000321")) 'cRM Nur Lesen
            .Add(GetCultureString("000322")) 'cRM Löschen -> Outlook Löschen
        End With
        Dim objToolTipInfo7 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
        With objToolTipInfo7
            .ToolTipTextFormatted = GetCultureString("000342")
        End With
        UltraToolTipManager1.SetUltraToolTip(cmbcRMMode, objToolTipInfo7)
        ' Reselects the stored values, since clearing the lists above dropped the previous
        ' selections.
        DisplaySettings()
    End Sub

    Private Sub clsPropPage_Tasks_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.Disposed
        ' Unhooks the page from the shared LanguageChanged event so a disposed page is no longer
        ' called back.
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        objFolderSettings = Nothing
    End Sub

    Private Sub clsPropPage_Tasks_Dirty(ByVal sender As System.Object, ByVal e As AddinExpress.MSO.ADXDirtyEventArgs) Handles MyClass.Dirty
        ' Tells the host whether Apply is needed, based only on bolChanges.
        e.Dirty = bolChanges
    End Sub

    Private Sub clsPropPage_Tasks_Apply(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyClass.Apply
        ' SaveSettings resets bolChanges, so a later Dirty query reports False until the next user
        ' edit.
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Shared by both radio buttons; switching one usually raises this twice, once for each button,
    ''' and both calls write the same IncludeFolder value.
    ''' </summary>
    Private Sub rbFolderInclusion_CheckedChanged(sender As Object, e As EventArgs) Handles rbIgnoreFolder.CheckedChanged, rbIncludeFolder.CheckedChanged
        If objOLAddinModule.AdxRibbonTab1.Visible = True Then 'falls eine Version nicht mehr unterstützt wird, ist der Task-Ribbon nicht mehr aktiv

            ' The settings group and the basic-sync button are usable only while the folder is
            ' included; the basic-sync button also needs a CurrentMode other than zero.
            GroupBox1.Enabled = rbIncludeFolder.Checked

            btnBasicSync.Enabled = objConnector.CurrentMode <> 0 AndAlso rbIncludeFolder.Checked

            If Not bolChangesFromCode Then
                Try
                    ' Stores the numeric form of the Boolean as a string. DisplaySettings reads it
                    ' back only as zero or nonzero. Any exception from the write is discarded, and
                    ' SignalizeChanges still runs.
                    objFolderSettings.Item("IncludeFolder") = Val(rbIncludeFolder.Checked).ToString
                Catch
                End Try
                SignalizeChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the chosen caption to an EntrySyncMode value. Captions other than 000314 and 000315
    ''' fall back to ManualOnly.
    ''' </summary>
    Private Sub cmbMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMode.SelectedIndexChanged
        If Not bolChangesFromCode Then
            Dim strNewMode As String = String.Empty
            Try
                With cmbMode
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000314") 'Manuelle Ablage aus Outlook mit initialem Abgleich
                                strNewMode = Val(EntrySyncMode.Request).ToString
                            Case GetCultureString("000315") 'Automatische Ablage aus Outlook
                                strNewMode = Val(EntrySyncMode.Automatic).ToString
                            Case Else
                                strNewMode = Val(EntrySyncMode.ManualOnly).ToString
                        End Select
                    End If
                End With
            Catch
            End Try
            ' If nothing is selected or the mapping throws, an empty string is written. Val("") is
            ' 0, so the next DisplaySettings resets Mode to "1".
            objFolderSettings.Item("Mode") = strNewMode
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Only caption 000340 maps to EntryRecognition.All; every other selection maps to ByCategory.
    ''' </summary>
    Private Sub cmbOLMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOLMode.SelectedIndexChanged
        If Not bolChangesFromCode Then
            Dim strNewSyncMode As String = String.Empty
            Try
                With cmbOLMode
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000340") 'alle Elemente
                                strNewSyncMode = Val(EntryRecognition.All).ToString
                            Case Else 'nur Elemente mit passender Kategorie
                                strNewSyncMode = Val(EntryRecognition.ByCategory).ToString
                        End Select
                    End If
                End With
            Catch
            End Try
            ' As with Mode, an empty value is stored when nothing is selected. The next
            ' DisplaySettings then treats SyncMode as 0 and defaults it.
            objFolderSettings.Item("SyncMode") = strNewSyncMode
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Writes the two flags cRMReadOnly and DeleteTocRM together from one selection.
    ''' DisplaySettings later reads them back in that order: cRMReadOnly first, then DeleteTocRM.
    ''' </summary>
    Private Sub cmbcRMMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbcRMMode.SelectedIndexChanged
        If Not bolChangesFromCode Then
            Dim strNewcRMMode As String = String.Empty
            Try
                With cmbcRMMode
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000321") 'cRM nur lesen
                                objFolderSettings.Item("cRMReadOnly") = "0"
                                objFolderSettings.Item("DeleteTocRM") = "0"
                            Case GetCultureString("000322") 'cRM Löschen -> Outlook löschen
                                objFolderSettings.Item("cRMReadOnly") = "0"
                                objFolderSettings.Item("DeleteTocRM") = "-1"
                            Case Else 'beide Richtungen
                                objFolderSettings.Item("cRMReadOnly") = "-1"
                                objFolderSettings.Item("DeleteTocRM") = "0"
                        End Select
                    End If
                End With
            Catch
            End Try
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Marks this folder as the default task sync folder; SaveSettings uses this flag to reset
    ''' other default folders of the same type.
    ''' </summary>
    Private Sub chkDefaultFolder_CheckedChanged(sender As Object, e As EventArgs) Handles chkDefaultFolder.CheckedChanged
        If Not bolChangesFromCode Then
            objFolderSettings.Item("IsDefaultSyncFolder") = Val(chkDefaultFolder.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    Private Sub chkUseCategories_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseCategories.CheckedChanged
        If Not bolChangesFromCode Then
            objFolderSettings.Item("UseCategories") = Val(chkUseCategories.Checked).ToString
            SignalizeChanges()
        End If
    End Sub

    ''' <summary>
    ''' Only runs when CurrentMode is nonzero and the user confirms with Yes; the No button is the
    ''' default. Otherwise it shows an information message and queues nothing.
    ''' </summary>
    Private Sub btnBasicSync_Click(sender As Object, e As EventArgs) Handles btnBasicSync.Click

        If objConnector.CurrentMode <> 0 Then
            If Windows.Forms.DialogResult.Yes = MyMsgBox(GetCultureString("000323") & ControlChars.Lf & _
                                                   GetCultureString("000324") & ControlChars.Lf & _
                                                   GetCultureString("000325") & ControlChars.Lf & _
                                                   GetCultureString("000326") & ControlChars.Lf & ControlChars.Lf & _
                                                   GetCultureString("000343"), MsgBoxStyle.SystemModal Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question, _
                                                   GetCultureString("000344")) Then
                ' Queues a pipe-delimited event built from the task data type and the basic-sync
                ' action on objEventBuffer instead of syncing here.
                objEventBuffer.SetEvent("0|" & Val(EventDataType.Task).ToString & "|" & Val(EventActionType.BasicSync).ToString & "|#||")
            End If
        Else
            MyMsgBox(GetCultureString("000329"), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000330")) 'Aktion nicht möglich! Bitte aktivieren Sie zunächst die cRM'Verbindung oder starten das cRM
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Needs a current folder path of at least two characters and a connector object; otherwise it
    ''' disables the page and shows a message, leaving objFolderSettings unset.
    ''' </summary>
    Private Sub ConfigurePage()

        If OptPageCurrFolder_Path.Length > 1 Then
            'Konfiguration der Settings für den aktuellen Folder
            strCurrentFolder_Name = OptPageCurrFolder_Name
            strCurrentFolder_Path = OptPageCurrFolder_Path
            strCurrentFolder_EntryID = OptPageCurrFolder_EntryID

            If Not objConnector Is Nothing Then
                ' Folders with a stored configuration load it by entry ID. Other folders get
                ' settings created with an empty ID, which SaveSettings later ties to this folder
                ' through Folder_ID.
                If objConnector.Settings.OLFolderExists(strCurrentFolder_EntryID, "") Then
                    'Konfiguration vorhanden
                    objFolderSettings = New clsFolderSettings(strCurrentFolder_EntryID)
                Else
                    'keine Konfiguration vorhanden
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
    ''' Pushes the stored values into the controls while bolChangesFromCode is True, so the control
    ''' events fired by these assignments do not write back or mark the page dirty.
    ''' </summary>
    Private Sub DisplaySettings()

        Dim strCaptionLabel As String = String.Empty

        Me.Cursor() = Cursors.WaitCursor
        bolChangesFromCode = True

        'IncludeFolder-Eigenschaft anzeigen
        If Val(objFolderSettings.Item("IncludeFolder")) <> 0 Then
            rbIncludeFolder.Checked = True
        Else
            rbIgnoreFolder.Checked = True
        End If

        'Mode-Eigenschaft anzeigen
        If Val(objFolderSettings.Item("Mode")) = 0 Then
            ' Mode 0 or an unreadable value becomes "1". Because bolChangesFromCode is True at
            ' this point, the SignalizeChanges call below does not mark the page dirty.
            objFolderSettings.Item("Mode") = "1" 'manuelle Ablage
            SignalizeChanges()
        End If
        ' Example: Mode "3" selects caption 000315; "2" selects 000314; "1" or any other value
        ' selects 000313.
        Select Case Val(objFolderSettings.Item("Mode"))
            Case 2 'manuelle Ablage mit initialem Abgleich
                strCaptionLabel = GetCultureString("000314")
            Case 3 'automatische Ablage
                strCaptionLabel = GetCultureString("000315")
            Case Else 'manuelle Ablage
                strCaptionLabel = GetCultureString("000313")
        End Select
        With cmbMode
            ' If the caption is not in the list, the selection is cleared rather than left on an
            ' old entry.
            If .Items.Contains(strCaptionLabel) Then
                .SelectedIndex = .Items.IndexOf(strCaptionLabel)
            Else
                .SelectedIndex = -1
            End If
        End With

        'falls es sich beim Folder um den Default-Folder handelt: Flag dafür setzen
        chkDefaultFolder.Visible = True
        ' The flag is shown for every folder and is read as checked for any nonzero stored value.
        chkDefaultFolder.Checked = Val(objFolderSettings.Item("IsDefaultSyncFolder")) <> 0

        'Eigenschaften setzen, die mit Add-In-Version 7.x zugefügt wurden und sich auf die Behandlung der Entries in Outlook beziehen
        'Diese Einstellungen sind bis Version 6.x im benutzerdefinierten Sync-Mode versteckt
        'DIESE EIGENSCHAften werden nur visible gesetzt, falls das Pflegen erlaubt ist
        If objConnector.Settings.SettingsEditable Then
            lblOLMode.Visible = True
            cmbOLMode.Visible = True
            If Val(objFolderSettings.Item("SyncMode")) = 0 Then
                ' A SyncMode of 0 or an unreadable one becomes "3"; only a value of 2 shows
                ' caption 000340, any other value shows 000341.
                objFolderSettings.Item("SyncMode") = "3" 'nur Elemente mit passender Kategorie
                SignalizeChanges()
            End If
            'SyncMode
            If Val(objFolderSettings.Item("SyncMode")) = 2 Then
                strCaptionLabel = GetCultureString("000340")
            Else
                strCaptionLabel = GetCultureString("000341")
            End If
            With cmbOLMode
                If .Items.Contains(strCaptionLabel) Then
                    .SelectedIndex = .Items.IndexOf(strCaptionLabel)
                Else
                    .SelectedIndex = -1
                End If
            End With

            'cRM-Zugriff
            lblcRMMode.Visible = True
            cmbcRMMode.Visible = True
            ' cRMReadOnly takes priority: if it is nonzero, DeleteTocRM is not looked at. Example:
            ' cRMReadOnly "0" and DeleteTocRM "-1" selects 000322.
            If Val(objFolderSettings.Item("cRMReadOnly")) <> 0 Then
                strCaptionLabel = GetCultureString("000320")
            ElseIf Val(objFolderSettings.Item("DeleteTocRM")) <> 0 Then
                strCaptionLabel = GetCultureString("000322")
            Else
                strCaptionLabel = GetCultureString("000321") 'default: beide Richtungen
            End If
            With cmbcRMMode
                If .Items.Contains(strCaptionLabel) Then
                    .SelectedIndex = .Items.IndexOf(strCaptionLabel)
                Else
                    .SelectedIndex = -1
                End If
            End With

            'Kategorien sollen synchronisiert werden
            If objConnector.Settings.CategoryModel = 1 OrElse
                objConnector.Settings.KOMM_Kategorie.Length > 0 Then
                ' The categories checkbox appears only for category model 1 or when KOMM_Kategorie
                ' is not empty.
                chkUseCategories.Visible = True
                chkUseCategories.Checked = Val(objFolderSettings.Item("UseCategories")) <> 0
            End If
        End If

        'Grundabgleich aktivieren/deaktivieren
        btnBasicSync.Enabled = objConnector.CurrentMode <> 0 AndAlso rbIncludeFolder.Checked

        ' Enables the page here because DisplaySettings is reached only through Language_Changed,
        ' after ConfigurePage has succeeded.
        Me.Enabled = True
        Me.Refresh()
        ' Cleared last, after all assignments and the refresh, so that from here on only user
        ' actions count as changes.
        bolChangesFromCode = False
        Me.Cursor() = Cursors.Default
    End Sub

    ''' <summary>
    ''' Raises the host's status change once per edit cycle; later edits are ignored until
    ''' SaveSettings clears bolChanges.
    ''' </summary>
    Private Sub SignalizeChanges()
        If Not (bolChangesFromCode OrElse bolChanges) Then
            bolChanges = True
            MyBase.OnStatusChange()
        End If
    End Sub

    ''' <summary>
    ''' Writes the folder's identity and path data into the settings before saving. A folder that
    ''' had no stored configuration is saved under its own entry ID.
    ''' </summary>
    Private Sub SaveSettings()

        'OL-Folder-Settings aktualisieren
        With objFolderSettings
            .Folder_ID = strCurrentFolder_EntryID

            'Ordner-Properties updaten
            .Item("FolderPath") = strCurrentFolder_Path
            .Item("FolderName") = strCurrentFolder_Name
            .Item("FolderType") = strCurrentFolder_Type

            ' Before saving a default folder, Reset_DefaultFolder is called for the task type, so
            ' the folder saved last becomes the default, as the German comment says.
            If Val(.Item("IsDefaultSyncFolder")) <> 0 Then 'nur den letzten Eintrag auf den Folder als Journal/Aufgabe/Kalender/Kontakt-Default-Folder setzen
                objConnector.Settings.Reset_DefaultFolder(strCurrentFolder_Type)
            End If

            .Save()
        End With

        ' Cleared only after Save, so the Dirty handler reports False until the user edits again.
        bolChanges = False
    End Sub

End Class
