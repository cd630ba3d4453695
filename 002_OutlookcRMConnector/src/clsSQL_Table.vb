' Binds one named DataTable in a DataSet to SQL Server through a SqlDataAdapter: it loads the
' table with the select command and writes row changes back with the insert, update and delete
' commands. The constructor taking clsDb_SQL gets its connection and DataSet from that object, and
' it opens and closes the connection around each Load and Save. The other constructor uses the
' connection and DataSet it is given and leaves the connection state to the caller. Callers build
' the write commands with Commands_AutoGenerate or the Command_ properties, add parameters, call
' Load, edit through Item, Row_Add and Row_Remove, then call Save. Failures are caught, logged,
' kept in LastError and returned as False instead of being raised.
Imports UNI_Logger

Public Class clsSQL_Table
    Implements IDisposable

    ''' <summary>
    ''' Message of the most recent failure. It is overwritten on each error and never cleared on
    ''' success, so only read it after a method has returned False.
    ''' </summary>
    Public LastError As String
    ''' <summary>
    ''' When True, Load sets MissingSchemaAction.AddWithKey, so Fill also brings in primary key,
    ''' identity and MaxLength information from the result schema.
    ''' </summary>
    Public UseAutoIDs As Boolean = False

    Protected Disposed As Boolean = False

    ''' <summary>
    ''' Only set by the clsDb_SQL constructor; the other constructor leaves it Nothing.
    ''' </summary>
    Private objDb As clsDb_SQL = Nothing
    Private objConnection As clsSQL_Connection = Nothing
    ''' <summary>
    ''' DataSet shared with other users; this instance owns only the table named by Name inside it.
    ''' </summary>
    Private objDatabase As DataSet = Nothing
    Private objDataAdapter As SqlClient.SqlDataAdapter = Nothing

    Private Name As String = String.Empty
    ''' <summary>
    ''' Dirty flag: edits set it, while Load and a fully successful Save clear it.
    ''' </summary>
    Private bolChanges As Boolean = False
    ''' <summary>
    ''' True only for the clsDb_SQL constructor; Load and Save then call Connect before their work
    ''' and DisConnect in their Finally blocks.
    ''' </summary>
    Private bolManageConnection As Boolean = False

    ''' <summary>
    ''' Insert, update and delete commands stay Nothing after either constructor until
    ''' Commands_AutoGenerate or the Command_ setters assign them.
    ''' </summary>
    Public Sub New(ByRef Db_Connection As clsDb_SQL, ByVal SelectCommand As String, ByVal TableName As String)

        bolManageConnection = True

        objDb = Db_Connection
        objConnection = objDb.Get_Connection()
        Name = TableName
        objDataAdapter = New SqlClient.SqlDataAdapter(SelectCommand, objConnection.Connection)
        objDatabase = objDb.Database

    End Sub

    ''' <summary>
    ''' The caller must open the connection before Load or Save; otherwise both return False without
    ''' touching the database.
    ''' </summary>
    Public Sub New(ByRef Db_Connection As clsSQL_Connection, ByRef Db_Database As DataSet, ByVal SelectCommand As String, ByVal Tablename As String)

        bolManageConnection = False

        objConnection = Db_Connection
        Name = Tablename
        objDataAdapter = New SqlClient.SqlDataAdapter(SelectCommand, objConnection.Connection)
        objDatabase = Db_Database

    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Standard dispose pattern. Managed resources are released only when disposing is True, and
    ''' the Disposed flag stops a second call from repeating the work.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        If Not Me.Disposed Then
            If disposing Then
                If objDataAdapter IsNot Nothing Then
                    objDataAdapter.Dispose()
                    objDataAdapter = Nothing
                End If
                If objConnection IsNot Nothing Then
                    ' The connection reference is only dropped here; DisConnect is not called.
                    objConnection = Nothing
                End If
                If objDatabase IsNot Nothing Then
                    ' Removes this instance's table from the shared DataSet, so a later instance
                    ' with the same name starts with an empty table.
                    If Name.Length > 0 AndAlso objDatabase.Tables.Contains(Name) Then
                        objDatabase.Tables.Remove(Name)
                    End If
                    objDatabase = Nothing
                End If
                If objDb IsNot Nothing Then
                    objDb = Nothing
                End If
                Call System.GC.Collect()
            End If
        End If
        Me.Disposed = True

    End Sub

    Public Property IsDirty() As Boolean
        Get
            Return bolChanges
        End Get
        Set(ByVal value As Boolean)
            bolChanges = value
        End Set
    End Property

    Public ReadOnly Property TableName() As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' DataTableCollection returns Nothing for an unknown name, so this is Nothing until Load has
    ''' added the table.
    ''' </summary>
    Public ReadOnly Property Table() As DataTable
        Get
            Return objDatabase.Tables(Name)
        End Get
    End Property

    ''' <summary>
    ''' The empty Catch turns the NullReferenceException raised before the first Load into a count
    ''' of 0.
    ''' </summary>
    Public ReadOnly Property ColCount() As Integer
        Get
            Dim intCount As Integer = 0
            Try
                intCount = objDatabase.Tables(Name).Columns.Count
            Catch
            End Try
            Return intCount
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Dim intCount As Integer = 0
            Try
                intCount = objDatabase.Tables(Name).Rows.Count
            Catch
            End Try
            Return intCount
        End Get
    End Property

    ''' <summary>
    ''' True only when all three write commands are missing or have empty text. For example, with
    ''' only an UpdateCommand set the result is False, and Save will run.
    ''' </summary>
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            With objDataAdapter
                If (.InsertCommand Is Nothing OrElse .InsertCommand.CommandText.Length = 0) And _
                    (.UpdateCommand Is Nothing OrElse .UpdateCommand.CommandText.Length = 0) And _
                    (.DeleteCommand Is Nothing OrElse .DeleteCommand.CommandText.Length = 0) Then

                    Return True
                End If
            End With

            Return False
        End Get
    End Property

    ''' <summary>
    ''' SqlCommandBuilder derives the three write commands from the adapter's select command. The
    ''' select has to return a key column for update and delete to be generated, or the builder
    ''' throws and the method returns False. The brackets quote column names such as reserved words.
    ''' </summary>
    Public Function Commands_AutoGenerate() As Boolean

        Dim bolRet As Boolean = False

        Try
            Dim objBuilder As New System.Data.SqlClient.SqlCommandBuilder(objDataAdapter)
            objBuilder.QuotePrefix = "["
            objBuilder.QuoteSuffix = "]"

            objDataAdapter.InsertCommand = objBuilder.GetInsertCommand()
            objDataAdapter.UpdateCommand = objBuilder.GetUpdateCommand()
            objDataAdapter.DeleteCommand = objBuilder.GetDeleteCommand()

            ' Success is measured by whether at least one write command now has text.
            bolRet = Not IsReadOnly

            If Not bolRet Then
                LastError = "Auto-Generierung der SQL-Commands fehlgeschlagen!"
                objLogger.Write(LastError, Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If


        Catch ex As SqlClient.SqlException
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        Return bolRet

    End Function

    ''' <summary>
    ''' The setter creates a new SqlCommand on the current connection, so any parameters or
    ''' transaction set on the previous select command are lost.
    ''' </summary>
    Public Property Command_Select() As String
        Get
            Return objDataAdapter.SelectCommand.CommandText
        End Get
        Set(ByVal Value As String)
            objDataAdapter.SelectCommand = New SqlClient.SqlCommand(Value, objConnection.Connection)
        End Set
    End Property

    ''' <summary>
    ''' The getter throws a NullReferenceException when no insert command has been assigned; the
    ''' same holds for Command_Update and Command_Delete.
    ''' </summary>
    Public Property Command_Insert() As String
        Get
            Return objDataAdapter.InsertCommand.CommandText
        End Get
        Set(ByVal Value As String)
            objDataAdapter.InsertCommand = New SqlClient.SqlCommand(Value, objConnection.Connection)
        End Set
    End Property

    Public Property Command_Update() As String
        Get
            Return objDataAdapter.UpdateCommand.CommandText
        End Get
        Set(ByVal Value As String)
            objDataAdapter.UpdateCommand = New SqlClient.SqlCommand(Value, objConnection.Connection)
        End Set
    End Property

    Public Property Command_Delete() As String
        Get
            Return objDataAdapter.DeleteCommand.CommandText
        End Get
        Set(ByVal Value As String)
            objDataAdapter.DeleteCommand = New SqlClient.SqlCommand(Value, objConnection.Connection)
        End Set
    End Property

    ''' <summary>
    ''' Bit flags that can be combined; for example, CmdInsert Or CmdUpdate = 6. The zero value
    ''' CmdAll is tested separately by callers, because 0 And any flag is 0 and could never match a
    ''' flag.
    ''' </summary>
    Public Enum ParamCmdTarget
        CmdAll = 0
        CmdSelect = 1
        CmdInsert = 2
        CmdUpdate = 4
        CmdDelete = 8
    End Enum

    ''' <summary>
    ''' A separate SqlParameter is created for each targeted command, because a SqlParameter can
    ''' belong to only one parameter collection. For example, with target 6, the test 6 And 2 = 2
    ''' adds to insert, 6 And 4 = 4 adds to update, and 6 And 1 = 0 skips select. If a targeted
    ''' command is Nothing, the exception returns False, and parameters already added to earlier
    ''' commands stay.
    ''' </summary>
    Public Function Parameter_Add(ByVal CommandTarget As ParamCmdTarget, ByVal ParamName As String, ByVal DataType As DbType _
                        , Optional ByVal SourceColumn As String = "", Optional ByVal Size As Short = 0 _
                        , Optional ByVal Value As Object = Nothing _
                        , Optional ByVal Direction As ParameterDirection = Nothing) As Boolean

        Dim bolRet As Boolean = False

        Try
            Dim objParam As SqlClient.SqlParameter

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdSelect) = ParamCmdTarget.CmdSelect Then
                objParam = Parameter_Create(ParamName, DataType, SourceColumn, Size, Value, Direction)
                objDataAdapter.SelectCommand.Parameters.Add(objParam)
                objParam = Nothing
            End If

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdInsert) = ParamCmdTarget.CmdInsert Then
                objParam = Parameter_Create(ParamName, DataType, SourceColumn, Size, Value, Direction)
                objDataAdapter.InsertCommand.Parameters.Add(objParam)
                objParam = Nothing
            End If

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdUpdate) = ParamCmdTarget.CmdUpdate Then
                objParam = Parameter_Create(ParamName, DataType, SourceColumn, Size, Value, Direction)
                objDataAdapter.UpdateCommand.Parameters.Add(objParam)
                objParam = Nothing
            End If

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdDelete) = ParamCmdTarget.CmdDelete Then
                objParam = Parameter_Create(ParamName, DataType, SourceColumn, Size, Value, Direction)
                objDataAdapter.DeleteCommand.Parameters.Add(objParam)
                objParam = Nothing
            End If

            bolRet = True

        Catch ex As SqlClient.SqlException
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        Return bolRet

    End Function

    ''' <summary>
    ''' Only values that differ from the defaults are copied. An empty SourceColumn, Size 0, a Value
    ''' of Nothing and a Direction of 0 leave the SqlParameter's own defaults in place.
    ''' </summary>
    Private Function Parameter_Create(ByVal ParamName As String, ByVal DataType As DbType, Optional ByVal SourceColumn As String = "", Optional ByVal Size As Short = 0, Optional ByVal Value As Object = Nothing, Optional ByVal Direction As ParameterDirection = Nothing) As SqlClient.SqlParameter

        Dim objParam As New SqlClient.SqlParameter()

        With objParam
            .ParameterName = ParamName
            .DbType = DataType
            If SourceColumn <> "" Then .SourceColumn = SourceColumn
            If Size > 0 Then .Size = Size
            If Value IsNot Nothing Then .Value = Value
            If Direction > 0 Then .Direction = Direction
        End With

        Return objParam

    End Function

    ''' <summary>
    ''' Uses the same flag test as Parameter_Add. A Nothing command raises an exception that returns
    ''' False, and collections already cleared before it stay cleared.
    ''' </summary>
    Public Function Parameters_RemoveAll(ByVal CommandTarget As ParamCmdTarget) As Boolean

        Dim bolRet As Boolean = False

        Try
            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdSelect) = ParamCmdTarget.CmdSelect Then
                objDataAdapter.SelectCommand.Parameters.Clear()
            End If

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdInsert) = ParamCmdTarget.CmdInsert Then
                objDataAdapter.InsertCommand.Parameters.Clear()
            End If

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdUpdate) = ParamCmdTarget.CmdUpdate Then
                objDataAdapter.UpdateCommand.Parameters.Clear()
            End If

            If CommandTarget = ParamCmdTarget.CmdAll Or (CommandTarget And ParamCmdTarget.CmdDelete) = ParamCmdTarget.CmdDelete Then
                objDataAdapter.DeleteCommand.Parameters.Clear()
            End If

            bolRet = True

        Catch ex As SqlClient.SqlException
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        Return bolRet

    End Function


    ''' <summary>
    ''' Existing rows are cleared before connecting, so a failed connect or fill leaves the table
    ''' empty. If the connection is not open afterwards, the method returns False without logging.
    ''' </summary>
    Public Function Load(Optional ByVal UpdateMode As LoadOption = LoadOption.OverwriteChanges) As Boolean

        Dim bolRet As Boolean = False

        ' # Refresh data #
        If Me.RowCount > 0 Then
            Me.Table.Rows.Clear()
        End If

        If bolManageConnection Then objConnection.Connect()
        If objConnection.IsConnected Then
            Try
                With objDataAdapter
                    ' Filled rows are marked Unchanged rather than Added; otherwise the next Save
                    ' would try to insert every loaded row again.
                    .AcceptChangesDuringFill = True
                    .FillLoadOption = UpdateMode

                    ' A SqlCommand run on a connection with an open local transaction must carry
                    ' that transaction or it throws. All four commands are assigned here, so each
                    ' of them must exist, or the exception makes Load return False.
                    If objConnection.IsInTransaction Then
                        .SelectCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                        .InsertCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                        .UpdateCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                        .DeleteCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                    End If

                    If UseAutoIDs Then
                        .MissingSchemaAction = MissingSchemaAction.AddWithKey
                    End If

                    ' The table is created empty if absent, and Fill then adds the columns from
                    ' the select result.
                    If Not objDatabase.Tables.Contains(Name) Then
                        objDatabase.Tables.Add(Name)
                    End If
                    .Fill(objDatabase, Name)
                    bolChanges = False
                End With

                bolRet = True

            Catch ex As SqlClient.SqlException
                LastError = ex.Message
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            Catch ex As Exception
                LastError = ex.Message
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            Finally
                If bolManageConnection Then objConnection.DisConnect()
            End Try

        End If

        Return bolRet

    End Function

    ''' <summary>
    ''' Only works when at least one write command exists. With IgnoreErrors True, rows that fail
    ''' are marked with RowError and the remaining rows are still sent. With False, the first
    ''' failure raises an exception, is caught and returns False.
    ''' </summary>
    Public Function Save(Optional ByVal IgnoreErrors As Boolean = False) As Boolean

        Dim bolRet As Boolean = False

        If Not Me.IsReadOnly Then
            If bolManageConnection Then objConnection.Connect()
            If objConnection.IsConnected Then
                Try
                    With objDataAdapter
                        If objConnection.IsInTransaction Then
                            .SelectCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                            .InsertCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                            .UpdateCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                            .DeleteCommand.Transaction = CType(objConnection.CurrentTransaction, SqlClient.SqlTransaction)
                        End If

                        .ContinueUpdateOnError = IgnoreErrors
                        .AcceptChangesDuringUpdate = True
                        ' For each row, Update runs the insert, update or delete command that
                        ' matches its RowState.
                        .Update(objDatabase, Name)

                    End With

                    ' Every failed row is logged with its 1-based position, and LastError keeps
                    ' only the last one. For example, if rows 0 and 3 fail, records 1 and 4 are
                    ' logged, and the method returns False with IsDirty still True. The
                    ' AcceptChanges that follows still marks every row Unchanged, so the failed
                    ' rows are not resent by a later Save.
                    If objDatabase.Tables(Name).HasErrors Then
                        With objDatabase.Tables(Name)
                            Dim intRec As Integer
                            For intRec = 0 To .Rows.Count - 1
                                If .Rows(intRec).HasErrors Then
                                    LastError = "Fehler in Datensatz " & (intRec + 1).ToString() & ": " & CStr(.Rows(intRec).RowError.ToString())
                                    objLogger.Write(LastError, Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Next
                        End With
                    Else
                        bolChanges = False
                        bolRet = True
                    End If

                    ' # Trigger AcceptChanges by last executed UPDATE for InsertIDs #
                    objDatabase.Tables(Name).AcceptChanges()

                Catch ex As SqlClient.SqlException
                    LastError = ex.Message
                    objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                Finally
                    If bolManageConnection Then objConnection.DisConnect()
                End Try
            Else
                ' Reached when the connection could not be opened, or, for a caller-managed
                ' connection, when it was not open.
                objLogger.Write("No database connection", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Else
            objLogger.Write("Table is 'read-only'", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return bolRet

    End Function

    ''' <summary>
    ''' Each field is matched to a column by comparing Caption case-insensitively, and Caption
    ''' defaults to the column name. Fields with no matching column are skipped silently. NewRow
    ''' runs before the Try, so calling this before Load raises to the caller instead of returning
    ''' False.
    ''' </summary>
    Public Function Row_Add(ByVal Values As clsSQL_RowField(), Optional ByVal Position As Integer = -1) As Boolean

        Dim bolRet As Boolean = False

        Dim objRow As DataRow = objDatabase.Tables(Name).NewRow()

        Try
            With objDatabase.Tables(Name)
                Dim intFields As Integer
                For intFields = 0 To UBound(Values)
                    Dim intColumn As Integer
                    For intColumn = 0 To .Columns.Count - 1
                        If .Columns(intColumn).Caption.ToUpper() = UCase(Values(intFields).FieldName) Then
                            objRow.Item(intColumn) = Values(intFields).FieldValue
                            Exit For
                        End If
                    Next
                Next
            End With

            ' A negative Position or one beyond the row count appends the row. For example, with 3
            ' rows, Position 5 appends at index 3, and Position 1 inserts at index 1.
            If Position < 0 Or Position > objDatabase.Tables(Name).Rows.Count Then
                objDatabase.Tables(Name).Rows.Add(objRow)
            Else
                objDatabase.Tables(Name).Rows.InsertAt(objRow, Position)
            End If

            bolChanges = True
            bolRet = True

        Catch ex As SqlClient.SqlException
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Finally
            objRow = Nothing
        End Try
        Return bolRet

    End Function

    ''' <summary>
    ''' Delete only marks a loaded row as Deleted, and the database row is removed on Save. A row
    ''' added since the last accept is dropped at once. Deleted rows stay in Rows until
    ''' AcceptChanges, so later indexes do not shift. An index past the end returns False without
    ''' logging, and a negative index throws and returns False.
    ''' </summary>
    Public Function Row_Remove(ByVal Row As Integer) As Boolean

        Dim bolRet As Boolean = False

        Try
            If Row < objDatabase.Tables(Name).Rows.Count Then
                objDatabase.Tables(Name).Rows(Row).Delete()

                bolChanges = True
                bolRet = True
            End If

        Catch ex As SqlClient.SqlException
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        Return bolRet

    End Function

    ''' <summary>
    ''' A Nothing row raises a NullReferenceException that is caught and returns False.
    ''' </summary>
    Public Function Row_Remove(ByVal Row As DataRow) As Boolean

        Dim bolRet As Boolean = False

        Try
            Row.Delete()

            bolChanges = True
            bolRet = True

        Catch ex As SqlClient.SqlException
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

        Return bolRet

    End Function

    ''' <summary>
    ''' Column is either a column name or a numeric index. A numeric string such as "2" has type
    ''' String, so it is looked up as a name, not as an index. Any other type leaves intColumn at
    ''' its default 0, so the first column is used. The getter returns DBNull.Value for null fields
    ''' and Nothing for an unknown row or column. Reading a row marked Deleted throws, and that is
    ''' logged as well.
    ''' </summary>
    Default Public Property Item(ByVal Row As Integer, ByVal Column As Object) As Object
        Get
            Try
                With objDatabase.Tables(Name)
                    Dim intColumn As Integer
                    If Row >= 0 And Row < .Rows.Count Then
                        If Column.GetType() Is GetType(String) Then
                            If .Columns.Contains(Column.ToString()) Then
                                intColumn = .Columns.IndexOf(Column.ToString())
                            Else
                                intColumn = -1
                            End If
                        ElseIf IsNumeric(Column) Then
                            intColumn = CInt(Column)
                        End If

                        If intColumn >= 0 And intColumn < .Columns.Count Then
                            Return .Rows(Row)(intColumn)
                        Else
                            objLogger.Write("Field '" & Column.ToString() & "' not found", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            Return Nothing
                        End If
                    Else
                        objLogger.Write("Record '" & Row & "' not found", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Return Nothing
                    End If
                End With

            Catch ex As SqlClient.SqlException
                LastError = ex.Message
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Return Nothing

            Catch ex As Exception
                LastError = ex.Message
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Return Nothing
            End Try
        End Get

        Set(ByVal value As Object)
            ' The setter resolves the row and column the same way as the getter, and any
            ' successful write sets IsDirty even when the value is unchanged.
            Try
                With objDatabase.Tables(Name)
                    Dim intColumn As Integer
                    If Row >= 0 And Row < .Rows.Count Then
                        If Column.GetType() Is GetType(String) Then
                            If .Columns.Contains(Column.ToString()) Then
                                intColumn = .Columns.IndexOf(Column.ToString())
                            Else
                                intColumn = -1
                            End If
                        ElseIf IsNumeric(Column) Then
                            intColumn = CInt(Column)
                        End If

                        If intColumn >= 0 And intColumn < .Columns.Count Then
                            ' String values are cut to the column's MaxLength, which is set only
                            ' when schema information was loaded, for example through UseAutoIDs;
                            ' otherwise it is -1 and no cut happens. For example, with MaxLength
                            ' 10, "ABCDEFGHIJKL" is stored as "ABCDEFGHIJ". A Nothing value in
                            ' such a column raises a NullReferenceException that is caught and
                            ' logged.
                            If .Columns(intColumn).DataType Is GetType(String) And .Columns(intColumn).MaxLength > 0 Then
                                If value.ToString().Length > .Columns(intColumn).MaxLength Then
                                    .Rows(Row)(intColumn) = value.ToString().Substring(0, .Columns(intColumn).MaxLength)
                                Else
                                    .Rows(Row)(intColumn) = value
                                End If
                            Else
                                .Rows(Row)(intColumn) = value
                            End If

                            bolChanges = True

                        Else
                            objLogger.Write("Field '" & Column.ToString() & "' not found", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    Else
                        objLogger.Write("Record '" & Row.ToString() & "' not found", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End With

            Catch ex As SqlClient.SqlException
                LastError = ex.Message
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            Catch ex As Exception
                LastError = ex.Message
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            End Try
        End Set
    End Property

End Class

''' <summary>
''' One name and value pair passed to Row_Add, where FieldName is matched against column captions
''' without regard to case.
''' </summary>
Public Class clsSQL_RowField

    Public FieldName As String = String.Empty
    Public FieldValue As Object

End Class
