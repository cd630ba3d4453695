Imports System.Collections
Imports System.Drawing

''' <summary>The ribbon's commands, the colour scheme and the installer.</summary>
Public Class RibbonTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>The event log shows the mode, server and database.</summary>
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

    ''' <summary>The update check logs an unreachable server; with the vendor's host name led to a web server
    ''' of this machine (in this process: no change to the system's name resolution) it reads the version served
    ''' there and tells the user, each of three checks in a row (a response left open holds one of the two
    ''' connections to the host, and the third check would wait for one).</summary>
    <Fact>
    Public Sub UpdateCheck_ReportsUnreachable_ReadsServedVersion()
        Dim addin As AddinModule = StartAddin()
        Dim wnd As Form = addin.OutlookApp.ActiveExplorer().Window
        Dim objVersion As Version = ProgramVersion
        Dim tcpServer As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Dim strServed As String = ""
        Try
            Dim dtLog As Date = Now
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Empty(d.Messages)
            End Using
            WaitForLog("Failed to request current version number from product website.", dtLog)

            ' a plain web server (HTTP/1.0: a connection a request) answering with the version of the moment
            tcpServer.Start()
            Call New Threading.Thread(Sub()
                                          Try
                                              Do
                                                  Using cn As Net.Sockets.TcpClient = tcpServer.AcceptTcpClient()
                                                      cn.GetStream().Read(New Byte(4095) {}, 0, 4096)
                                                      Dim aryAnswer As Byte() = System.Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: " & strServed.Length & vbCrLf & vbCrLf & strServed)
                                                      cn.GetStream().Write(aryAnswer, 0, aryAnswer.Length)
                                                  End Using
                                              Loop
                                          Catch ' the server stopped
                                          End Try
                                      End Sub) With {.IsBackground = True}.Start()
            UpdateServer = "http://127.0.0.1:" & CType(tcpServer.LocalEndpoint, Net.IPEndPoint).Port & "/"
            ' the version in use: the user hears it is current
            strServed = objVersion.Major & "." & objVersion.Minor & "." & objVersion.Build
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Contains(GetCultureString("001135"), d.Messages)
            End Using
            ' a newer build: the download is offered
            strServed = objVersion.Major & "." & objVersion.Minor & "." & (objVersion.Build + 1)
            Using d As New DialogAnswerer(DialogResult.No)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Contains(GetCultureString("001134").Replace("@newversion", strServed), d.Messages)
            End Using
            ' a newer major version: announced
            strServed = (objVersion.Major + 1) & ".0.0"
            Using d As New DialogAnswerer(DialogResult.OK)
                ClickButton(wnd, addin.AdxRibbonButton2.Caption)
                Assert.Contains(GetCultureString("001133").Replace("@majorversion", (objVersion.Major + 1).ToString), d.Messages)
            End Using
        Finally
            UpdateServer = Nothing
            tcpServer.Stop()
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Without the manual in the Docs folder the user is told it could not be opened.</summary>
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

    ''' <summary>Office's theme picked in the explorer: the shipped style file of the scheme in the Styles folder
    ''' and the panes' colour.</summary>
    <Fact>
    Public Sub ColorScheme_LoadsStyleFileOfTheScheme()
        Dim addin As AddinModule = StartAddin()
        Try
            Dim mnuTheme As ToolStripMenuItem = addin.OutlookApp.ActiveExplorer().Window.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).SelectMany(Function(m) m.DropDownItems.OfType(Of ToolStripMenuItem)).Single(Function(m) m.Text = "Office &theme")
            mnuTheme.DropDownItems.OfType(Of ToolStripItem).Single(Function(m) m.Text = "Blue").PerformClick()
            Assert.Equal(Path.Combine(App_CommonPath(AppDataPath.Styles), "Office2010Blue.isl"), addin.GetColorScheme())
            Assert.True(File.Exists(addin.GetColorScheme()))
            Assert.Equal(Color.FromArgb(213, 228, 242), addin.ThemeBackColor)
        Finally
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Registered with Outlook by ProgId and removed again (Mono keeps the machine's registry in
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
