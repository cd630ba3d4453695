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
        Dim app As New Outlook.Application(If(StorePath, NewStorePath()))
        Dim addin As ADXAddinModule = Host.Program.CreateAddin(GetType(AddinModule).Assembly.Location, Host.Program.AddinProgId)
        addin.ConnectTo(app)
        app.ActiveExplorer().Display()
        Application.DoEvents()
        Return DirectCast(addin, AddinModule)
    End Function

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
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray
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
