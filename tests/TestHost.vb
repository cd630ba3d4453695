Imports System.Threading
Imports AddinExpress.MSO

''' <summary>
''' The program's start as the host example does it (stubs/Host): an Outlook stand-in on a store
''' file, the add-in module created by its ProgId and connected. Tests reach the add-in's jobs
''' through it, as a user does.
''' </summary>
Friend Module TestHost

    ''' <summary>The SQL Server stand-in that build.sh starts.</summary>
    Public ReadOnly SqlServer As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT"), "14330")
    Public Const SqlUser As String = "sa"
    Public Const SqlPassword As String = "Standin1"

    Public Function NewStorePath() As String
        Return Path.Combine(Path.GetTempPath(), "store_" & Guid.NewGuid.ToString("N") & ".xml")
    End Function

    ''' <summary>Opens the store, creates AddinModule by its ProgId and connects it.</summary>
    Public Function StartAddin(Optional StorePath As String = Nothing) As AddinModule
        ' each Outlook start is a new process: the add-in's shutdown disposed the logger of the last one
        If objLogger Is Nothing Then objLogger = New UNI_Logger.Log
        Dim app As New Outlook.Application(If(StorePath, NewStorePath()))
        Dim addin As ADXAddinModule = Host.Program.CreateAddin(GetType(AddinModule).Assembly.Location, Host.Program.AddinProgId)
        addin.ConnectTo(app)
        app.ActiveExplorer().Display()
        Application.DoEvents()
        Return DirectCast(addin, AddinModule)
    End Function

    ''' <summary>Closes the explorer as the user does: Outlook quits, the add-in shuts down.</summary>
    Public Sub CloseOutlook(Addin As AddinModule)
        Addin.OutlookApp.ActiveExplorer().Window.Close()
        Application.DoEvents()
    End Sub

    ''' <summary>Points the network mode at a database of the SQL Server stand-in, as the options dialog does.</summary>
    Public Sub UseNetworkDb(Database As String)
        With objConnector.Settings
            .SQL_NetServer = SqlServer
            .SQL_NetDb = Database
            .SQL_NetAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
            .SQL_NetUser = SqlUser
            .SQL_NetPW = SqlPassword
        End With
    End Sub

    ''' <summary>The controls below Root (a window) that fit.</summary>
    Public Function FindControls(Of T As Control)(Root As Control, Optional Fits As Func(Of T, Boolean) = Nothing) As List(Of T)
        Dim lst As New List(Of T)
        For Each ctl As Control In Root.Controls
            If TypeOf ctl Is T AndAlso (Fits Is Nothing OrElse Fits(DirectCast(ctl, T))) Then lst.Add(DirectCast(ctl, T))
            lst.AddRange(FindControls(Of T)(ctl, Fits))
        Next
        Return lst
    End Function

    ''' <summary>A user's mouse click on Target, at At in it (else its middle), on the window's thread: the window shows
    ''' Target at that point (within the bounds of the window and of every parent, no other control over it, also on
    ''' the screen) and lets it take the click (enabled); then Click (else the button's click).</summary>
    Public Sub UserClick(Target As Control, Optional At As Drawing.Point? = Nothing, Optional Click As Action = Nothing)
        Dim wnd As Control = Target.TopLevelControl
        Dim bolOwnThread As Boolean = Not wnd.InvokeRequired
        wnd.Invoke(New MethodInvoker(Sub()
                                         Dim pt As Drawing.Point = Target.PointToScreen(If(At, New Drawing.Point(Target.Width \ 2, Target.Height \ 2)))
                                         Assert.True(wnd.ClientRectangle.Contains(wnd.PointToClient(pt)), Target.Name & " lies outside its window")
                                         Dim hit As Control = wnd
                                         Do While hit IsNot Target AndAlso hit IsNot Nothing
                                             hit = hit.GetChildAtPoint(hit.PointToClient(pt), GetChildAtPointSkip.Invisible)
                                         Loop
                                         Assert.True(hit Is Target, Target.Name & " is not shown at its place")
                                         hit = ShownAt(pt)
                                         Do While hit IsNot Target AndAlso hit IsNot Nothing
                                             hit = hit.Parent
                                         Loop
                                         Assert.True(hit Is Target, Target.Name & " lies under another control's window")
                                         Assert.True(Target.Enabled, Target.Name & " takes no clicks")
                                         If Click IsNot Nothing Then Click() Else DirectCast(Target, IButtonControl).PerformClick()
                                     End Sub))
        If bolOwnThread Then Application.DoEvents()
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11" (Name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11" (Display As IntPtr) As Integer
    Private Declare Function XDefaultRootWindow Lib "libX11" (Display As IntPtr) As IntPtr
    Private Declare Function XTranslateCoordinates Lib "libX11" (Display As IntPtr, Src As IntPtr, Dest As IntPtr, X As Integer, Y As Integer, ByRef DestX As Integer, ByRef DestY As Integer, ByRef Child As IntPtr) As Boolean

    ''' <summary>The control whose window the X server shows at a point of the screen (under Mono each control has
    ''' a window of its own, stacked as Mono made them).</summary>
    Private Function ShownAt(Pt As Drawing.Point) As Control
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim root As IntPtr = XDefaultRootWindow(display), wnd As IntPtr = root, child As IntPtr, x, y As Integer
        Do While XTranslateCoordinates(display, root, wnd, Pt.X, Pt.Y, x, y, child) AndAlso child <> IntPtr.Zero
            wnd = child
        Loop
        XCloseDisplay(display)
        Return Control.FromChildHandle(wnd)
    End Function

    ''' <summary>A user's click on the ribbon button with this caption in the window.</summary>
    Public Sub ClickButton(Window As Form, Caption As String)
        FindControls(Of Button)(Window, Function(b) b.Text = Caption).Single.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>A user's pick of the work mode in the ribbon's drop-down: its caption, as the ribbon shows it
    ''' (000046 inactive, 000045 network, 000044 local).</summary>
    Public Sub PickMode(Addin As AddinModule, Mode As clsConnector.ConnectorMode)
        Dim strCaption As String = GetCultureString({"000046", "000045", "000044"}(Mode))
        Dim cbo As ComboBox = FindControls(Of ComboBox)(Addin.OutlookApp.ActiveExplorer().Window).First
        cbo.SelectedIndex = cbo.Items.IndexOf(strCaption)
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(cbo, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Starts the add-in on a database of the SQL Server stand-in in network mode, as a new user
    ''' does: settings, mode picked in the ribbon, the program's questions answered Yes (it creates its
    ''' tables and writes its own trial licence).</summary>
    Public Function StartActive(Database As String, Optional StorePath As String = Nothing) As AddinModule
        Dim addin As AddinModule = StartAddin(StorePath)
        UseNetworkDb(Database)
        Using New DialogAnswerer(DialogResult.Yes)
            PickMode(addin, clsConnector.ConnectorMode.Network)
        End Using
        Return addin
    End Function

    ''' <summary>Runs the UI thread's messages until Done is true or the time is up.</summary>
    Public Function WaitFor(Done As Func(Of Boolean), Optional Seconds As Integer = 20) As Boolean
        Dim dtEnd As Date = Now.AddSeconds(Seconds)
        Do Until Done()
            If Now > dtEnd Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

End Module

''' <summary>
''' Answers the add-in's modal dialogs (on any thread) the way a user would, and keeps what they said.
''' </summary>
Friend Class DialogAnswerer
    Implements IDisposable

    Private ReadOnly fnAnswer As Func(Of Form, DialogResult)
    Private ReadOnly objTimer As System.Threading.Timer
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(Answer As Func(Of Form, DialogResult))
        fnAnswer = Answer
        objTimer = New System.Threading.Timer(AddressOf Tick, Nothing, 200, 200)
    End Sub

    Public Sub New(Answer As DialogResult)
        Me.New(Function(frm) Answer)
    End Sub

    Private Sub Tick(state As Object)
        Dim aryForms As Form()
        Try
            aryForms = Application.OpenForms.Cast(Of Form).ToArray
        Catch
            Return ' the list changed meanwhile: next tick
        End Try
        For Each frm As Form In aryForms
            Try
                If Not frm.Modal OrElse frm.Tag Is Me Then Continue For
                frm.Tag = Me
                Dim strText As String = If(TypeOf frm Is frmMsgBox, DirectCast(frm, frmMsgBox).Label1.Text, frm.Text)
                SyncLock Messages
                    Messages.Add(strText)
                End SyncLock
                Dim result As DialogResult = fnAnswer(frm)
                frm.BeginInvoke(New MethodInvoker(Sub() frm.DialogResult = result))
            Catch
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objTimer.Dispose()
    End Sub
End Class
