' Keeps per-application, per-user string settings in the SQL Server table uni_DbRegistry,
' organised as sections holding entries with values, much like a registry. The constructor checks
' that the table exists and creates it if needed; only after that succeeds does it store the
' connection, the user name, the application name and a clsCryptString instance, and every later
' method relies on these. Rows whose User is 'MasterTemplate' act as shared defaults. The listing
' methods merge them with the current user's rows, GetValue falls back to them, and SetValue keeps
' a user row only while its value differs from the template's. Every text value put into SQL goes
' through SqlText, and the public methods after the constructor catch exceptions, log them and
' report failure through their return value.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Each public method takes optional AppName and UserName; an empty string selects the application
''' and user captured at construction, so rows are partitioned by both.
''' </summary>
Public Class clsSQL_Registry
    Implements IDisposable


#Region "Declarations"

    ''' <summary>
    ''' Holds the latest error text set by the constructor and the read methods; the write and
    ''' delete methods log objDb.LastError instead of setting this.
    ''' </summary>
    Public LastError As String

    ''' <summary>
    ''' Guards Dispose(Boolean) so its cleanup runs at most once.
    ''' </summary>
    Protected Disposed As Boolean = False

    ''' <summary>
    ''' Caller's connection, stored only when the registry table was found or created; it is not
    ''' disposed by this class.
    ''' </summary>
    Private objDb As clsDb_SQL
    ''' <summary>
    ''' Used by GetValue and SetValue when decryption or encryption is requested, together with the
    ''' key from Crypting_GetINIKey.
    ''' </summary>
    Private objCrypting As clsCryptString
    ''' <summary>
    ''' Default value for the Application column, taken from the assembly title or file name in the
    ''' constructor.
    ''' </summary>
    Private strApplication As String = String.Empty
    ''' <summary>
    ''' Default value for the User column, taken from the UserName passed to the constructor.
    ''' </summary>
    Private strUser As String = String.Empty
    ''' <summary>
    ''' True only when the table already existed, or when both CREATE TABLE and the following ALTER
    ''' TABLE succeeded.
    ''' </summary>
    Private bolReady As Boolean = False
    ''' <summary>
    ''' Passed to every clsSQL_Reader this class creates.
    ''' </summary>
    Private intCommandTimeOut As Integer = 0


#End Region


#Region "Construction / Destruction"


    ''' <summary>
    ''' Runs a sysobjects lookup for a user table named uni_DbRegistry, creates the table when no
    ''' row comes back, and only then stores its state. If this fails, the fields used by the other
    ''' methods stay unset. The constructor itself has no Try block.
    ''' </summary>
    Public Sub New(
        ByRef Db_Connection As clsDb_SQL,
        ByVal UserName As String,
        Optional ByVal CommandTimeOut As Integer = 0
    )

        intCommandTimeOut = CommandTimeOut

        ' The sysobjects check runs through this reader, while the DDL statements go through
        ' Db_Connection.Execute_Command.
        Dim objSQLReader As New clsSQL_Reader(Db_Connection, intCommandTimeOut)
        Dim strSQL As String = String.Empty

        With objSQLReader

            ' Prüfen, ob bereits eine Registry-Tabelle existiert
            If .Get_QueryResult("SELECT * FROM [dbo].[sysobjects] WHERE ([id] = object_id(N'[dbo].[uni_DbRegistry]')) AND (OBJECTPROPERTY(id, N'IsUserTable') = 1)", CommandBehavior.SingleRow) Then
                ' A successful query with no rows means the table does not exist yet; a failed
                ' query goes to the Else branch further down.
                If .ResultSet IsNot Nothing AndAlso
                   .ResultSet.HasRows Then

                    ' Eine uni_DbRegistry-Tabelle ist bereits vorhanden
                    bolReady = True

                Else

                    ' Keine Registry-Tabelle vorhanden, soll eine neue erstellt werden?
                    strSQL = "CREATE TABLE [dbo].[uni_DbRegistry] (" & vbNewLine &
                          "[SID_uni_DbRegistry]  uniqueidentifier ROWGUIDCOL  NOT NULL, " & vbNewLine &
                          "[Application] [varchar] (50) COLLATE Latin1_General_CI_AS NULL, " & vbNewLine &
                          "[User] [varchar] (50) COLLATE Latin1_General_CI_AS NULL, " & vbNewLine &
                          "[Section] [varchar] (50) COLLATE Latin1_General_CI_AS NULL, " & vbNewLine &
                          "[Entry] [varchar] (50) COLLATE Latin1_General_CI_AS NULL, " & vbNewLine &
                          "[Value] [varchar] (1000) COLLATE Latin1_General_CI_AS NULL" & vbNewLine &
                          ") ON [PRIMARY]"

                    ' The primary key and the newid() default are added in a second statement, so
                    ' rows inserted later without a SID column still get a unique GUID.
                    If Db_Connection.Execute_Command(strSQL) Then

                        ' Primärschlüssel hinzufügen
                        strSQL = "ALTER TABLE [dbo].[uni_DbRegistry] ADD " & vbNewLine &
                              "CONSTRAINT [DF_uni_DbRegistry_SID_uni_DbRegistry] DEFAULT (newid()) FOR [SID_uni_DbRegistry], " & vbNewLine &
                              "CONSTRAINT [PK_uni_DbRegistry] PRIMARY KEY  CLUSTERED " & vbNewLine &
                              "([SID_uni_DbRegistry]) " & vbNewLine &
                              "ON [PRIMARY]"
                        ' Readiness depends on the ALTER step as well. If CREATE succeeds but
                        ' ALTER fails, bolReady stays False, no message is set here, and the
                        ' generic message further down supplies one.
                        bolReady = Db_Connection.Execute_Command(strSQL)

                    Else

                        LastError = "Erstellen der Registry-Tabelle fehlgeschlagen"
                        objLogger.Write(LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                    End If

                End If

            Else

                ' Konnte nicht auf sysobjects zugreifen -> Abbruch
                LastError = "Ermittlung der Registry-Tabelle über sysobjects fehlgeschlagen"
                objLogger.Write(LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

            End If

        End With


        ' Application, user and crypto state are assigned only in the ready case, so the error
        ' branch below leaves objDb and objCrypting as Nothing.
        If bolReady Then

            ' Applikationsdaten übernehmen
            If My.Application.Info.Title <> "" Then
                strApplication = My.Application.Info.Title
            Else
                ' Used when the assembly title is empty. For example, an AssemblyName of
                ' "Connector.exe" gives the application name "Connector".
                strApplication = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
            End If

            ' User ist:
            strUser = UserName

            objCrypting = New clsCryptString

            ' Db-Connection merken
            objDb = Db_Connection


        Else

            ' Covers the path where CREATE succeeded but ALTER failed, which sets no LastError of
            ' its own; the earlier failure paths have already logged and are not logged twice.
            If String.IsNullOrEmpty(LastError) Then
                LastError = "Erstellen der Registry-Tabelle fehlgeschlagen"
                objLogger.Write(LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Standard Dispose pattern: the real work is in Dispose(Boolean), and finalization is
    ''' suppressed afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        ' Arbeitet die Routine Dispose(Boolean) ab
        Dispose(True)

        ' Verhindern, dass der Garbage Collector
        ' Dispose für dieses Objekt erneut aufruft
        GC.SuppressFinalize(Me)

    End Sub

    ' Dieses Codemodell wird verwendet, um das Dispose-Muster zu implementieren
    Protected Overridable Sub Dispose(Disposing As Boolean)

        ' Dispose wird nur einmal ausgeführt
        If Not Disposed Then

            ' Only the crypto helper reference is released; the database connection belongs to the
            ' caller and is left untouched.
            If objCrypting IsNot Nothing Then
                objCrypting = Nothing
            End If

        End If

        ' Set outside the If, so repeated calls stay no-ops.
        Disposed = True

    End Sub


#End Region


#Region "Helpers"


    ' Hochkommas für SQL-Literale verdoppeln
    Private Shared Function SqlText(ByVal Value As String) As String

        ' Nothing is passed through unchanged; when VB concatenates Nothing into the SQL text it
        ' adds nothing.
        If Value Is Nothing Then Return Value
        ' Doubles each single quote so the value stays inside its SQL string literal; for example,
        ' O'Brien becomes O''Brien.
        Return Value.Replace("'", "''")

    End Function


#End Region


#Region "Profile User"


    ''' <summary>
    ''' Lists every distinct user with rows for the application, leaving out the shared
    ''' MasterTemplate rows. Returns Nothing, not an empty array, when there are no rows or the
    ''' query fails.
    ''' </summary>
    Public Function GetProfileNames(Optional ByVal AppName As String = "") As String()

        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        GetProfileNames = Nothing
        Dim intPos As Integer = 0
        Dim strNames() As String = Nothing

        ' An empty AppName falls back to the application captured at construction. A Nothing
        ' AppName would throw on .Length here, before the Try block.
        If AppName.Length = 0 Then AppName = strApplication

        Try

            With objSQLReader

                ' SingleResult is enough here because the statement returns one result set of
                ' single-column rows.
                If .Get_QueryResult("SELECT DISTINCT [User] FROM [dbo].[uni_DbRegistry] WHERE ([Application] = '" & SqlText(AppName) & "') AND ([User] <> 'MasterTemplate')", CommandBehavior.SingleResult) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        ' The array grows by one slot per row with ReDim Preserve. For example,
                        ' three rows give bounds 0, 0..1 and then 0..2.
                        While .ResultSet.Read
                            If intPos = 0 Then
                                ReDim strNames(0)
                            Else
                                ReDim Preserve strNames(intPos)
                            End If
                            strNames(intPos) = .ResultSet(0).ToString
                            intPos += 1
                        End While
                        ' Assigned only when at least one row was read, so callers must check for
                        ' Nothing.
                        GetProfileNames = strNames

                    End If

                Else

                    objLogger.Write("Failed to read user names from Db registry", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With

        Catch Db_Exception As SqlException

            GetProfileNames = Nothing
            LastError = Db_Exception.Message
            objLogger.Write(Db_Exception, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception

            GetProfileNames = Nothing
            LastError = ex.Message
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        objSQLReader = Nothing

    End Function


#End Region


#Region "Sections and Keys"


    ''' <summary>
    ''' Returns the distinct section names that the user or the MasterTemplate has under the
    ''' application, so sections defined only in the template still show up for every user.
    ''' </summary>
    Public Function GetSectionNames(
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As String()

        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        GetSectionNames = Nothing
        Dim intPos As Integer = 0
        Dim strNames() As String = Nothing

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            With objSQLReader

                ' IN ('MasterTemplate', user) is what merges the shared defaults with the user's
                ' own rows; DISTINCT removes sections present in both.
                If .Get_QueryResult("SELECT DISTINCT [Section] FROM [dbo].[uni_DbRegistry] WHERE ([Application] = '" & SqlText(AppName) & "') AND ([User] IN ('MasterTemplate','" & SqlText(UserName) & "'))", CommandBehavior.SingleResult) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        While .ResultSet.Read
                            If intPos = 0 Then
                                ReDim strNames(0)
                            Else
                                ReDim Preserve strNames(intPos)
                            End If
                            strNames(intPos) = .ResultSet(0).ToString
                            intPos += 1
                        End While
                        GetSectionNames = strNames

                    End If

                Else

                    objLogger.Write("Failed to load section names from Db registry", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With

        Catch Db_Exception As SqlException

            GetSectionNames = Nothing
            LastError = Db_Exception.Message
            objLogger.Write(Db_Exception, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception

            GetSectionNames = Nothing
            LastError = ex.Message
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        objSQLReader = Nothing

    End Function


    ''' <summary>
    ''' Same merge as GetSectionNames, narrowed to one section, and it returns that section's
    ''' distinct entry names or Nothing.
    ''' </summary>
    Public Function GetKeyNames(
        ByVal SectionName As String,
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As String()

        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        GetKeyNames = Nothing
        Dim intPos As Integer = 0
        Dim strNames() As String = Nothing

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            With objSQLReader

                ' SectionName is compared exactly, without LIKE, so no wildcards apply here.
                If .Get_QueryResult("SELECT DISTINCT [Entry] FROM [dbo].[uni_DbRegistry] WHERE ([Application] = '" & SqlText(AppName) & "') AND ([Section] = '" & SqlText(SectionName) & "') AND ([User] IN ('MasterTemplate','" & SqlText(UserName) & "'))", CommandBehavior.SingleResult) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        While .ResultSet.Read
                            If intPos = 0 Then
                                ReDim strNames(0)
                            Else
                                ReDim Preserve strNames(intPos)
                            End If
                            strNames(intPos) = .ResultSet(0).ToString
                            intPos += 1
                        End While
                        GetKeyNames = strNames

                    End If

                Else

                    objLogger.Write("Failed to load key names from Db registry section '" & SectionName & "' fehlgeschlagen", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With

        Catch Db_Exception As SqlException

            GetKeyNames = Nothing
            LastError = Db_Exception.Message
            objLogger.Write(Db_Exception, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception

            GetKeyNames = Nothing
            LastError = ex.Message
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Function

#End Region


#Region "GetValue / SetValue"


    ''' <summary>
    ''' Provides a boolean value which indicates if a section with the given search string exists
    ''' </summary>
    Public Function UserHasSectionsOf(
        ByVal SearchString As String,
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As Boolean

        ' The reader is built from objDb, so this needs a constructor that reached the ready
        ' state.
        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        UserHasSectionsOf = False
        Dim strSQL As String = String.Empty

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            With objSQLReader

                ' SearchString goes into LIKE, so the caller supplies the wildcards. For example,
                ' 'Mail%' matches the sections 'Mail' and 'MailFolders'; a string without % or _
                ' matches only that exact section name.
                strSQL = "SELECT COUNT(*) AS [Anzahl] FROM [dbo].[uni_DbRegistry] " &
                         "WHERE ([Section] LIKE '" & SqlText(SearchString) & "') " &
                         "AND ([Application] = '" & SqlText(AppName) & "') " &
                         "AND ([User] IN ('MasterTemplate','" & SqlText(UserName) & "'))"

                If .Get_QueryResult(strSQL, CommandBehavior.SingleRow) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        If .ResultSet.Read Then
                            ' COUNT(*) always returns exactly one row, so the result is True as
                            ' soon as the count is at least 1. It stays False when the query
                            ' fails.
                            UserHasSectionsOf = CInt(.ResultSet(0)) > 0
                        End If

                    End If

                Else

                    objLogger.Write("Failed to load section names from Db registry", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With


        Catch Db_Exception As SqlException

            LastError = Db_Exception.Message
            objLogger.Write(Db_Exception, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception

            LastError = ex.Message
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)


        End Try

        objSQLReader = Nothing

    End Function

    ''' <summary>
    ''' Finds a user who has an entry matching KeyName in the given section; the default '%' matches
    ''' any entry. MasterTemplate is not filtered out, so it can be returned as well.
    ''' </summary>
    Public Function GetUserByEntry(
        ByVal SectionName As String,
        Optional ByVal KeyName As String = "%",
        Optional ByVal AppName As String = ""
    ) As String

        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        GetUserByEntry = String.Empty

        If AppName.Length = 0 Then AppName = strApplication

        Try

            With objSQLReader

                ' The query has no ORDER BY, so when several users match, which one comes first
                ' depends on the server.
                If .Get_QueryResult("SELECT DISTINCT [User] FROM [dbo].[uni_DbRegistry] WHERE ([Application] = '" & SqlText(AppName) & "') AND ([Section] = '" & SqlText(SectionName) & "') AND ([Entry] LIKE '" & SqlText(KeyName) & "')", CommandBehavior.SingleResult) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        If .ResultSet.Read Then
                            ' Only the first row is used; an empty string means no user was found
                            ' or the query failed.
                            GetUserByEntry = .ResultSet(0).ToString
                        End If

                    End If

                Else

                    objLogger.Write("Failed to load user data of '" & KeyName & "' from Db registry section '" & SectionName, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With

        Catch Db_Exception As SqlException

            LastError = Db_Exception.Message
            objLogger.Write(Db_Exception, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception

            LastError = ex.Message
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Reads a value for one entry, preferring the user's own row over the MasterTemplate row and
    ''' the template over DefaultValue.
    ''' </summary>
    Public Function GetValue(
        ByVal SectionName As String,
        ByVal KeyName As String,
        Optional ByVal DefaultValue As String = "",
        Optional ByVal Decrypt As Boolean = False,
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As String

        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        GetValue = String.Empty
        Dim strMasterValue As String = String.Empty
        Dim strUserValue As String = String.Empty

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            ' Werte der MasterTemplate und des Users eruieren
            With objSQLReader

                ' Reads the user's row and the template row together in one query; with DISTINCT
                ' on (User, Value), duplicate identical rows collapse to one.
                If .Get_QueryResult("SELECT DISTINCT [User], [Value] FROM [dbo].[uni_DbRegistry] WHERE ([Application] = '" & SqlText(AppName) & "') AND ([Section] = '" & SqlText(SectionName) & "') AND ([Entry] = '" & SqlText(KeyName) & "') AND ([User] IN ('MasterTemplate','" & SqlText(UserName) & "'))", CommandBehavior.SingleResult) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        While .ResultSet.Read
                            ' Rows are sorted by their User column. If one user has several
                            ' different values, the row read last wins.
                            Select Case .ResultSet(0).ToString
                                Case "MasterTemplate" : strMasterValue = .ResultSet(1).ToString
                                Case UserName : strUserValue = .ResultSet(1).ToString
                            End Select
                        End While

                    End If

                Else

                    objLogger.Write("Failed to load value for '" & KeyName & "' from Db registry section '" & SectionName, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With

            ' DefaultValue is used only when the template has no value, and it is never decrypted,
            ' so it must be given in plain form.
            If strMasterValue.Length > 0 Then
                If Decrypt Then
                    strMasterValue = objCrypting.Decrypt_128Bit(strMasterValue, Crypting_GetINIKey)
                End If
            Else
                ' Kein Wert der MasterTemplate -> Defaultwert verwenden
                strMasterValue = DefaultValue
            End If

            ' Benutzerwert entschlüsseln, wenn gewünscht
            If Decrypt AndAlso strUserValue.Length > 0 Then
                strUserValue = objCrypting.Decrypt_128Bit(strUserValue, Crypting_GetINIKey)
            End If

        Catch Db_Exception As SqlException

            strMasterValue = DefaultValue
            LastError = Db_Exception.Message
            objLogger.Write(Db_Exception, "", Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception

            strMasterValue = DefaultValue
            LastError = ex.Message
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try


        ' Wenn kein User-Wert vorhanden ist -> Wert der MasterTemplate zurückgeben
        If strUserValue.Trim.Length = 0 Then
            ' Decides which value is returned. For example, a template value of "30" with a
            ' missing or whitespace-only user value returns "30"; a user value of "45" returns
            ' "45"; with neither, DefaultValue is returned.
            strUserValue = strMasterValue
        End If
        GetValue = strUserValue

    End Function

    ''' <summary>
    ''' Stores a user value as an override of the template. The table stays free of user rows whose
    ''' value equals the template, so a later template change still reaches users who did not
    ''' override it.
    ''' </summary>
    Public Function SetValue(
        ByVal SectionName As String,
        ByVal KeyName As String,
        ByVal Value As String,
        Optional ByVal Encrypt As Boolean = False,
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As Boolean

        Dim objSQLReader As New clsSQL_Reader(objDb, intCommandTimeOut)
        Dim strMasterValue As String = String.Empty
        Dim strUserValue As String = String.Empty
        Dim strSQL As String
        SetValue = False


        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        ' Wenn User-Wert verschlüsselt werden soll -> verschlüsseln
        If Encrypt Then
            ' Encrypts before the comparisons below, so the value is compared with the stored text
            ' in its encrypted form.
            Value = objCrypting.Encrypt_128Bit(Value, Crypting_GetINIKey)
        End If

        Try

            ' Werte der MasterTemplate und des Users eruieren
            With objSQLReader

                ' Same lookup as GetValue; the raw stored text of both rows is kept for the
                ' decision below.
                If .Get_QueryResult("SELECT DISTINCT [User], [Value] FROM [dbo].[uni_DbRegistry] WHERE ([Application] = '" & SqlText(AppName) & "') AND ([Section] = '" & SqlText(SectionName) & "') AND ([Entry] = '" & SqlText(KeyName) & "') AND ([User] IN ('MasterTemplate','" & SqlText(UserName) & "'))", CommandBehavior.SingleResult) Then

                    If .ResultSet IsNot Nothing AndAlso
                       .ResultSet.HasRows Then

                        While .ResultSet.Read
                            Select Case .ResultSet(0).ToString
                                Case "MasterTemplate" : strMasterValue = .ResultSet(1).ToString
                                Case UserName : strUserValue = .ResultSet(1).ToString
                            End Select
                        End While

                    End If

                Else

                    objLogger.Write("Failed to load value for '" & KeyName & "' from Db registry section '" & SectionName, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If

            End With

            ' With no template row, strMasterValue is empty, so an empty Value also takes this
            ' branch. In that branch the user row is deleted if present, and otherwise nothing is
            ' written.
            If Value = strMasterValue Then

                ' Wert ist im Masterset und im Userset identisch -> Alles ok, wenn Wert nicht übereinstimmen -> DELETE
                If strUserValue.Length > 0 Then

                    ' The user's row matches the template, so removing it lets GetValue fall back
                    ' to the template. For example, with template "10" and user "12", setting "10"
                    ' deletes the user row.
                    strSQL = "DELETE FROM [dbo].[uni_DbRegistry]" & vbNewLine &
                             " WHERE ([Application] = '" & SqlText(AppName) & "')" & vbNewLine &
                             "   AND ([Section] = '" & SqlText(SectionName) & "')" & vbNewLine &
                             "   AND ([Entry] = '" & SqlText(KeyName) & "')" & vbNewLine &
                             "   AND [User] = '" & SqlText(UserName) & "'"

                    ' Only this DELETE sets the result in this branch; when there was no user row,
                    ' nothing runs and SetValue stays False.
                    SetValue = objDb.Execute_Command(strSQL)

                Else
                    ' Wert ist im MasterSet aber auch nicht im Userset -> Alles ok
                End If

            Else

                ' An existing user row is updated in place; with no user row, a new one is
                ' inserted. For example, with template "10" and no user row, setting "12" inserts
                ' ("12" for this user).
                If strUserValue.Length > 0 Then

                    ' Wert ist im MasterSet und/oder im Userset unterschiedlich -> UPDATE oder DELETE
                    ' Gibt es einen Userwert?
                    If Value <> strUserValue Then
                        ' Skipped when the user row already holds this exact value, and SetValue
                        ' then stays False.
                        strSQL = "UPDATE [dbo].[uni_DbRegistry]" & vbNewLine &
                                 "   SET [Value] = '" & SqlText(Value) & "'" & vbNewLine &
                                 " WHERE ([Application] = '" & SqlText(AppName) & "')" & vbNewLine &
                                 "   AND ([Section] = '" & SqlText(SectionName) & "')" & vbNewLine &
                                 "   AND ([Entry] = '" & SqlText(KeyName) & "')" & vbNewLine &
                                 "   AND ([User] = '" & SqlText(UserName) & "')"

                        SetValue = objDb.Execute_Command(strSQL)
                    Else
                        ' Wert stimmt mit Userwert überein, alles ok
                    End If
                Else
                    ' Wert ist im MasterSet, aber im Userset nicht enthalten
                    strSQL = "INSERT INTO [uni_DbRegistry]        ([Application],[User],[Section],[Entry],[Value]) " &
                             "VALUES ('" & SqlText(AppName) & "','" & SqlText(UserName) & "','" & SqlText(SectionName) & "','" & SqlText(KeyName) & "','" & SqlText(Value) & "')"

                    SetValue = objDb.Execute_Command(strSQL)
                End If

            End If

            ' Every path that ran no statement also arrives here with False and logs
            ' objDb.LastError.
            If Not SetValue Then
                objLogger.Write(objDb.LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Catch ex As Exception

            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Removes one entry for the given user only; MasterTemplate rows are deleted only when
    ''' UserName is 'MasterTemplate'. Afterwards, GetValue returns the template value again.
    ''' </summary>
    Public Function DeleteKey(
        ByVal SectionName As String,
        ByVal KeyName As String,
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As Boolean

        Dim strSQL As String
        DeleteKey = False

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            ' The result comes from Execute_Command, so deleting an entry that does not exist
            ' succeeds or fails according to that method.
            strSQL = "DELETE FROM [dbo].[uni_DbRegistry]" & vbNewLine &
                     " WHERE ([Application] = '" & SqlText(AppName) & "')" & vbNewLine &
                     "   AND ([Section] = '" & SqlText(SectionName) & "')" & vbNewLine &
                     "   AND ([Entry] = '" & SqlText(KeyName) & "')" & vbNewLine &
                     "   AND ([User] = '" & SqlText(UserName) & "')"

            DeleteKey = objDb.Execute_Command(strSQL)

            If Not DeleteKey Then
                objLogger.Write(objDb.LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Catch ex As Exception

            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Removes every entry of one section for the given user, leaving the template's rows of that
    ''' section in place.
    ''' </summary>
    Public Function DeleteSection(
        ByVal SectionName As String,
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As Boolean

        Dim strSQL As String
        DeleteSection = False

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            ' With no [Entry] condition, all of the user's rows in that section are matched.
            strSQL = "DELETE FROM [dbo].[uni_DbRegistry]" & vbNewLine &
                     " WHERE ([Application] = '" & SqlText(AppName) & "')" & vbNewLine &
                     "   AND ([Section] = '" & SqlText(SectionName) & "')" & vbNewLine &
                     "   AND ([User] = '" & SqlText(UserName) & "')"

            DeleteSection = objDb.Execute_Command(strSQL)

            If Not DeleteSection Then
                objLogger.Write(objDb.LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Catch ex As Exception

            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Removes all rows of one user under the application, so every later read for that user falls
    ''' back to the MasterTemplate values or to the defaults.
    ''' </summary>
    Public Function DeleteUserProfile(
        Optional ByVal AppName As String = "",
        Optional ByVal UserName As String = ""
    ) As Boolean

        Dim strSQL As String
        DeleteUserProfile = False

        If AppName.Length = 0 Then AppName = strApplication
        If UserName.Length = 0 Then UserName = strUser

        Try

            ' Only Application and User are filtered; passing 'MasterTemplate' as UserName would
            ' remove the shared defaults for the whole application.
            strSQL = "DELETE FROM [dbo].[uni_DbRegistry]" & vbNewLine &
                     " WHERE ([Application] = '" & SqlText(AppName) & "')" & vbNewLine &
                     "   AND ([User] = '" & SqlText(UserName) & "')"

            DeleteUserProfile = objDb.Execute_Command(strSQL)

            If Not DeleteUserProfile Then
                objLogger.Write(objDb.LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If

        Catch ex As Exception

            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Function


#End Region


End Class
