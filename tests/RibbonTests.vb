Imports System.Collections
Imports System.Drawing

''' <summary>The ribbon's commands (jobs 6, 7, 9), the colour scheme (job 12) and the installer (job 13).</summary>
Public Class RibbonTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>Job 6: the event log shows the mode, server and database.</summary>
    <Fact>
    Public Sub EventLog_ShowsModeServerAndDatabase()
        Dim addin As AddinModule = StartActive("crm_rib1")
        Try
            ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton7.Caption)
            Dim frm As UNI_Logger.frmDebLog = Application.OpenForms.OfType(Of UNI_Logger.frmDebLog).Single
            Dim lstInfo = frm.lvwQuick.Items.Cast(Of ListViewItem).Select(Function(it) it.Text & "=" & it.SubItems(1).Text).ToList
            Assert.Contains("Aktueller Modus=Netzwerk", lstInfo)
            Assert.Contains("SQL-Server=" & SqlServer, lstInfo)
            Assert.Contains("Datenbank=crm_rib1", lstInfo)
            frm.Close()
            PickMode(addin, clsConnector.ConnectorMode.InActive)
        Finally
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Job 7: the update check logs an unreachable server; with the vendor's host name led to this
    ''' machine (in this process: no change to the system's name resolution) it reads the version served here
    ''' and tells the user.</summary>
    <Fact>
    Public Sub UpdateCheck_ReportsUnreachable_ReadsServedVersion()
        Dim addin As AddinModule = StartAddin()
        Dim wnd As Form = addin.OutlookApp.ActiveExplorer().Window
        Dim objVersion As Version = ProgramVersion
        Try
            Dim dtLog As Date = Now
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Empty(d.Messages)
            End Using
            WaitForLog("Failed to request current version number from product website.", dtLog)

            ' the vendor's host led to a folder of this machine serving its currentversion.txt (a new folder each time:
            ' the program keeps the response, so the file it read stays open)
            Dim Serve As Action(Of String) = Sub(strVersion)
                                                 UpdateServer = Path.Combine(Path.GetTempPath(), "update-" & Guid.NewGuid.ToString("N"))
                                                 Dim strFile As String = Path.Combine(UpdateServer, "download", "olc" & objVersion.Major, "currentversion.txt")
                                                 Directory.CreateDirectory(Path.GetDirectoryName(strFile))
                                                 File.WriteAllText(strFile, strVersion)
                                             End Sub
            ' the version in use: the user hears it is current
            Serve(objVersion.Major & "." & objVersion.Minor & "." & objVersion.Build)
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Contains(GetCultureString("001135"), d.Messages)
            End Using
            ' a newer build: the download is offered
            Dim strServed As String = objVersion.Major & "." & objVersion.Minor & "." & (objVersion.Build + 1)
            Serve(strServed)
            Using d As New DialogAnswerer(DialogResult.No)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Contains(GetCultureString("001134").Replace("@newversion", strServed), d.Messages)
            End Using
        Finally
            UpdateServer = Nothing
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Job 9: without the manual in the Docs folder the user is told it could not be opened.</summary>
    <Fact>
    Public Sub UserManual_Missing_UserIsTold()
        Dim addin As AddinModule = StartAddin()
        Try
            Assert.False(File.Exists(Path.Combine(App_CommonPath(AppDataPath.Documentation), GetCultureString("000041") & ".pdf")))
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton10.Caption)
                Assert.Contains(GetCultureString("000043"), d.Messages)
            End Using
        Finally
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Job 12: Office's colour scheme picks the style file in the Styles folder and the panes' colour.</summary>
    <Fact>
    Public Sub ColorScheme_LoadsStyleFileOfTheScheme()
        Dim addin As AddinModule = StartAddin()
        Dim strStyle As String = Path.Combine(App_CommonPath(AppDataPath.Styles), "Office2010Blue.isl")
        Try
            File.WriteAllText(strStyle, "<styleLibrary />")
            addin.ChangeOfficeColorScheme(AddinExpress.MSO.OfficeColorScheme.Blue)
            Assert.Equal(strStyle, addin.GetColorScheme())
            Assert.Equal(Color.FromArgb(213, 228, 242), addin.ThemeBackColor)
        Finally
            File.Delete(strStyle)
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Job 13: registered with Outlook by ProgId and removed again (Mono keeps the machine's registry in
    ''' a file); the installer's uninstall.</summary>
    <Fact>
    Public Sub Register_Unregister_Uninstall()
        Const Key As String = "Software\Microsoft\Office\Outlook\Addins\Outlook_cRMConnector.AddinModule"
        ' per machine: the module says RegisterForAllUsers
        AddinModule.AddinRegister(GetType(AddinModule))
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key)
            Assert.Equal(3, CInt(objKey.GetValue("LoadBehavior")))
            Assert.Equal(GetType(AddinModule).Assembly.Location, objKey.GetValue("Assembly"))
        End Using
        AddinModule.AddinUnregister(GetType(AddinModule))
        Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key))

        ' Installer.vb: Mono's CAS policy cannot be saved (SecurityManager.SavePolicy fails in PermissionSet.ToXml),
        ' so Install's code group is not tried here; Uninstall finds none and leaves the machine policy as it is.
        Dim tInstaller As Type = GetType(AddinModule).Assembly.GetType("Outlook_cRMConnector.Installer")
        Using objInstaller As IDisposable = CType(Activator.CreateInstance(tInstaller), IDisposable)
            ' through reflection: the test project has no reference to System.Configuration.Install
            tInstaller.GetProperty("Context").SetValue(objInstaller, Activator.CreateInstance(Type.GetType("System.Configuration.Install.InstallContext, System.Configuration.Install, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),
                                                                  New Object() {Nothing, New String() {"assemblypath=" & GetType(AddinModule).Assembly.Location}}))
            Using d As New DialogAnswerer(DialogResult.OK)
                tInstaller.GetMethod("Uninstall").Invoke(objInstaller, {New Hashtable})
                Assert.Empty(d.Messages)
            End Using
        End Using
    End Sub

End Class

''' <summary>The add-in's log as the logger writes it (the default log folder of the test run).</summary>
Friend Module LogFile

    Private ReadOnly Property LogPath As String
        Get
            Return Path.Combine(objLogger.LogPath, "debug.log")
        End Get
    End Property

    ''' <summary>Waits until Text is logged in an entry stamped at Since or later (the log's MaxSize mode cuts old
    ''' entries from the file's start, so a position in the file does not last).</summary>
    Public Sub WaitForLog(Text As String, Since As Date)
        Dim dtSince As New Date(Since.Ticks - Since.Ticks Mod TimeSpan.TicksPerMillisecond)
        Dim dtEntry As Date
        Assert.True(WaitFor(Function() File.Exists(LogPath) AndAlso File.ReadAllLines(LogPath).Any(Function(l) l.Contains(Text) AndAlso l.Length > 23 AndAlso
                                Date.TryParseExact(l.Substring(0, 23), "dd.MM.yyyy HH:mm:ss:fff", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtEntry) AndAlso dtEntry >= dtSince), 10),
                    Text & " not logged in " & LogPath)
    End Sub

End Module
