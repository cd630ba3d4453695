Imports System.Data.SqlClient
Imports System.Net.NetworkInformation

''' <summary>The work mode picked in the ribbon, the network's coming and going, the allowed modes;
''' CheckUNITables' find-or-create on the SQL Server stand-in.</summary>
Public Class ModeTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>The work mode as a new user meets it, then at the next start.</summary>
    <Fact>
    Public Sub PickNetwork_ConnectsCreatesTablesAndRunsTrial_NextStartFindsThem()
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb("crm_mode1")
        UseTables("FIRMEN", "PERSONEN")
        Try
            Using d As New DialogAnswerer(DialogResult.Yes)
                PickMode(addin, clsConnector.ConnectorMode.Network)
                ' asked before creating the abo table and its trigger
                Assert.Contains(d.Messages, Function(m) m.Contains(GetCultureString("001067")))
                Assert.Contains(d.Messages, Function(m) m.Contains(GetCultureString("001095")))
            End Using
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            Assert.Equal(GetCultureString("000045"), FindControls(Of ComboBox)(addin.OutlookApp.ActiveExplorer().Window).First.Text)
            ' GetSchema lists the cRM's and the program's tables and columns
            Dim lstTables As String() = objConnector.objDb.ListTables
            For Each strTable In {"PERSONEN", "FIRMEN", "selratec_WELROTRA_DbCtrl", "selratec_WELROTRA_DbSys", "selratec_WELROTRA_DbLog", "SYNC_ABOS"}
                Assert.Contains(strTable, lstTables, StringComparer.OrdinalIgnoreCase)
            Next
            Assert.Contains("EntryType", objConnector.objDb.ListFields(strTABLE_LIC), StringComparer.OrdinalIgnoreCase)
            Assert.Equal("SYNC_ABOS", SqlValue("crm_mode1", "SELECT p.name FROM sysobjects s JOIN sysobjects p ON p.id = s.parent_obj WHERE s.xtype = 'TR' AND s.name = 'unisync_SYNC_ABOS'"))
            ' the trial and this client's access row; the watchers run
            Assert.Equal(1, CInt(SqlValue("crm_mode1", "SELECT COUNT(*) FROM " & strTABLE_LIC & " WHERE EntryType = 'License'")))
            Assert.Equal(1, CInt(SqlValue("crm_mode1", "SELECT COUNT(*) FROM " & strTABLE_LIC & " WHERE EntryType = 'Access'")))
            Assert.NotNull(objEventBuffer)
            ' a contacts folder of a cRM without a companies and a communication table is watched too
            objConnector.Settings.cRM_NetUser = "tester"
            Dim objWatch As New clsDb_UNI(objConnector.objDb)
            Assert.True(objWatch.TraceActivity({"PERSONEN", ""}, {"Contact"}, Nothing, Nothing))
            objWatch.StopTracing()
            ' a key in binary form stays as it is
            Assert.Equal("0x0A0B", objConnector.objDb.GetSQLGUID("0x0A0B"))
            PickMode(addin, clsConnector.ConnectorMode.InActive)
            Assert.Equal(clsConnector.ConnectorMode.InActive, objConnector.CurrentMode)
            Assert.Null(objEventBuffer)
            Assert.Equal(0, CInt(SqlValue("crm_mode1", "SELECT COUNT(*) FROM " & strTABLE_LIC & " WHERE EntryType = 'Access'")))
            ' picked again it finds everything and asks nothing; Outlook closed in this mode, the next start
            ' (a new process: NoModeSaving unset) restores it
            Using d As New DialogAnswerer(DialogResult.No)
                PickMode(addin, clsConnector.ConnectorMode.Network)
                Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
                CloseOutlook(addin)
                NoModeSaving = False
                addin = StartAddin()
                Assert.Empty(d.Messages)
            End Using
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            Assert.Equal("crm_mode1", objConnector.objDb.DatabaseName)
        Finally
            UseTables("", "")
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>The companies' trigger rests on the companies' mail column, not the persons' (modDb_UNIModel:1294).</summary>
    <Fact>
    Public Sub CompaniesTrigger_NeedsCompanyColumnsOnly()
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb("crm_mode2")
        With objConnector.Settings
            .Table_FIRMEN = "FIRMEN" : .FIRM_SID = "SID_FIRMEN" : .FIRM_LastUser = "LASTUSER" : .FIRM_Firma1 = "FIRMA" : .FIRM_Mail = "EMAIL1"
        End With
        Try
            Using New DialogAnswerer(DialogResult.Yes)
                PickMode(addin, clsConnector.ConnectorMode.Network)
            End Using
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            Assert.Equal(1, CInt(SqlValue("crm_mode2", "SELECT COUNT(*) FROM sysobjects WHERE xtype = 'TR' AND name = 'unisync_FIRMEN'")))
            PickMode(addin, clsConnector.ConnectorMode.InActive)
        Finally
            With objConnector.Settings
                .Table_FIRMEN = "" : .FIRM_SID = "" : .FIRM_LastUser = "" : .FIRM_Firma1 = "" : .FIRM_Mail = ""
            End With
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Declining the abo table is kept; the next start goes on without abos and asks for no abo
    ''' trigger (modDb_UNIModel:2203 built it on the empty table name).</summary>
    <Fact>
    Public Sub AboTableDeclined_NextStartWorksWithoutAbos()
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb("crm_mode3")
        UseTables("FIRMEN", "PERSONEN")
        Try
            ' No to the abo table and to the options dialog offered after a failed start, Yes to the rest
            Using New DialogAnswerer(Function(frm) If(TypeOf frm Is frmMsgBox AndAlso Not {"001067", "000470"}.Any(Function(id) DirectCast(frm, frmMsgBox).Label1.Text.Contains(GetCultureString(id))), DialogResult.Yes, DialogResult.No))
                PickMode(addin, clsConnector.ConnectorMode.Network)
            End Using
            Assert.Equal(-1, objConnector.Settings.Db_ObjectState("ABOS_OL"))
            CloseInactive(addin)

            addin = StartAddin()
            Using d As New DialogAnswerer(DialogResult.Yes)
                PickMode(addin, clsConnector.ConnectorMode.Network)
                Assert.DoesNotContain(d.Messages, Function(m) m.Contains(GetCultureString("001095")))
            End Using
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            Assert.Equal(0, CInt(SqlValue("crm_mode3", "SELECT COUNT(*) FROM sysobjects WHERE name LIKE '%SYNC_ABOS%' OR name = 'unisync_'")))
        Finally
            objConnector.Settings.Db_ObjectState("ABOS_OL") = 0
            UseTables("", "")
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>Network down asks to go local (Yes: local mode); network up switches back by itself.</summary>
    <Fact>
    Public Sub NetworkDownAndUp_TogglesLocalAndNetwork()
        Dim addin As AddinModule = StartActive("crm_mode4")
        With objConnector.Settings
            .SQL_LocalServer = SqlServer : .SQL_LocalDb = "crm_mode4local" : .SQL_LocalAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
            .SQL_LocalUser = SqlUser : .SQL_LocalPW = SqlPassword
            .Mode_AutoSwitch = False
        End With
        Try
            ' asked on the UI thread, though the change comes on another
            Dim intAsked As Integer
            Using d As New DialogAnswerer(Function(f)
                                              intAsked = CInt(f.Invoke(Function() Threading.Thread.CurrentThread.ManagedThreadId))
                                              Return DialogResult.Yes
                                          End Function)
                NetworkChanged(addin, False)
                Assert.Equal(GetCultureString("000048"), d.Messages.First)
            End Using
            Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, intAsked)
            Assert.Equal(clsConnector.ConnectorMode.Local, objConnector.CurrentMode)
            Assert.Equal("crm_mode4local", objConnector.objDb.DatabaseName)
            objConnector.Settings.Mode_AutoSwitch = True
            Using d As New DialogAnswerer(DialogResult.No)
                NetworkChanged(addin, True)
                Assert.Empty(d.Messages)
            End Using
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            PickMode(addin, clsConnector.ConnectorMode.InActive)
        Finally
            objConnector.Settings.Mode_AutoSwitch = True
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>A change of the allowed modes reloads the drop-down and ends the active mode.</summary>
    <Fact>
    Public Sub AllowedModesChanged_ReloadsModesAndDeactivates()
        Dim addin As AddinModule = StartActive("crm_mode5")
        Try
            objConnector.Settings.AllowedModes = clsConnector.ConnectorModes.NetworkOnly
            Assert.Equal({GetCultureString("000046"), GetCultureString("000045")}, addin.AdxRibbonDropDown1.Items.Cast(Of AddinExpress.MSO.ADXRibbonItem).Select(Function(i) i.Caption))
            Assert.Equal(clsConnector.ConnectorMode.InActive, objConnector.CurrentMode)
        Finally
            objConnector.Settings.AllowedModes = clsConnector.ConnectorModes.Both
            CloseInactive(addin)
        End Try
        Assert.Equal(3, addin.AdxRibbonDropDown1.Items.Count)
    End Sub

    ''' <summary>Raises the network change the way NetworkChange does, on a thread of its own (its arguments have no
    ''' public constructor).</summary>
    Private Sub NetworkChanged(Addin As AddinModule, Available As Boolean)
        Dim e As Object = Activator.CreateInstance(GetType(NetworkAvailabilityEventArgs), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {Available}, Nothing)
        Dim t As New Threading.Thread(Sub() GetType(AddinModule).GetMethod("NetworkAvailabilityChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Addin, {Nothing, e}))
        t.Start()
        t.Join()
        Application.DoEvents()
    End Sub

    ''' <summary>The companies and persons tables of the data model, as the options dialog sets them.</summary>
    Private Sub UseTables(Companies As String, Persons As String)
        objConnector.Settings.Table_FIRMEN = Companies
        objConnector.Settings.Table_PERSONEN = Persons
    End Sub

End Class

''' <summary>Closing inactive; direct SQL against a database of the SQL Server stand-in (values as parameters).</summary>
Friend Module JobHelpers

    ''' <summary>Before a test's start, what a new Outlook process of a new user has: the shutdown flag
    ''' NoModeSaving unset, no settings in the registry, no LanguageChanged handlers of earlier windows.</summary>
    Private bolNetworkWatched As Boolean

    ''' <summary>The web server of this machine that serves the vendor's update host (its paths below it), or Nothing:
    ''' no server, so a request fails at once on a file that is not there. A file, not a socket, at the start: under
    ''' Mono a request's socket in this busy process can stall the start for the request's whole timeout.</summary>
    Public UpdateServer As String

    Private Class UpdateRequests
        Implements System.Net.IWebRequestCreate

        Public Function Create(Uri As Uri) As System.Net.WebRequest Implements System.Net.IWebRequestCreate.Create
            Return System.Net.WebRequest.CreateDefault(New Uri(Path.Combine(If(UpdateServer, Path.Combine(Path.GetTempPath(), "no-update-server")), Uri.AbsolutePath.TrimStart("/"c))))
        End Function
    End Class

    Private Sub KeepNetworkWatch(Sender As Object, e As NetworkAvailabilityEventArgs)
    End Sub

    Public Sub NewProcess()
        NoModeSaving = False
        SqlConnection.ClearAllPools()
        ' Mono remakes its network-change socket when the last handler goes, and a start right after a shutdown
        ' then races the old socket's completion; a real process starts once, so one handler of this process stays
        If Not bolNetworkWatched Then AddHandler NetworkChange.NetworkAvailabilityChanged, AddressOf KeepNetworkWatch
        bolNetworkWatched = True
        ' the vendor's update server: none on this machine, unless a test serves one
        System.Net.WebRequest.RegisterPrefix("http://www.software-vendor.example/", New UpdateRequests)
        UpdateServer = Nothing
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\WELROTRA", False)
        GetType(modLanguage).GetField("LanguageChangedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    ''' <summary>Closes Outlook with the add-in inactive, so the next start does not restore this test's mode;
    ''' the shutdown's NoModeSaving is a global of the process, which a real start begins without.</summary>
    Public Sub CloseInactive(Addin As AddinModule)
        If objConnector IsNot Nothing AndAlso objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then PickMode(Addin, clsConnector.ConnectorMode.InActive)
        CloseOutlook(Addin)
        NoModeSaving = False
    End Sub

    ''' <summary>The version the program reads as its own (My.Application.Info: the process's entry assembly, the
    ''' host's; in Outlook, which has none, the add-in's).</summary>
    Public ReadOnly Property ProgramVersion As Version
        Get
            Return Reflection.Assembly.GetEntryAssembly().GetName().Version
        End Get
    End Property

    Public Function SqlValue(Database As String, Sql As String, ParamArray Values() As Object) As Object
        Using cn As New SqlConnection("Data Source=" & SqlServer & ";Initial Catalog=" & Database & ";User ID=" & SqlUser & ";Password=" & SqlPassword & ";Pooling=false"),
              cmd As New SqlCommand(Sql, cn)
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Module
