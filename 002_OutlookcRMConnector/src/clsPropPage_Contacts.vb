' Provides an Outlook folder property page for contact folders that edits one per-folder settings
' object and writes it back when the host applies the page. On load, ConfigurePage binds a
' clsFolderSettings to the selected folder. Language_Changed then fills captions, tooltips and
' combo lists, and ends by calling DisplaySettings, which maps the stored string values onto the
' controls. User edits go through the control event handlers, which turn the chosen item text back
' into a stored value and call SignalizeChanges. The Dirty handler reports that change flag, and
' Apply calls SaveSettings. The bolChangesFromCode flag separates code-driven control updates from
' user edits, so DisplaySettings sets it before touching controls and clears it at the end.
Imports System.Data
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolTip
Imports System.Threading

<System.Runtime.InteropServices.ProgId("clsPropPage_Contacts.OutlookPage"), System.Runtime.InteropServices.Guid("F02C6B53-F040-40F4-B651-F29949093C2D")> _
Partial Public Class clsPropPage_Contacts
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    '---------------------------------------------------------------------
    ' Deklarationen
    '---------------------------------------------------------------------

    Private objFolderSettings As clsFolderSettings
    ''' <summary>
    ''' Name, path and entry ID are copied from the OptPageCurrFolder_ values in ConfigurePage and
    ''' written into the folder settings by SaveSettings; they stay empty when no folder path was
    ''' available.
    ''' </summary>
    Private strCurrentFolder_Name As String = String.Empty
    Private strCurrentFolder_Path As String = String.Empty
    Private strCurrentFolder_EntryID As String = String.Empty
    ''' <summary>
    ''' Fixed folder type, stored as FolderType and passed to Reset_DefaultFolder, so clearing the
    ''' default folder is limited to folders of this type.
    ''' </summary>
    Private strCurrentFolder_Type As String = "Contact"

    ''' <summary>
    ''' Set by SignalizeChanges and cleared only by SaveSettings; the Dirty handler passes it to the
    ''' host unchanged.
    ''' </summary>
    Private bolChanges As Boolean = False
    ''' <summary>
    ''' Starts True so that events raised while the form initialises, and while DisplaySettings
    ''' fills the controls, are not stored as user edits; DisplaySettings clears it as its last
    ''' step.
    ''' </summary>
    Private bolChangesFromCode As Boolean = True

    ''' <summary>
    ''' Item type held in cmbDistribs. The SID is what gets stored and queued for sync, while
    ''' ToString returns the name so the combo box displays names.
    ''' </summary>
    Private Class clsDistributionEntry
        Public Property SID As String = String.Empty
        Public Property Name As String = String.Empty

        Public Sub New(ByVal Distibution_SID As String, ByVal Distibution_Name As String)

            SID = Distibution_SID
            Name = Distibution_Name

        End Sub

        Public Overrides Function ToString() As String

            Return Name

        End Function
    End Class

    '---------------------------------------------------------------------
    ' Ereignisse
    '---------------------------------------------------------------------
    Private Sub clsPropPage_Contacts_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' When the ribbon tab is hidden, the page only shows the not-supported label and disables
        ' itself, so ConfigurePage and DisplaySettings do not run and objFolderSettings stays
        ' Nothing.
        If objOLAddinModule.AdxRibbonTab1.Visible Then

            ConfigurePage()

            ' ConfigurePage disables the page when there is no usable folder path or no connector;
            ' in that case the language handler is not registered and no settings are shown.
            If Me.Enabled Then
                AddHandler LanguageChanged, AddressOf Language_Changed
                ' Calling the handler directly fills the captions and lists now and, through its
                ' final DisplaySettings call, selects the stored values.
                Language_Changed()
                With UltraToolTipManager1
                    .InitialDelay = objConnector.Settings.TooltippDelay
                    .AutoPopDelay = objConnector.Settings.TooltippDuration
                End With
            End If

        Else
            Me.rbIgnoreFolder.Visible = False
            Me.rbIncludeFolder.Visible = False
            Me.GroupBox1.Visible = False
            Me.lblNotSupported.Visible = True

            Me.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the captions, tooltips and combo lists from the culture strings. Because the combo
    ''' lists are cleared and refilled, their selections are lost, so DisplaySettings is called at
    ''' the end to select the stored values again.
    ''' </summary>
    Private Sub Language_Changed()

        rbIgnoreFolder.Text = GetCultureString("000299") 'rbIgnoreFolder
        With UltraToolTipManager1.GetUltraToolTip(rbIgnoreFolder)
            .ToolTipTextFormatted = GetCultureString("000365")
        End With

        rbIncludeFolder.Text = GetCultureString("000301") 'rbIncludeFolder
        With UltraToolTipManager1.GetUltraToolTip(rbIncludeFolder)
            .ToolTipTextFormatted = GetCultureString("000345")
        End With

        lblMode.Text = GetCultureString("000303")                'lblMode
        lblOLMode.Text = GetCultureString("000304")              'lblOLMode
        lblcRMItemMode.Text = GetCultureString("000360")

        lblcRMMode.Text = GetCultureString("000305")             'lblcRMMode

        chkDefaultFolder.Text = GetCultureString("000346")       'chkDefaultFolder
        With UltraToolTipManager1.GetUltraToolTip(chkDefaultFolder)
            .ToolTipTextFormatted = GetCultureString("000347")
        End With
        chkAutoContact.Text = GetCultureString("001062")       'chkAutoContact
        With UltraToolTipManager1.GetUltraToolTip(chkAutoContact)
            .ToolTipTextFormatted = GetCultureString("001063")
        End With

        chkUseCategories.Text = GetCultureString("000308")       'chkUseCategories
        lblCategoryTarget.Text = GetCultureString("000364")

        With UltraToolTipManager1.GetUltraToolTip(chkUseCategories)
            .ToolTipTextFormatted = GetCultureString("000309")
        End With

        btnBasicSync.Text = GetCultureString("000310")
        With UltraToolTipManager1.GetUltraToolTip(btnBasicSync)
            .ToolTipTextFormatted = GetCultureString("000348")
        End With

        ' The selection handlers and DisplaySettings match items by comparing their text with
        ' these same culture strings, so the lists must hold exactly these keys.
        With cmbMode.Items                                       'cmbMode
            .Clear()
            .Add(GetCultureString("000313"))
            .Add(GetCultureString("000314"))
            .Add(GetCultureString("000315"))
        End With
        With UltraToolTipManager1.GetUltraToolTip(cmbMode)
            .ToolTipTextFormatted = GetCultureString("000312")
        End With

        With cmbOLMode.Items                                     'cmbOLMode
            .Clear()
            .Add(GetCultureString("000350"))
            .Add(GetCultureString("000351"))
        End With
        With UltraToolTipManager1.GetUltraToolTip(cmbOLMode)
            .ToolTipTextFormatted = GetCultureString("000349")
        End With

        ' The second and third entries appear only when the TrAbo object is found or both
        ' distribution table names are set; the handler maps any text other than keys 000350 and
        ' 000356 to ByAbo.
        With cmbcRMItemMode.Items
            .Clear()
            .Add(GetCultureString("000350"))
            If objConnector.Settings.Db_ObjectState("TrAbo") = DbObjectState.Found Then
                .Add(GetCultureString("000355"))
            End If
            ' ConfigurePage may already have added this entry, but the list was just cleared, so
            ' it appears only once.
            If (objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso objConnector.Settings.Table_zVERTEILER.Length > 0) Then cmbcRMItemMode.Items.Add(GetCultureString("000356"))

        End With
        With UltraToolTipManager1.GetUltraToolTip(cmbcRMItemMode)
            .ToolTipTextFormatted = GetCultureString("000361")
        End With

        With cmbcRMMode.Items                                                        'cmbcRMMode
            .Clear()
            .Add(GetCultureString("000320"))
            .Add(GetCultureString("000321"))
            .Add(GetCultureString("000322"))
        End With
        With UltraToolTipManager1.GetUltraToolTip(cmbcRMMode)
            .ToolTipTextFormatted = GetCultureString("000352")
        End With

        lblDistrib.Text = GetCultureString("000362")
        With UltraToolTipManager1.GetUltraToolTip(cmbDistribs)
            .ToolTipTextFormatted = GetCultureString("000363")
        End With

        With cmbCategoryTarget.Items
            .Clear()
            .Add(GetCultureString("000357"))
            .Add(GetCultureString("000358"))
            .Add(GetCultureString("000359"))
        End With
        With UltraToolTipManager1.GetUltraToolTip(cmbCategoryTarget)
            .ToolTipTextFormatted = GetCultureString("000366")
        End With

        ' Selects the stored values in the freshly rebuilt lists; on load this is also the first
        ' display of the settings.
        DisplaySettings()

    End Sub

    ''' <summary>
    ''' Unregisters from the LanguageChanged event so the disposed page is no longer called when the
    ''' language changes.
    ''' </summary>
    Private Sub clsPropPage_Contacts_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler LanguageChanged, AddressOf Language_Changed

        objFolderSettings = Nothing

    End Sub
    ''' <summary>
    ''' The host asks this to learn whether the page holds unsaved changes; the answer comes from
    ''' bolChanges alone.
    ''' </summary>
    Private Sub clsPropPage_Contacts_Dirty(sender As Object, e As AddinExpress.MSO.ADXDirtyEventArgs) Handles MyBase.Dirty

        e.Dirty = bolChanges

    End Sub
    ''' <summary>
    ''' SaveSettings also clears bolChanges, so the next Dirty query reports no pending changes.
    ''' </summary>
    Private Sub clsPropPage_Contacts_Apply(sender As Object, e As EventArgs) Handles MyBase.Apply

        SaveSettings()

    End Sub

    '---------------------------------------------------------------------
    ' Darstellung anpassen
    '---------------------------------------------------------------------
    Private Sub rbFolderInclusion_CheckedChanged(sender As Object, e As EventArgs) Handles rbIncludeFolder.CheckedChanged, rbIgnoreFolder.CheckedChanged

        ' Reacts only while the ribbon tab is visible; otherwise the page is disabled and
        ' objFolderSettings was never created.
        If objOLAddinModule.AdxRibbonTab1.Visible Then

            ' The per-folder options are usable only for included folders, and basic sync also
            ' needs the connector to be in Network or Local mode.
            GroupBox1.Enabled = rbIncludeFolder.Checked
            btnBasicSync.Enabled = (objConnector.CurrentMode = clsConnector.ConnectorMode.Network OrElse
                                objConnector.CurrentMode = clsConnector.ConnectorMode.Local) AndAlso rbIncludeFolder.Checked

            ' Both radio buttons share this handler, so one switch can run it twice; the stored
            ' value is always read from rbIncludeFolder, so both runs write the same value.
            If bolChangesFromCode = False Then
                Try
                    ' Val(True) gives -1, so an included folder is stored as "-1" and an ignored
                    ' one as "0"; DisplaySettings treats any non-zero value as included.
                    objFolderSettings("IncludeFolder") = Val(rbIncludeFolder.Checked).ToString
                Catch
                End Try
                SignalizeChanges()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Maps the chosen text back to an EntrySyncMode: key 000314 gives Request, 000315 gives
    ''' Automatic, and any other item gives ManualOnly.
    ''' </summary>
    Private Sub cmbMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMode.SelectedIndexChanged

        If bolChangesFromCode = False Then
            Dim Value As String = String.Empty
            Dim strTemp As String = String.Empty

            Try

                With cmbMode
                    If .SelectedIndex >= 0 Then
                        strTemp = .SelectedItem.ToString
                        If strTemp = GetCultureString("000314") Then
                            Value = Val(EntrySyncMode.Request).ToString
                        ElseIf strTemp = GetCultureString("000315") Then
                            Value = Val(EntrySyncMode.Automatic).ToString
                        Else
                            Value = Val(EntrySyncMode.ManualOnly).ToString
                        End If
                    End If
                End With

            Catch
            End Try

            ' Written even when nothing is selected, so an empty selection stores an empty string;
            ' DisplaySettings later reads this as 0 and replaces it with "1".
            objFolderSettings("Mode") = Value
            SignalizeChanges()

        End If

    End Sub

    ''' <summary>
    ''' Key 000350 maps to EntryRecognition.All and any other item to ByCategory; when reading back,
    ''' DisplaySettings selects key 000350 only for a stored 2 and key 000351 otherwise.
    ''' </summary>
    Private Sub cmbOLMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOLMode.SelectedIndexChanged

        If bolChangesFromCode = False Then
            Dim Value As String = String.Empty

            Try

                With cmbOLMode
                    If .SelectedIndex >= 0 Then
                        If .SelectedItem.ToString = GetCultureString("000350") Then
                            Value = Val(EntryRecognition.All).ToString
                        Else
                            Value = Val(EntryRecognition.ByCategory).ToString
                        End If
                    End If
                End With

            Catch
            End Try


            objFolderSettings("SyncMode") = Value
            SignalizeChanges()

        End If

    End Sub

    ''' <summary>
    ''' Besides storing the recognition mode, this handler switches the page layout. The layout part
    ''' runs even during code-driven updates, so when DisplaySettings selects the distribution
    ''' entry, the distribution controls also appear.
    ''' </summary>
    Private Sub cmbcRMItemMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbcRMItemMode.SelectedIndexChanged

        If bolChangesFromCode = False Then
            Dim Value As String = String.Empty

            Try

                With cmbcRMItemMode
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000350")
                                Value = Val(EntryRecognition.All).ToString
                            Case GetCultureString("000356")
                                Value = Val(EntryRecognition.ByDistribution).ToString

                            Case Else
                                Value = Val(EntryRecognition.ByAbo).ToString
                        End Select
                    End If
                End With

            Catch
            End Try

            objFolderSettings("cRMSyncMode") = Value
            SignalizeChanges()

        End If

        ' In distribution mode, the sync mode and Outlook mode are forced to the texts for keys
        ' 000315 and 000350 and locked. After a user choice bolChangesFromCode is False, so when
        ' these selections change, their own handlers store them too.
        If cmbcRMItemMode.SelectedItem IsNot Nothing AndAlso cmbcRMItemMode.SelectedItem.ToString = GetCultureString("000356") Then
            chkDefaultFolder.Visible = False
            cmbMode.Enabled = False
            cmbOLMode.Enabled = False
            cmbMode.SelectedItem = GetCultureString("000315")
            cmbOLMode.SelectedItem = GetCultureString("000350")

            ' Reloads the list from the database each time this layout is chosen;
            ' LoadDistributions selects the stored Distribution SID again.
            LoadDistributions()

            cmbDistribs.Visible = True
            lblDistrib.Visible = True
        Else
            ' Leaving distribution mode only hides the list; the stored Distribution value stays
            ' as it was.
            cmbDistribs.Visible = False
            lblDistrib.Visible = False

            cmbMode.Enabled = True
            cmbOLMode.Enabled = True
            chkDefaultFolder.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Turns one combo choice into two flags: key 000321 stores cRMReadOnly "0" and DeleteTocRM
    ''' "0", key 000322 stores "0" and "-1", and any other item stores "-1" and "0".
    ''' </summary>
    Private Sub cmbcRMMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbcRMMode.SelectedIndexChanged

        If bolChangesFromCode = False Then
            Dim Value As String = String.Empty

            Try

                With cmbcRMMode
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
                End With

            Catch
            End Try

            ' With no item selected nothing is written, but the page is still marked as changed.
            SignalizeChanges()

        End If

    End Sub

    ''' <summary>
    ''' Stores the SID of the selected entry; if the item is not a clsDistributionEntry, the inner
    ''' Try leaves the value empty.
    ''' </summary>
    Private Sub cmbDistribs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDistribs.SelectedIndexChanged

        If bolChangesFromCode = False Then
            Dim Value As String = String.Empty

            Try

                With cmbDistribs
                    If .SelectedIndex >= 0 Then
                        Try
                            Value = TryCast(.SelectedItem, clsDistributionEntry).SID
                        Catch
                        End Try
                    End If
                End With

            Catch
            End Try

            objFolderSettings("Distribution") = Value
            SignalizeChanges()

        End If

    End Sub

    ''' <summary>
    ''' Stored as "-1" or "0" via Val; on save, a non-zero value makes SaveSettings first reset the
    ''' default folder for this folder type.
    ''' </summary>
    Private Sub chkDefaultFolder_CheckedChanged(sender As Object, e As EventArgs) Handles chkDefaultFolder.CheckedChanged

        If bolChangesFromCode = False Then

            objFolderSettings("IsDefaultSyncFolder") = Val(chkDefaultFolder.Checked).ToString

            SignalizeChanges()

        End If

    End Sub

    Private Sub chkAutoContact_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoContact.CheckedChanged

        If bolChangesFromCode = False Then

            objFolderSettings("AutoContact") = Val(chkAutoContact.Checked).ToString

            SignalizeChanges()

        End If

    End Sub


    ''' <summary>
    ''' The category target controls follow the checkbox even during code-driven updates, so their
    ''' enabled state matches the loaded value; only storing the flag depends on bolChangesFromCode.
    ''' </summary>
    Private Sub chkUseCategories_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseCategories.CheckedChanged

        lblCategoryTarget.Enabled = chkUseCategories.Checked
        cmbCategoryTarget.Enabled = chkUseCategories.Checked

        If bolChangesFromCode = False Then

            objFolderSettings("UseCategories") = Val(chkUseCategories.Checked).ToString

            SignalizeChanges()

        End If

    End Sub


    ''' <summary>
    ''' Key 000357 maps to Company, 000358 to Person and any other item to Both; DisplaySettings
    ''' reads the stored values 1, 2 and 3 back as 000357, 000358 and 000359.
    ''' </summary>
    Private Sub cmbCategoryTarget_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCategoryTarget.SelectedIndexChanged

        If bolChangesFromCode = False Then
            Dim Value As String = String.Empty

            Try

                With cmbCategoryTarget
                    If .SelectedIndex >= 0 Then
                        Select Case .SelectedItem.ToString
                            Case GetCultureString("000358")
                                Value = Val(CategoryTarget.Person).ToString
                            Case GetCultureString("000357")
                                Value = Val(CategoryTarget.Company).ToString
                            Case Else
                                Value = Val(CategoryTarget.Both).ToString
                        End Select
                    End If
                End With

            Catch
            End Try

            objFolderSettings("CategoryMode") = Value
            SignalizeChanges()

        End If

    End Sub

    ''' <summary>
    ''' A CurrentMode of 0 gets only the information message, and nothing is queued.
    ''' </summary>
    Private Sub btnBasicSync_Click(sender As Object, e As EventArgs) Handles btnBasicSync.Click

        If objConnector.CurrentMode <> 0 Then

            ' DefaultButton2 makes No the default, so a sync is queued only on an explicit Yes.
            If MyMsgBox(GetCultureString("000323") & vbLf &
                        GetCultureString("000324") & vbLf &
                        GetCultureString("000325") & vbLf &
                        GetCultureString("000326") & vbLf & vbLf &
                        GetCultureString("000353"),
                        MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.SystemModal,
                        GetCultureString("000354")) = DialogResult.Yes Then
                ' A distribution-wide sync needs the distribution item mode and a selected list.
                ' SelectedIndex > 0 also rules out the first item, which Language_Changed always
                ' fills with key 000350.
                If cmbcRMItemMode.SelectedIndex > 0 AndAlso cmbcRMItemMode.SelectedItem.ToString = GetCultureString("000356") AndAlso cmbDistribs.SelectedIndex >= 0 Then
                    Try
                        ' Pipe-separated event: "0", the Distribution data type, the BasicSync
                        ' action, "#", then the SID and name of the selected list. Any failure
                        ' while building or queuing it is ignored.
                        objEventBuffer.SetEvent("0|" & Val(EventDataType.Distribution).ToString & "|" & Val(EventActionType.BasicSync).ToString & "|#|" & TryCast(cmbDistribs.SelectedItem, clsDistributionEntry).SID & "|" & TryCast(cmbDistribs.SelectedItem, clsDistributionEntry).Name)
                    Catch
                    End Try
                Else
                    ' Same layout with empty SID and name fields, requesting a basic sync for
                    ' contacts.
                    objEventBuffer.SetEvent("0|" & Val(EventDataType.Contact).ToString & "|" & Val(EventActionType.BasicSync).ToString & "|#||")
                End If
            End If

        Else
            MyMsgBox(GetCultureString("000329"),
                        MsgBoxStyle.Information Or MsgBoxStyle.SystemModal,
                        GetCultureString("000330"))
        End If

    End Sub

    '---------------------------------------------------------------------
    ' Funktionen
    '---------------------------------------------------------------------
    Private Sub ConfigurePage()

        'get Foldername and Path of selected Folder
        If OptPageCurrFolder_Path.Length > 1 Then
            ' Reached only when the option-page path has more than one character; the name, path
            ' and ID copied here are saved with the settings later.
            strCurrentFolder_Name = OptPageCurrFolder_Name
            strCurrentFolder_Path = OptPageCurrFolder_Path
            strCurrentFolder_EntryID = OptPageCurrFolder_EntryID

            If objConnector IsNot Nothing Then

                ' Settings are bound to the folder's entry ID only if OLFolderExists reports it;
                ' otherwise they start with an empty ID, and SaveSettings assigns Folder_ID before
                ' saving.
                If objConnector.Settings.OLFolderExists(strCurrentFolder_EntryID, "") Then
                    objFolderSettings = New clsFolderSettings(strCurrentFolder_EntryID)
                Else
                    objFolderSettings = New clsFolderSettings("")
                End If

                ' Contains keeps a second copy of the distribution entry out of the list.
                If (objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso
                    objConnector.Settings.Table_zVERTEILER.Length > 0) AndAlso
                    Not cmbcRMItemMode.Items.Contains(GetCultureString("000356")) Then

                    cmbcRMItemMode.Items.Add(GetCultureString("000356"))

                End If
            Else

                ' Without a connector the page is disabled, so the Load handler skips language
                ' registration and display.
                Me.Enabled = False

                MyMsgBox(GetCultureString("000390"),
                            MsgBoxStyle.Information Or MsgBoxStyle.SystemModal,
                            My.Application.Info.ProductName)
            End If
        Else

            Me.Enabled = False

            MyMsgBox(GetCultureString("000391"),
                        MsgBoxStyle.Information Or MsgBoxStyle.SystemModal,
                        My.Application.Info.ProductName)
        End If

    End Sub

    ''' <summary>
    ''' Maps the stored string values onto the controls, replacing zero or empty values with
    ''' defaults. bolChangesFromCode is True for the whole method, so the SignalizeChanges calls
    ''' here do nothing: defaults written here are saved only if the user later makes a change and
    ''' applies.
    ''' </summary>
    Private Sub DisplaySettings()
        Dim strTemp As String = String.Empty

        Me.Cursor = Cursors.WaitCursor

        ' Set first so that the selection changes below are not stored back by the handlers.
        bolChangesFromCode = True

        If Val(objFolderSettings("IncludeFolder")) <> 0 Then
            rbIncludeFolder.Checked = True
        Else
            rbIgnoreFolder.Checked = True
        End If

        ' Val of an empty or missing value is 0, so an unset Mode becomes "1".
        If Val(objFolderSettings("Mode")) = 0 Then
            objFolderSettings("Mode") = "1"
            SignalizeChanges()
        End If


        Select Case Val(objFolderSettings("Mode"))
            Case EntrySyncMode.Request
                strTemp = GetCultureString("000314")

            Case EntrySyncMode.Automatic
                strTemp = GetCultureString("000315")

            Case Else
                strTemp = GetCultureString("000313")

        End Select

        ' Selecting by text makes this independent of item order; text that is not in the list
        ' clears the selection.
        With cmbMode
            If .Items.Contains(strTemp) Then
                .SelectedIndex = .Items.IndexOf(strTemp)
            Else
                .SelectedIndex = -1
            End If

        End With


        ' The item-mode row is shown when settings are editable or the distribution tables are
        ' configured.
        If objConnector.Settings.SettingsEditable OrElse (objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso
                objConnector.Settings.Table_zVERTEILER.Length > 0) Then

            If objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso
                objConnector.Settings.Table_zVERTEILER.Length > 0 Then

                LoadDistributions()

            End If

            lblcRMItemMode.Visible = True
            cmbcRMItemMode.Visible = True

            ' An unset cRMSyncMode becomes "4". The Select below then shows key 000355 when TrAbo
            ' is found, and key 000350 otherwise.
            If Val(objFolderSettings("cRMSyncMode")) = 0 Then
                objFolderSettings("cRMSyncMode") = "4"
                SignalizeChanges()
            End If

            ' A stored 5 shows the distribution entry and a stored 2 shows key 000350. When this
            ' selection changes, cmbcRMItemMode's handler runs its layout part, so 5 also shows
            ' the distribution list and locks the two mode combos.
            Select Case Val(objFolderSettings("cRMSyncMode"))
                Case 5
                    strTemp = GetCultureString("000356")
                Case 2
                    strTemp = GetCultureString("000350")
                Case Else
                    If objConnector.Settings.Db_ObjectState("TrAbo") = DbObjectState.Found Then
                        strTemp = GetCultureString("000355")
                    Else
                        strTemp = GetCultureString("000350")
                    End If
            End Select

            With cmbcRMItemMode
                If .Items.Contains(strTemp) Then
                    .SelectedIndex = .Items.IndexOf(strTemp)
                Else
                    .SelectedIndex = -1
                End If
            End With

        End If

        ' Hidden only for a stored 5, which matches the distribution layout set by the item-mode
        ' handler.
        chkDefaultFolder.Visible = (Val(objFolderSettings("cRMSyncMode")) <> 5)
        chkDefaultFolder.Checked = Not (Val(objFolderSettings("IsDefaultSyncFolder")) = 0)

        ' The remaining rows are shown and filled only when settings are editable; otherwise this
        ' method leaves them as they are.
        If objConnector.Settings.SettingsEditable Then
            lblOLMode.Visible = True
            cmbOLMode.Visible = True

            ' An unset SyncMode becomes "3", which is shown as key 000351 because only 2 maps to
            ' 000350.
            If Val(objFolderSettings("SyncMode")) = 0 Then
                objFolderSettings("SyncMode") = "3"
                SignalizeChanges()
            End If

            If Val(objFolderSettings("SyncMode")) = 2 Then
                strTemp = GetCultureString("000350")
            Else
                strTemp = GetCultureString("000351")
            End If

            With cmbOLMode
                If .Items.Contains(strTemp) Then
                    .SelectedIndex = .Items.IndexOf(strTemp)
                Else
                    .SelectedIndex = -1
                End If
            End With

            lblcRMMode.Visible = True
            cmbcRMMode.Visible = True

            ' cRMReadOnly is tested first: for example, "-1" and "-1" shows key 000320, even
            ' though DeleteTocRM is also set.
            If Not Val(objFolderSettings("cRMReadOnly")) = 0 Then
                strTemp = GetCultureString("000320")
            Else
                If Not Val(objFolderSettings("DeleteTocRM")) = 0 Then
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

            chkAutoContact.Visible = True
            chkAutoContact.Checked = Not Val(objFolderSettings("AutoContact")) = 0

            ' Category controls appear when CategoryModel is 1, or when both the person and
            ' company category names are set.
            If objConnector.Settings.CategoryModel = 1 OrElse
                        (objConnector.Settings.PERS_Kategorie.Length > 0 AndAlso objConnector.Settings.FIRM_Kategorie.Length > 0) Then
                chkUseCategories.Visible = True
                cmbCategoryTarget.Visible = True
                lblCategoryTarget.Visible = True

                chkUseCategories.Checked = Not Val(objFolderSettings("UseCategories")) = 0

                ' An unset CategoryMode becomes "3" and shows key 000359; values outside 1 to 3
                ' match no item and clear the selection.
                If Val(objFolderSettings("CategoryMode")) = 0 Then
                    objFolderSettings("CategoryMode") = "3"
                    SignalizeChanges()
                End If

                Select Case Val(objFolderSettings("CategoryMode"))
                    Case 1
                        strTemp = GetCultureString("000357")
                    Case 2
                        strTemp = GetCultureString("000358")
                    Case 3
                        strTemp = GetCultureString("000359")
                    Case Else
                        strTemp = ""
                End Select

                With cmbCategoryTarget
                    If .Items.Contains(strTemp) Then
                        .SelectedIndex = .Items.IndexOf(strTemp)
                    Else
                        .SelectedIndex = -1
                    End If

                End With

                ' Set here as well because chkUseCategories_CheckedChanged runs only when the
                ' checked state actually changes.
                lblCategoryTarget.Enabled = chkUseCategories.Checked
                cmbCategoryTarget.Enabled = chkUseCategories.Checked

            End If


        End If

        ' Recomputed here because the radio handler updates the button only when a check state
        ' changes while the ribbon tab is visible.
        btnBasicSync.Enabled = (objConnector.CurrentMode = clsConnector.ConnectorMode.Network OrElse
                                objConnector.CurrentMode = clsConnector.ConnectorMode.Local) AndAlso rbIncludeFolder.Checked

        Me.Enabled = True

        Me.Refresh()
        ' Cleared last, so from now on user edits are stored and mark the page as changed.
        bolChangesFromCode = False

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Fills cmbDistribs from the distribution table over its own connection, then selects the
    ''' stored Distribution SID again.
    ''' </summary>
    Private Sub LoadDistributions()

        Dim objDbTemp As clsDb_SQL = Nothing
        Dim cn As clsSQL_Connection = Nothing
        Dim strServer As String = String.Empty
        Dim strDb As String = String.Empty
        Dim AuthMode As clsDb_SQL.SQL_AUTHORIZATIONTYPE = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
        Dim strUser As String = String.Empty
        Dim strPW As String = String.Empty
        ' Read before the list is cleared and rebuilt, so the stored SID is still available for
        ' reselection in the Finally block.
        Dim strDistribution As String = objFolderSettings("Distribution")
        Dim idx As Integer = 0
        Dim strSQL As String = String.Empty

        Me.Cursor = Cursors.WaitCursor

        With objConnector.Settings
            ' The current mode picks the network or local server; any other mode uses the network
            ' server only when AllowedModes is NetworkOnly.
            Select Case objConnector.CurrentMode
                Case clsConnector.ConnectorMode.Network
                    strServer = .SQL_NetServer
                Case clsConnector.ConnectorMode.Local
                    strServer = .SQL_LocalServer
                Case Else
                    If .AllowedModes = clsConnector.ConnectorModes.NetworkOnly Then
                        strServer = .SQL_NetServer
                    Else
                        strServer = .SQL_LocalServer
                    End If
            End Select

            ' Credentials are chosen by comparing server names, so if the network and local names
            ' are equal, the network credentials are used.
            If strServer = .SQL_NetServer Then
                AuthMode = .SQL_NetAuthMode
                strUser = .SQL_NetUser
                strPW = .SQL_NetPW
                strDb = .SQL_NetDb
            Else
                AuthMode = .SQL_LocalAuthMode
                strUser = .SQL_LocalUser
                strPW = .SQL_LocalPW
                strDb = .SQL_LocalDb
            End If

            ' Three query shapes depending on the rights function setting: joined with the rights
            ' function result, filtered with NOT IN against it, or the whole table. Column 0 is
            ' always the SID and column 1 the name; the NOT IN variant has no ORDER BY.
            Select Case objConnector.Settings.Db_RightsFunction
                Case enumRightsFunction.RightsFunction
                    strSQL = "SELECT v.[" & .VERT_SID & "]" & vbNewLine &
                             "     , v.[" & .VERT_Name & "]" & vbNewLine &
                             "  FROM [" & .Table_VERTEILER & "] v" & vbNewLine &
                             "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .Table_VERTEILER & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')) r ON r.[SID] = v.[" & .VERT_SID & "] " & vbNewLine &
                             "ORDER BY v.[" & .VERT_Name & "]"
                Case enumRightsFunction.InListOperator
                    strSQL = "SELECT v.[" & .VERT_SID & "]" & vbNewLine &
                                 "     , v.[" & .VERT_Name & "]" & vbNewLine &
                                 "  FROM [dbo].[" & .Table_VERTEILER & "] v" & vbNewLine &
                                 " WHERE (v.[" & .VERT_SID & "] NOT IN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .Table_VERTEILER & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')))"
                Case Else
                    strSQL = "SELECT [" & .VERT_SID & "]" & vbNewLine &
                             "     , [" & .VERT_Name & "]" & vbNewLine &
                             "  FROM [" & .Table_VERTEILER & "] " & vbNewLine &
                             "ORDER BY [" & .VERT_Name & "]"
            End Select

        End With

        ' Cleared before the query, so a failed load leaves an empty list rather than old entries.
        cmbDistribs.Items.Clear()
        cmbDistribs.Text = ""

        Try

            objDbTemp = New clsDb_SQL(strServer, strDb, AuthMode, strUser, strPW, 30, 0, True, 100)

            If objDbTemp IsNot Nothing Then
                cn = objDbTemp.Get_Connection

                If cn.Connect Then
                    Dim Table As New clsSQL_Table(objDbTemp, strSQL, "Verteiler")

                    ' Rows with a null or empty SID are skipped; a null name becomes empty display
                    ' text.
                    If Table.Load(System.Data.LoadOption.OverwriteChanges) Then

                        For idx = 0 To Table.RowCount - 1
                            Dim strSID As String = IsNullOrNothing(Table(idx, 0), "").ToString
                            If strSID.Length > 0 Then
                                cmbDistribs.Items.Add(New clsDistributionEntry(strSID, IsNullOrNothing(Table(idx, 1), "").ToString))
                            End If
                        Next

                    End If

                    Table.Dispose()
                    Table = Nothing

                    ' Disconnected here on success; Finally disconnects again only if still
                    ' connected, then disposes the connection.
                    cn.DisConnect()
                End If
            Else
                objLogger.Write("objDbTemp is Nothing!", UNI_Logger.Log.UNILOG_MSGLEVEL.LOGLEVEL_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Finally
            If cn IsNot Nothing Then

                With cn
                    If .IsConnected Then
                        .DisConnect()
                    End If

                    .Dispose()
                End With

                cn = Nothing
            End If

            If objDbTemp IsNot Nothing Then
                objDbTemp.Dispose()

                objDbTemp = Nothing
            End If

            ' Runs in Finally, so the stored SID is selected again even after a failed load; if no
            ' entry matches, the selection stays at -1.
            If strDistribution.Length > 0 Then
                With cmbDistribs
                    Dim obj As clsDistributionEntry

                    .SelectedIndex = -1

                    For Each obj In .Items
                        If obj.SID = strDistribution Then
                            .SelectedItem = obj
                            Exit For
                        End If
                    Next
                End With
            End If
        End Try

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Reports a status change only for the first user change after load or save; later calls, and
    ''' calls during code-driven updates, do nothing.
    ''' </summary>
    Private Sub SignalizeChanges()
        If Not bolChangesFromCode AndAlso Not bolChanges Then
            bolChanges = True
            OnStatusChange()
        End If
    End Sub

    Private Sub SaveSettings()

        With objFolderSettings
            ' Folder identity is written on every save, so settings created with an empty ID
            ' receive the current folder's entry ID here.
            .Folder_ID = strCurrentFolder_EntryID
            .Item("FolderPath") = strCurrentFolder_Path
            .Item("FolderName") = strCurrentFolder_Name
            .Item("FolderType") = strCurrentFolder_Type

            ' A zero or empty value counts as not default here, as in the Val tests elsewhere.
            ' Reset_DefaultFolder for this type runs before this folder's settings are saved.
            If Val(.Item("IsDefaultSyncFolder")) <> 0 Then
                objConnector.Settings.Reset_DefaultFolder(strCurrentFolder_Type)
            End If

            .Save()

            bolChanges = False

        End With

    End Sub

End Class
