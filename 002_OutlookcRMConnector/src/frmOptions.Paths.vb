' Lets the options form edit the network and local project, photo and dump paths and the dump
' mode, copying each edit into objConnector.Settings. Every handler checks bolLoading so that
' filling the controls from stored settings does not write values back, while visibility and
' enabled states are still refreshed. Picking a folder in a browse dialog only sets a text box,
' and that text box's TextChanged handler then stores the value. Setting a project path refreshes
' the database combo and calls GetcRMProjectViews, and for the network path it may also call
' btnLoadSettings_Click. Each dump-mode change also updates objPropertyGrid and shows or hides the
' dump folder controls.
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Private Sub txtProjectPath_Net_TextChanged(sender As Object, e As EventArgs) Handles txtProjectPath_Net.TextChanged
        if (bolLoading = False) then
            objConnector.Settings.cRM_NetPath = txtProjectPath_Net.Text
        end if
        ' This menu item is shared with the local path handler, so whichever project path text
        ' changed last decides whether it is enabled.
        cRMProjektverzeichnisToolStripMenuItem.Enabled = (Not (txtProjectPath_Net.Text.Trim.Length = 0))

        with objConnector.Settings
            ' Reads the stored cRM_NetPath rather than the text box, so while bolLoading is set
            ' the check uses the loaded setting. All four conditions must hold, and saving also
            ' needs a network user name.
            Dim bolEnabled As Boolean = (.SettingsEditable AndAlso _
                System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable AndAlso _
                (Not (.AllowedModes = clsConnector.ConnectorModes.LocalOnly)) AndAlso _
                .cRM_NetPath.Length > 0)
            lblSettings.Visible = bolEnabled
            btnSaveSettings.Visible = (bolEnabled AndAlso .cRM_NetUser.Length > 0)
            btnLoadSettings.Visible = bolEnabled
        end with

        ' Runs only for a non-blank path. A blank path leaves the combo, the load button and the
        ' views as they are.
        if (txtProjectPath_Net.Text.Trim.Length > 0) = true then
          Dim strTemp As String = objConnector.Settings.SQL_NetDb
          if (strTemp.Length > 0) = true then
            ' Only a non-empty stored database name is selected, so an empty SQL_NetDb keeps the
            ' combo's current choice.
            SetComboValue(cmbDatabase_Net, strTemp)
          end if
          ' The load button depends on the template file existing at the path
          ' Settings.GetTemplatePath returns.
          Dim bolFileExists As Boolean = My.computer.FileSystem.FileExists(objConnector.Settings.GetTemplatePath)
          btnLoadSettings.Enabled = bolFileExists
          GetcRMProjectViews("Net")
          ' A user edit that points to a project with a template loads that template at once.
          ' While loading, this call is skipped so opening the form does not overwrite the stored
          ' settings.
          if bolFileExists = true AndAlso bolLoading = False then
            btnLoadSettings_Click(btnLoadSettings, New System.EventArgs())
          end if
        end if
    End Sub

    Private Sub btnPhotoPath_Net_Click(sender As Object, e As EventArgs) Handles btnPhotoPath_Net.Click
        With FolderBrowserDialog1
            ' Network browsing starts at the Desktop, local browsing starts at My Computer.
            .RootFolder = Environment.SpecialFolder.Desktop
            .Description = GetCultureString("000598")
            If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                ' Cancelling leaves the text unchanged. An OK choice reaches the settings through
                ' txtPhotoPath_Net_TextChanged.
                txtPhotoPath_Net.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub txtPhotoPath_Net_TextChanged(sender As Object, e As EventArgs) Handles txtPhotoPath_Net.TextChanged
        if (bolLoading = False) then
            objConnector.Settings.PicDir_Net = CStr(txtPhotoPath_Net.Text)
        end if
    End Sub

    Private Sub btnProjectPath_Local_Click(sender As Object, e As EventArgs) Handles btnProjectPath_Local.Click
        ' The text box gets whatever Get_cRMProject returns for the current text, and
        ' txtProjectPath_Local_TextChanged then handles the storing and refreshing.
        txtProjectPath_Local.Text = Get_cRMProject(txtProjectPath_Local.Text)
    End Sub

    Private Sub txtProjectPath_Local_TextChanged(sender As Object, e As EventArgs) Handles txtProjectPath_Local.TextChanged
        if (bolLoading = False) then
            objConnector.Settings.cRM_LocalPath = txtProjectPath_Local.Text
        end if
        cRMProjektverzeichnisToolStripMenuItem.Enabled = (Not (txtProjectPath_Local.Text.Trim.Length = 0))

        ' Same refresh as the network path, but without the settings buttons, the template check
        ' or the automatic load.
        if (txtProjectPath_Local.Text.Trim.Length > 0) = true then
          Dim strTemp As String = objConnector.Settings.SQL_LocalDb
          if (strTemp.Length > 0) = true then
            SetComboValue(cmbDatabase_Local, strTemp)
          end if
          GetcRMProjectViews("Local")
        end if
    End Sub

    Private Sub btnPhotoPath_Local_Click(sender As Object, e As EventArgs) Handles btnPhotoPath_Local.Click
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.MyComputer
            .Description = GetCultureString("000599")
            If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                txtPhotoPath_Local.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub txtPhotoPath_Local_TextChanged(sender As Object, e As EventArgs) Handles txtPhotoPath_Local.TextChanged
        if (bolLoading = False) then
            objConnector.Settings.PicDir_Local = CStr(txtPhotoPath_Local.Text)
        end if
    End Sub

    Private Sub btnDumpPath_Net_Click(sender As Object, e As EventArgs) Handles btnDumpPath_Net.Click
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.Desktop
            .Description = GetCultureString("000600")
            If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                txtDumpPath_Net.Text = .SelectedPath
            End If
        End With
    End Sub

    ''' <summary>
    ''' All four network dump radios share this handler. A change of selection can raise
    ''' CheckedChanged on both the old and new radio, but each run reads the current Checked states,
    ''' so repeated runs store the same mode.
    ''' </summary>
    Private Sub rbDump_Folder_Net_CheckedChanged(sender As Object, e As EventArgs) Handles rbDump_Folder_Net.CheckedChanged, rbDump_Database_Net.CheckedChanged, rbDump_DMS_Net.CheckedChanged, rbDump_None_Net.CheckedChanged
      Dim bolChecked As Boolean = rbDump_Folder_Net.Checked
      if bolLoading = False then
        if (rbDump_Folder_Net.Checked = True) then
          objConnector.Settings.DumpMode_Net = clsSettings.ModeDumpFolder
        elseif (rbDump_Database_Net.Checked = True) then
          objConnector.Settings.DumpMode_Net = clsSettings.ModeDumpDatabase
        elseif (rbDump_DMS_Net.Checked = True) then
          objConnector.Settings.DumpMode_Net = clsSettings.ModeDumpDMS
        else
          objConnector.Settings.DumpMode_Net = clsSettings.ModeDumpNone
        end if
      end if

      ' The grid may not exist yet, for example while the form is still being set up. The three
      ' entries are given the negated result of IsFileDumpUsed or IsBLOBUsed, which may depend on
      ' the mode just stored.
      if (objPropertyGrid IsNot Nothing) then
        objPropertyGrid("KOMM_Pfad") = Not IsFileDumpUsed()
        objPropertyGrid("KOMM_BLOB") = Not IsBLOBUsed()
        objPropertyGrid("KOMM_Datei") = Not IsBLOBUsed()
      end if

      ' The folder label, text box and browse button appear only in folder mode. For example,
      ' switching to Database hides all three, even though DumpDir_Net keeps its value.
      Label18.Visible = bolChecked
      txtDumpPath_Net.Visible = bolChecked
      btnDumpPath_Net.Visible = bolChecked
    End Sub

    Private Sub txtDumpPath_Net_TextChanged(sender As Object, e As EventArgs) Handles txtDumpPath_Net.TextChanged
      if (bolLoading = False) then
        objConnector.Settings.DumpDir_Net = txtDumpPath_Net.Text
      end if
    End Sub

    Private Sub btnDumpPath_Local_Click(sender As Object, e As EventArgs) Handles btnDumpPath_Local.Click
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.MyComputer
            .Description = GetCultureString("000601")
            If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                txtDumpPath_Local.Text = .SelectedPath
            End If
        End With
    End Sub

    ''' <summary>
    ''' Mirrors the network dump handler for the local radios and DumpMode_Local, and applies the
    ''' same grid updates.
    ''' </summary>
    Private Sub rbDump_Folder_Local_CheckedChanged(sender As Object, e As EventArgs) Handles rbDump_Folder_Local.CheckedChanged, rbDump_Database_Local.CheckedChanged, rbDump_DMS_Local.CheckedChanged, rbDump_None_Local.CheckedChanged
      Dim bolChecked As Boolean = rbDump_Folder_Local.Checked
      if bolLoading = False then
        if (rbDump_Folder_Local.Checked = True) then
          objConnector.Settings.DumpMode_Local = clsSettings.ModeDumpFolder
        elseif (rbDump_Database_Local.Checked = True) then
          objConnector.Settings.DumpMode_Local = clsSettings.ModeDumpDatabase
        elseif (rbDump_DMS_Local.Checked = True) then
          objConnector.Settings.DumpMode_Local = clsSettings.ModeDumpDMS
        else
          objConnector.Settings.DumpMode_Local = clsSettings.ModeDumpNone
        end if
      end if

      if (objPropertyGrid IsNot Nothing) then
        objPropertyGrid("KOMM_Pfad") = Not IsFileDumpUsed()
        objPropertyGrid("KOMM_BLOB") = Not IsBLOBUsed()
        objPropertyGrid("KOMM_Datei") = Not IsBLOBUsed()
      end if

      ' Only folder mode shows the local dump path controls.
      Label17.Visible = bolChecked
      txtDumpPath_Local.Visible = bolChecked
      btnDumpPath_Local.Visible = bolChecked
    End Sub

    Private Sub txtDumpPath_Local_TextChanged(sender As Object, e As EventArgs) Handles txtDumpPath_Local.TextChanged
      if (bolLoading = False) then
        objConnector.Settings.DumpDir_Local = txtDumpPath_Local.Text
      end if
    End Sub

    Private Sub btnExpandProps_Click(sender As Object, e As EventArgs) Handles btnExpandProps.Click
      ' ExpandCollaps_All is called with True here to expand and with False in the collapse
      ' handler below.
      objPropertyGrid.ExpandCollaps_All(True)
    End Sub

    Private Sub btnCollapseProps_Click(sender As Object, e As EventArgs) Handles btnCollapseProps.Click
      objPropertyGrid.ExpandCollaps_All(False)
    End Sub

End Class
