' Connects Outlook to a SQL Server database and switches between an inactive state and a Local or
' Network working mode. SetMode opens a database connection with the chosen mode's settings and
' checks for the required tables. It then runs the license check, and on success calls
' WatchDogs_Start to create the event buffer, database change tracing and Outlook folder event
' sinks. Manual requests (CreateSyncEvents), Outlook sinks and database changes (SQL_ChangeEvent)
' all feed pipe-delimited records into the shared objEventBuffer. While a mode is active, a
' five-minute timer reruns CheckLicenses, which also refreshes this machine-and-user Access row in
' the license table; DeactivateConnector deletes that row and takes everything down again.
Imports Outlook_cRMConnector.Events
Imports System.Data.SqlClient
Imports System.Timers
Imports UNI_Logger
Imports Outlook = Microsoft.Office.Interop.Outlook


Public Class clsConnector : Implements IDisposable

    ''' <summary>
    ''' Re-raised from the Settings event of the same name by Settings_AllowedModesChanged, so
    ''' owners of the connector can listen here instead of subscribing to Settings directly.
    ''' </summary>
    Event AllowedModesChanged()

#Region "Private Properties"

    ''' <summary>
    ''' Settings object for managing settings
    ''' </summary>
    ''' <remarks></remarks>
    Public WithEvents Settings As clsSettings
    ''' <summary>
    ''' Internal Database: settings and connection
    ''' </summary>
    ''' <remarks></remarks>
    Friend objDb As clsDb_SQL = Nothing
    ''' <summary>
    ''' License object
    ''' </summary>
    ''' <remarks></remarks>
    Friend objLic As clsLicense = Nothing
    ''' <summary>
    ''' Outlook NameSpace object - General entrance to the Outlook universe
    ''' </summary>
    ''' <remarks></remarks>
    Public objOL_NS As Outlook.NameSpace = Nothing


    ''' <summary>
    ''' Internal Connection object
    ''' </summary>
    ''' <remarks></remarks>
    Private objConnection As clsSQL_Connection = Nothing
    ''' <summary>
    ''' Db object for creating Db traces
    ''' </summary>
    ''' <remarks></remarks>
    Private objDb_cRM As clsDb_UNI = Nothing

    ''' <summary>
    ''' A collection of Outlook.NameSpace event tracing object for calendar and inbox (if selected)
    ''' </summary>
    ''' <remarks></remarks>
    Private colOLEventObjects As Collection


    ''' <summary>
    ''' Only SetMode assigns this field. Every Current_* property, LastCheckValue, the four public
    ''' sync entry points, the folder-watch handler and the license timer handler branch on it, so
    ''' it must be set before any of them can return mode-specific data.
    ''' </summary>
    Private enumCurrentMode As ConnectorMode = ConnectorMode.InActive
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Mirrors Settings.Ready at the end of the constructor; it stays False if the constructor
    ''' throws before that assignment.
    ''' </summary>
    Private bolIsReady As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so that Elapsed is routed to objLicTimer_Elapsed. The constructor
    ''' configures it, but only WatchDogs_Start starts it, after the event buffer has begun
    ''' processing. DeactivateConnector stops it and Dispose releases it. A System.Timers.Timer
    ''' raises Elapsed on a thread-pool thread, not on the Outlook UI thread.
    ''' </summary>
    Private WithEvents objLicTimer As New Timers.Timer


#End Region

    ''' <summary>
    ''' Runs in a fixed order: the MAPI namespace, then Settings, then runtime values and timer
    ''' setup, which happen only when Settings reports Ready. Any exception is logged and not
    ''' rethrown, so a caller learns of failure only through the Ready property.
    ''' </summary>
    Public Sub New()
        Try
            ' Get Outlook NameSpace
            objOL_NS = objOLAddinModule.OutlookApp.GetNamespace("MAPI")
            ' Create settings object
            Settings = New clsSettings
            ' Initialize settings
            If Not Settings Is Nothing Then
                If Settings.Ready Then
                    Settings.OfficePath = System.Windows.Forms.Application.StartupPath
                    ' Val reads the leading number of the version string, so for example
                    ' "16.0.0.1234" gives 16, because parsing stops at the second period.
                    Settings.OfficeVersion = Val(objOLAddinModule.OutlookApp.Version)
                    Settings.OfficeBitness = objOLAddinModule.OfficeBitness
                    Settings.cmbtLogger = ""
                    Settings.cmbtLogger_Error = ""
                    objLogger.Write("Initializing license timer...", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    With objLicTimer
                        ' BeginInit and EndInit group the property changes. AutoReset True makes
                        ' the timer fire again after every interval until Stop is called, instead
                        ' of only once.
                        .BeginInit()
                        .AutoReset = True
                        ' 5 * 60 * 1000 = 300000 ms, which is 300 seconds. CheckLicenses purges
                        ' Access rows older than 301 seconds, one second more than this interval,
                        ' so the row of an active client, refreshed on each tick, stays just
                        ' inside that window.
                        .Interval = 5 * 60 * 1000     ' Interval: 5min
                        .EndInit()
                    End With
                End If
                ' Assigned even when Settings is not Ready, so Ready reports False in that case.
                bolIsReady = Settings.Ready
            End If
        Catch ex As Exception
            ' A failure here leaves the object constructed. Fields that were not yet assigned
            ' remain Nothing.
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub


#Region "Management"

#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) performs all the cleanup; this class declares no finalizer.
        GC.SuppressFinalize(Me)
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue guards against a second call repeating the teardown.
        If Not Me.disposedValue Then
            ' Database, Outlook sinks and the event buffer exist only while a mode is active. In
            ' InActive mode, SetMode has already taken them down through DeactivateConnector, so
            ' this step is skipped.
            If Me.enumCurrentMode <> ConnectorMode.InActive Then
                ' Deactivate connector
                objLogger.Write("Terminating connector object", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Me.DeactivateConnector()
            End If
            ' Release timer
            With objLicTimer
                ' The timer is stopped before it is disposed, so no Elapsed callback starts a
                ' license check while the connector is being released.
                .Stop()
                .Dispose()
            End With
            objLicTimer = Nothing
            If Not objLic Is Nothing Then
                objLic = Nothing
            End If
            If Not Settings Is Nothing Then
                Settings.Dispose()
                Settings = Nothing
            End If
            If Not Me.objOL_NS Is Nothing Then
                ' The namespace was obtained by GetNamespace in the constructor; it is handed to
                ' the shared DisposeObject helper, just as the other Outlook objects in this class
                ' are.
                DisposeObject(Me.objOL_NS)
            End If
        End If
        ' Set on every call, including repeated ones, so later calls fall through the guard above.
        Me.disposedValue = True
    End Sub

#End Region

    ''' <summary>
    ''' Indicates if connector can get information (already set to InActive (= True) or no...
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Ready As Boolean
        Get
            Return Me.bolIsReady
        End Get
    End Property

#Region "Outlook"


#End Region


#End Region


#Region "Properties"

    ''' <summary>
    ''' Get the current connector mode
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property CurrentMode As ConnectorMode
        Get
            Return Me.enumCurrentMode
        End Get
    End Property

    ''' <summary>
    ''' Holds a separate persisted value for each mode: Network reads and writes
    ''' Settings.LastCheck_Net, and Local uses Settings.LastCheck_Local. In InActive the getter
    ''' returns 0.0 and the setter does nothing. WatchDogs_Start passes the getter's value to
    ''' TraceActivity as a starting point, and SQL_LastCheckEvent writes back through the setter.
    ''' </summary>
    Property LastCheckValue As Double
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.LastCheck_Net
                Case ConnectorMode.Local
                    Return Settings.LastCheck_Local
            End Select
            Return 0.0
        End Get
        Set(value As Double)
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Settings.LastCheck_Net = value
                Case ConnectorMode.Local
                    Settings.LastCheck_Local = value
            End Select
        End Set
    End Property

    ReadOnly Property Current_cRMUser_Name As String
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.cRM_NetUser
                Case ConnectorMode.Local
                    Return Settings.cRM_LocalUser
            End Select
            ' Only in InActive mode does this fallback apply: the network user name if it is
            ' non-empty, otherwise the local one. For example, NetUser "" and LocalUser "abc"
            ' gives "abc". IIf evaluates both branches, which here are plain property reads.
            Return IIf(Settings.cRM_NetUser.Length > 0, Settings.cRM_NetUser, Settings.cRM_LocalUser)
        End Get
    End Property

    ''' <summary>
    ''' This getter and the ones below all follow the same pattern: Network reads the _Net setting,
    ''' Local reads the _Local setting, and InActive returns "" (or 0 for the dump mode) rather than
    ''' any stored value.
    ''' </summary>
    ReadOnly Property Current_cRMUser_PW As String
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.cRM_NetPW
                Case ConnectorMode.Local
                    Return Settings.cRM_LocalPW
            End Select
            Return ""
        End Get
    End Property

    ReadOnly Property Current_DumpDir As String
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.DumpDir_Net
                Case ConnectorMode.Local
                    Return Settings.DumpDir_Local
            End Select
            Return ""
        End Get
    End Property

    ReadOnly Property Current_PicDir As String
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.PicDir_Net
                Case ConnectorMode.Local
                    Return Settings.PicDir_Local
            End Select
            Return ""
        End Get
    End Property

    ReadOnly Property Current_DumpMode As Integer
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.DumpMode_Net
                Case ConnectorMode.Local
                    Return Settings.DumpMode_Local
            End Select
            Return 0
        End Get
    End Property

    ReadOnly Property Current_cRMProject_ID As String
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.cRM_NetProjectID
                Case ConnectorMode.Local
                    Return Settings.cRM_LocalProjectID
            End Select
            Return ""
        End Get
    End Property

    ReadOnly Property Current_cRMProject_Path As String
        Get
            Select Case Me.enumCurrentMode
                Case ConnectorMode.Network
                    Return Settings.cRM_NetPath
                Case ConnectorMode.Local
                    Return Settings.cRM_LocalPath
            End Select
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' An empty path short-circuits to False without asking the file system.
    ''' </summary>
    ReadOnly Property LocalProjectExists As Boolean
        Get
            Dim bolExists As Boolean = False
            If Settings.cRM_LocalPath.Length > 0 Then
                bolExists = My.Computer.FileSystem.FileExists(Settings.cRM_LocalPath)
            End If
            Return bolExists
        End Get
    End Property

    ReadOnly Property NetworkProjectExists As Boolean
        Get
            Dim bolExists As Boolean = False
            ' Settings.NetworkAvailable must also be True; otherwise FileExists is never called on
            ' the network path and the result is False.
            If Settings.cRM_NetPath.Length > 0 And Settings.NetworkAvailable Then
                bolExists = My.Computer.FileSystem.FileExists(Settings.cRM_NetPath)
            End If
            Return bolExists
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Change the connector mode
    ''' </summary>
    ''' <param name="WorkMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetMode(WorkMode As ConnectorMode) As Boolean
        ' Returns True only when the connector ends up in the requested mode. InActive always
        ' succeeds. Local and Network succeed only when the license check gives LicenseOK and
        ' WatchDogs_Start returns True. Any other outcome reverts to InActive in the Finally
        ' block. After the switch, the mode is logged, saved, sent to Settings and the add-in
        ' module, and the user may be prompted about the options dialog.
        SetMode = False
        ' Set when a specific license message has already been shown, which suppresses the generic
        ' options prompt at the end.
        Dim bolHasError As Boolean = False
        Select Case WorkMode
            Case ConnectorMode.InActive
                ' A repeated request for InActive skips the teardown and only re-broadcasts the
                ' mode.
                If enumCurrentMode <> WorkMode Then
                    ' Deactivate connector
                    Try
                        Me.DeactivateConnector()
                    Catch ex As Exception
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                    ' Set mode
                    enumCurrentMode = WorkMode
                End If
                SetMode = True
            Case ConnectorMode.Local
                Try
                    With Settings
                        ' objDb and objConnection are replaced with new instances built from the
                        ' Local settings. CheckLicenses, WatchDogs_Start and DeactivateConnector
                        ' all work through these two fields.
                        objDb = New clsDb_SQL(.SQL_LocalServer, .SQL_LocalDb, .SQL_LocalAuthMode, .SQL_LocalUser, .SQL_LocalPW, 30, 0, True, 100)
                        objConnection = objDb.Get_Connection
                        If objConnection.Connect Then
                            ' Licensing is attempted only after CheckUNITables confirms the
                            ' expected tables exist in this database.
                            If CheckUNITables(objDb, False) Then
                                Select Case CheckLicenses()
                                    ' No message is shown and bolHasError stays False, so SetMode
                                    ' returns False and the generic options prompt appears later.
                                    Case LicCheckResult.NoConnection
                                        ' Keine Datenbankverbindung
                                    Case LicCheckResult.NoLicense
                                        ' Each license failure shows its own culture message and
                                        ' sets bolHasError, so the generic prompt at the end is
                                        ' not shown a second time.
                                        bolHasError = True
                                        ' Keine Lizenz
                                        MyMsgBox(GetCultureString("000464"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.InvalidLicense
                                        bolHasError = True
                                        ' Ungültige Lizenz
                                        MyMsgBox(GetCultureString("000465"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.UsersExceeded
                                        bolHasError = True
                                        ' Anzahl Clients überschritten
                                        MyMsgBox(GetCultureString("000466"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.DateExceeded
                                        bolHasError = True
                                        ' Datum abgelaufen
                                        MyMsgBox(GetCultureString("000467"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.LicenseOK
                                        ' The mode is assigned before WatchDogs_Start runs because
                                        ' WatchDogs_Start reads Me.LastCheckValue, which returns
                                        ' the per-mode setting only when enumCurrentMode is
                                        ' already Local or Network.
                                        enumCurrentMode = WorkMode
                                        SetMode = WatchDogs_Start()
                                End Select
                            Else
                                objLogger.Write("UNIRENT tables not found", Log.UNILOG_MSGLEVEL.Disaster, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        Else
                            objLogger.Write("Failed to open database", Log.UNILOG_MSGLEVEL.Disaster, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    End With
                Catch ex As Exception
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    ' Reached on every failure path, including exceptions and non-OK license
                    ' results. The mode is forced to InActive before the nested call, so that
                    ' call's InActive branch sees no change: it only logs, saves and broadcasts
                    ' InActive (and may show the prompt) before this outer call continues with the
                    ' same steps.
                    If SetMode = False Then
                        ' Revert to inActive mode...
                        Me.enumCurrentMode = ConnectorMode.InActive
                        Me.SetMode(Me.enumCurrentMode)
                    End If
                End Try
            Case ConnectorMode.Network
                Try
                    With Settings
                        ' Same sequence as the Local branch, but it builds the connection from the
                        ' SQL_Net* settings.
                        objDb = New clsDb_SQL(.SQL_NetServer, .SQL_NetDb, .SQL_NetAuthMode, .SQL_NetUser, .SQL_NetPW, 30, 0, True, 100)
                        objConnection = objDb.Get_Connection
                        If objConnection.Connect Then
                            If CheckUNITables(objDb, False) Then
                                Select Case CheckLicenses()
                                    Case LicCheckResult.NoConnection
                                        ' Keine Datenbankverbindung
                                    Case LicCheckResult.NoLicense
                                        bolHasError = True
                                        ' Keine Lizenz
                                        MyMsgBox(GetCultureString("000464"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.InvalidLicense
                                        bolHasError = True
                                        ' Ungültige Lizenz
                                        MyMsgBox(GetCultureString("000465"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.UsersExceeded
                                        bolHasError = True
                                        ' Anzahl Clients überschritten
                                        MyMsgBox(GetCultureString("000466"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.DateExceeded
                                        bolHasError = True
                                        ' Datum abgelaufen
                                        MyMsgBox(GetCultureString("000467"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                                    Case LicCheckResult.LicenseOK
                                        enumCurrentMode = WorkMode
                                        SetMode = WatchDogs_Start()
                                End Select
                            Else
                                objLogger.Write("UNIRENT tables not found", Log.UNILOG_MSGLEVEL.Disaster, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        Else
                            objLogger.Write("Failed to open database", Log.UNILOG_MSGLEVEL.Disaster, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    End With
                Catch ex As Exception
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If SetMode = False Then
                        ' Revert to inActive mode...
                        Me.enumCurrentMode = ConnectorMode.InActive
                        Me.SetMode(Me.enumCurrentMode)
                    End If
                End Try
            ' Any value outside the enum's three members is treated as a request for InActive.
            Case Else
                ' Revert to inActive mode...
                Me.enumCurrentMode = ConnectorMode.InActive
                Me.SetMode(Me.enumCurrentMode)
        End Select
        objLogger.Write("Connector mode changed to " & enumCurrentMode.ToString, Log.UNILOG_MSGLEVEL.Info, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        ' NoModeSaving is a flag defined outside this method; when it is set, the resulting mode
        ' is not written back as Settings.LastMode.
        If Not NoModeSaving Then
            Settings.LastMode = Me.enumCurrentMode
        End If
        ' Settings is told about the new mode first, and then the add-in module refreshes its
        ' display through Reflect_CurrentMode.
        Me.Settings.CurrentModeChanged(Me.enumCurrentMode)
        objOLAddinModule.Reflect_CurrentMode()
        ' The prompt appears when activation failed without a license message, or when
        ' Settings.ShowOptions is set. For example, a failed database connect gives SetMode False
        ' and bolHasError False, so culture text 000469 plus 000470 is shown. With ShowOptions
        ' set, Settings.ShowInfotext is shown instead, or 000468 when that text is blank.
        If (SetMode = False Or Settings.ShowOptions) And Not bolHasError Then
            Dim strMessage As String = String.Empty
            If Settings.ShowOptions Then
                strMessage = Settings.ShowInfotext
                If strMessage.Trim.Length = 0 Then
                    strMessage = GetCultureString("000468")
                End If
            Else
                strMessage = GetCultureString("000469")
            End If
            strMessage &= ControlChars.Lf & GetCultureString("000470")
            ' Yes opens the options dialog. No activates the add-in's ribbon tab, but only when
            ' the parsed Outlook major version is above 12.
            If MyMsgBox(strMessage, MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, My.Application.Info.ProductName) = DialogResult.Yes Then
                ' Show options dialog
                objOLAddinModule.ShowOptionsDialog()
            Else
                If Val(objOLAddinModule.OutlookApp.Version) > 12 Then
                    objOLAddinModule.AdxRibbonTab1.Activate()
                End If
            End If
        End If
    End Function

#Region "Private Methods"

    ''' <summary>
    ''' Tears down in a fixed order. The timer stops first so that no tick can rerun CheckLicenses
    ''' and write a new Access row after the delete. Then come the Access row, database tracing,
    ''' Outlook sinks and the event buffer, and finally the connection and objDb, which goes last
    ''' because the earlier delete uses it. Most steps have their own Try, so one failing step does
    ''' not stop the ones after it.
    ''' </summary>
    Private Sub DeactivateConnector()
        Try
            ' Stop license timer
            objLogger.Write("Stopping license checker...", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            With Me.objLicTimer
                .Stop()
            End With
            objLogger.Write("License checker stopped", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        ' Delete open License access entry of current user
        Dim strSQL As String = "DELETE" &
            ControlChars.NewLine & "  FROM [" & strTABLE_LIC & "]" &
            ControlChars.NewLine & " WHERE ([Product] = '" & My.Application.Info.ProductName & "')" &
            ControlChars.NewLine & "   AND ([EntryType] = 'Access')" &
            ControlChars.NewLine & "   AND ([Info] = " & objDb.GetSQLString(My.Computer.Name & "\" & App_User, 0) & ")"
        objDb.Execute_Command(strSQL, Nothing, 30)
        Try
            If Not objDb_cRM Is Nothing Then
                objLogger.Write("Terminating Db event tracing", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                ' Destroy Db object
                Try
                    ' StopTracing runs before Dispose. The empty Catch together with the Finally
                    ' clears the field even when either call throws.
                    objDb_cRM.StopTracing()
                    objDb_cRM.Dispose()
                Catch
                Finally
                    objDb_cRM = Nothing
                End Try
                objLogger.Write("Db event tracing terminated", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        Try
            If Not Me.colOLEventObjects Is Nothing Then
                objLogger.Write("Terminating Outlook event tracing", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                With Me.colOLEventObjects
                    ' Collection indexes start at 1, and the loop walks down from Count. Items are
                    ' clsEvents_Folders or clsEvents_Items objects, called late-bound through
                    ' Object, so IsConnected, DisconnectSubFolders and RemoveConnection are
                    ' resolved at run time. A failure on one item is logged, and the loop moves on
                    ' to the next.
                    For intI As Integer = .Count To 1 Step -1
                        objLogger.Write("Terminating Outlook event handler " & intI.ToString, Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Try
                            Dim objEvents As Object = .Item(intI)
                            If Not objEvents Is Nothing Then
                                If objEvents.IsConnected = True Then
                                    objLogger.Write("Disconnecting Outlook event handler " & intI.ToString, Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                    objEvents.DisconnectSubFolders()
                                    objLogger.Write("Removing connection from Outlook event handler " & intI.ToString, Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                    objEvents.RemoveConnection()
                                End If
                                objLogger.Write("Setting Outlook event handler " & intI.ToString & " to nothing", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                ' Clears only the local reference; the collection keeps its
                                ' entries until Clear runs below.
                                objEvents = Nothing
                            End If
                            objLogger.Write("Outlook event handler " & intI.ToString & " is nothing", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Catch ex As Exception
                            objLogger.Write(ex, "Failed when terminating Outlook event handler " & intI.ToString, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                    Next
                End With
                objLogger.Write("Clearing event collection...", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Me.colOLEventObjects.Clear()
                Me.colOLEventObjects = Nothing
                objLogger.Write("Outlook event tracing terminated", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        Try
            ' The event buffer created by WatchDogs_Start is stopped before it is disposed, then
            ' cleared. Afterwards CreateSyncEvents and SQL_ChangeEvent have no buffer until the
            ' next activation creates one.
            If Not objEventBuffer Is Nothing Then
                objLogger.Write("Terminating internal event buffer", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                With objEventBuffer
                    .StopProcessing()
                    .Dispose()
                End With
                objEventBuffer = Nothing
                objLogger.Write("Internal event buffer terminated", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        Try
            If Not Me.objConnection Is Nothing Then
                objLogger.Write("Disconnecting from Db", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                ' DisConnect is called only on an open connection, but Dispose is called either
                ' way.
                If Me.objConnection.IsConnected Then
                    Me.objConnection.DisConnect()
                End If
                Me.objConnection.Dispose()
                Me.objConnection = Nothing
                objLogger.Write("Disconnected from Db", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        Try
            If Not Me.objDb Is Nothing Then
                objLogger.Write("Destroying Db object", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                ' objDb is disposed last, after the connection it handed out through
                ' Get_Connection has been released.
                Me.objDb.Dispose()
                Me.objDb = Nothing
                objLogger.Write("Db object destroyed", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Initiate the dump creation procedures
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MailDeposition()
        ' Mail, appointment, task and contact requests all follow this pattern. In InActive mode
        ' the request is ignored, because no event buffer exists; otherwise the enum value is
        ' passed as its numeric string to become the class field of the queued record.
        If Me.enumCurrentMode <> ConnectorMode.InActive Then
            CreateSyncEvents(CInt(EventDataType.Mail).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Initiate the appointment synchronization procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sync_Appts()
        If Me.enumCurrentMode <> ConnectorMode.InActive Then
            CreateSyncEvents(CInt(EventDataType.Appointment).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Initiate the task synchronization procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sync_Tasks()
        If Me.enumCurrentMode <> ConnectorMode.InActive Then
            CreateSyncEvents(CInt(EventDataType.Task).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Initiate the contact synchronization procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Sync_Contacts()
        If Me.enumCurrentMode <> ConnectorMode.InActive Then
            CreateSyncEvents(CInt(EventDataType.Contact).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Create manual events in the event buffer
    ''' </summary>
    ''' <param name="ClassName">Type ID of the object (as Outlook class name)</param>
    ''' <remarks></remarks>
    Private Sub CreateSyncEvents(ClassName As String)
        ' ActiveExplorer may be unavailable, for example when Outlook has no explorer window. The
        ' empty Catch then leaves objExplorer as Nothing, and the method queues nothing.
        Dim objExplorer As Outlook.Explorer = Nothing
        Try
            objExplorer = objOLAddinModule.OutlookApp.ActiveExplorer
        Catch
        End Try
        If Not objExplorer Is Nothing Then
            If Not objExplorer.CurrentFolder Is Nothing Then
                ' Only items in a folder that IsFolderSynced accepts are queued; the selection in
                ' any other folder is ignored.
                If IsFolderSynced(objExplorer.CurrentFolder.EntryID, "") Then
                    Try
                        ' Selection is 1-based. Each record has the form
                        ' "0|class|UserRequest|folder EntryID|item EntryID|". The leading 0 tells
                        ' it apart from the "1|" records of SQL_ChangeEvent, and the empty last
                        ' field keeps the same six-field layout.
                        Dim lngL As Long = objExplorer.Selection.Count
                        For lngI As Long = 1 To lngL
                            objLogger.Write("Creating sync/dump event for selected item " & lngI.ToString, Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            ' Create synchronization event
                            objEventBuffer.SetEvent("0|" & ClassName & "|" & CInt(EventActionType.UserRequest).ToString & "|" & objExplorer.CurrentFolder.EntryID.ToString & "|" & objExplorer.Selection.Item(lngI).EntryID.ToString & "|")
                        Next
                    Catch ex As Exception
                        objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                End If
            End If
        End If
        ' The explorer is released on every path, whether or not any events were queued.
        DisposeObject(objExplorer)
    End Sub

    ''' <summary>
    ''' Returns True only when objEventBuffer.ProcessEvents returns True. A failure to connect any
    ''' single folder sink is logged and skipped, and does not make the method return False. objDb
    ''' must already be set by SetMode. The buffer and objDb_cRM are created before the Outlook
    ''' check, so they exist even when the namespace is missing.
    ''' </summary>
    Private Function WatchDogs_Start() As Boolean
        WatchDogs_Start = False
        Dim Watch As New KeyValuePair(Of String, String)
        Dim arrTables() As String = Nothing
        Dim arrFields() As String = Nothing
        Dim strTable As String = String.Empty
        Dim strField As String = String.Empty
        Dim objFolderType As Outlook.OlDefaultFolders = 0
        Dim intTable As Integer = 0
        Dim intField As Integer = 0
        Dim intI As Integer = 0
        Dim bolAdd As Boolean = False
        Try
            If objDb Is Nothing = False Then
                ' Create event buffer
                objEventBuffer = New clsEventBuffer With {.MaxRepeatCount = Settings.MaxEventRepeats}
                ' objDb_cRM wraps the same objDb, so change tracing runs over the database chosen
                ' for the current mode.
                objDb_cRM = New clsDb_UNI(objDb)
                If Not Me.objOL_NS Is Nothing Then
                    ' Determine Tables and fields of interest
                    For Each Watch In Settings.SQL_WatchTables
                        bolAdd = False
                        intI = Watch.Value.IndexOf("|")
                        If intI > 0 Then
                            strTable = Watch.Value.Substring(0, intI).Trim
                            strField = Watch.Value.Substring(intI + 1).Trim
                            ' The arrays start as Nothing, and Array.IndexOf throws on a Nothing
                            ' array, so the first entry allocates the array directly instead of
                            ' searching it.
                            If intTable = 0 Then
                                ReDim arrTables(0)
                                bolAdd = True
                            ElseIf Array.IndexOf(arrTables, strTable) < 0 Then
                                ReDim Preserve arrTables(intTable)
                                bolAdd = True
                            End If
                            If bolAdd Then
                                arrTables(intTable) = strTable
                                intTable += 1
                            End If
                            bolAdd = False
                            If intField = 0 Then
                                ReDim arrFields(0)
                                bolAdd = True
                            ElseIf Array.IndexOf(arrFields, strField) < 0 Then
                                ReDim Preserve arrFields(intField)
                                bolAdd = True
                            End If
                            If bolAdd Then
                                arrFields(intField) = strField
                                intField += 1
                            End If
                        End If
                    Next
                    ' Tracing starts only when at least one table and one field were found.
                    ' SQL_ChangeEvent receives change records, and SQL_LastCheckEvent receives
                    ' progress timestamps. Tracing starts from the current mode's LastCheckValue
                    ' and uses Settings.SQL_WatchInterval.
                    If intTable > 0 And intField > 0 Then
                        Me.objDb_cRM.TraceActivity(arrTables, arrFields, AddressOf SQL_ChangeEvent, AddressOf SQL_LastCheckEvent, Me.LastCheckValue, Settings.SQL_WatchInterval)
                    End If
                    ' Create OutlookEventObject collection
                    Me.colOLEventObjects = New Collection
                    ' Connect standard folder event sinks
                    For intI = 1 To 5
                        ' Inbox, Sent Mail, Contacts, Calendar and Tasks are connected in this
                        ' order. Each sink is keyed by the folder type's enum name, for example
                        ' "olFolderInbox". Collection.Add throws on a duplicate key; that error,
                        ' like a failed sink, is caught and logged for that folder alone.
                        Select Case intI
                            Case 1
                                objFolderType = Outlook.OlDefaultFolders.olFolderInbox
                            Case 2
                                objFolderType = Outlook.OlDefaultFolders.olFolderSentMail
                            Case 3
                                objFolderType = Outlook.OlDefaultFolders.olFolderContacts
                            Case 4
                                objFolderType = Outlook.OlDefaultFolders.olFolderCalendar
                            Case 5
                                objFolderType = Outlook.OlDefaultFolders.olFolderTasks
                        End Select
                        objLogger.Write("Requesting general event-object for foldertype '" & objFolderType.ToString & "...", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Try
                            Dim EventObj As clsEvents_Folders = GetNewFolderEventObject(objFolderType)
                            If EventObj Is Nothing = False Then
                                Me.colOLEventObjects.Add(EventObj, objFolderType.ToString)
                            Else
                                objLogger.Write("Requesting general event-object for foldertype '" & objFolderType.ToString & "' returned Nothing!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        Catch ex As Exception
                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                    Next
                    ' Connect selected watch dog folder to Outlook Items object
                    For Each Watch In Settings.OL_WatchFolders
                        objLogger.Write("Requesting items event-object for folder '" & Watch.Value & " (ID = " & Watch.Key & ")...", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Try
                            Dim EventObj As clsEvents_Items = GetNewFolderItemsEventObject(Watch.Key)
                            If EventObj Is Nothing = False Then
                                Me.colOLEventObjects.Add(EventObj, Watch.Key)
                            Else
                                objLogger.Write("Requesting items event-object for folder '" & Watch.Value & " (ID = " & Watch.Key & ")' returned Nothing!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        Catch ex As Exception
                            objLogger.Write(ex, "Failed to add event-tracer for folder '" & Watch.Value & "'.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                    Next
                    ' The license timer starts only once the buffer is processing, so periodic
                    ' license checks run only while the full watch setup is live.
                    WatchDogs_Start = objEventBuffer.ProcessEvents
                    If WatchDogs_Start Then
                        ' Start license timer
                        objLicTimer.Start()
                    End If
                Else
                    ' With no namespace, the method returns False while the buffer and objDb_cRM
                    ' are already created; the Finally block in SetMode then reverts to InActive.
                    objLogger.Write("Failed to get Outlook NameSpace object", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                objLogger.Write("Db object is Nothing!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Starts monitoring the folder with the specified ID
    ''' </summary>
    ''' <param name="Folder_ID"></param>
    ''' <remarks></remarks>
    Public Sub WatchDogs_Add(Folder_ID As String)
        ' colOLEventObjects exists only while a mode is active, which is why
        ' Settings_FolderWatchChanged calls this only outside InActive. Contains checks first, so
        ' the same EntryID is never added twice, and a sink that fails to connect is left out.
        With Me.colOLEventObjects
            If .Contains(Folder_ID) = False Then
                Dim EventObj As clsEvents_Items = GetNewFolderItemsEventObject(Folder_ID)
                If EventObj Is Nothing = False Then
                    .Add(EventObj, Folder_ID)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Stop monitoring the folder with the specified ID
    ''' </summary>
    ''' <param name="Folder_ID"></param>
    ''' <remarks></remarks>
    Public Sub WatchDogs_Remove(Folder_ID As String)
        ' RemoveConnection is called late-bound before the entry is dropped, so the sink stops
        ' receiving Outlook events before its last reference in the collection goes away.
        With Me.colOLEventObjects
            If .Contains(Folder_ID) Then
                .Item(Folder_ID).RemoveConnection()
                .Remove(Folder_ID)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Create a new Outlook event object for a default folder
    ''' </summary>
    ''' <param name="FolderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNewFolderEventObject(FolderType As Outlook.OlDefaultFolders) As clsEvents_Folders
        ' The return object is created first and replaced with Nothing on every failure: folder
        ' not found, ConnectTo returning False, or an exception. A non-Nothing result is therefore
        ' already connected. The folder is looked up through a fresh GetNamespace("MAPI") call
        ' rather than objOL_NS.
        GetNewFolderEventObject = New clsEvents_Folders(objOLAddinModule)
        Dim objFolder As Outlook.MAPIFolder = Nothing
        Try
            objLogger.Write("Getting folder object via MAPI for folder type " & FolderType.ToString, Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            objFolder = objOLAddinModule.OutlookApp.GetNamespace("MAPI").GetDefaultFolder(FolderType)
            If Not objFolder Is Nothing Then
                objLogger.Write("Connecting Event sink for folder type " & FolderType.ToString & " (" & objFolder.Name & ")", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                If GetNewFolderEventObject.ConnectTo(objFolder, True, True) Then
                    objLogger.Write("Event sink connected with folder " & objFolder.Name, Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Else
                    GetNewFolderEventObject = Nothing
                    objLogger.Write("Failed to connect event sink for folder type " & FolderType.ToString & "!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                GetNewFolderEventObject = Nothing
                objLogger.Write("Folder of type " & FolderType.ToString & " not found!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            GetNewFolderEventObject = Nothing
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        ' Reached on both the success and failure paths, after ConnectTo has already received the
        ' folder.
        DisposeObject(objFolder)
    End Function

    ''' <summary>
    ''' Create a new Outlook event object for a folder with the given ID
    ''' </summary>
    ''' <param name="Folder_ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNewFolderItemsEventObject(Folder_ID As String) As clsEvents_Items
        ' Same contract as GetNewFolderEventObject, but the folder is found by EntryID through
        ' GetFolderObject, and ConnectTo receives one flag instead of two.
        GetNewFolderItemsEventObject = New clsEvents_Items(objOLAddinModule)
        Try
            objLogger.Write("Getting folder object for ID " & Folder_ID & " by MAPI", Log.UNILOG_MSGLEVEL.ElseMsg, Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Dim objFolder As Outlook.MAPIFolder = GetFolderObject(Folder_ID)
            If Not objFolder Is Nothing Then
                objLogger.Write("Connecting event sink on folder with ID " & Folder_ID & " (" & objFolder.Name & ")", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                If GetNewFolderItemsEventObject.ConnectTo(objFolder, True) Then
                    objLogger.Write("Event sink of folder " & objFolder.Name & " connected", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Else
                    GetNewFolderItemsEventObject = Nothing
                    objLogger.Write("Failed to connect event sink on folder with ID " & Folder_ID & "!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                GetNewFolderItemsEventObject = Nothing
                objLogger.Write("Folder with ID " & Folder_ID & " not found!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            GetNewFolderItemsEventObject = Nothing
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Callback that objDb_cRM tracing invokes. DataTypeName is matched without regard to case:
    ''' "contact", "appointment" and "task" map to their classes, and any other name is still queued
    ''' as Unspecified. Only the five listed action types produce a record. The record is
    ''' "1|class|action|table|GUID|owner", the database counterpart of the "0|" records from
    ''' CreateSyncEvents.
    ''' </summary>
    Public Sub SQL_ChangeEvent(EventData As clsEventInfo)
        Dim EventAction As EventActionType
        Dim EventClass As EventDataType
        Dim bolSkip As Boolean = False
        Select Case EventData.DataTypeName.ToUpper
            Case "CONTACT"
                EventClass = EventDataType.Contact
            Case "APPOINTMENT"
                EventClass = EventDataType.Appointment
            Case "TASK"
                EventClass = EventDataType.Task
            Case Else
                EventClass = EventDataType.Unspecified
        End Select
        Select Case EventData.ActionType
            Case EventActionType.EntryDeleted,
                 EventActionType.EntryEdited,
                 EventActionType.EntryAdded,
                 EventActionType.DistributionDeleted,
                 EventActionType.AboDeleted
                EventAction = EventData.ActionType
            Case Else
                bolSkip = True
        End Select
        If bolSkip = False Then
            ' Create event record
            objEventBuffer.SetEvent("1|" & CInt(EventClass).ToString & "|" & CInt(EventAction).ToString & "|" & EventData.TableName & "|" & EventData.GUID.ToString & "|" & EventData.OwnerName)
        End If
    End Sub

    ''' <summary>
    ''' Writes through LastCheckValue, which stores the value per mode. A callback that arrives
    ''' while the connector is InActive is therefore discarded rather than overwriting either stored
    ''' value.
    ''' </summary>
    Public Sub SQL_LastCheckEvent(LastCheckTime As Double)
        LastCheckValue = LastCheckTime
    End Sub

    Private Sub Connect_Project()

    End Sub

    Private Sub DisConnect_Project()

    End Sub

    ''' <summary>
    ''' Forwards the Settings event so callers only need to listen on the connector.
    ''' </summary>
    Private Sub Settings_AllowedModesChanged() Handles Settings.AllowedModesChanged
        RaiseEvent AllowedModesChanged()
    End Sub

    Private Sub Settings_FolderWatchChanged(Folder_EntryID As String, Included As Boolean) Handles Settings.FolderWatchChanged
        ' In InActive mode there is no sink collection, so the change is ignored here.
        ' WatchDogs_Start reads the current Settings.OL_WatchFolders again on the next activation.
        If Not Me.enumCurrentMode = ConnectorMode.InActive Then
            If Included Then
                ' Add folder to watch list
                WatchDogs_Add(Folder_EntryID)
            Else
                ' Remove folder from watch list
                WatchDogs_Remove(Folder_EntryID)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs on every timer tick. Only NoConnection shows a message and shuts the connector down.
    ''' All other results, including missing, invalid or expired licenses, leave the current mode
    ''' running until the next tick.
    ''' </summary>
    Private Sub objLicTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles objLicTimer.Elapsed
        Dim bolFailed As Boolean = False
        ' Connector active?
        If Not Me.enumCurrentMode = ConnectorMode.InActive Then
            ' Yes - check license validity
            Select Case CheckLicenses()
                Case LicCheckResult.NoConnection
                    ' no connection to database
                    bolFailed = True
                    MyMsgBox(GetCultureString("000471"), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Case LicCheckResult.NoLicense
                    ' Keine Lizenz
                Case LicCheckResult.LicenseOK
                    ' Lizenz OK
                Case LicCheckResult.InvalidLicense
                    ' Ungültige Lizenz
                Case LicCheckResult.UsersExceeded
                    ' Anzahl Clients überschritten
                Case LicCheckResult.DateExceeded
                    ' Datum abgelaufen
            End Select
            ' Shut down connection if something is wrong
            If bolFailed Then
                ' The timer is stopped before SetMode(InActive), whose DeactivateConnector stops
                ' it again and deletes this client's Access row.
                objLicTimer.Stop()
                Me.SetMode(ConnectorMode.InActive)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The result starts at NoConnection and becomes NoLicense once the connection is open. It is
    ''' then refined by checking the stored licenses. Along the way the method purges stale Access
    ''' rows, reads License rows, the Access count and this client's own row in one query, and may
    ''' create a trial license. A valid license within the user limit causes this client's Access
    ''' row to be inserted or refreshed.
    ''' </summary>
    Private Function CheckLicenses() As LicCheckResult
        CheckLicenses = LicCheckResult.NoConnection
        Dim bolDisConnect As Boolean = False
        Dim objCmd As SqlClient.SqlCommand = Nothing
        Dim objReader As SqlClient.SqlDataReader = Nothing
        Dim intClients As Integer = 0
        Dim strMyUserUID As String = String.Empty
        Dim arrLicenses() As String = Nothing
        Dim intLicenses As Integer = 0
        ' A Static local keeps its value across calls on the same instance, so the expiry notice
        ' at the end appears at most once per connector object.
        Static bolFirstTime As Boolean = True
        Dim strMyUser As String = My.Computer.Name & "\" & App_User
        If Not Me.objConnection Is Nothing Then
            ' Take care for db connection
            If Me.objConnection.IsConnected = False Then
                ' bolDisConnect is True only when this call opened the connection itself, and in
                ' that case the method closes it again at the end.
                bolDisConnect = Me.objConnection.Connect
            End If
            If Me.objConnection.IsConnected Then
                CheckLicenses = LicCheckResult.NoLicense

                ' Get license entries and count of active clients
                objCmd = New SqlClient.SqlCommand
                objCmd.Connection = Me.objConnection.Connection
                ' A CommandTimeout of 0 means SqlCommand waits without any time limit.
                objCmd.CommandTimeout = 0
                objCmd.CommandType = CommandType.Text
                ' Delete old Access entries
                Try
                    With objCmd
                        .CommandText = "DELETE" &
                             ControlChars.NewLine & "  FROM [" & strTABLE_LIC & "]" &
                             ControlChars.NewLine & " WHERE ([Product] = '" & My.Application.Info.ProductName & "')" &
                             ControlChars.NewLine & "   AND ([EntryType] = 'Access')" &
                             ControlChars.NewLine & "   AND ([TimeStamp] < " & objDb.GetSQLDate(DateAdd(DateInterval.Second, -301, Now.ToUniversalTime), True) & ")"
                        .ExecuteNonQuery()
                    End With
                Catch
                    ' A failed purge only gives a warning; the license check continues with
                    ' whatever rows remain.
                    objLogger.Write("Failed to delete orphaned entries", Log.UNILOG_MSGLEVEL.Warning, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try

                ' Get all active license entries AND client count AND own user
                Try
                    With objCmd
                        ' One round trip gets three kinds of row, each tagged in the Source
                        ' column: each License row's Info, the count of Access rows as text
                        ' (tagged Users), and the SID of this client's own Access row (tagged
                        ' MyUser). UNION removes duplicate rows, so identical license strings come
                        ' back only once.
                        .CommandText = "SELECT 'License' AS [Source]" &
                                    ControlChars.NewLine & "     , [Info]" &
                                    ControlChars.NewLine & "  FROM [" & strTABLE_LIC & "] " &
                                    ControlChars.NewLine & " WHERE ([Product] = '" & My.Application.Info.ProductName & "')" &
                                    ControlChars.NewLine & "   AND ([EntryType] = 'License')" &
                                    ControlChars.NewLine & "UNION" &
                                    ControlChars.NewLine & "SELECT 'Users' As [Source]" &
                                    ControlChars.NewLine & "     , CAST(COUNT(*) AS varchar(50)) AS [Info] " &
                                    ControlChars.NewLine & "  FROM [" & strTABLE_LIC & "]" &
                                    ControlChars.NewLine & " WHERE ([Product] = '" & My.Application.Info.ProductName & "')" &
                                    ControlChars.NewLine & "   AND ([EntryType] = 'Access')" &
                                    ControlChars.NewLine & "UNION" &
                                    ControlChars.NewLine & "SELECT 'MyUser' As [Source]" &
                                    ControlChars.NewLine & "     , CAST([" & strLIC_SID & "] AS varchar(50)) AS [Info] " &
                                    ControlChars.NewLine & "  FROM [" & strTABLE_LIC & "]" &
                                    ControlChars.NewLine & " WHERE ([Product] = '" & My.Application.Info.ProductName & "')" &
                                    ControlChars.NewLine & "   AND ([EntryType] = 'Access')" &
                                    ControlChars.NewLine & "   AND ([Info] = @MyUser)"
                        ' SqlCommand.Prepare requires an explicit size for variable-length
                        ' parameters, which is why the NVarChar parameter declares 256. The same
                        ' parameter is reused by the UPDATE or INSERT further down.
                        .Parameters.Add("@MyUser", SqlDbType.NVarChar, 256).Value = strMyUser
                        .Prepare()
                        objReader = .ExecuteReader(CommandBehavior.SingleResult)
                    End With
                    If Not objReader Is Nothing Then
                        With objReader
                            If .HasRows Then
                                While .Read
                                    objLogger.Write("License data found: " & .Item(0).ToString & " / " & .Item(1).ToString, Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                    ' Each row is dispatched on its Source tag. For example, a
                                    ' Users row with Info "2" sets intClients to 2 via Val. An
                                    ' empty MyUser value keeps strMyUserUID empty, which later
                                    ' selects the INSERT path.
                                    Select Case IsNullOrNothing(.Item(0), "").ToString
                                        Case "License"
                                            ' ReDim Preserve grows the array by one for each
                                            ' License row while keeping the earlier entries.
                                            ReDim Preserve arrLicenses(intLicenses)
                                            arrLicenses(intLicenses) = IsNullOrNothing(.Item(1), "")
                                            intLicenses += 1
                                        Case "Users"
                                            intClients = Val(IsNullOrNothing(.Item(1), "0"))
                                        Case "MyUser"
                                            strMyUserUID = IsNullOrNothing(.Item(1), "").ToString
                                    End Select
                                End While
                            End If
                            .Close()
                        End With
                    Else
                        objLogger.Write("Failed to read current license state", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                    ' License found in db / file?
                    If intLicenses > 0 Then
                        ' check license key
                        Dim bolSuccess As Boolean = False
                        ' The first license string that builds a valid clsLicense wins and is
                        ' stored in objLic. When none is valid, objLic is built from "-1", so the
                        ' checks below still have an object whose IsValid decides the result.
                        For intI As Integer = arrLicenses.GetLowerBound(0) To arrLicenses.GetUpperBound(0)
                            Dim objLicense As New clsLicense(arrLicenses(intI))
                            If objLicense.IsValid Then
                                bolSuccess = True
                                objLic = New clsLicense(arrLicenses(intI))
                                Exit For
                            End If
                        Next
                        If bolSuccess = False Then
                            objLic = New clsLicense("-1")
                        End If
                    Else
                        objLogger.Write("License key not found", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        ' No license? Create a 30-days license for three
                        If objDb.GetSingleValue("SELECT COUNT(*) FROM [sys].[types] WHERE ([is_user_defined] = 1) AND ([name] = 'OLC')", 0) = 0 Then
                            ' The plain trial text is the application's major version, the user
                            ' limit 3 and the date thirty days ahead in dd.MM.yyyy form, joined by
                            ' "|". It is encrypted with Crypting_GetINIKey before it is stored as
                            ' a License row.
                            Dim strLic As String = My.Application.Info.Version.Major.ToString & "|3|" & Today.AddDays(30).ToString("dd.MM.yyyy")
                            Dim CryptLic As New clsCryptString
                            strLic = CryptLic.Encrypt_128Bit(strLic, Crypting_GetINIKey)
                            Dim strSQL As String = "INSERT INTO [dbo].[" & strTABLE_LIC & "]" &
                                ControlChars.NewLine & "        ([" & strLIC_SID & "]" &
                                ControlChars.NewLine & "        ,[Product]" &
                                ControlChars.NewLine & "        ,[EntryType]" &
                                ControlChars.NewLine & "        ,[Info]" &
                                ControlChars.NewLine & "        ,[TimeStamp])" &
                                ControlChars.NewLine & " VALUES (newid()" &
                                ControlChars.NewLine & "        ," & objDb.GetSQLValue(My.Application.Info.ProductName, strTABLE_LIC, "Product", False, "", False) &
                                ControlChars.NewLine & "        ,'License'" &
                                ControlChars.NewLine & "        ," & objDb.GetSQLValue(strLic, strTABLE_LIC, "Info", False, "", False) &
                                ControlChars.NewLine & "        ,getdate())"
                            If objDb.Execute_Command(strSQL, Nothing, 0) Then
                                ' objLic is built from the same encrypted string that was just
                                ' inserted, matching the form of License rows read from the table.
                                objLic = New clsLicense(strLic)
                                objLogger.Write("30-days license created for max. 3 concurrent users", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            Else
                                objLogger.Write("Failed to create a 30-days license", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        Else
                            objLic = New clsLicense("-1")
                        End If
                    End If
                    With objLic
                        If .IsValid Then
                            ' Now: Maintain user access entries and enforce max. user count
                            If intClients <= .ConcurrentUsers Then
                                ' Create or update CRM connector access entries
                                CheckLicenses = LicCheckResult.LicenseOK
                                With objCmd
                                    ' An existing row found by the MyUser query is updated with a
                                    ' fresh UTC timestamp, which keeps it past the next purge.
                                    ' Without such a row, a new Access row is inserted.
                                    If strMyUserUID.Length > 0 Then
                                        ' Access entry exists, but needs to be updated
                                        .CommandText = "UPDATE [" & strTABLE_LIC & "]" &
                                            ControlChars.NewLine & "   SET [TimeStamp] = " & objDb.GetSQLDate(Now.ToUniversalTime, True) &
                                            ControlChars.NewLine & "     , [Info] = @MyUser " &
                                            ControlChars.NewLine & "WHERE [" & strLIC_SID & "] = '" & strMyUserUID & "'"

                                    Else
                                        ' Access entry does not exist
                                        .CommandText = "INSERT INTO [" & strTABLE_LIC & "]" &
                                            ControlChars.NewLine & "       ([" & strLIC_SID & "]" &
                                            ControlChars.NewLine & "       ,[Product]" &
                                            ControlChars.NewLine & "       ,[EntryType]" &
                                            ControlChars.NewLine & "       ,[Info]" &
                                            ControlChars.NewLine & "       , [TimeStamp])" &
                                            ControlChars.NewLine & "VALUES (newid()" &
                                            ControlChars.NewLine & "       ,'" & My.Application.Info.ProductName & "'" &
                                            ControlChars.NewLine & "       ,'Access'" &
                                            ControlChars.NewLine & "       ,@MyUser" &
                                            ControlChars.NewLine & "       ," & objDb.GetSQLDate(Now.ToUniversalTime, True) & ")"
                                    End If
                                    ' Both command texts use the @MyUser parameter added for the
                                    ' SELECT, which is still attached to the command.
                                    .ExecuteNonQuery()
                                End With
                                objLogger.Write("User access entry refreshed", Log.UNILOG_MSGLEVEL.ElseMsg, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            Else
                                CheckLicenses = LicCheckResult.UsersExceeded
                                objLogger.Write("License count exceeded!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                            ' Mark database as licensed (no further trial licenses)
                            If .ValidUntil Is Nothing = False Then
                                If .ValidUntil.Value.Year < 2100 Then
                                    objDb.Execute_Command("IF (SELECT COUNT(*) FROM [sys].[types] WHERE ([is_user_defined] = 1) AND ([name] = 'OLC')) = 0 CREATE TYPE [OLC] FROM varchar(1) NOT NULL", Nothing, 0)
                                End If
                            End If
                        ' A license that is not valid is reported as DateExceeded when IsExceeded
                        ' is set, and otherwise as InvalidLicense.
                        ElseIf .IsExceeded Then
                            ' Datum abgelaufen
                            CheckLicenses = LicCheckResult.DateExceeded
                            objLogger.Write("License date exceeded!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                        Else
                            ' License invalid
                            CheckLicenses = LicCheckResult.InvalidLicense
                            objLogger.Write("License is invalid for current version", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    End With
                Catch ex As SqlException
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
                Try
                    ' The reader was already closed after the read loop; here only the reference
                    ' is dropped.
                    If Not objReader Is Nothing Then objReader = Nothing
                Catch
                End Try
                Try
                    objCmd.Dispose()
                    objCmd = Nothing
                Catch
                End Try
                If bolDisConnect Then
                    Me.objConnection.DisConnect()
                End If
            Else
                objLogger.Write("Db-Connection failed!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Else
            objLogger.Write("Db-Connection object is nothing!", Log.UNILOG_MSGLEVEL.Disaster, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If
        ' Check if valid until is ending in 10 days or less and inform user
        If bolFirstTime Then
            If objLic Is Nothing = False Then
                ' The flag is cleared only once a license object exists, so calls that had no
                ' license keep the notice pending for a later call.
                bolFirstTime = False
                With objLic
                    If Not .ValidUntil Is Nothing AndAlso .IsValid Then
                        Dim intTilLicEnd As Integer = DateDiff("d", Date.Today, .ValidUntil.Value)
                        If intTilLicEnd < 0 Then
                            intTilLicEnd = intTilLicEnd * -1
                        End If
                        If intTilLicEnd <= 10 Then
                            Dim strRemaining As String = String.Empty
                            Select Case intTilLicEnd
                                Case 0
                                    strRemaining = GetCultureString("000474")
                                Case 1
                                    strRemaining = GetCultureString("000475")
                                Case Else
                                    strRemaining = GetCultureString("000476").Replace("@days", intTilLicEnd.ToString)
                            End Select
                            Dim strMessage As String = GetCultureString("000472").Replace("@remaining", strRemaining)
                            MyMsgBox(strMessage, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, GetCultureString("000473"))
                        End If
                    End If
                End With
            End If
        End If
    End Function

    ''' <summary>
    ''' Returned only by CheckLicenses. SetMode shows a message for each failure except
    ''' NoConnection, while the timer handler acts only on NoConnection.
    ''' </summary>
    Private Enum LicCheckResult
        NoConnection = 0
        NoLicense = 1
        LicenseOK = 2
        InvalidLicense = 3
        UsersExceeded = 4
        DateExceeded = 5
    End Enum

#End Region

#Region "Types"

    ''' <summary>
    ''' InActive is 0, so it is also the default value of an unassigned ConnectorMode. Network and
    ''' Local choose which group of settings the Current_* properties and SetMode use.
    ''' </summary>
    Public Enum ConnectorMode As Integer
        InActive = 0
        Network = 1
        Local = 2
    End Enum

    Public Enum ConnectorModes As Integer
        Both = 0
        NetworkOnly = 1
        LocalOnly = 2
    End Enum

#End Region

End Class
