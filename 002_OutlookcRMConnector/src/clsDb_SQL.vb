Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Text.RegularExpressions

''' <summary>
''' Wraps the settings for one SQL Server database. Each query method opens its own
''' clsSQL_Connection through Get_Connection, does its work, then disconnects and disposes it, so an
''' instance never holds an open connection between calls. Failures are not thrown to the caller.
''' They are written to objLogger and copied into LastError, and the method returns Nothing, False,
''' an empty string or the supplied default. Column metadata is cached per table in SchemaInfos and
''' drives the GetSQL* literal builders. Table watchdogs run on background threads that are tracked
''' in two keyed collections.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class clsDb_SQL

    Implements IDisposable


#Region " Properties "

    ''' <summary>
    ''' Only failing paths assign this. Successful calls leave it unchanged, so it can still hold a
    ''' message from an earlier call, and callers should compare return values before reading it.
    ''' </summary>
    Public LastError As String          ' Letzter aufgetretener Fehler
    ''' <summary>
    ''' Both constructors create it, named after the database. Relation_Add and Relation_Remove work
    ''' only on its in-memory Tables and Relations, and Dispose disposes it and sets it to Nothing.
    ''' </summary>
    Public Database As DataSet          ' Datenbank-Klasse
    ''' <summary>
    ''' WatchTable increments it before building each key, giving "WatchDog_1", "WatchDog_2" and so
    ''' on. Nothing decrements it, so a key freed by StopWatching is not handed out again by this
    ''' instance.
    ''' </summary>
    Public WatchDogCount As Integer = 0 ' Index für Watchdogs
    ''' <summary>
    ''' GetDbLocalization fills this and strDbDateFormat from master..syslanguages. GetSQLDate
    ''' refreshes both on every call before choosing the date part order.
    ''' </summary>
    Public strDbLanguage As String = String.Empty   ' Die in der Datenbank eingestellte Sprache
    Public strDbDateFormat As String = String.Empty ' Das in der Datenbank eingestellte Datumsformat
    ''' <summary>
    ''' TableWatchDogs and TableWatchDogThreads are VB Collections filled in the same order under
    ''' the same key. A key or a 1-based index therefore addresses the matching watchdog and thread
    ''' in both, and StopWatching removes from both together to keep them aligned.
    ''' </summary>
    Private TableWatchDogs As New Collection        ' Liste der Tabellen Watchdogs
    Private TableWatchDogThreads As New Collection  ' Liste der Tabellen Watchdog-Threads
    ''' <summary>
    ''' Maps table name to a dictionary of column name to clsFieldInfo, and is filled by
    ''' ListFields_Dic. Both levels use the default case-sensitive string comparer. "Contacts" and
    ''' "CONTACTS" become separate entries even though the column filter matches table names
    ''' case-insensitively, and column lookups must use the spelling that GetSchema reports.
    ''' </summary>
    Private SchemaInfos As New Dictionary(Of String, Dictionary(Of String, clsFieldInfo))

    Protected disposed As Boolean = False

    ''' <summary>
    ''' ListFields tests the members as bit flags with And. Passing 3 (WithDataType Or WithSize)
    ''' therefore yields "Field|Type|Size", and NoInfo yields bare column names.
    ''' </summary>
    Public Enum SQL_FieldInfo
        NoInfo = 0          ' Kein Info-Level, lediglich Namen bereitstellen
        WithDataType = 1    ' Feldnamen mit Type abtrennen "Field|Type"
        WithSize = 2        ' Feldnamen mit Größe abtrennen "Field|Size"
    End Enum

    Public Enum SQL_AUTHORIZATIONTYPE As Integer
        Integrated = 0
        SQLAccount = 1
    End Enum

#End Region

#Region " Private Klassen-Member "

    ''' <summary>
    ''' Set to True only at the end of a constructor that got through its Try block, and set back to
    ''' False by Dispose. Every method that touches the database checks it first and silently
    ''' returns its default when it is False.
    ''' </summary>
    Private bolInitialized As Boolean = False   ' Kennzeichen, ob die Db-Connection initialisiert wurde
    Private bolUsePooling As Boolean = True     ' Verbindungs-Pooling aktiv/nicht aktiv
    Private strServerName As String = String.Empty  ' Name des zu verwendenden SQL-Servers
    Private strDbName As String = String.Empty      ' Name der zu verwendenden Datenbank auf dem SQL-Server
    ''' <summary>
    ''' This connection string is handed unchanged to every clsSQL_Connection and every
    ''' TableWatchDog. The first constructor assembles it, and the second stores the caller's string
    ''' as given.
    ''' </summary>
    Private strConnection As String = String.Empty ' DB-Verbindung
    ''' <summary>
    ''' Copied into CommandTimeout of every SqlCommand here and passed to each watchdog. In ADO.NET,
    ''' 0 means a command waits without a time limit.
    ''' </summary>
    Private intCommandTimeOut As Integer = 0
    Private enumAuthorizationType As SQL_AUTHORIZATIONTYPE
    ''' <summary>
    ''' Both this and strPassword are filled only for SQL-account logins. With integrated security
    ''' they stay empty, so the UserName and Password properties return "".
    ''' </summary>
    Private strUserName As String = String.Empty
    Private strPassword As String = String.Empty

#End Region

#Region " Klassen-Konstrukt "

    ''' <summary>
    ''' Builds the connection string from its parts. Example: ServerName "SRV1", DbName "CRM" and
    ''' all defaults give "Persist Security Info=False;Integrated
    ''' Security=SSPI;database=CRM;server=SRV1;Connect Timeout=30;Pooling=true;Max Pool Size=100". A
    ''' user name and password replace the SSPI part only when SQLAccount is requested and UserName
    ''' is non-empty. Otherwise SSPI is used, while enumAuthorizationType keeps the requested value.
    ''' </summary>
    Public Sub New(ServerName As String,
                   DbName As String,
                   Optional AuthorizationType As SQL_AUTHORIZATIONTYPE = SQL_AUTHORIZATIONTYPE.Integrated,
                   Optional UserName As String = "",
                   Optional Password As String = "",
                   Optional ConnectionTimeOut As Integer = 30,
                   Optional CommandTimeOut As Integer = 0,
                   Optional UsePooling As Boolean = True,
                   Optional MaxPoolSize As Integer = 100)
        ' Both names are required. If either is empty, nothing is set, bolInitialized stays False
        ' and LastError stays untouched, so the object answers every query with defaults. Because
        ' this test sits outside the Try, a Nothing argument raises a NullReferenceException to
        ' the caller.
        If ServerName.Length > 0 And DbName.Length > 0 Then
            ' Everything inside this Try is string building and DataSet creation. Any exception
            ' skips setting bolInitialized and leaves the instance unusable but still constructed.
            Try
                '   Variblen/Eigenschaften belegen
                intCommandTimeOut = CommandTimeOut
                '   Verbindungszeichenfolge zusammenbauen
                If AuthorizationType = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount And UserName.Length > 0 Then
                    '   SQL-Account-Authorisierung
                    If DbName.Length > 0 Then
                        '   Datenbank und Server benannt
                        strConnection = "Persist Security Info=False;User Id=" & UserName & ";Password=" & Password & _
                                        ";database=" & DbName & ";server=" & ServerName & _
                                        ";Connect Timeout=" & ConnectionTimeOut.ToString
                    Else
                        '   Nur Server benannt
                        strConnection = "Persist Security Info=False;User Id=" & UserName & ";Password=" & Password & _
                                        ";server=" & ServerName & _
                                        ";Connect Timeout=" & ConnectionTimeOut.ToString
                    End If
                Else
                    '   Integrated Security
                    If DbName.Length > 0 Then
                        '   Datenbank und Server benannt
                        strConnection = "Persist Security Info=False;Integrated Security=SSPI;" & _
                                        "database=" & DbName & ";server=" & ServerName & _
                                        ";Connect Timeout=" & ConnectionTimeOut.ToString
                    Else
                        '   Nur Server benannt
                        strConnection = "Persist Security Info=False;Integrated Security=SSPI;" & _
                                        "server=" & ServerName & _
                                        ";Connect Timeout=" & ConnectionTimeOut.ToString
                    End If
                End If

                '   Pooling berücksichtigen
                If UsePooling = True Then
                    bolUsePooling = True

                    ' Example: with MaxPoolSize 20, ";Pooling=true;Max Pool Size=20" is appended.
                    ' Pooling keys off the exact connection string, so instances built with
                    ' identical arguments share a pool.
                    strConnection = strConnection & ";Pooling=true" & _
                                    ";Max Pool Size=" & MaxPoolSize.ToString

                    ' SqlConnection.ClearAllPools empties every SqlClient connection pool in the
                    ' process, not only the pool for this string. Constructing an instance with
                    ' pooling therefore drops idle pooled connections that other code had opened.
                    SqlConnection.ClearAllPools()
                Else
                    bolUsePooling = False

                    ' Without pooling, each Connect in the methods below opens a new physical
                    ' connection, and each DisConnect closes it.
                    strConnection = strConnection & ";Pooling=false"
                End If


                '   Db-Objekt bereitstellen
                Database = New DataSet(DbName)
                ' These parts back the ServerName, DatabaseName, UserName, Password and
                ' AuthorizationType properties. The password is kept only for SQL-account logins.
                strServerName = ServerName
                strDbName = DbName
                enumAuthorizationType = AuthorizationType
                If enumAuthorizationType = SQL_AUTHORIZATIONTYPE.SQLAccount Then
                    strUserName = UserName
                    strPassword = Password
                End If

                '   Verbindung initialisiert
                bolInitialized = True

            Catch ex As SqlException
                LastError = "clsDb_SQL.New, SQL-Fehler: " & ex.Message
                ' The exception goes to the shared logger, tagged with the managed thread id, as
                ' in every catch block of this class.
                objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            Catch ex As Exception
                LastError = "clsDb_SQL.New, Fehler: " & ex.Message
                objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Takes a ready connection string and parses it to fill the server, database and credential
    ''' fields. The parse runs on a lower-cased copy, so the extracted parts are lower-case while
    ''' strConnection keeps the original case. Example:
    ''' "Provider=SQLOLEDB.1;Server=SRV1;Database=CRM;User Id=sa;Password=Xy" gives server "srv1",
    ''' database "crm", user "sa", password "xy" and SQLAccount.
    ''' </summary>
    Public Sub New(ConnectionString As String, Optional CommandTimeOut As Integer = 0)
        '   Variblen/Eigenschaften belegen
        strConnection = ConnectionString
        intCommandTimeOut = CommandTimeOut
        ' An empty string leaves the object uninitialised without a message. A Nothing string
        ' raises here, before the Try.
        If strConnection.Length > 0 Then
            Try
                '   DB-Variablen zerlegen
                Dim strTmp1() As String = Split(strConnection.ToLower, ";")
                ' SQLAccount is the starting assumption. Only a segment reading exactly
                ' "integrated security=sspi" switches to Integrated, so "Integrated Security=true"
                ' does not match here and is handled only by the empty-user fallback below.
                enumAuthorizationType = SQL_AUTHORIZATIONTYPE.SQLAccount
                For i As Integer = 0 To strTmp1.Length - 1
                    '   Prüfung, ob es sich um einen MS SQL-Server handelt
                    If strTmp1(i).StartsWith("provider=", StringComparison.OrdinalIgnoreCase) Then
                        ' Any provider other than "sqloledb.1" is reported in LastError and in the
                        ' log. Parsing continues and bolInitialized still becomes True, so the
                        ' caller must check LastError to notice.
                        If strTmp1(i).Substring(9).Trim <> "sqloledb.1" Then
                            LastError = "clsDb_SQL.New, Connection-Fehler: Die aktuelle Datenbank-Verbindung ist nicht für MS SQL-Server definiert und wird daher nicht unterstützt!"
                            objLogger.Write("Die aktuelle Datenbank-Verbindung ist nicht für MS SQL-Server definiert und wird daher nicht unterstützt!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    End If
                    ' Each Substring offset equals the length of its prefix: "server=" 7,
                    ' "database=" 9, "user id=" 8, "password=" 9. StartsWith runs on the untrimmed
                    ' segment, so "; Server=x" with a leading space is not recognised. Synonyms
                    ' such as "Data Source=" or "Initial Catalog=" are not recognised either and
                    ' leave the names empty.
                    If strTmp1(i).StartsWith("server=", StringComparison.OrdinalIgnoreCase) Then
                        strServerName = strTmp1(i).Substring(7).Trim
                    End If
                    If strTmp1(i).StartsWith("database=", StringComparison.OrdinalIgnoreCase) Then
                        strDbName = strTmp1(i).Substring(9).Trim
                    End If
                    If strTmp1(i).Trim.ToLower = "integrated security=sspi" Then
                        enumAuthorizationType = SQL_AUTHORIZATIONTYPE.Integrated
                    End If
                    If strTmp1(i).StartsWith("user id=", StringComparison.OrdinalIgnoreCase) Then
                        strUserName = strTmp1(i).Substring(8).Trim
                    End If
                    If strTmp1(i).StartsWith("password=", StringComparison.OrdinalIgnoreCase) Then
                        strPassword = strTmp1(i).Substring(9).Trim
                    End If
                Next

                '   Db-Objekt bereitstellen
                Database = New DataSet(strDbName)
                ' Credentials are discarded for integrated logins. A SQL-account string without a
                ' User Id falls back to Integrated, so AuthorizationType reflects the keys the
                ' string actually contained.
                If enumAuthorizationType = SQL_AUTHORIZATIONTYPE.Integrated Then
                    strUserName = ""
                    strPassword = ""
                Else
                    If strUserName.Trim.Length = 0 Then
                        enumAuthorizationType = SQL_AUTHORIZATIONTYPE.Integrated
                    End If
                End If

                '   Verbindung initialisiert
                bolInitialized = True

            Catch ex As SqlException
                LastError = "clsDb_SQL.New, SQL-Fehler: " & ex.Message
                objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                LastError = "clsDb_SQL.New, Fehler: " & ex.Message
                objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Standard dispose pattern. With disposing True it empties the schema cache, stops all
    ''' watchdog threads and disposes the DataSet. The disposed flag is set in both cases, so a
    ''' second call does nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                '   Release managed resources
                If SchemaInfos IsNot Nothing Then
                    If SchemaInfos.Count > 0 Then
                        ' The inner dictionaries are the same instances that ListFields_Dic
                        ' returned to callers. Any caller still holding one sees it emptied here.
                        For Each table As Dictionary(Of String, clsFieldInfo) In SchemaInfos.Values
                            table.Clear()
                        Next
                        SchemaInfos.Clear()
                    End If
                    SchemaInfos = Nothing
                End If
                Dim i As Integer
                ' Watchdog beenden
                For i = TableWatchDogs.Count To 1 Step -1
                    StopWatching(i)
                Next

                ' DB-Objekt entsorgen
                Try
                    If Database IsNot Nothing Then
                        Database.Dispose()
                        Database = Nothing
                    End If
                Catch ex As SqlException
                    LastError = "clsDb_SQL.Dispose, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.Dispose, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    ' Reset in Finally so that even a failed DataSet disposal leaves the object
                    ' marked unusable, and later calls return their defaults.
                    bolInitialized = False
                End Try
            End If
            '   Release unmanaged resources
        End If
        Me.disposed = True
    End Sub
    ''' <summary>
    ''' Public entry point. Finalization is suppressed because the managed cleanup has already run.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Public klassen-Methoden "

    ''' <summary>
    ''' Opens a throwaway connection to prove the server is reachable with the stored settings.
    ''' Returns False when uninitialised or when Connect fails, and in both branches the connection
    ''' object is disposed.
    ''' </summary>
    Public Function TestConnection() As Boolean
        Dim bolResult As Boolean = False

        If bolInitialized Then
            Dim objConnection As clsSQL_Connection = Me.Get_Connection

            If objConnection.Connect = True Then
                bolResult = True

                objConnection.DisConnect()
            End If

            objConnection.Dispose()
        End If

        Return bolResult
    End Function

    ''' <summary>
    ''' Works independently of bolInitialized by using the SqlClient network enumerator. It returns
    ''' "Server" or "Server\Instance" strings, or Nothing when no server answers. The enumerator
    ''' call sits outside the Try, so its exceptions reach the caller.
    ''' </summary>
    Public Function ListServers() As String()
        Dim sdt As Data.DataTable = SqlClientFactory.Instance.CreateDataSourceEnumerator.GetDataSources()

        Dim row As DataRow
        Dim strResult() As String = Nothing
        Dim i As Integer = 0

        Try
            For Each row In sdt.Rows
                ' The array grows by one slot per row. The first row needs a plain ReDim because
                ' strResult starts as Nothing.
                If i = 0 Then
                    ReDim strResult(i)
                Else
                    ReDim Preserve strResult(i)
                End If
                strResult(i) = row("ServerName").ToString
                ' The instance name is appended only when it is neither null nor empty, so a
                ' default instance is listed by server name alone.
                If IsNullOrNothing(row("InstanceName"), "").ToString.Length > 0 Then
                    strResult(i) &= "\" & row("InstanceName").ToString
                End If

                i += 1
            Next

        Catch ex As Exception
            LastError = "clsDb_SQL.ListServers, Fehler: " & ex.Message
            objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Reads the "Databases" schema collection and takes column 0 of each row. The result is
    ''' Nothing when uninitialised or when Connect fails, and a zero-length array when the server
    ''' reports no databases, because ReDim to -1 gives an empty array.
    ''' </summary>
    Public Function ListDatabases() As String()
        Dim strResult() As String = Nothing
        Dim dtT As DataTable = Nothing

        If bolInitialized Then
            Dim objConnection As clsSQL_Connection = Me.Get_Connection

            If objConnection.Connect = True Then
                Try
                    dtT = objConnection.Connection.GetSchema("Databases")

                    ReDim strResult(dtT.Rows.Count - 1)
                    For i As Integer = 0 To dtT.Rows.Count - 1
                        strResult(i) = dtT.Rows(i)(0).ToString
                    Next

                Catch ex As SqlException
                    LastError = "clsDb_SQL.ListDatabases, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.ListDatabases, Fehler: " & ex.Message
                    objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If dtT IsNot Nothing Then dtT.Dispose()
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Takes column 2 (TABLE_NAME) of the "Tables" schema collection. Schema names are dropped, so
    ''' equal names in different schemas appear more than once. The Nothing and empty-array results
    ''' follow the same rules as ListDatabases.
    ''' </summary>
    Public Function ListTables() As String()
        Dim strResult() As String = Nothing
        Dim dtT As DataTable = Nothing

        If bolInitialized Then
            Dim objConnection As clsSQL_Connection = Me.Get_Connection

            If objConnection.Connect = True Then
                Try
                    dtT = objConnection.Connection.GetSchema("Tables")

                    ReDim strResult(dtT.Rows.Count - 1)
                    For i As Integer = 0 To dtT.Rows.Count - 1
                        strResult(i) = dtT.Rows(i)(2).ToString
                    Next

                Catch ex As SqlException
                    LastError = "clsDb_SQL.ListTables, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.ListTables, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If dtT IsNot Nothing Then dtT.Dispose()
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Takes column 2 (SPECIFIC_NAME) of the "Procedures" schema collection, without schema
    ''' prefixes. The Nothing and empty-array results follow ListDatabases.
    ''' </summary>
    Public Function ListProcedures() As String()
        Dim strResult() As String = Nothing
        Dim dtT As DataTable = Nothing

        If bolInitialized Then
            Dim objConnection As clsSQL_Connection = Me.Get_Connection

            If objConnection.Connect = True Then
                Try
                    dtT = objConnection.Connection.GetSchema("Procedures")

                    ReDim strResult(dtT.Rows.Count - 1)
                    For i As Integer = 0 To dtT.Rows.Count - 1
                        strResult(i) = dtT.Rows(i)(2).ToString
                    Next

                Catch ex As SqlException
                    LastError = "clsDb_SQL.ListProcedures, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.ListProcedures, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If dtT IsNot Nothing Then dtT.Dispose()
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Takes column 2 (TABLE_NAME) of the "Views" schema collection, without schema prefixes. The
    ''' Nothing and empty-array results follow ListDatabases.
    ''' </summary>
    Public Function ListViews() As String()
        Dim strResult() As String = Nothing
        Dim dtT As DataTable = Nothing

        If bolInitialized Then
            Dim objConnection As clsSQL_Connection = Me.Get_Connection

            If objConnection.Connect = True Then
                Try
                    dtT = objConnection.Connection.GetSchema("Views")

                    ReDim strResult(dtT.Rows.Count - 1)
                    For i As Integer = 0 To dtT.Rows.Count - 1
                        strResult(i) = dtT.Rows(i)(2).ToString
                    Next

                Catch ex As SqlException
                    LastError = "clsDb_SQL.ListViews, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.ListViews, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If dtT IsNot Nothing Then dtT.Dispose()
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Loads the whole "Columns" schema collection for every table and filters it here. Column 2 is
    ''' TABLE_NAME, compared upper-cased, 3 is COLUMN_NAME, 7 is DATA_TYPE and 8 is
    ''' CHARACTER_MAXIMUM_LENGTH. Example: an nvarchar(50) column Name with InfoLevel 3 gives
    ''' "Name|nvarchar|50", and an int column gives "Id|int|" because its length is empty. Returns
    ''' Nothing when no column matches.
    ''' </summary>
    Public Function ListFields(TableName As String, Optional InfoLevel As SQL_FieldInfo = SQL_FieldInfo.NoInfo) As String()
        Dim strResult() As String = Nothing
        Dim strT As String
        Dim dtT As DataTable = Nothing
        Dim i As Integer
        Dim intCount As Integer = 0

        If bolInitialized Then
            Dim objConnection As clsSQL_Connection = Me.Get_Connection

            If objConnection.Connect = True Then
                Try
                        dtT = objConnection.Connection.GetSchema("Columns")
                        For i = 0 To dtT.Rows.Count - 1
                            ' UCase turns the schema cell into a string, so the comparison ignores
                            ' case on both sides. Tables with the same name in different schemas
                            ' are merged into one result.
                            If UCase(dtT.Rows(i)(2)) = TableName.ToUpper Then
                                If intCount = 0 Then
                                    ReDim strResult(intCount)
                                Else
                                    ReDim Preserve strResult(intCount)
                                End If
                                strT = dtT.Rows(i)(3).ToString
                                If (InfoLevel And SQL_FieldInfo.WithDataType) = SQL_FieldInfo.WithDataType Then
                                    strT = strT & "|" & dtT.Rows(i)(7).ToString
                                End If
                                If (InfoLevel And SQL_FieldInfo.WithSize) = SQL_FieldInfo.WithSize Then
                                    strT = strT & "|" & dtT.Rows(i)(8).ToString
                                End If
                                strResult(intCount) = strT
                                intCount += 1
                            End If
                        Next

                Catch ex As SqlException
                    LastError = "clsDb_SQL.ListFields, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.ListFields, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If dtT IsNot Nothing Then dtT.Dispose()
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Returns column name to clsFieldInfo for one table, serving from SchemaInfos when possible.
    ''' Otherwise it builds the dictionary from the "Columns" schema and caches it. The returned
    ''' dictionary is the cached instance itself, so changes by a caller affect later lookups. An
    ''' unknown table yields an empty dictionary, which is cached as well, and there is no refresh
    ''' after schema changes.
    ''' </summary>
    Public Function ListFields_Dic(TableName As String) As Dictionary(Of String, clsFieldInfo)
        Dim strResult As Dictionary(Of String, clsFieldInfo) = Nothing
        Dim dtT As DataTable = Nothing
        Dim i As Integer = 0

        If bolInitialized Then
            '   Prüfen, ob die Schema-Info zur Tabelle bereits im Dictionary enthalten ist
            Try
                ' The dictionary is read without a lock. The empty Catch absorbs exceptions from
                ' concurrent modification by another thread, and such a read falls through to a
                ' database fetch.
                If SchemaInfos IsNot Nothing AndAlso SchemaInfos.Count > 0 AndAlso SchemaInfos.ContainsKey(TableName) Then
                    strResult = SchemaInfos(TableName)
                End If
            Catch
                ' Hier wird kein Fehler ausgegeben, da es sich um ein Lese-Zugriff auf das Dictionary handelt und nicht
                ' kritisch ist, wenn sich ein Eintrag im Dictionary noch nicht befindet; zudem wird durch eien Multithread-Sperre
                ' eine entsprechende Exception ausgelöst.
            End Try
            '   Wenn das Ergebnis nicht gesetzt ist, dieses aus der DB abrufen
            If strResult Is Nothing Then
                ' Only a cache miss pays for a connection and a full "Columns" schema load.
                Dim objConnection As clsSQL_Connection = Me.Get_Connection
                If objConnection.Connect = True Then
                    Try
                        dtT = objConnection.Connection.GetSchema("Columns")

                        strResult = New Dictionary(Of String, clsFieldInfo)
                        For i = 0 To dtT.Rows.Count - 1
                            If UCase(dtT.Rows(i)(2)) = TableName.ToUpper Then
                                ' Feld-Info hinzufügen
                                Dim fldInfo As New clsFieldInfo
                                Dim fldName As String = dtT.Rows(i)(3).ToString
                                fldInfo.Name = fldName
                                fldInfo.Type = dtT.Rows(i)(7).ToString
                                ' Non-character columns have no maximum length, so they get 0.
                                ' Character columns of max size report -1, which GetSQLString
                                ' treats as no limit.
                                fldInfo.Length = CInt(IsNullOrNothing(dtT.Rows(i)(8), 0))
                                ' A duplicate column name, such as the same table in two schemas,
                                ' makes Add throw. The general Catch then sets LastError, and the
                                ' partly filled dictionary is returned without being cached.
                                strResult.Add(fldName, fldInfo)
                            End If
                        Next
                        ' The key is checked again because another thread may have cached the
                        ' table since the lookup above. The assignment then replaces its entry
                        ' instead of failing on Add.
                        If SchemaInfos.ContainsKey(TableName) Then
                            SchemaInfos(TableName) = strResult
                        Else
                            SchemaInfos.Add(TableName, strResult)
                        End If
                    Catch ex As SqlException
                        LastError = "clsDb_SQL.ListFields_Dic, SQL-Fehler: " & ex.Message
                        objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    Catch ex As Exception
                        LastError = "clsDb_SQL.ListFields_Dic, Fehler: " & ex.Message
                        objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    Finally
                        If dtT IsNot Nothing Then dtT.Dispose()
                        dtT = Nothing
                        objConnection.DisConnect()
                    End Try
                End If
                objConnection.Dispose()
                objConnection = Nothing
            End If
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Returns the DATA_TYPE text, such as "nvarchar", for one column. It returns "" when the table
    ''' or column is unknown. Square brackets are stripped so "[Name]" and "Name" find the same
    ''' entry, but the column name must match the case stored in the cache.
    ''' </summary>
    Public Function FieldType(ByVal TableName As String, ByVal FieldName As String) As String
        Dim result As String = String.Empty

        '   Feld-Name ggfs. von [] befreien
        FieldName = FieldName.Replace("[", "").Replace("]", "")

        Try
            Dim fldList As Dictionary(Of String, clsFieldInfo) = ListFields_Dic(TableName)
            If fldList IsNot Nothing AndAlso fldList.ContainsKey(FieldName) Then
                result = fldList(FieldName).Type
            End If
        Catch ex As Exception
            objLogger.Write(ex, "Failed to read the field type of " & TableName & "." & FieldName, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns CHARACTER_MAXIMUM_LENGTH for one column. The result is 0 for unknown or
    ''' non-character columns and -1 for max-sized ones.
    ''' </summary>
    Public Function FieldSize(ByVal TableName As String, ByVal FieldName As String) As Integer
        Dim result As Integer = 0

        '   Feld-Name ggfs. von [] befreien
        FieldName = FieldName.Replace("[", "").Replace("]", "")

        Try
            Dim fldList As Dictionary(Of String, clsFieldInfo) = ListFields_Dic(TableName)
            If fldList IsNot Nothing AndAlso fldList.ContainsKey(FieldName) Then
                result = fldList(FieldName).Length
            End If
        Catch ex As Exception
            objLogger.Write(ex, "Failed to read the field length of " & TableName & "." & FieldName, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Maps any value to the bit literal "0" or "1". Nothing, empty, "0", "False" and the German
    ''' "Falsch" give "0", in any letter case. Everything else gives "1", including "no", "-1" and
    ''' "2". Example: the Boolean True prints as "True" and becomes "1".
    ''' </summary>
    Public Function GetSQLBool(ByVal BoolValue As Object) As String
        Dim strResult As String
        strResult = IsNullOrNothing(BoolValue, "0").ToString

        Select Case strResult.ToUpper
            Case "", "0", "FALSE", "FALSCH"
                strResult = "0"
            Case Else
                strResult = "1"
        End Select

        Return strResult
    End Function

    ''' <summary>
    ''' Val reads only a leading number with '.' as the decimal mark, and CLng rounds half to even.
    ''' Examples: "12abc" gives "12", "abc" gives "0", "3.7" gives "4", "2.5" gives "2" and "3,7"
    ''' gives "3". An empty value gives "NULL".
    ''' </summary>
    Public Function GetSQLInt(ByVal IntValue As Object) As String
        Dim strResult As String

        strResult = IsNullOrNothing(IntValue, "").ToString
        If strResult.Length > 0 Then
            strResult = CLng(Val(IntValue)).ToString
        Else
            strResult = "NULL"
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Val's result is printed with the current culture, which may use a comma, so the comma is
    ''' swapped for the '.' that SQL expects. Example: "2.25" gives 2.25, which prints as "2,25" on
    ''' a German system and ends as "2.25". Val stops at a comma in the input, so "1,5" gives "1".
    ''' </summary>
    Public Function GetSQLFloat(ByVal FloatValue As Object) As String
        Dim strResult As String

        strResult = IsNullOrNothing(FloatValue, "").ToString
        If strResult.Length > 0 Then
            strResult = Val(FloatValue).ToString.Replace(",", ".")
        Else
            strResult = "NULL"
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Builds a quoted date literal whose part order follows the server's dateformat. The parts are
    ''' joined with '.' and not zero-padded. Every call queries the server first, and Nothing or
    ''' Date.MinValue gives NULL. Example: day 5 and month 3 under "mdy" give "'3.5.yyyy'", and
    ''' adding WithTime appends " HH:mm:ss" inside the quotes.
    ''' </summary>
    Public Function GetSQLDate(ADate As Date?, Optional ByVal WithTime As Boolean = False) As String
        Dim strResult As String = "NULL"
        If ADate IsNot Nothing AndAlso ADate.Value > Date.MinValue Then
            '   Sprache und Format aus der Db ermitteln
            GetDbLocalization()

            '   Format auswerten und SQL-Date zusammenstellen
            Select Case strDbDateFormat.ToLower
                Case "mdy"
                    strResult = "'" & ADate.Value.Month.ToString & "." & ADate.Value.Day.ToString & "." & ADate.Value.Year.ToString
                Case "myd"
                    strResult = "'" & ADate.Value.Month.ToString & "." & ADate.Value.Year.ToString & "." & ADate.Value.Day.ToString
                Case "ymd"
                    strResult = "'" & ADate.Value.Year.ToString & "." & ADate.Value.Month.ToString & "." & ADate.Value.Day.ToString
                Case "ydm"
                    strResult = "'" & ADate.Value.Year.ToString & "." & ADate.Value.Day.ToString & "." & ADate.Value.Month.ToString
                Case "dym"
                    strResult = "'" & ADate.Value.Day.ToString & "." & ADate.Value.Year.ToString & "." & ADate.Value.Month.ToString
                ' Catches "dmy" and also the empty format left when GetDbLocalization could not
                ' read the server, so day.month.year is the fallback order.
                Case Else
                    strResult = "'" & ADate.Value.Day.ToString & "." & ADate.Value.Month.ToString & "." & ADate.Value.Year.ToString
            End Select

            '   Wenn Zeit enthalten sein soll, anfügen
            If WithTime Then
                ' The time always uses the 24-hour "HH:mm:ss" pattern, and the closing quote is
                ' added only after it.
                strResult &= " " & ADate.Value.ToString("HH:mm:ss") & "'"
            Else
                strResult &= "'"
            End If
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Formats with FormatPattern and doubles any apostrophe produced by the pattern. An empty
    ''' pattern, as GetSQLValue passes by default, falls back to the general date and time format of
    ''' the current culture.
    ''' </summary>
    Public Function GetSQLTime(ADate As Date?, Optional ByVal FormatPattern As String = "HH:mm:ss") As String
        Dim strResult As String = "NULL"

        If ADate IsNot Nothing Then
            strResult = "'" & ADate.Value.ToString(FormatPattern).Replace("'", "''") & "'"
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Quotes a value as a SQL string literal, or returns NULL for Nothing. Truncation happens
    ''' before apostrophes are doubled, so the limit counts source characters. Example: "O'Neil"
    ''' with MaxLength 3 becomes "O'N" and then "'O''N'". DBNull is not Nothing, so it becomes "''".
    ''' A zero or negative MaxLength, including -1 for max columns, disables truncation.
    ''' </summary>
    Public Function GetSQLString(ByVal Content As Object, Optional ByVal MaxLength As Integer = 0) As String
        If Content IsNot Nothing Then
            If MaxLength > 0 Then
                If Content.ToString.Length > MaxLength Then
                    Content = Content.ToString.Substring(0, MaxLength)
                End If
            End If
            Content = "'" & Content.ToString.Replace("'", "''") & "'"
        Else
            Content = "NULL"
        End If
        Return Content.ToString
    End Function

    ''' <summary>
    ''' Text containing hyphens is treated as a GUID. It is stripped of quotes and braces and must
    ''' contain 8-4-4-4-12 groups of letters or digits, which makes it "'{...}'". Text without
    ''' hyphens is treated as a binary literal and prefixed with "0x" unless it already starts with
    ''' it. Blank input, the empty Guid's text and failed matches give NULL.
    ''' </summary>
    Public Function GetSQLGUID(ByVal Content As String) As String
        Dim result As String = "NULL"

        If Content = Guid.Empty.ToString Then Content = ""

        If Content.Trim.Length > 0 Then
            If Content.Contains("-") Then
                Content = Content.Replace("'", "").Replace("{", "").Replace("}", "").Trim
                If Content.ToUpper <> "NULL" Then
                    Dim rx As New System.Text.RegularExpressions.Regex("[A-Za-z0-9]{8}-[A-Za-z0-9]{4}-[A-Za-z0-9]{4}-[A-Za-z0-9]{4}-[A-Za-z0-9]{12}")
                    Dim m As System.Text.RegularExpressions.Match = rx.Match(Content)
                    If m.Success Then
                        result = "'{" & Content & "}'"
                    End If
                End If
            Else
                If Content.StartsWith("0x") = False Then
                    result = "0x" & Content
                Else
                    result = Content
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Turns a value into a SQL literal that matches the column's declared type. The type and
    ''' length come from ListFields_Dic, and the value is dispatched to the GetSQL* helpers.
    ''' Example: for an nvarchar(50) column, "O'Neil" becomes "N'O''Neil'". When the column is
    ''' unknown the type stays "", and the value is returned by ToString unquoted.
    ''' </summary>
    Public Function GetSQLValue(ByVal Content As Object, _
                                ByVal TableName As String, _
                                ByVal FieldName As String, _
                                Optional ByVal WithTime As Boolean = False, _
                                Optional ByVal FormatPattern As String = "", _
                                Optional ByVal TimeString As Boolean = False, _
                                Optional ByVal Force As Boolean = True) As String
        Dim strResult As String = String.Empty
        Dim lngFieldSize As Integer = 8000

        '   Feld-Name ggfs. von [] befreien
        FieldName = FieldName.Replace("[", "").Replace("]", "")

        '   Feld-Typ aus der Tabelle ermitteln
        Try
            Dim fldList As Dictionary(Of String, clsFieldInfo) = ListFields_Dic(TableName)
            If fldList IsNot Nothing AndAlso fldList.ContainsKey(FieldName) Then
                strResult = fldList(FieldName).Type
                lngFieldSize = fldList(FieldName).Length
            End If
        Catch ex As Exception
            objLogger.Write(ex, "Failed to read field attributes.", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        '   Wert zurückgeben
        '   abhängig vom Feld-Typ

        '   Prüfen ob Eingabe NULL ist
        If Content Is Nothing Then Return "NULL"

        '   ohne Force wird ein Wert, der schon ein SQL-Ausdruck ist (NULL oder '...' / N'...'), unverändert übergeben
        If Not Force AndAlso System.Text.RegularExpressions.Regex.IsMatch(Content.ToString, "^(NULL|N?'([^']|'')*')$") Then Return Content.ToString

        ' The match is on the DATA_TYPE text from the schema. Types not listed here fall into Case
        ' Else and are passed through unchanged.
        Select Case strResult.ToLower
            Case "uniqueidentifier"
                strResult = GetSQLGUID(Content.ToString)
            Case "bigint", "int", "numeric", "smallint", "tinyint"
                strResult = GetSQLInt(Content)
            Case "decimal", "float", "money", "real", "smallmoney"
                strResult = GetSQLFloat(Content)
            Case "char", "text", "varchar"
                If TimeString Then
                    ' For char-like columns a value that is not a date becomes NULL. The nchar
                    ' branch below calls GetSQLTime without this check.
                    If IsDate(Content) Then
                        strResult = GetSQLTime(CDate(Content), FormatPattern)
                    Else
                        strResult = "NULL"
                    End If
                Else
                    strResult = GetSQLString(Content.ToString, lngFieldSize)
                End If
            Case "nchar", "ntext", "nvarchar"
                '   Unicode-Inhalt erlaubt
                If TimeString Then
                    strResult = GetSQLTime(Content, FormatPattern)
                Else
                    strResult = GetSQLString(Content.ToString, lngFieldSize)
                End If
                '   Zusatz "N" vor dem SQL-Ausdruck einfügen, damit der Server erkennt, daß es Unicode ist
                If strResult = "NULL" Then Exit Select
                ' The N prefix marks a Unicode literal. NULL is left bare because N cannot precede
                ' it.
                strResult = "N" & strResult
            Case "bit"
                strResult = GetSQLBool(Content)
            Case "date", "datetime", "smalldatetime", "timestamp"
                strResult = GetSQLDate(Content, WithTime)
            ' Binary, image, variant and xml values are returned as given, so the caller must
            ' already supply a valid SQL expression such as a 0x literal.
            Case "binary", "image", "sql_variant", "varbinary", "xml"
                strResult = Content.ToString
            Case Else
                strResult = Content.ToString
        End Select

        Return strResult
    End Function

    ''' <summary>
    ''' Builds a SELECT-list expression that renders a column as text: bit as BoolTrue or BoolFalse,
    ''' date types through DatePattern, and everything else cast to nvarchar(MaxLen) with NULL shown
    ''' as ''. FieldName may be qualified, such as "t.[Col]". Only the text after '[' is used for
    ''' the type lookup, and the full FieldName goes into the SQL. BoolTrue, BoolFalse and
    ''' DatePattern are placed inside quotes unescaped, so they must not contain apostrophes.
    ''' </summary>
    Public Function GetResultStringFormat(ByVal TableName As String, ByVal FieldName As String, Optional ByVal DatePattern As String = "dd.mm.yyyy hh:nn:ss", Optional ByVal BoolTrue As String = "x", Optional ByVal BoolFalse As String = "", Optional ByVal MaxLen As Integer = 0) As String
        Dim strColName As String
        Dim strFieldType As String = String.Empty
        Dim strResult As String = String.Empty

        If TableName.Length > 0 AndAlso FieldName.Length > 0 Then
            '   Standard-Wert für MaxLen belegen
            If MaxLen = 0 Then MaxLen = 4000

            '   Spaltenname separieren
            Dim iPos As Integer = FieldName.IndexOf("[")
            ' With no '[' the whole FieldName is the column name, so an unbracketed qualified name
            ' like "t.Col" finds no type and takes the nvarchar branch.
            If iPos >= 0 Then
                strColName = FieldName.Substring(iPos + 1).Replace("]", "")
            Else
                strColName = FieldName
            End If

            '   Feld-Type ermitteln
            Dim fldList As Dictionary(Of String, clsFieldInfo) = ListFields_Dic(TableName)
            If fldList IsNot Nothing AndAlso fldList.ContainsKey(strColName) Then
                strFieldType = fldList(strColName).Type
            End If

            '   Je nachdem, welchen Typ die Spalte hat, die korrekte Darstellung zusammenbauen
            '   BOOL
            '   DATE-TIME
            '   sonstige (char)

            Select Case strFieldType.ToLower
                Case "bit"
                    strResult = "(CASE IsNULL(" & FieldName & ", 0) " & _
                                         "WHEN 1 THEN '" & BoolTrue & "' " & _
                                         "ELSE '" & BoolFalse & "' " & _
                              "END)"
                Case "date", "datetime", "smalldatetime"
                    ' The nested REPLACE calls substitute tokens in order: dd, mm, yyyy, hh, then
                    ' nn for minutes and ss. The numbers are not padded. Example: the default
                    ' pattern with day 5, month 3, hour 9, minute 7 and second 0 renders as
                    ' "5.3.<year> 9:7:0". Minutes use "nn" so that they do not collide with the
                    ' month token "mm".
                    strResult = "(CASE " & _
                                "  WHEN " & FieldName & " IS NULL THEN '' " & _
                                "   ELSE REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE('" & DatePattern & "', 'dd', CONVERT(varchar, DATEPART(dd, " & FieldName & "))), 'mm', CONVERT(varchar, DATEPART(mm, " & FieldName & "))), 'yyyy', CONVERT(varchar, DATEPART(yyyy, " & FieldName & "))), 'hh', CONVERT(varchar, DATEPART(hh, " & FieldName & "))), 'nn', CONVERT(varchar, DATEPART(mi, " & FieldName & "))), 'ss', CONVERT(varchar, DATEPART(ss, " & FieldName & "))) " & _
                                "END)"
                Case Else
                    strResult = "IsNULL(CAST(" & FieldName & " AS nvarchar(" & MaxLen.ToString & ")), '')"
            End Select
        End If

        Return strResult
    End Function

    Public Sub GetDbLocalization()
        Dim objConnection As clsSQL_Connection
        Dim objCommand As New SqlCommand
        Dim objReader As SqlDataReader = Nothing

        If bolInitialized Then
            objConnection = Me.Get_Connection
            If objConnection.Connect = True Then
                Try
                    With objCommand
                        .Connection = objConnection.Connection
                        .CommandTimeout = intCommandTimeOut
                        .CommandType = CommandType.Text
                        .CommandText = "SELECT TOP 1 [name], [dateformat] " & _
                                       "FROM [master]..[syslanguages] " & _
                                       "WHERE ([name] = @@LANGUAGE)"
                        ' Prepare is called before running the statement. The single-row reader is
                        ' closed right after reading so that DisConnect in Finally can close the
                        ' connection.
                        .Prepare()

                        objReader = .ExecuteReader(CommandBehavior.SingleRow)
                        If objReader IsNot Nothing Then
                            With objReader
                                If .Read Then
                                    strDbLanguage = .Item(0).ToString
                                    strDbDateFormat = .Item(1).ToString
                                End If
                                .Close()
                            End With
                            objReader = Nothing
                        End If
                    End With

                Catch ex As SqlException
                    LastError = "clsDb_SQL.GetDbLocalization, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.GetDbLocalization, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If objReader IsNot Nothing Then objReader = Nothing
                    objCommand.Dispose()
                    objCommand = Nothing
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
            objConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Asks the server for NEWID() and returns it as text. The Guid value prints in the hyphenated
    ''' lower-case form without braces, which GetSQLGUID accepts and wraps. Returns "" when
    ''' uninitialised or on error.
    ''' </summary>
    Public Function New_RowGUID() As String
        Dim objConnection As clsSQL_Connection
        Dim objCommand As New SqlCommand
        Dim objReader As SqlDataReader = Nothing
        Dim strResult As String = String.Empty

        If bolInitialized Then
            objConnection = Me.Get_Connection
            If objConnection.Connect = True Then
                Try
                    With objCommand
                        .Connection = objConnection.Connection
                        .CommandTimeout = intCommandTimeOut
                        .CommandType = CommandType.Text
                        .CommandText = "SELECT newid()"
                        .Prepare()

                        objReader = .ExecuteReader(CommandBehavior.SingleRow)
                        If objReader IsNot Nothing Then
                            With objReader
                                If .Read Then
                                    strResult = .Item(0).ToString
                                End If
                                .Close()
                            End With
                            objReader = Nothing
                        End If
                    End With

                Catch ex As SqlException
                    LastError = "clsDb_SQL.New_RowGUID, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.New_RowGUID, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If objReader IsNot Nothing Then objReader = Nothing
                    objCommand.Dispose()
                    objCommand = Nothing
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
            objConnection = Nothing
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Runs a query and returns the first column of the first row. The command text is logged at
    ''' debug level first. DefaultValue is returned when uninitialised, when Connect fails, when no
    ''' row comes back, on any exception, and when the first column is null.
    ''' </summary>
    Public Function GetSingleValue(ByVal Command As String, ByVal DefaultValue As Object) As Object
        Dim objConnection As clsSQL_Connection
        Dim objCommand As New SqlCommand
        Dim objReader As SqlDataReader = Nothing
        Dim objResult As Object = DefaultValue

        If bolInitialized Then
            objConnection = Me.Get_Connection
            If objConnection.Connect = True Then
                Try
                    objLogger.Write("Cmd = " & Command, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    With objCommand
                        .Connection = objConnection.Connection
                        .CommandTimeout = intCommandTimeOut
                        .CommandType = CommandType.Text
                        .CommandText = Command
                        .Prepare()

                        ' With CommandBehavior.SingleRow the provider may fetch only one row, so
                        ' any further rows or result sets are ignored.
                        objReader = .ExecuteReader(CommandBehavior.SingleRow)
                        If objReader IsNot Nothing Then
                            With objReader
                                If .Read Then
                                    objResult = IsNullOrNothing(.Item(0), DefaultValue)
                                End If
                                .Close()
                            End With
                            objReader = Nothing
                        End If
                    End With

                Catch ex As SqlException
                    LastError = "clsDb_SQL.GetSingleValue, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.GetSingleValue, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If objReader IsNot Nothing Then objReader = Nothing
                    objCommand.Dispose()
                    objCommand = Nothing
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
            objConnection = Nothing
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Returns every column of the first row as raw objects, so database nulls stay DBNull.Value.
    ''' The result is Nothing when uninitialised, on error or when the query returns no rows.
    ''' </summary>
    Public Function GetRecordValues(ByVal Command As String) As Object()
        Dim objConnection As clsSQL_Connection = Nothing
        Dim objCommand As New SqlCommand
        Dim objReader As SqlDataReader = Nothing
        Dim objResult() As Object = Nothing

        If bolInitialized Then
            objConnection = Me.Get_Connection
            If objConnection.Connect = True Then
                Try
                    With objCommand
                        .Connection = objConnection.Connection
                        .CommandTimeout = intCommandTimeOut
                        .CommandType = CommandType.Text
                        .CommandText = Command
                        .Prepare()

                        objReader = .ExecuteReader(CommandBehavior.SingleRow)
                        If objReader IsNot Nothing Then
                            With objReader
                                If .Read Then
                                    ' The array is sized from FieldCount only after Read succeeds.
                                    ' An empty result therefore leaves objResult as Nothing, not a
                                    ' zero-length array.
                                    ReDim objResult(.FieldCount - 1)
                                    For i As Integer = 0 To .FieldCount - 1
                                        objResult(i) = .Item(i)
                                    Next
                                End If
                                .Close()
                            End With
                            objReader = Nothing
                        End If
                    End With

                Catch ex As SqlException
                    LastError = "clsDb_SQL.GetRecordValues, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.GetRecordValues, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    If objReader IsNot Nothing Then objReader = Nothing
                    objCommand.Dispose()
                    objCommand = Nothing
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
            objConnection = Nothing
        End If

        Return objResult
    End Function

#End Region

#Region " Klasseneigenschaften "

    Public ReadOnly Property ServerName() As String
        Get
            Return strServerName
        End Get
    End Property

    Public ReadOnly Property ConnectionString() As String
        Get
            Return strConnection
        End Get
    End Property

    ''' <summary>
    ''' The same connection string with an OLE DB provider prefix, for consumers that need the OLE
    ''' DB form instead of SqlClient.
    ''' </summary>
    Public ReadOnly Property ConnectionString_Complete() As String
        Get
            Return "Provider=SQLOLEDB.1;" & strConnection
        End Get
    End Property

    ''' <summary>
    ''' Returns a new, unopened connection object on every call. The caller owns it and must
    ''' Connect, DisConnect and Dispose it, as every method here does.
    ''' </summary>
    Public Function Get_Connection() As clsSQL_Connection
        Dim objNewConnection As New clsSQL_Connection(strConnection)

        Return objNewConnection
    End Function

    Public ReadOnly Property DatabaseName() As String
        Get
            Return strDbName
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return strUserName
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return strPassword
        End Get
    End Property

    Public ReadOnly Property AuthorizationType() As SQL_AUTHORIZATIONTYPE
        Get
            Return enumAuthorizationType
        End Get
    End Property

#End Region

#Region " Datenbankoperationen "

    ''' <summary>
    ''' Adds a DataRelation to the in-memory DataSet only; nothing is sent to the server. Both
    ''' tables must already be in Database.Tables. A missing table gives Nothing and then a
    ''' NullReferenceException, which the Catch turns into False with LastError set.
    ''' </summary>
    Public Function Relation_Add(ByVal RelationName As String, _
                                 ByVal ParentTable As String, _
                                 ByVal ParentField As String, _
                                 ByVal ChildTable As String, _
                                 ByVal ChildField As String) As Boolean
        Dim Success As Boolean = False
        If Database IsNot Nothing Then
            Try
                Database.Relations.Add(RelationName, _
                                            Database.Tables(ParentTable).Columns(ParentField), _
                                            Database.Tables(ChildTable).Columns(ChildField))
                Success = True
            Catch ex As SqlException
                LastError = "clsDb_SQL.Relation_Add, SQL-Fehler: " & ex.Message
                objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                LastError = "clsDb_SQL.Relation_Add, Fehler: " & ex.Message
                objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If

        Return Success
    End Function

    ''' <summary>
    ''' An unknown relation name looks up Nothing, and CanRemove then answers False. The method
    ''' returns False without setting LastError. LastError is set only when Relations refuses in
    ''' some other way and throws.
    ''' </summary>
    Public Function Relation_Remove(ByVal RelationName As String) As Boolean
        Dim Success As Boolean = False
        If Database IsNot Nothing Then
            Try
                If Database.Relations.CanRemove(Database.Relations(RelationName)) Then
                    Database.Relations.Remove(RelationName)
                    Success = True
                End If
            Catch ex As SqlException
                LastError = "clsDb_SQL.Relation_Remove, SQL-Fehler: " & ex.Message
                objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                LastError = "clsDb_SQL.Relation_Remove, Fehler: " & ex.Message
                objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If
        Return Success
    End Function

    Public Function Set_TextField(ByVal TableName As String, _
                                  ByVal FieldName As String, _
                                  ByVal FieldValue As String, _
                                  ByVal IDFieldName As String, _
                                  ByVal IDFieldValue As String) As Boolean
        Dim objConnection As clsSQL_Connection
        Dim CommandSel As String
        Dim CommandUpd As String
        Dim Data_Adapter As SqlDataAdapter = Nothing
        Dim DataSet As New DataSet
        Dim Success As Boolean = False

        If bolInitialized Then
            ' A blank ID or the literal NULL would match no row or every row, so these are
            ' rejected before any connection is opened.
            If IDFieldValue.Trim.Length > 0 AndAlso _
               IDFieldValue.ToUpper <> "NULL" Then
                objConnection = Me.Get_Connection
                If objConnection.Connect = True Then
                    Try
                        '   Datenabfrage
                        CommandSel = "SELECT [" & FieldName & "]" & vbNewLine & _
                                     "  FROM [dbo].[" & TableName & "]" & vbNewLine & _
                                     " WHERE ([" & IDFieldName & "] = " & IDFieldValue & ")"
                        objLogger.Write("CmdSel =" & CommandSel, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        '   Datenaktualisierung
                        CommandUpd = "UPDATE [dbo].[" & TableName & "]" & vbNewLine & _
                                     "   SET [" & FieldName & "] = @FieldValue" & vbNewLine & _
                                     " WHERE ([" & IDFieldName & "] = " & IDFieldValue & ")"
                        objLogger.Write("CmdUpd =" & CommandUpd, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Data_Adapter = New SqlDataAdapter(CommandSel, objConnection.Connection)
                        With Data_Adapter
                            .UpdateCommand = New SqlCommand(CommandUpd, objConnection.Connection)
                            ' The parameter is bound to the source column FieldName, so Update
                            ' takes its value from the changed DataRow. Its declared NText size is
                            ' the new value's length.
                            .UpdateCommand.Parameters.Add("@FieldValue", SqlDbType.NText, FieldValue.Length, FieldName)
                        End With
                        Data_Adapter.Fill(DataSet, TableName)
                        If DataSet.Tables(TableName).Rows.Count = 1 Then
                            '   Feldinhalt überschreiben
                            DataSet.Tables(TableName).Rows(0).Item(FieldName) = FieldValue

                            '   Aktualisierung zurückschreiben
                            Data_Adapter.Update(DataSet, TableName)

                            Success = True
                        End If

                    Catch ex As SqlException
                        LastError = "clsDb_SQL.Set_TextField, SQL-Fehler: " & ex.Message
                        objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    Catch ex As Exception
                        LastError = "clsDb_SQL.Set_TextField, Fehler: " & ex.Message
                        objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    Finally
                        DataSet.Dispose()
                        Data_Adapter.Dispose()
                        objConnection.DisConnect()
                    End Try
                End If
                objConnection.Dispose()
            End If
        End If
        Return Success
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows and retries after a failure. MaxRepeats 0 gives one
    ''' attempt, and MaxRepeats 2 gives up to three attempts with one-second pauses between them.
    ''' Without objConnection, a temporary connection is created and closed again, and the ByRef
    ''' argument ends as Nothing. A passed-in connection is used late-bound, is enlisted in its
    ''' current transaction, and is left open and undisposed.
    ''' </summary>
    Public Function Execute_Command(ByVal SQLCmd As String, _
                                    Optional ByRef objConnection As Object = Nothing, _
                                    Optional ByRef MaxRepeats As Integer = 0) As Boolean
        Dim success As Boolean = False
        Dim bolTmpConnection As Boolean = False
        Dim objCommand As New SqlCommand
        If bolInitialized Then
            '   wenn keine Connection übergeben wurde, eine neue erstellen
            '   andernfalls eine übergebene Transaktion nutzen
            If objConnection Is Nothing Then
                bolTmpConnection = True
                objConnection = Me.Get_Connection
            End If
            If objConnection.Connect Then
                Dim cnt As Integer = 0
                objLogger.Write("Executing command = " & SQLCmd, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Do
                    If cnt > 0 Then
                        Threading.Thread.Sleep(1000)
                    End If
                    Try
                        With objCommand
                            .Connection = objConnection.Connection
                            If objConnection.IsInTransaction Then
                                .Transaction = objConnection.CurrentTransaction
                            End If
                            .CommandType = CommandType.Text
                            .CommandTimeout = intCommandTimeOut
                            .CommandText = SQLCmd
                            .ExecuteNonQuery()
                        End With
                        success = True
                    Catch ex As SqlException
                        ' Only the final failed attempt sets LastError and logs the error. Earlier
                        ' failures are retried silently.
                        If cnt >= MaxRepeats Then
                            LastError = "clsDb_SQL.Execute_Command, SQL-Fehler: " & ex.Message & ", Command = " & SQLCmd
                            objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    Catch ex As Exception
                        If cnt >= MaxRepeats Then
                            LastError = "clsDb_SQL.Execute_Command, Fehler: " & ex.Message & ", Command = " & SQLCmd
                            objLogger.Write(ex,, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    Finally
                        cnt += 1
                    End Try
                Loop Until success = True Or cnt > MaxRepeats
                Try
                    objCommand.Dispose()
                    objCommand = Nothing
                    ' Only a connection created in this call is closed here. A caller's
                    ' connection, possibly with an open transaction, stays connected.
                    If bolTmpConnection = True Then
                        objConnection.DisConnect()
                    End If
                Catch
                    '   Fehler nicht berücksichtigen
                End Try
            Else
                LastError = "clsDb_SQL.Execute_Command, Fehler: Db-Verbindungsaufbau fehlgeschlagen, Command = " & SQLCmd
                objLogger.Write("Db connection failed, Command = " & SQLCmd, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
            If bolTmpConnection = True Then
                objConnection.Dispose()
                objConnection = Nothing
            End If
        Else
            LastError = "clsDb_SQL.Execute_Command, Fehler: Db-Objekt nicht initialisiert, Command = " & SQLCmd
            objLogger.Write("Db object not initialized, Command = " & SQLCmd, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Runs a stored procedure with parameters built from the caller's clsSQL_Parameter array.
    ''' After execution, the Output, InputOutput and ReturnValue entries of that same array are
    ''' overwritten with the results. An empty array runs the procedure without parameters. A
    ''' Nothing array fails inside the Try and returns False with LastError set.
    ''' </summary>
    Public Function Execute_StoredProcedure(ByVal SP_Name As String, _
                                            ByRef Parameters() As clsSQL_Parameter) As Boolean
        Dim objConnection As clsSQL_Connection
        Dim success As Boolean = False
        Dim Command As New SqlCommand

        If bolInitialized Then
            objConnection = Me.Get_Connection
            If objConnection.Connect = True Then
                Try
                    With Command
                        '   Prozedur konfigurieren
                        '   Die Parameter werden intern nur per Name verwendet,
                        '   um auf sie zu verweisen. Daher ist gleichgültig, welche Parameternamen
                        '   in der SP verwendet wurden.
                        .Connection = objConnection.Connection
                        If objConnection.IsInTransaction = True Then
                            .Transaction = objConnection.CurrentTransaction
                        End If
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = intCommandTimeOut
                        .CommandText = SP_Name
                        ' The SqlParameters are matched to the procedure's parameters by their
                        ' ParameterName, so each name must match the name the procedure declares.
                        For i As Integer = 0 To Parameters.GetUpperBound(0)
                            '   Parameter an der Connection bekanntmachen
                            '   einen aus der übergebenen Struktur erstellen
                            Dim NewParam As New SqlParameter(Parameters(i).ParameterName, Parameters(i).SqlDbType)
                            With NewParam
                                .Direction = Parameters(i).Direction
                                If Parameters(i).UdtTypeName.Length > 0 Then
                                    .UdtTypeName = Parameters(i).UdtTypeName
                                End If
                                .Size = Parameters(i).Size
                                .Precision = Parameters(i).Precision
                                If Parameters(i).SourceColumn.Length > 0 Then
                                    .SourceColumn = Parameters(i).SourceColumn
                                End If
                                .IsNullable = Parameters(i).IsNullable
                                .SourceColumnNullMapping = Parameters(i).SourceColumnNullMapping
                                '   hier String konvertieren, da es ansonsten Problemne
                                '   mit [DBNull.Value] gibt, wenn der Wert, also [Value] genommen
                                '   wird; SqlValue akzeptiert [DBNull.Value] offenbar korrekt1
                                If Parameters(i).SqlValue IsNot Nothing Then
                                    ' SqlValue and Value set the same underlying value of a
                                    ' SqlParameter. When both are non-Nothing, Value, being
                                    ' assigned last, takes effect.
                                    .SqlValue = Parameters(i).SqlValue
                                End If
                                If Parameters(i).Value IsNot Nothing Then
                                    .Value = Parameters(i).Value
                                End If
                            End With
                            Command.Parameters.Add(NewParam)
                        Next

                        '   Prozedur ausführen
                        .ExecuteNonQuery()

                        '   Übergebene Struktur mit den Ergebnis-Werten aktualisieren
                        For i As Integer = 0 To Parameters.GetUpperBound(0)
                            ' The results are read back by name from the command's parameter
                            ' collection. Input parameters keep the values the caller passed in.
                            Select Case Parameters(i).Direction
                                Case ParameterDirection.InputOutput, 
                                     ParameterDirection.Output, 
                                     ParameterDirection.ReturnValue
                                    Parameters(i).Value = .Parameters(Parameters(i).ParameterName).Value
                                    Parameters(i).SqlValue = .Parameters(Parameters(i).ParameterName).SqlValue
                                Case Else   '   ParameterDirection.Input
                                    '   Nichts tun
                            End Select
                        Next
                    End With
                    success = True

                Catch ex As SqlException
                    LastError = "clsDb_SQL.Execute_StoredProcedure, SQL-Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    LastError = "clsDb_SQL.Execute_StoredProcedure, Fehler: " & ex.Message
                    objLogger.Write(ex,,Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Finally
                    Command.Dispose()
                    Command = Nothing
                    objConnection.DisConnect()
                End Try
            End If
            objConnection.Dispose()
            objConnection = Nothing
        End If

        Return success
    End Function

    Public Function Execute_StoredProcedureVBS(ByVal SP_Name As String, _
                                               ByVal Parameters As String) As Boolean
        '''   Parameterdefinition:
        '''       <DB-Feldname>;<Sourcecolumn>;<Nullable als Val()>;<SqlDbType als Val()>;<UDT-Name>;<Direction als Val()>;<IsNullable als Val()>;<Size als Val()>;<Precision als Val()>;<Value>;<SqlValue>
        '''   Parameterformate:
        '''       - Parameter werden | (PIPE) getrennt erwartet.
        '''       - Einzelne Werte werden dann durch ; (Semikolon) getrennt
        '''       - Numerische Werte (Boolscher Werte sind durch 0 (false) und 1 (true) vertreten) müssen per 
        '''         Val() in eine Zahl gewandelt werden. Die Format-Zeichenfolge wird dann durch .ToString erzeugt.
        '''
        '''   Beispiel:
        '''       Feld1;Spalte1;0;5::0;1;0;0;Wert;Wert | Feld2;Spalte2...
        Dim arrParameters() As clsSQL_Parameter = Nothing
        ' Segments are not trimmed, so spaces around '|' become part of the parameter name. An
        ' empty string splits into one empty segment, which has too few fields, and leaves the
        ' array as Nothing.
        Dim arrTmp1() As String = Parameters.Split("|")
        Dim LastParam As Integer = 0

        If arrTmp1.Length > 0 Then
            For i As Integer = arrTmp1.GetLowerBound(0) To arrTmp1.GetUpperBound(0)
                '   Semikolon separierte Auflistung der einzelnen Parameter-Attribute
                Dim arrTmp2() As String = arrTmp1(i).Split(";")

                '   Alle elf Werte müssen angegeben sein
                If arrTmp2.Length > 10 Then
                    '   Parameter erzeugen
                    Dim objParam As New clsSQL_Parameter
                    With objParam
                        .ParameterName = arrTmp2(0)
                        .SourceColumn = arrTmp2(1)
                        .SourceColumnNullMapping = Val(arrTmp2(2)) <> 0
                        ' Val turns the text number into a Double, which CType maps to the enum
                        ' member with that numeric value. A number outside the enum is kept as an
                        ' undefined member.
                        .SqlDbType = CType(Val(arrTmp2(3)), SqlDbType)
                        .UdtTypeName = arrTmp2(4)
                        .Direction = CType(Val(arrTmp2(5)), ParameterDirection)
                        .IsNullable = Val(arrTmp2(6)) <> 0
                        .Size = CInt(Val(arrTmp2(7)))
                        .Precision = CByte(Val(arrTmp2(8)))
                        Select Case .SqlDbType
                            Case SqlDbType.Int, SqlDbType.BigInt, SqlDbType.SmallInt, SqlDbType.TinyInt
                                .Value = Val(arrTmp2(9))
                                .SqlValue = Val(arrTmp2(10))
                            Case SqlDbType.Bit
                                .Value = Val(arrTmp2(9)) <> 0
                                ' Bit values accept any non-zero number as true, so "2" and "1"
                                ' both give True and SqlValue 1.
                                .SqlValue = IIf(Val(arrTmp2(10)) = 0, 0, 1)
                            Case SqlDbType.Date, SqlDbType.DateTime, SqlDbType.DateTime2, SqlDbType.DateTimeOffset, SqlDbType.SmallDateTime, SqlDbType.Time, SqlDbType.Timestamp
                                ' CDate and CDbl below parse with the current culture, unlike Val.
                                ' On a German system "1,5" gives 1.5 through CDbl. This function
                                ' has no Try, so a value that fails to parse throws to the caller.
                                .Value = CDate(arrTmp2(9))
                                .SqlValue = arrTmp2(10)
                            Case SqlDbType.Decimal, SqlDbType.Float, SqlDbType.Money, SqlDbType.Real, SqlDbType.SmallMoney
                                .Value = CDbl(arrTmp2(9))
                                .SqlValue = CDbl(arrTmp2(10))
                            Case SqlDbType.Char, SqlDbType.NChar, SqlDbType.NText, SqlDbType.NVarChar, SqlDbType.Text, SqlDbType.VarChar, SqlDbType.Variant
                                .Value = arrTmp2(9)
                                .SqlValue = arrTmp2(10)
                            Case SqlDbType.UniqueIdentifier
                                ' New Guid throws to the caller on malformed text. SqlValue simply
                                ' repeats the parsed Guid, so the eleventh field is ignored for
                                ' this type.
                                .Value = New Guid(arrTmp2(9))
                                .SqlValue = .Value
                            Case Else
                                .Value = arrTmp2(9)
                                .SqlValue = arrTmp2(10)
                        End Select
                    End With
                    ' Only segments that parsed successfully take a slot, so the array positions
                    ' follow the order of the valid segments, not of all segments.
                    If LastParam = 0 Then
                        ReDim arrParameters(0)
                    Else
                        ReDim Preserve arrParameters(LastParam)
                    End If
                    arrParameters(LastParam) = objParam
                    LastParam += 1
                End If
            Next
        End If
        Return Me.Execute_StoredProcedure(SP_Name, arrParameters)
    End Function

    ''' <summary>
    ''' Starts a TableWatchDog on its own background STA thread and returns its key for
    ''' StopWatching. It receives the connection string, the table, the check column, the starting
    ''' timestamp, the polling interval and the callback. This method does not check bolInitialized.
    ''' Being a background thread, the watchdog does not keep the process alive.
    ''' </summary>
    Public Function WatchTable(ByVal TableName As String, _
                               ByVal CheckField As String, _
                               ByVal LastCheck As DateTime, _
                               ByVal CallbackProcedure As SQL_TableEvent, _
                               Optional ByVal Interval As Integer = 500) As String
        '   WatchDog anlegen
        WatchDogCount += 1
        Dim strWatchKey As String = "WatchDog_" & WatchDogCount.ToString
        Dim objWatchDog As New TableWatchDog(strConnection, TableName, CheckField, LastCheck, strWatchKey, Interval, CallbackProcedure, intCommandTimeOut)
        Dim objWatchDogThread As New Threading.Thread(AddressOf objWatchDog.Watch)

        objWatchDogThread.SetApartmentState(Threading.ApartmentState.STA)
        objWatchDogThread.IsBackground = True
        ' The thread starts before it is registered. Both collections receive it under the same
        ' key immediately afterwards, and that key is what StopWatching and Dispose rely on.
        objWatchDogThread.Start()

        '   In Listen einfügen, damit der WD kontrolliert angehalten
        '   und über den Key angesprochen werden kann
        TableWatchDogs.Add(objWatchDog, strWatchKey)
        TableWatchDogThreads.Add(objWatchDogThread, strWatchKey)
        objWatchDogThread = Nothing
        objWatchDog = Nothing

        Return strWatchKey
    End Function

    ''' <summary>
    ''' Aborts the watchdog thread registered under Key, waiting up to one second per attempt until
    ''' it reports Aborted, Stopped or Unstarted. It then removes the thread and the watchdog from
    ''' both collections. An unknown key makes the Collection lookup throw, and there is no Try
    ''' here.
    ''' </summary>
    Public Sub StopWatching(ByVal Key As String)
        Dim objTWDThread As Threading.Thread
        objTWDThread = CType(TableWatchDogThreads(Key), Threading.Thread)
        If objTWDThread IsNot Nothing Then
            While (objTWDThread.ThreadState And Threading.ThreadState.Aborted) = 0 AndAlso _
                  (objTWDThread.ThreadState And Threading.ThreadState.Stopped) = 0 AndAlso _
                  (objTWDThread.ThreadState And Threading.ThreadState.Unstarted) = 0
                objTWDThread.Priority = Threading.ThreadPriority.Normal
                objTWDThread.Abort()
                objTWDThread.Join(1000)
            End While

            '   Aus der Listen löschen
            TableWatchDogThreads.Remove(Key)
            TableWatchDogs.Remove(Key)

        End If
    End Sub

    ''' <summary>
    ''' Same as the key overload, but addresses the 1-based Collection position. Removing an entry
    ''' shifts later positions down, which is why Dispose calls this from the highest index
    ''' downward.
    ''' </summary>
    Public Sub StopWatching(ByVal Index As Integer)
        Dim objTWDThread As Threading.Thread
        objTWDThread = CType(TableWatchDogThreads(Index), Threading.Thread)
        If objTWDThread IsNot Nothing Then
            While (objTWDThread.ThreadState And Threading.ThreadState.Aborted) = 0 AndAlso _
                  (objTWDThread.ThreadState And Threading.ThreadState.Stopped) = 0 AndAlso _
                  (objTWDThread.ThreadState And Threading.ThreadState.Unstarted) = 0
                objTWDThread.Priority = Threading.ThreadPriority.Normal
                objTWDThread.Abort()
                objTWDThread.Join(1000)
            End While

            '   Aus der Listen löschen
            TableWatchDogThreads.Remove(Index)
            TableWatchDogs.Remove(Index)

        End If
    End Sub

#End Region

End Class
