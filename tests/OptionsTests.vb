Imports Microsoft.Win32

''' <summary>The options dialog.</summary>
Public Class OptionsTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>From the ribbon: the SQL login picked, the stand-in's databases listed, one picked, the connection tested;
    ''' the database and the SQL login mode are read back at the next start.</summary>
    <Fact>
    Public Sub Ribbon_PickDatabaseTestConnection_ReadBackAtNextStart()
        Dim db As String = CrmSetup.NewDb("opt")
        CrmSetup.Exec(db, "SELECT 1")
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb("")
        Using d As New DialogAnswerer(Function(f) If(TypeOf f Is frmOptions, DialogResult.None, DialogResult.OK))
            OnModal(Of frmOptions)(Sub() ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton9.Caption),
                Sub(frm)
                    ' the SQL login picked by its option's circle
                    UserClick(frm.rbAuth_SQL_Net, New Drawing.Point(6, frm.rbAuth_SQL_Net.Height \ 2), Sub() frm.rbAuth_SQL_Net.Checked = True)
                    Dim cmbDb As ComboBox = Named(Of ComboBox)(frm, "cmbDatabase_Net")
                    Assert.Contains(db, cmbDb.Items.Cast(Of String))
                    cmbDb.SelectedIndex = cmbDb.Items.IndexOf(db)
                    frm.btnConnTest_Net.PerformClick()
                    frm.Close()
                End Sub)
            Assert.Contains(GetCultureString("000503").Replace("@dbname", db), d.Messages)
        End Using
        CloseOutlook(addin)
        addin = StartAddin()
        Assert.Equal(db, objConnector.Settings.SQL_NetDb)
        Assert.Equal(clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount, objConnector.Settings.SQL_NetAuthMode)
        CloseOutlook(addin)
    End Sub

    ''' <summary>The cRM project picked from the cRM's recent projects (frmSelectcRMProject) gives the database and the
    ''' views; the data model button maps the stand-in's cRM (distribution lists too: the project has a "Verteiler" view),
    ''' the triggers are forced anew; the next start comes up in network mode, the SQL login kept.</summary>
    <Fact>
    Public Sub Project_DataModel_ForceTriggers_NextStartActive()
        Dim db As String = CrmSetup.NewDb("optm")
        Dim strProject As String = WriteProject(db, "Personen", "Firmen", "Kommunikation", "Mitarbeiter", "Verteiler")
        Dim addin As AddinModule = StartActive(db)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(RecentProjects)
            key.SetValue("File0", strProject)
        End Using
        Try
            Using d As New DialogAnswerer(AddressOf Answer)
                OnModal(Of frmOptions)(Sub() ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton9.Caption),
                    Sub(frm)
                        frm.btnProjectPath_Net.PerformClick()
                        Assert.Equal(strProject, frm.txtProjectPath_Net.Text)
                        PickTab(frm, "UltraTabControl1", "General")
                        frm.btnAutoModel.PerformClick()
                        frm.btnForceTriggers.PerformClick()
                        frm.Close()
                    End Sub)
                Assert.Contains(GetCultureString("000498"), d.Messages)
                Assert.Contains(GetCultureString("001129"), d.Messages)
            End Using
            With objConnector.Settings
                Assert.Equal(strProject, .cRM_NetPath)
                Assert.Equal({"Personen", "Firmen", "Kommunikation", "Verteiler"}, {.cRM_PersonView, .cRM_CompanyView, .cRM_CommView, .cRM_DistributionView})
                Assert.Equal({"KOMMUNIKATION", "PERSONEN", "EMAIL1", "VERTEILER", "RECID_VERTEILER"}, {.Table_KOMMUNIKATION, .Table_PERSONEN, .PERS_Mail, .Table_VERTEILER, .zVERT_RECID_Vert})
            End With
            CloseOutlook(addin)
            Using New DialogAnswerer(DialogResult.Cancel)
                addin = StartAddin()
            End Using
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            CrmSetup.Finish(addin)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(RecentProjects, False)
        End Try
    End Sub

    ''' <summary>A general option changed in the grid, the settings saved to the cRM project's folder, the option
    ''' changed again, the settings loaded back: the saved value returns (the user's SQL login stays) and is read at the next start.</summary>
    <Fact>
    Public Sub GridOption_SavedToProject_LoadedBack_ReadAtNextStart()
        Dim db As String = CrmSetup.NewDb("opts")
        Dim strProject As String = WriteProject(db)
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb(db)
        objConnector.Settings.PERS_Kennung = "KUNDENNUMM" : objConnector.Settings.FIRM_Kennung = "FIRMA2"
        Using d As New DialogAnswerer(AddressOf Answer)
            OnModal(Of frmOptions)(Sub() ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton9.Caption),
                Sub(frm)
                    frm.txtProjectPath_Net.Text = strProject
                    PickTab(frm, "UltraTabControl1", "General")
                    Assert.Equal("FIRMA2", GridRow(frm, "FIRM_Kennung").Cells("Value").Value.ToString)
                    GridRow(frm, "TooltippDuration").Cells("Value").Value = 12
                    PickTab(frm, "UltraTabControl2", "Project")
                    frm.btnSaveSettings.PerformClick()
                    Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(strProject), "OLC.tmpl")))
                    GridRow(frm, "TooltippDuration").Cells("Value").Value = 20
                    Assert.Equal(20000, objConnector.Settings.TooltippDuration)
                    frm.btnLoadSettings.PerformClick()
                    Assert.Equal(12, CInt(GridRow(frm, "TooltippDuration").Cells("Value").Value))
                    frm.Close()
                End Sub)
            Assert.Contains(GetCultureString("000485"), d.Messages)
        End Using
        Assert.Equal(SqlUser, objConnector.Settings.SQL_NetUser)
        CloseOutlook(addin)
        addin = StartAddin()
        Assert.Equal(12000, objConnector.Settings.TooltippDuration)
        Assert.Equal(SqlPassword, objConnector.Settings.SQL_NetPW)
        CloseOutlook(addin)
    End Sub

    ''' <summary>A cRM without the add-in's MAILADRESSEN view: after the data model, the grid's action creates it from the
    ''' mail fields the user picks per table (frmSelectField) and maps it as the mail address model.</summary>
    <Fact>
    Public Sub MailView_CreatedFromPickedFields_Mapped()
        Dim db As String = CrmSetup.NewDb("optv")
        CrmSetup.Seed(db)
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb(db)
        Using New DialogAnswerer(AddressOf Answer)
            OnModal(Of frmOptions)(Sub() ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton9.Caption),
                Sub(frm)
                    PickTab(frm, "UltraTabControl1", "General")
                    frm.btnAutoModel.PerformClick()
                    ClickCellButton(frm, "CreateMailView")
                    frm.Close()
                End Sub)
        End Using
        With objConnector.Settings
            Assert.Equal({"1", "MAILADRESSEN", "TABELLE", "SID", "EMAIL"}, {CStr(.MailAddressModel), .Table_MAILADDRESSES, .MAILADDRESSES_SrcTable, .MAILADDRESSES_SrcSID, .MAILADDRESSES_Mail})
        End With
        Assert.Equal("PERSONEN", CrmSetup.Exec(db, "SELECT [TABELLE] FROM [MAILADRESSEN] WHERE [EMAIL] = @p0", CrmSetup.PersonMail))
        Assert.Equal(3, CrmSetup.Count(db, "SELECT COUNT(*) FROM [MAILADRESSEN]"))
        CloseOutlook(addin)
    End Sub

    Private Const RecentProjects As String = "Software\combit\combit Relationship Manager\Recent File List"

    ''' <summary>The user's answers: the recent project picked, Yes to the questions (create the data model, leave the
    ''' settings unlocked), OK to the rest.</summary>
    Private Shared Function Answer(Dialog As Form) As DialogResult
        If TypeOf Dialog Is frmOptions Then Return DialogResult.None
        If TypeOf Dialog Is frmSelectcRMProject Then
            Dialog.BeginInvoke(New MethodInvoker(Sub() DirectCast(Dialog, frmSelectcRMProject).Button1.PerformClick()))
            Return DialogResult.OK
        End If
        If TypeOf Dialog Is frmSelectField Then
            ' the same dialog asks once per table: each time the mail field is ticked
            Dim frmFields As frmSelectField = DirectCast(Dialog, frmSelectField)
            frmFields.BeginInvoke(New MethodInvoker(Sub()
                                                        frmFields.lstFields.SetItemChecked(frmFields.lstFields.Items.IndexOf("EMAIL1"), True)
                                                        frmFields.Tag = Nothing
                                                    End Sub))
            Return DialogResult.OK
        End If
        Return DialogResult.Yes
    End Function

    ''' <summary>A cRM project file (in a folder of its own) naming the database and the project's views.</summary>
    Private Shared Function WriteProject(Db As String, ParamArray Views() As String) As String
        Dim strPath As String = Path.Combine(Path.GetTempPath(), "crmproj_" & Guid.NewGuid.ToString("N"), "Test.crm")
        Directory.CreateDirectory(Path.GetDirectoryName(strPath))
        File.WriteAllText(strPath, "<?xml version=""1.0""?><profile><section><item name=""ID"">" & Guid.NewGuid.ToString & "</item><item name=""DBName"">" & Db &
                          "</item><item name=""Name"">Test</item><list name=""Views"">" &
                          String.Join("", Views.Select(Function(v) "<list name=""View""><item name=""Name"">" & v & "</item></list>")) & "</list></section></profile>")
        Return strPath
    End Function

    ''' <summary>The user's click on a tab of the dialog.</summary>
    Private Shared Sub PickTab(Frm As frmOptions, Control As String, Key As String)
        Named(Of Infragistics.Win.UltraWinTabControl.UltraTabControl)(Frm, Control).Tabs(Key).Selected = True
        Application.DoEvents()
    End Sub

    ''' <summary>The user's click on the button of a setting's row in the options grid.</summary>
    Private Shared Sub ClickCellButton(Frm As frmOptions, ID As String)
        Dim grd As Infragistics.Win.UltraWinGrid.UltraGrid = Named(Of Infragistics.Win.UltraWinGrid.UltraGrid)(Frm, "grdGeneral")
        Dim view As DataGridView = FindControls(Of DataGridView)(grd).Single
        Dim lstShown = DirectCast(GetType(Infragistics.Win.UltraWinGrid.UltraGrid).GetField("_viewList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(grd), List(Of Infragistics.Win.UltraWinGrid.UltraGridRow))
        Dim intRow As Integer = lstShown.IndexOf(GridRow(Frm, ID))
        Assert.True(intRow >= 0, ID & " not shown")
        Dim intCol As Integer = view.Columns.Cast(Of DataGridViewColumn).Single(Function(c) TypeOf c.Tag Is Infragistics.Win.UltraWinGrid.UltraGridColumn AndAlso DirectCast(c.Tag, Infragistics.Win.UltraWinGrid.UltraGridColumn).Key = "Value").Index
        GetType(DataGridView).GetMethod("OnCellMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New DataGridViewCellMouseEventArgs(intCol, intRow, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
    End Sub

    ''' <summary>The row of a setting in the options grid (below its section's row).</summary>
    Private Shared Function GridRow(Frm As frmOptions, ID As String) As Infragistics.Win.UltraWinGrid.UltraGridRow
        Return Named(Of Infragistics.Win.UltraWinGrid.UltraGrid)(Frm, "grdGeneral").Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridGroupByRow).SelectMany(Function(g) g.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)).Single(Function(r) r.Cells("ID").Value.ToString = ID)
    End Function

    Friend Shared Function Named(Of T As Control)(Root As Control, Name As String) As T
        Return FindControls(Of T)(Root, Function(c) c.Name = Name).Single
    End Function

    ''' <summary>Opens a modal form with Open and acts in it (on its UI thread) once it shows.</summary>
    Friend Shared Sub OnModal(Of T As Form)(Open As Action, Act As Action(Of T))
        Dim exFault As Exception = Nothing
        Dim frmDone As T = Nothing
        Using tmr As New Threading.Timer(Sub(state)
                                             ' the dialog on top: its Load (which may ask the user first) is over
                                             Dim frm As T
                                             Try
                                                 frm = TryCast(Application.OpenForms.Cast(Of Form).LastOrDefault, T)
                                             Catch
                                                 Return ' the list changed meanwhile: next tick
                                             End Try
                                             If frm IsNot Nothing AndAlso Not (frm.Visible AndAlso frm.Modal) Then frm = Nothing
                                             If frm Is Nothing OrElse frm Is frmDone Then Return
                                             frmDone = frm
                                             frm.BeginInvoke(New MethodInvoker(Sub()
                                                                                   ' still loading (a question of its Load on top): next tick
                                                                                   If Application.OpenForms(Application.OpenForms.Count - 1) IsNot frm Then frmDone = Nothing : Return
                                                                                   Try
                                                                                       Act(frm)
                                                                                   Catch ex As Exception
                                                                                       exFault = ex
                                                                                       frm.Close()
                                                                                   End Try
                                                                               End Sub))
                                         End Sub, Nothing, 300, 300)
            Open()
        End Using
        If exFault IsNot Nothing Then Throw New Exception("in the dialog", exFault)
    End Sub

End Class
