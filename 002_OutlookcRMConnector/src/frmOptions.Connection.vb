' Binds the options form's connection settings to `objConnector.Settings` through two parallel
' sets of controls, one for the network (`_Net`) database and one for the local (`_Local`)
' database. `LoadOptions` copies the stored settings into the controls. The event handlers then
' write each user edit back into the settings and raise `bolBaseSettingsChanged` and, for server
' or database changes, `bolReloadDatamodel`. While `bolLoading` is true, the handlers skip those
' write-backs, so controls filled by code do not overwrite settings. Typed entries are tracked by
' `bolManual_*` flags that a `KeyPress` sets and the matching `Validated` handler consumes. A
' license button stores a new license in a configuration table.
Imports System.Windows.Forms
Imports UNI_Logger
Imports vb = Microsoft.VisualBasic

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Connectfunktionen"

    ''' <summary>
    ''' Derives two switches from the settings: `bolSave` (settings may be edited) and `bolFrames`
    ''' (the settings load/save frame may be offered). `bolFrames` needs all four of these: editable
    ''' settings, an available network, a mode other than `LocalOnly`, and a non-empty
    ''' `cRM_NetPath`. Example: editable, network up, but `AllowedModes` = `LocalOnly` gives
    ''' `bolFrames` False. The load and save buttons are then hidden while the Net fields stay
    ''' enabled.
    ''' </summary>
    Private Sub SetBaseSettings()
        Try
            Dim bolSave As Boolean = False
            Dim bolFrames As Boolean = False
            With objConnector.Settings
                chkAutoSwitch.Checked = .Mode_AutoSwitch
                ' The numeric value of `AllowedModes` is used directly as the list position, so
                ' the items of `cmbWorkMode` must stay in the same order as the enum values.
                cmbWorkMode.SelectedIndex = .AllowedModes

                Call Threading.Thread.Sleep(100)

                bolSave = .SettingsEditable
                bolFrames = (bolSave AndAlso Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable _
                 AndAlso (.AllowedModes <> clsConnector.ConnectorModes.LocalOnly) _
                 AndAlso (.cRM_NetPath.Length > 0))
            End With ' objConnector.Settings

            lblSettings.Visible = bolFrames
            ' Saving settings additionally requires a cRM network user. With an empty
            ' `cRM_NetUser`, loading stays available but saving is hidden.
            btnSaveSettings.Visible = bolFrames AndAlso (objConnector.Settings.cRM_NetUser.Length > 0)
            btnLoadSettings.Visible = bolFrames

            cmbServer_Net.Enabled = bolSave
            cmbDatabase_Net.Enabled = bolSave
            txtProjectPath_Net.Enabled = bolSave
            btnProjectPath_Net.Visible = bolSave
            txtPhotoPath_Net.Enabled = bolSave
            btnPhotoPath_Net.Visible = bolSave
            grpDump_Net.Enabled = bolSave

            btnDumpPath_Net.Visible = bolSave
            btnAutoModel.Visible = bolSave
            ' The trigger button appears only after the data model has been checked, even when the
            ' settings are editable.
            btnForceTriggers.Visible = bolSave AndAlso objConnector.Settings.DataModelChecked

        Catch ex As Exception
            ' Errors are only logged. Controls already updated before the failure keep their new
            ' state, and the rest keep their previous one.
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Asks for a license key and stores it in the configuration database. A cancelled or blank
    ''' entry does nothing. The license table must exist (`CheckUNITables`), and the key must
    ''' produce a valid `clsLicense`. An invalid key produces one of two messages, depending on
    ''' whether it is reported as exceeded.
    ''' </summary>
    Private Sub btnLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLicense.Click
        Dim strLicense As String = String.Empty
        Dim typResponse As InputResponse = MyInputBox(GetCultureString("000520"), GetCultureString("000490"), "", False)

        If typResponse.DialogResult = DialogResult.OK Then
            strLicense = typResponse.InputValue.Trim
        End If

        If strLicense.Length > 0 Then
            If CheckUNITables(objDb_Config, False) Then
                Dim objLic As New clsLicense(strLicense)
                If objLic.IsValid Then
                    Dim strSQL As String = String.Empty
                    ' With a valid license already active, the row whose `Info` equals the active
                    ' license text is replaced. Otherwise a new row is inserted with a fresh GUID,
                    ' the product name and entry type 'License'. Both license texts pass through
                    ' `GetSQLValue` rather than being concatenated raw.
                    If objConnector.objLic IsNot Nothing AndAlso objConnector.objLic.IsValid Then
                        strSQL = "UPDATE [dbo].[" & strTABLE_LIC & "]" & vbNewLine &
                                 "   SET [Info] = " & objDb_Config.GetSQLValue(objLic.OrgLicense, strTABLE_LIC, "Info", False, "", False) & vbNewLine &
                                 "       ,[TimeStamp] = getdate()" & vbNewLine &
                                 " WHERE ([Info] = " & objDb_Config.GetSQLValue(objConnector.objLic.OrgLicense, strTABLE_LIC, "Info", False, "", False) & ")"
                    Else
                        strSQL = "INSERT INTO [dbo].[" & strTABLE_LIC & "]" & vbNewLine &
                                 "        ([" & strLIC_SID & "]" & vbNewLine &
                                 "        ,[Product]" & vbNewLine &
                                 "        ,[EntryType]" & vbNewLine &
                                 "        ,[Info]" & vbNewLine &
                                 "        ,[TimeStamp])" & vbNewLine &
                                 " VALUES (newid()" & vbNewLine &
                                 "        ,'" & My.Application.Info.ProductName & "'" & vbNewLine &
                                 "        ,'License'" & vbNewLine &
                                 "        ," & objDb_Config.GetSQLValue(objLic.OrgLicense, strTABLE_LIC, "Info", False, "", False) & vbNewLine &
                                 "        ,getdate())"
                    End If
                    ' Only after the database write reports success does the connector switch to
                    ' the new license. It gets a fresh `clsLicense` built from the stored text,
                    ' and the local `objLic` is released afterwards.
                    If objDb_Config.Execute_Command(strSQL, Nothing, 0) Then
                        objConnector.objLic = New clsLicense(objLic.OrgLicense)
                        MyMsgBox(GetCultureString("000489"), vb.MsgBoxStyle.Information, GetCultureString("000490"))
                    Else
                        MyMsgBox(GetCultureString("000491"), vb.MsgBoxStyle.Critical, GetCultureString("000490"))
                    End If
                ElseIf objLic.IsExceeded Then
                    MyMsgBox(GetCultureString("000492"), vb.MsgBoxStyle.Exclamation, GetCultureString("000490"))
                Else
                    MyMsgBox(GetCultureString("000493"), vb.MsgBoxStyle.Exclamation, GetCultureString("000490"))
                End If
                objLic = Nothing

            Else
                MyMsgBox(GetCultureString("000494"), vb.MsgBoxStyle.Exclamation, GetCultureString("000490"))
            End If
        End If
    End Sub

#End Region

#Region "UI-Elemente"

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills both the Net and Local tabs from the settings, then chooses the model connection. It
    ''' requires the connector and its settings to exist and `Ready` to be true; otherwise it logs
    ''' the condition and shows a system-modal error without touching the controls.
    ''' </summary>
    Private Sub LoadOptions()
        Try
            If objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing AndAlso objConnector.Settings.Ready Then
                Dim strTmp As String = String.Empty

                With cmbServer_Net
                    .Items.Clear()
                    ' Unsorted lists keep insertion order, so the stored server stays at index 0
                    ' and the culture entry 000597 stays last.
                    .Sorted = False
                End With ' cmbServer

                With cmbServer_Local
                    .Items.Clear()
                    .Sorted = False
                End With ' cmbServer_Local

                Call Threading.Thread.Sleep(100)

                With objConnector.Settings
                    ' SQL-Server
                    txtSQLPassword_Net.Text = .SQL_NetPW
                    txtProjectPath_Net.Text = .cRM_NetPath
                    txtPhotoPath_Net.Text = .PicDir_Net
                    txtDumpPath_Net.Text = .DumpDir_Net

                    SetComboValue(cmbSQLUser_Net, .SQL_NetUser)

                    If .SQL_NetAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount Then
                        rbAuth_SQL_Net.Checked = True
                    Else
                        rbAuth_Win_Net.Checked = True
                    End If

                    ' cRM
                    txtcRMPW_Net.Text = .cRM_NetPW

                    strTmp = .SQL_NetServer
                    If strTmp.Length > 0 Then
                        cmbServer_Net.Items.Add(strTmp)
                        ' Selecting index 0 raises `cmbServer_Net_SelectedIndexChanged`, which
                        ' fills the database and cRM user lists for the stored server. Unless
                        ' `bolLoading` is set at this point, it also writes the server back and
                        ' sets both change flags. With an empty stored server nothing is selected
                        ' and only the 000597 entry is listed.
                        cmbServer_Net.SelectedIndex = 0
                    End If
                    ' `cmbServer_Net_SelectedIndexChanged` recognises this entry by its culture
                    ' text and fills the server list instead of treating it as a server name.
                    cmbServer_Net.Items.Add(GetCultureString("000597"))

                    ' Dump
                    Select Case .DumpMode_Net
                        ' A dump mode matching none of the four constants leaves all dump radio
                        ' buttons unchanged.
                        Case Is = clsSettings.ModeDumpNone
                            rbDump_None_Net.Checked = True
                        Case Is = clsSettings.ModeDumpFolder
                            rbDump_Folder_Net.Checked = True
                        Case Is = clsSettings.ModeDumpDatabase
                            rbDump_Database_Net.Checked = True
                        Case Is = clsSettings.ModeDumpDMS
                            rbDump_DMS_Net.Checked = True
                    End Select
                    CheckDb_Net()
                    Call Fill_cRMUserList(cmbServer_Net)

#Region "Local"
                    txtSQLPassword_Local.Text = .SQL_LocalPW
                    txtProjectPath_Local.Text = .cRM_LocalPath
                    txtPhotoPath_Local.Text = .PicDir_Local
                    txtDumpPath_Local.Text = .DumpDir_Local

                    SetComboValue(cmbSQLUser_Local, .SQL_LocalUser)

                    If .SQL_LocalAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount Then
                        rbAuth_SQL_Local.Checked = True
                    Else
                        rbAuth_Win_Local.Checked = True
                    End If

                    ' cRM
                    txtcRMPW_Local.Text = .cRM_LocalPW

                    strTmp = .SQL_LocalServer
                    If strTmp.Length > 0 Then
                        cmbServer_Local.Items.Add(strTmp)
                        cmbServer_Local.SelectedIndex = 0
                    End If
                    ' Appends the same server-list entry for the local combo;
                    ' `cmbServer_Local_SelectedIndexChanged` uses it to fill the server list.
                    cmbServer_Local.Items.Add(GetCultureString("000597"))

                    ' Dump
                    Select Case .DumpMode_Local
                        Case Is = clsSettings.ModeDumpNone
                            rbDump_None_Local.Checked = True
                        Case Is = clsSettings.ModeDumpFolder
                            rbDump_Folder_Local.Checked = True
                        Case Is = clsSettings.ModeDumpDatabase
                            rbDump_Database_Local.Checked = True
                        Case Is = clsSettings.ModeDumpDMS
                            rbDump_DMS_Local.Checked = True
                    End Select
                    CheckDb_Local()
                    Call Fill_cRMUserList(cmbServer_Local)

#End Region

                End With ' objConnector.Settings

                ' Only `LocalOnly` selects the Local model connection; every other mode, including
                ' automatic switching, uses Net.
                Select Case objConnector.Settings.AllowedModes

                    Case clsConnector.ConnectorModes.LocalOnly
                        SetModelConnection("Local")

                    Case Else
                        SetModelConnection("Net")

                End Select

            Else
                ' Reached when the connector, its settings or their `Ready` flag is missing.
                objLogger.Write("objConnector oder Settings-Objekt ist Nothing", Log.UNILOG_MSGLEVEL.Info, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                MyMsgBox(GetCultureString("000481"), vb.MsgBoxStyle.Critical Or vb.MsgBoxStyle.SystemModal, GetCultureString("000482"))
            End If

        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The Net and Local tabs hide the General sub-tab and enable the cRM project menu item only
    ''' when that tab's project path is non-blank. The General tab shows and selects its sub-tab,
    ''' and reloads general options only when `bolReloadDatamodel` has been set by a server or
    ''' database change.
    ''' </summary>
    Private Sub UltraTabControl1_SelectedTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles UltraTabControl1.SelectedTabChanged
        Select Case UltraTabControl1.SelectedTab.Key
            Case "Net"
                UltraTabControl2.Tabs("General").Visible = False
                cRMProjektverzeichnisToolStripMenuItem.Enabled = (txtProjectPath_Net.Text.Trim.Length > 0)

            Case "Local"
                UltraTabControl2.Tabs("General").Visible = False
                cRMProjektverzeichnisToolStripMenuItem.Enabled = (txtProjectPath_Local.Text.Trim.Length > 0)

            Case "General"
                With UltraTabControl2.Tabs("General")
                    .Visible = True
                    .Active = True
                    .Selected = True
                End With

                If bolReloadDatamodel Then
                    dlgWaitForOpts = New frmWaitMsg
                    With dlgWaitForOpts
                        .TopMost = True
                        .ShowMessage(GetCultureString("000099"))
                        .Refresh()
                        ' Raising `bolLoading` around `Load_GeneralOptions` keeps handlers fired
                        ' by refilled controls from writing to the settings. The `Finally` block
                        ' clears it and closes the wait dialog even when loading throws.
                        bolLoading = True
                        Try
                            Call Load_GeneralOptions()
                        Catch ex As Exception
                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Finally
                            bolLoading = False
                            If dlgWaitForOpts IsNot Nothing Then
                                dlgWaitForOpts.Close()
                                dlgWaitForOpts = Nothing
                            End If
                        End Try
                    End With ' Dialog
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Every server change clears the cached table list. The 000597 entry only triggers
    ''' `Fill_ServerList`. Any other value is stored and flags a data-model reload, unless loading.
    ''' The database and cRM user lists are refilled in both cases, even during loading, so they
    ''' always match the shown server.
    ''' </summary>
    Private Sub cmbServer_Net_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer_Net.SelectedIndexChanged
        vlDbTables.ValueListItems.Clear()

        Dim strValue As String = GetComboValue(cmbServer_Net)

        Select Case strValue
            Case GetCultureString("000597")
                Fill_ServerList()
            Case Else
                If Not bolLoading Then
                    objConnector.Settings.SQL_NetServer = strValue
                    bolBaseSettingsChanged = True
                    bolReloadDatamodel = True
                End If
                Call Fill_DatabaseList(cmbServer_Net)
                Call Fill_cRMUserList(cmbServer_Net)
        End Select
    End Sub

    Private Sub cmbServer_Net_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbServer_Net.KeyPress
        ' Any key except Enter (character 13) marks the server as typed by hand. Enter alone does
        ' not, so picking from the list is left to `SelectedIndexChanged`.
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_Server_Net = True
    End Sub

    ''' <summary>
    ''' Acts only on a hand-typed server and clears the flag first, so a second validation does
    ''' nothing. Blank text is ignored. The trimmed text is stored, but unlike a list selection this
    ''' path does not set `bolBaseSettingsChanged` or `bolReloadDatamodel`.
    ''' </summary>
    Private Sub cmbServer_Net_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer_Net.Validated
        If bolManual_Server_Net Then
            bolManual_Server_Net = False
            vlDbTables.ValueListItems.Clear()
            If (cmbServer_Net.Text.Trim.Length > 0) Then
                If Not bolLoading Then
                    objConnector.Settings.SQL_NetServer = cmbServer_Net.Text.Trim
                End If

                Fill_DatabaseList(cmbServer_Net)
                Fill_cRMUserList(cmbServer_Net)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors `cmbServer_Net_SelectedIndexChanged` for the local server, writing `SQL_LocalServer`
    ''' and sharing the same `vlDbTables` list.
    ''' </summary>
    Private Sub cmbServer_Local_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer_Local.SelectedIndexChanged
        vlDbTables.ValueListItems.Clear()

        Dim strValue As String = GetComboValue(cmbServer_Local)

        Select Case strValue
            Case GetCultureString("000597")
                Fill_ServerList()
            Case Else
                If Not bolLoading Then
                    objConnector.Settings.SQL_LocalServer = strValue
                    bolBaseSettingsChanged = True
                    bolReloadDatamodel = True
                End If
                Call Fill_DatabaseList(cmbServer_Local)
                Call Fill_cRMUserList(cmbServer_Local)
        End Select
    End Sub

    Private Sub cmbServer_Local_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbServer_Local.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_Server_Local = True
    End Sub

    ''' <summary>
    ''' Mirrors `cmbServer_Net_Validated` for the local server and likewise leaves the change flags
    ''' untouched.
    ''' </summary>
    Private Sub cmbServer_Local_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer_Local.Validated
        If bolManual_Server_Local Then
            bolManual_Server_Local = False
            vlDbTables.ValueListItems.Clear()
            If (cmbServer_Local.Text.Trim.Length > 0) Then
                If Not bolLoading Then
                    objConnector.Settings.SQL_LocalServer = cmbServer_Local.Text.Trim
                End If

                Fill_DatabaseList(cmbServer_Local)
                Fill_cRMUserList(cmbServer_Local)
            End If
        End If
    End Sub

    Private Sub cmbDatabase_Net_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbDatabase_Net.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_Db_Net = True
    End Sub

    ''' <summary>
    ''' For a hand-typed database name, stores it, refills the SQL user list, drops cached tables
    ''' and rechecks the connection. It then scans the database's procedures to decide whether DMS
    ''' dumping is offered.
    ''' </summary>
    Private Sub cmbDatabase_Net_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase_Net.Validated
        If bolManual_Db_Net Then
            bolManual_Db_Net = False

            If (cmbDatabase_Net.Text.Trim.Length > 0) Then
                If Not bolLoading Then
                    objConnector.Settings.SQL_NetDb = cmbDatabase_Net.Text.Trim
                End If

                Fill_SQLUserList(cmbDatabase_Net)
                vlDbTables.ValueListItems.Clear()

                If Not bolLoading Then
                    Call CheckDb_Net()
                End If

                Dim bolEnableDMSDump As Boolean = False
                Fill_ProcedureList("Net")
                For i As Integer = 0 To vlDbProcedures.ValueListItems.Count - 1
                    ' The comparison uses upper case, so a procedure listed as
                    ' `sp_Create_DMS_Transfer_Entry` also matches. The DMS radio is shown only
                    ' when such a procedure exists and is hidden otherwise.
                    If vlDbProcedures.ValueListItems(i).DisplayText.ToUpper() = "SP_CREATE_DMS_TRANSFER_ENTRY" Then
                        bolEnableDMSDump = True
                        Exit For
                    End If
                Next i

                rbDump_DMS_Net.Visible = bolEnableDMSDump
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both `SelectedIndexChanged` and `TextChanged`, so it runs on every keystroke as
    ''' well. The setting is written only while a list item is selected (`SelectedIndex` ≥ 0); typed
    ''' names reach the settings through `cmbDatabase_Net_Validated`.
    ''' </summary>
    Private Sub cmbDatabase_Net_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase_Net.SelectedIndexChanged, cmbDatabase_Net.TextChanged
        If Not bolLoading Then
            If cmbDatabase_Net.SelectedIndex >= 0 Then
                objConnector.Settings.SQL_NetDb = cmbDatabase_Net.SelectedItem.ToString
                bolBaseSettingsChanged = True
                bolReloadDatamodel = True
            End If
        End If

        ' The user list and table cache are refreshed even during loading. Only `CheckDb_Net` is
        ' suppressed then.
        Fill_SQLUserList(cmbDatabase_Net)
        vlDbTables.ValueListItems.Clear()

        If Not bolLoading Then
            Call CheckDb_Net()
        End If

        ' With blank database text no procedures are read and the DMS radio keeps its current
        ' visibility.
        If cmbDatabase_Net.Text.Trim.Length > 0 Then
            Dim bolEnableDMSDump As Boolean = False
            Fill_ProcedureList("Net")
            For i As Integer = 0 To vlDbProcedures.ValueListItems.Count - 1
                If vlDbProcedures.ValueListItems(i).DisplayText.ToUpper() = "SP_CREATE_DMS_TRANSFER_ENTRY" Then
                    bolEnableDMSDump = True
                    Exit For
                End If
            Next i

            rbDump_DMS_Net.Visible = bolEnableDMSDump
        End If
    End Sub

    Private Sub cmbDatabase_Local_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbDatabase_Local.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_Db_Local = True
    End Sub

    ''' <summary>
    ''' Mirrors `cmbDatabase_Net_Validated` for the local database, including the DMS procedure
    ''' scan.
    ''' </summary>
    Private Sub cmbDatabase_Local_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase_Local.Validated
        If bolManual_Db_Local Then
            bolManual_Db_Local = False

            If (cmbDatabase_Local.Text.Trim.Length > 0) Then
                If Not bolLoading Then
                    objConnector.Settings.SQL_LocalDb = cmbDatabase_Local.Text.Trim
                End If

                Fill_SQLUserList(cmbDatabase_Local)
                vlDbTables.ValueListItems.Clear()

                If Not bolLoading Then
                    Call CheckDb_Local()
                End If

                Dim bolEnableDMSDump As Boolean = False
                Fill_ProcedureList("Local")
                For i As Integer = 0 To vlDbProcedures.ValueListItems.Count - 1
                    If vlDbProcedures.ValueListItems(i).DisplayText.ToUpper() = "SP_CREATE_DMS_TRANSFER_ENTRY" Then
                        bolEnableDMSDump = True
                        Exit For
                    End If
                Next i

                rbDump_DMS_Local.Visible = bolEnableDMSDump
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors `cmbDatabase_Net_SelectedIndexChanged` for the local database; it also fires on
    ''' every text change.
    ''' </summary>
    Private Sub cmbDatabase_Local_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase_Local.SelectedIndexChanged, cmbDatabase_Local.TextChanged
        If Not bolLoading Then
            If cmbDatabase_Local.SelectedIndex >= 0 Then
                objConnector.Settings.SQL_LocalDb = cmbDatabase_Local.SelectedItem.ToString
                bolBaseSettingsChanged = True
                bolReloadDatamodel = True
            End If
        End If

        Fill_SQLUserList(cmbDatabase_Local)
        vlDbTables.ValueListItems.Clear()

        If Not bolLoading Then
            Call CheckDb_Local()
        End If

        If cmbDatabase_Local.Text.Trim.Length > 0 Then
            Dim bolEnableDMSDump As Boolean = False
            Fill_ProcedureList("Local")
            For i As Integer = 0 To vlDbProcedures.ValueListItems.Count - 1
                If vlDbProcedures.ValueListItems(i).DisplayText.ToUpper() = "SP_CREATE_DMS_TRANSFER_ENTRY" Then
                    bolEnableDMSDump = True
                    Exit For
                End If
            Next i

            rbDump_DMS_Local.Visible = bolEnableDMSDump
        End If
    End Sub

    ''' <summary>
    ''' The enabled state of the SQL user and password controls follows `rbAuth_SQL_Net.Checked`,
    ''' not this button, so both handlers of the pair end with the same result whichever fires last.
    ''' </summary>
    Private Sub rbAuth_Win_Net_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAuth_Win_Net.CheckedChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_NetAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
            bolBaseSettingsChanged = True
        End If
        cmbSQLUser_Net.Enabled = rbAuth_SQL_Net.Checked
        txtSQLPassword_Net.Enabled = rbAuth_SQL_Net.Checked

        If Not bolLoading Then Call CheckDb_Net()
    End Sub

    ''' <summary>
    ''' Local counterpart of the Windows authentication handler, writing `SQL_LocalAuthMode` and
    ''' rechecking the local connection.
    ''' </summary>
    Private Sub rbAuth_Win_Local_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAuth_Win_Local.CheckedChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_LocalAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
            bolBaseSettingsChanged = True
        End If
        cmbSQLUser_Local.Enabled = rbAuth_SQL_Local.Checked
        txtSQLPassword_Local.Enabled = rbAuth_SQL_Local.Checked

        If Not bolLoading Then Call CheckDb_Local()
    End Sub

    ''' <summary>
    ''' Selects SQL account authentication for the Net connection. The user and password fields
    ''' become editable, and the connection is rechecked unless loading.
    ''' </summary>
    Private Sub rbAuth_SQL_Net_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAuth_SQL_Net.CheckedChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_NetAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
            bolBaseSettingsChanged = True
        End If
        cmbSQLUser_Net.Enabled = rbAuth_SQL_Net.Checked
        txtSQLPassword_Net.Enabled = rbAuth_SQL_Net.Checked

        If Not bolLoading Then Call CheckDb_Net()
    End Sub

    ''' <summary>
    ''' Local counterpart of the SQL account handler.
    ''' </summary>
    Private Sub rbAuth_SQL_Local_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAuth_SQL_Local.CheckedChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_LocalAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
            bolBaseSettingsChanged = True
        End If
        cmbSQLUser_Local.Enabled = rbAuth_SQL_Local.Checked
        txtSQLPassword_Local.Enabled = rbAuth_SQL_Local.Checked

        If Not bolLoading Then Call CheckDb_Local()
    End Sub

    Private Sub cmbSQLUser_Net_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbSQLUser_Net.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_SQLUser_Net = True
    End Sub

    ''' <summary>
    ''' Applies a hand-typed SQL user once focus leaves the combo and rechecks the connection. This
    ''' path does not set `bolBaseSettingsChanged`.
    ''' </summary>
    Private Sub cmbSQLUser_Net_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSQLUser_Net.Validated
        If bolManual_SQLUser_Net Then
            bolManual_SQLUser_Net = False

            If Not bolLoading Then
                objConnector.Settings.SQL_NetUser = GetComboValue(cmbSQLUser_Net)
                Call CheckDb_Net()
            End If

        End If
    End Sub

    ''' <summary>
    ''' A user picked from the list is stored and marks the base settings as changed; the connection
    ''' check follows only outside loading.
    ''' </summary>
    Private Sub cmbSQLUser_Net_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSQLUser_Net.SelectedIndexChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_NetUser = GetComboValue(cmbSQLUser_Net)
            bolBaseSettingsChanged = True
        End If

        If Not bolLoading Then Call CheckDb_Net()
    End Sub

    Private Sub cmbSQLUser_Local_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbSQLUser_Local.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_SQLUser_Local = True
    End Sub

    ''' <summary>
    ''' Local counterpart of the typed SQL user handler, also without setting
    ''' `bolBaseSettingsChanged`.
    ''' </summary>
    Private Sub cmbSQLUser_Local_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSQLUser_Local.Validated
        If bolManual_SQLUser_Local Then
            bolManual_SQLUser_Local = False

            If Not bolLoading Then
                objConnector.Settings.SQL_LocalUser = GetComboValue(cmbSQLUser_Local)
                Call CheckDb_Local()
            End If

        End If
    End Sub

    Private Sub cmbSQLUser_Local_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSQLUser_Local.SelectedIndexChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_LocalUser = GetComboValue(cmbSQLUser_Local)
            bolBaseSettingsChanged = True
        End If

        If Not bolLoading Then Call CheckDb_Local()
    End Sub

    ''' <summary>
    ''' The password is stored untrimmed on every change, so leading or trailing spaces are kept.
    ''' </summary>
    Private Sub txtSQLPassword_Net_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSQLPassword_Net.TextChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_NetPW = txtSQLPassword_Net.Text
            bolBaseSettingsChanged = True
        End If
    End Sub

    Private Sub txtSQLPassword_Local_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSQLPassword_Local.TextChanged
        If Not bolLoading Then
            objConnector.Settings.SQL_LocalPW = txtSQLPassword_Local.Text
            bolBaseSettingsChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Tests the values currently shown in the Net controls rather than the stored settings.
    ''' Authentication defaults to `Integrated` and becomes `SQLAccount` only when the SQL radio is
    ''' checked. User and password are passed in either case.
    ''' </summary>
    Private Sub btnConnTest_Net_Click(sender As Object, e As EventArgs) Handles btnConnTest_Net.Click
        Dim typAuthMode As clsDb_SQL.SQL_AUTHORIZATIONTYPE = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
        Dim strServer As String = GetComboValue(cmbServer_Net)
        Dim strDb As String = GetComboValue(cmbDatabase_Net)
        Dim strSQLUser As String = GetComboValue(cmbSQLUser_Net)

        If rbAuth_SQL_Net.Checked Then
            typAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
        End If

        TestConnection(strServer, strDb, typAuthMode, strSQLUser, txtSQLPassword_Net.Text)
    End Sub
    ''' <summary>
    ''' Same test for the Local controls.
    ''' </summary>
    Private Sub btnConnTest_Local_Click(sender As Object, e As EventArgs) Handles btnConnTest_Local.Click
        Dim typAuthMode As clsDb_SQL.SQL_AUTHORIZATIONTYPE = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
        Dim strServer As String = GetComboValue(cmbServer_Local)
        Dim strDb As String = GetComboValue(cmbDatabase_Local)
        Dim strSQLUser As String = GetComboValue(cmbSQLUser_Local)

        If rbAuth_SQL_Local.Checked Then
            typAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
        End If

        TestConnection(strServer, strDb, typAuthMode, strSQLUser, txtSQLPassword_Local.Text)
    End Sub

    Private Sub cmbcRMUser_Net_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbcRMUser_Net.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_cRMUser_Net = True
    End Sub

    ''' <summary>
    ''' Only non-blank typed names are stored, trimmed. A cleared field leaves the previous
    ''' `cRM_NetUser` in place, and this path does not set `bolBaseSettingsChanged`.
    ''' </summary>
    Private Sub cmbcRMUser_Net_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbcRMUser_Net.Validated
        If bolManual_cRMUser_Net Then
            bolManual_cRMUser_Net = False

            If (cmbcRMUser_Net.Text.Trim.Length > 0) Then
                If Not bolLoading Then
                    objConnector.Settings.cRM_NetUser = cmbcRMUser_Net.Text.Trim
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A list selection stores the combo text as is, untrimmed, and marks the base settings as
    ''' changed.
    ''' </summary>
    Private Sub cmbcRMUser_Net_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbcRMUser_Net.SelectedIndexChanged
        If Not bolLoading Then
            objConnector.Settings.cRM_NetUser = cmbcRMUser_Net.Text
            bolBaseSettingsChanged = True
        End If
    End Sub

    Private Sub txtcRMPW_Net_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcRMPW_Net.TextChanged
        If Not bolLoading Then
            objConnector.Settings.cRM_NetPW = txtcRMPW_Net.Text
            bolBaseSettingsChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Marks the local cRM user as typed by hand for any key other than Enter.
    ''' </summary>
    Private Sub cmbcRMUser_Local_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbcRMUser_Local.KeyPress
        If e.KeyChar <> Microsoft.VisualBasic.Chr(13) Then bolManual_cRMUser_Local = True
    End Sub

    ''' <summary>
    ''' Local counterpart of the typed cRM user handler, with the same rules for blank input.
    ''' </summary>
    Private Sub cmbcRMUser_Local_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbcRMUser_Local.Validated
        If bolManual_cRMUser_Local Then
            bolManual_cRMUser_Local = False

            If (cmbcRMUser_Local.Text.Trim.Length > 0) Then
                If Not bolLoading Then
                    objConnector.Settings.cRM_LocalUser = cmbcRMUser_Local.Text.Trim
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Local counterpart of the cRM user list selection, storing the text untrimmed.
    ''' </summary>
    Private Sub cmbcRMUser_Local_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbcRMUser_Local.SelectedIndexChanged
        If Not bolLoading Then
            objConnector.Settings.cRM_LocalUser = cmbcRMUser_Local.Text
            bolBaseSettingsChanged = True
        End If
    End Sub

    ''' <summary>
    ''' The local cRM password is stored on every change, untrimmed.
    ''' </summary>
    Private Sub txtcRMPW_Local_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcRMPW_Local.TextChanged
        If Not bolLoading Then
            objConnector.Settings.cRM_LocalPW = txtcRMPW_Local.Text
            bolBaseSettingsChanged = True
        End If
    End Sub

    ''' <summary>
    ''' The current path is passed as the starting value, and whatever `Get_cRMProject` returns
    ''' replaces the text box content.
    ''' </summary>
    Private Sub btnProjectPath_Net_Click(sender As Object, e As EventArgs) Handles btnProjectPath_Net.Click
        Me.txtProjectPath_Net.Text = Get_cRMProject(txtProjectPath_Net.Text)
    End Sub

#End Region

End Class
