' Stand-in for Microsoft SQL Server: a TDS 7.2 endpoint on 127.0.0.1 that Mono's System.Data.SqlClient
' talks to (SQL logins only), reporting itself as SQL Server 9.00 so that SqlConnection.GetSchema sends its
' INFORMATION_SCHEMA texts. Each T-SQL statement the connector sends is rewritten for PostgreSQL and run
' there through Npgsql; the catalogue (sysobjects with triggers, sys.types, syslanguages, sysdatabases,
' sys.databases, sys.database_principals, INFORMATION_SCHEMA) is answered from the stand-in's own record.
' CREATE/DROP TRIGGER and CREATE TYPE are recorded, not run. A database is created the first time a
' client names it; every database but master gets the cRM tables of crm-schema.sql.
'
' How to run (from stubs/SqlServer):
'   ./start-postgres.sh                                   throwaway PostgreSQL 15 on 127.0.0.1:54329
'   dotnet build && mono bin/Debug/net48/SqlServer.exe    listens on 127.0.0.1,14330
' Settings come from SqlServer.settings beside the exe (key=value lines), then from environment variables
' SQLSTANDIN_<KEY>, then from command-line arguments key=value:
'   Port (14330); User and Password, the one SQL login accepted (sa / Standin1; an empty User accepts
'   any login); Language, what @@LANGUAGE and syslanguages report and so the order of date literals
'   (us_english: m.d.y, Deutsch or British: d.m.y); PgHost, PgPort, PgUser, PgPassword (the cluster of
'   start-postgres.sh: 127.0.0.1, 54329, standin, standin); Log (1 prints each batch and its PostgreSQL).
' Point the connector at it with server 127.0.0.1,14330, any database name (it is created with the cRM
' tables when first named), SQL login sa / Standin1.

Namespace SqlServerStandIn

    Public Class Settings
        Private Shared ReadOnly Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Port", "14330"}, {"User", "sa"}, {"Password", "Standin1"}, {"Language", "us_english"},
            {"PgHost", "127.0.0.1"}, {"PgPort", "54329"}, {"PgUser", "standin"}, {"PgPassword", "standin"}, {"Log", "0"}}

        Public Shared Function Item(key As String) As String
            Dim v As String = Nothing
            Return If(Values.TryGetValue(key, v), v, "")
        End Function

        Public Shared Sub Load(args As String())
            Dim lines As New List(Of String)
            Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.settings")
            If IO.File.Exists(file) Then lines.AddRange(IO.File.ReadAllLines(file))
            For Each k In Values.Keys.ToList()
                Dim env = Environment.GetEnvironmentVariable("SQLSTANDIN_" & k.ToUpperInvariant())
                If env IsNot Nothing Then lines.Add(k & "=" & env)
            Next
            lines.AddRange(args)
            For Each line In lines
                Dim l = line.Trim().TrimStart("-"c)
                Dim eq = l.IndexOf("="c)
                If l.StartsWith("#") OrElse eq <= 0 Then Continue For
                Values(l.Substring(0, eq).Trim()) = l.Substring(eq + 1).Trim()
            Next
        End Sub
    End Class

    Public Module Program
        Public Sub Main(args As String())
            Settings.Load(args)
            Dim port = CInt(Settings.Item("Port"))
            Try
                Catalog.EnsureDatabase("master")
            Catch ex As Exception
                Console.Error.WriteLine("PostgreSQL at " & Settings.Item("PgHost") & ":" & Settings.Item("PgPort") & " cannot be used: " & ex.Message)
                Environment.Exit(1)
            End Try
            Dim listener As New TcpListener(IPAddress.Loopback, port)
            listener.Start()
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port & " (PostgreSQL " &
                              Settings.Item("PgHost") & ":" & Settings.Item("PgPort") & ")")
            Do
                Dim client = listener.AcceptTcpClient()
                client.NoDelay = True
                Dim t As New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}
                t.Start()
            Loop
        End Sub
    End Module

End Namespace
