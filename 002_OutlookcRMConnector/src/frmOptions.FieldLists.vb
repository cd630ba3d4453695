' Fills the options form's SQL Server dropdowns and grid value lists: the server list, the
' databases on a chosen server, the SQL users of a database, the tables, procedures and fields of
' the configured database, lookup values for type, direction, priority and status, and the login
' names of the CRM users. Every control exists twice, once for the "Net" section and once for the
' "Local" section, and each method picks its set from a section string or from the name of the
' combo it receives. objDb_Config is the shared connection: SetModelConnection sets it, and the
' table, procedure, field, user and lookup fills read it and do nothing while it is Nothing.
' Servers are filled before databases, because the database and CRM user fills read the server
' from the selected server combo. After filling, most combos restore the value stored in
' objConnector.Settings, selecting it when it is listed and typing it as text when it is not.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports UNI_Logger
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UIElementDrawParams
Imports Infragistics.Win.UltraWinEditors
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends editing of the active grid cell so that a value still held in the cell editor is
    ''' written to its row; nothing happens when no cell is active or the active cell is not in edit
    ''' mode.
    ''' </summary>
    Private Sub FinalizeOptionsGrid()
        If (grdGeneral.ActiveCell IsNot Nothing AndAlso grdGeneral.ActiveCell.IsInEditMode) Then grdGeneral.PerformAction(UltraGridAction.ExitEditMode)
    End Sub
    ''' <summary>
    ''' Picks a working connection for objDb_Config in three steps: the given section's controls,
    ''' then the opposite section's controls, then the connector's own objDb while the connector is
    ''' not InActive. Example: Section "Net" with an empty Net server leaves the first candidate
    ''' Nothing; the Local controls are then tried, and if they are complete but unreachable the
    ''' connector's objDb is used. Any Section string other than "Net" or "Local" matches no case in
    ''' either Select, so the result is Nothing.
    ''' </summary>
    Private Sub SetModelConnection(ByVal Section As String)

        Dim objAuthType As clsDb_SQL.SQL_AUTHORIZATIONTYPE = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
        Dim strServer As String
        Dim strInitialCatalog As String
        Dim strUser As String

        ' Cleared first so that incomplete fields or an unknown section leave no connection from
        ' an earlier call.
        objDb_Config = Nothing

        Select Case Section
            Case "Net"
                If rbAuth_SQL_Net.Checked Then objAuthType = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                strServer = GetComboValue(cmbServer_Net)
                strInitialCatalog = GetComboValue(cmbDatabase_Net)
                strUser = GetComboValue(cmbSQLUser_Net)
                ' A candidate is only built when both the server and the database are chosen; a
                ' missing user is passed as it is.
                If strServer.Length > 0 AndAlso strInitialCatalog.Length > 0 Then
                    objDb_Config = New clsDb_SQL(strServer, strInitialCatalog, objAuthType, strUser, txtSQLPassword_Net.Text, 30, 0, True, 100)
                End If
            Case "Local"
                If rbAuth_SQL_Local.Checked Then objAuthType = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                strServer = GetComboValue(cmbServer_Local)
                strInitialCatalog = GetComboValue(cmbDatabase_Local)
                strUser = GetComboValue(cmbSQLUser_Local)
                If strServer.Length > 0 AndAlso strInitialCatalog.Length > 0 Then
                    objDb_Config = New clsDb_SQL(strServer, strInitialCatalog, objAuthType, strUser, txtSQLPassword_Local.Text, 30, 0, True, 100)
                End If
        End Select

        ' OrElse keeps TestConnection from running on a Nothing candidate.
        If objDb_Config Is Nothing OrElse objDb_Config.TestConnection = False Then
            objDb_Config = Nothing
            ' Reset because the first pass may have switched to SQLAccount for the other section's
            ' radio button.
            objAuthType = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated

            ' The second attempt swaps sections: "Net" now reads the Local controls and "Local"
            ' reads the Net controls.
            Select Case Section
                Case "Net"
                    If rbAuth_SQL_Local.Checked Then objAuthType = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                    strServer = GetComboValue(cmbServer_Local)
                    strInitialCatalog = GetComboValue(cmbDatabase_Local)
                    strUser = GetComboValue(cmbSQLUser_Local)
                    If strServer.Length > 0 AndAlso strInitialCatalog.Length > 0 Then
                        objDb_Config = New clsDb_SQL(strServer, strInitialCatalog, objAuthType, strUser, txtSQLPassword_Local.Text, 30, 0, True, 100)
                    End If
                Case "Local"
                    If rbAuth_SQL_Net.Checked Then objAuthType = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                    strServer = GetComboValue(cmbServer_Net)
                    strInitialCatalog = GetComboValue(cmbDatabase_Net)
                    strUser = GetComboValue(cmbSQLUser_Net)
                    If strServer.Length > 0 AndAlso strInitialCatalog.Length > 0 Then
                        objDb_Config = New clsDb_SQL(strServer, strInitialCatalog, objAuthType, strUser, txtSQLPassword_Net.Text, 30, 0, True, 100)
                    End If
            End Select

            ' The connector fallback applies only when the second candidate exists and fails its
            ' test. When the opposite section is incomplete the result stays Nothing, and a second
            ' candidate that passes is kept.
            If objDb_Config IsNot Nothing AndAlso Not objDb_Config.TestConnection Then
                If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
                    objDb_Config = objConnector.objDb
                Else
                    objDb_Config = Nothing
                End If
            End If
        End If

        ' The license button can only be used once some connection was found.
        btnLicense.Enabled = (objDb_Config IsNot Nothing)
    End Sub
    ''' <summary>
    ''' Lists reachable SQL Servers and loads the same names into both server combos, then restores
    ''' each section's stored server. A failed or empty scan leaves the combos untouched and
    ''' restores nothing; exceptions are logged, not raised.
    ''' </summary>
    Private Sub Fill_ServerList()

        Dim objScanDB As clsDb_SQL = Nothing
        Dim strSQLServers As String()
        Dim intCount As Integer
        Dim boolDataAvailable As Boolean = False
        Me.Cursor = Cursors.WaitCursor

        Try
            ' This instance is built with blank arguments only to call ListServers; it never opens
            ' a database.
            objScanDB = New clsDb_SQL("", 0)

            strSQLServers = objScanDB.ListServers

            If Not strSQLServers Is Nothing Then
                With Me.cmbServer_Net
                    .Items.Clear()
                    .Text = ""
                    ' With Sorted set, combo positions follow alphabetical order rather than the
                    ' array order, which is why the stored name is later located with IndexOf.
                    .Sorted = True
                End With
                With Me.cmbServer_Local
                    .Items.Clear()
                    .Text = ""
                    .Sorted = True
                End With

                For intCount = 0 To strSQLServers.Length - 1
                    Me.cmbServer_Net.Items.Add(strSQLServers(intCount))
                    Me.cmbServer_Local.Items.Add(strSQLServers(intCount))
                Next
                boolDataAvailable = True
            End If

        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            ' Runs whether or not the scan threw, so the scanning instance is disposed on every
            ' path.
            If Not objScanDB Is Nothing Then
                objScanDB.Dispose()
                objScanDB = Nothing
            End If

            ' Stored names are only restored after a successful scan, because the combos were
            ' cleared only in that case.
            If boolDataAvailable Then
                Try
                    With Me.cmbServer_Net
                        Dim strSQLServer As String = objConnector.Settings.SQL_NetServer
                        ' A stored name missing from the list is typed into the text so the
                        ' setting is kept; an empty stored name leaves nothing selected.
                        If strSQLServer.Length > 0 Then
                            If .Items.Count > 0 Then
                                If .Items.Contains(strSQLServer) Then
                                    .SelectedIndex = .Items.IndexOf(strSQLServer)
                                Else
                                    .Text = strSQLServer
                                End If
                            Else
                                .Text = strSQLServer
                            End If
                        Else
                            .SelectedIndex = -1
                        End If
                    End With
                Catch
                End Try
                ' Each section restores in its own Try, so an error while restoring Net does not
                ' skip Local; both errors are ignored.
                Try
                    With Me.cmbServer_Local
                        Dim strSQLServer As String = objConnector.Settings.SQL_LocalServer
                        If strSQLServer.Length > 0 Then
                            If .Items.Count > 0 Then
                                If .Items.Contains(strSQLServer) Then
                                    .SelectedIndex = .Items.IndexOf(strSQLServer)
                                Else
                                    .Text = strSQLServer
                                End If
                            Else
                                .Text = strSQLServer
                            End If
                        Else
                            .SelectedIndex = -1
                        End If
                    End With
                Catch
                End Try
            End If
        End Try

        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Lists the databases of the server chosen in combo and loads them into that section's
    ''' database combo, then restores the stored database. combo must be cmbServer_Net or
    ''' cmbServer_Local; any other name leaves the target combo unset.
    ''' </summary>
    Private Sub Fill_DatabaseList(ByRef combo As ComboBox)
        Dim objScanDB As clsDb_SQL = Nothing
        Dim cmbTargetControl As ComboBox = Nothing
        Dim strDatabaseNames As String()
        Dim strDatabaseMem As String = String.Empty
        Dim strServer As String = String.Empty
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim objAuthMode As clsDb_SQL.SQL_AUTHORIZATIONTYPE = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
        Dim intCount As Integer

        Me.Cursor = Cursors.WaitCursor

        ' The server comes from the combo passed in, so it must be selected or typed before this
        ' runs.
        strServer = GetComboValue(combo)

        Select Case combo.Name
            Case "cmbServer_Net"
                cmbTargetControl = cmbDatabase_Net
                strDatabaseMem = objConnector.Settings.SQL_NetDb
                ' Under Windows authentication the user name and password stay empty.
                If rbAuth_SQL_Net.Checked Then
                    objAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                    strUsername = GetComboValue(cmbSQLUser_Net)
                    strPassword = txtSQLPassword_Net.Text
                End If
            Case "cmbServer_Local"
                cmbTargetControl = cmbDatabase_Local
                strDatabaseMem = objConnector.Settings.SQL_LocalDb
                If rbAuth_SQL_Local.Checked Then
                    objAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                    strUsername = GetComboValue(cmbSQLUser_Local)
                    strPassword = txtSQLPassword_Local.Text
                End If
        End Select

        ' Cleared before connecting, so a failed listing leaves only the stored database as typed
        ' text.
        cmbTargetControl.Items.Clear()
        cmbTargetControl.Text = ""

        Try

            ' The catalog is fixed to "master", so the listing does not depend on the database
            ' currently chosen.
            objScanDB = New clsDb_SQL(strServer, "master", objAuthMode, strUsername, strPassword, 30, 0, True, 100)
            If Not objScanDB Is Nothing Then
                strDatabaseNames = objScanDB.ListDatabases
                If Not strDatabaseNames Is Nothing AndAlso strDatabaseNames.Length > 0 Then
                    For intCount = 0 To strDatabaseNames.Length - 1
                        cmbTargetControl.Items.Add(strDatabaseNames(intCount))
                    Next
                End If
            Else
                objLogger.Write("objDb is Nothing!", Log.UNILOG_MSGLEVEL.WARNING_MSG, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            If Not objScanDB Is Nothing Then
                objScanDB.Dispose()
                objScanDB = Nothing
            End If

            ' Runs in Finally, so the stored database is restored even when the listing threw.
            If strDatabaseMem.Length > 0 Then
                With cmbTargetControl
                    If .Items.Contains(strDatabaseMem) Then
                        .SelectedIndex = .Items.IndexOf(strDatabaseMem)
                    Else
                        .Text = strDatabaseMem
                    End If
                End With
            End If
        End Try

        Me.Cursor = Cursors.Default
    End Sub
    Private Sub Fill_SQLUserList(ByRef combo As ComboBox)
        Dim intCount As Integer
        Dim strUsername As String
        Dim strUsernameMem As String = String.Empty
        Dim strDatabse As String
        Dim objSqlConnection As clsSQL_Connection
        Dim objRecordSet As SqlDataReader = Nothing
        Dim cmbTargetControl As ComboBox = Nothing
        Dim strFieldValue As String

        If objDb_Config Is Nothing Then Exit Sub

        strDatabse = GetComboValue(combo)
        If strDatabse.Length = 0 Then Exit Sub

        ' combo must be cmbDatabase_Net or cmbDatabase_Local; any other name leaves the target
        ' combo unset.
        Select Case combo.Name
            Case "cmbDatabase_Net"
                strUsernameMem = objConnector.Settings.SQL_NetUser
                cmbTargetControl = cmbSQLUser_Net
            Case "cmbDatabase_Local"
                strUsernameMem = objConnector.Settings.SQL_LocalUser
                cmbTargetControl = cmbSQLUser_Local
        End Select

        cmbTargetControl.Items.Clear()
        cmbTargetControl.Text = ""

        '-----------------------------------------------------------------
        objSqlConnection = objDb_Config.Get_Connection
        ' Connection comes from objDb_Config; the Finally block disconnects whether or not Connect
        ' succeeded.
        Try
        If objSqlConnection.Connect() Then
            Dim sqlCommand As New SqlCommand
            objRecordSet = Nothing
            sqlCommand.Connection = objSqlConnection.Connection
            sqlCommand.CommandTimeout = 0
            sqlCommand.CommandType = CommandType.Text
            ' Returns the SQL_USER principals of the connected database, leaving out rows without
            ' a SID, a SID of 0x00, fixed roles and names beginning with "##". The principal "dbo"
            ' is replaced by the login that owns the database named in @dbname, read from
            ' master.sys.databases.
            sqlCommand.CommandText = "SELECT CASE [name] " &
                                    "        WHEN 'dbo' THEN (SELECT SUSER_SNAME([owner_sid])" &
                                    "											  FROM master.sys.databases" &
                                    "											 WHERE ([name] =@dbname)" &
                                    "										   )" &
                                    "		 ELSE [name]" &
                                    "	   END AS [UserName] " &
                                    "FROM [sys].[database_principals]" &
                                    "WHERE ([sid] IS NOT NULL) " &
                                    " AND ([sid] NOT IN (0x00)) " &
                                    " AND ([is_fixed_role] <> 1) " &
                                    " AND ([name] NOT LIKE '##%') " &
                                    " AND ([type_desc] = 'SQL_USER')"
            ' The size must be set explicitly because Prepare rejects variable-length parameters
            ' without a size; 128 matches the length of SQL Server object names.
            sqlCommand.Parameters.Add("@dbname", SqlDbType.NVarChar, 128).Value = strDatabse
            sqlCommand.Prepare()

            objRecordSet = sqlCommand.ExecuteReader(CommandBehavior.SingleResult)
            If Not objRecordSet Is Nothing Then
                With objRecordSet
                    If .HasRows Then
                        While .Read
                            ' Empty names are skipped, so the combo only holds usable logins.
                            strUsername = IsNullOrNothing(.Item(0), "").ToString
                            If strUsername.Length > 0 Then
                                cmbTargetControl.Items.Add(strUsername)
                            End If
                        End While
                    Else
                        ' A database with no SQL users cannot use SQL authentication, so that
                        ' section is switched to Windows authentication and its SQL option is
                        ' disabled.
                        Select Case combo.Name
                            Case "cmbDatabase_Net"
                                rbAuth_SQL_Net.Checked = False
                                rbAuth_SQL_Net.Enabled = False
                                rbAuth_Win_Net.Checked = True
                            Case "cmbDatabase_Local"
                                rbAuth_SQL_Local.Checked = False
                                rbAuth_SQL_Local.Enabled = False
                                rbAuth_Win_Local.Checked = True
                        End Select
                    End If
                    ' Closed here and set to Nothing just after, so the Finally block does not
                    ' close the reader a second time.
                    .Close()
                End With
            End If
            objRecordSet = Nothing
        End If
        Finally
            If objRecordSet IsNot Nothing Then objRecordSet.Close()
            objSqlConnection.DisConnect()
            objSqlConnection = Nothing
        End Try
        '-----------------------------------------------------------------

        With cmbTargetControl
            ' Restores the stored user; when the stored value is empty or not listed, it is
            ' written as text instead.
            If .Items.Contains(strUsernameMem) Then
                .SelectedIndex = .Items.IndexOf(strUsernameMem)
            Else
                .Text = strUsernameMem
            End If
        End With
    End Sub
    ''' <summary>
    ''' Loads the tables of objDb_Config into the table value list, hiding system tables and several
    ''' internal prefixes. Example: "cmbt_Users" and "uni_DbLOG_x" are hidden, while
    ''' "cmbt_View_Users" and "Contacts" are kept. An empty result leaves the earlier items in
    ''' place, since the list is only cleared when tables were found.
    ''' </summary>
    Private Sub Fill_TableList()
        Dim strDbTables() As String

        If objDb_Config Is Nothing Then Exit Sub

        strDbTables = objDb_Config.ListTables

        If strDbTables.Length > 0 Then
            vlDbTables.ValueListItems.Clear()
            For Each strTable As String In strDbTables
                Select Case strTable
                    ' Names listed explicitly are dropped. "cmbt_View_Users" is matched before the
                    ' prefix test, so it is kept although other "cmbt_" tables are not. StartsWith
                    ' is case-sensitive.
                    Case "dtproperties", "uni_DbCtrl", "uni_DbSys", "uni_TDC_Index"
                    Case "cmbt_View_Users"
                        vlDbTables.ValueListItems.Add(strTable)
                    Case Else
                        If Not strTable.StartsWith("cmbt_") AndAlso Not strTable.StartsWith("uni_DataLOG") AndAlso Not strTable.StartsWith("uni_DbLOG") AndAlso Not strTable.StartsWith("uni_PS_") AndAlso Not strTable.StartsWith("EXCHANGE_") Then
                            vlDbTables.ValueListItems.Add(strTable)
                        End If
                End Select
            Next

            vlDbTables.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        End If
    End Sub
    ''' <summary>
    ''' Unlike the table fill, this first rebuilds objDb_Config for the given section, so calling it
    ''' also changes the connection that later field and value fills use. As with tables, an empty
    ''' result keeps the earlier items.
    ''' </summary>
    Private Sub Fill_ProcedureList(Section As String)

        SetModelConnection(Section)
        If objDb_Config Is Nothing Then Exit Sub

        Dim strDbProcedures() As String = objDb_Config.ListProcedures

        If strDbProcedures.Length > 0 Then
            vlDbProcedures.ValueListItems.Clear()
            For Each strProc As String In strDbProcedures
                vlDbProcedures.ValueListItems.Add(strProc)
            Next

            vlDbProcedures.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        End If

    End Sub
    ''' <summary>
    ''' Reads the CRM login names from the cmbt_Users table of a fixed system database on the server
    ''' chosen in combo, using that section's credentials. It then restores the stored CRM user, or
    ''' the current Windows user name when none is stored. combo must be one of the two server
    ''' combos.
    ''' </summary>
    Private Sub Fill_cRMUserList(ByRef combo As ComboBox)
        Dim objScanDB As clsDb_SQL = Nothing
        Dim cmbTargetControl As ComboBox = Nothing
        Dim objSqlConnection As clsSQL_Connection = Nothing
        Dim strServer As String = String.Empty
        Dim objAuthMode As clsDb_SQL.SQL_AUTHORIZATIONTYPE = clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strUsernameMem As String = String.Empty
        Dim intCount As Integer = 0

        Me.Cursor = Cursors.WaitCursor

        strServer = GetComboValue(combo)

        Select Case combo.Name
            Case "cmbServer_Net"
                cmbTargetControl = cmbcRMUser_Net
                strUsernameMem = objConnector.Settings.cRM_NetUser
                If rbAuth_SQL_Net.Checked Then
                    objAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                    strUsername = GetComboValue(cmbSQLUser_Net)
                    strPassword = txtSQLPassword_Net.Text
                End If
            Case "cmbServer_Local"
                cmbTargetControl = cmbcRMUser_Local
                strUsernameMem = objConnector.Settings.cRM_LocalUser
                If rbAuth_SQL_Local.Checked Then
                    objAuthMode = clsDb_SQL.SQL_AUTHORIZATIONTYPE.SQLAccount
                    strUsername = GetComboValue(cmbSQLUser_Local)
                    strPassword = txtSQLPassword_Local.Text
                End If
        End Select

        cmbTargetControl.Items.Clear()
        cmbTargetControl.Text = ""

        Try
            ' The database name is fixed, so the server must host that system database; if it does
            ' not, the error is logged and only the stored or Windows user is restored.
            objScanDB = New clsDb_SQL(strServer, "combit_cRM_System", objAuthMode, strUsername, strPassword, 30, 0, True, 100)
            If Not objScanDB Is Nothing Then
                objSqlConnection = objScanDB.Get_Connection
                If objSqlConnection.Connect Then

                    Dim objTable As clsSQL_Table

                    objTable = New clsSQL_Table(objScanDB, "SELECT [LoginName] FROM [cmbt_Users]", "cRMUsers")
                    If objTable.Load(LoadOption.OverwriteChanges) Then
                        For intCount = 0 To objTable.RowCount - 1
                            ' Only the first column of each row is used, the LoginName.
                            cmbTargetControl.Items.Add(objTable(intCount, 0))
                        Next
                    End If
                    objTable.Dispose()
                    objTable = Nothing

                    objSqlConnection.DisConnect()
                End If
            Else
                objLogger.Write("objDbTemp is Nothing!", Log.UNILOG_MSGLEVEL.WARNING_MSG, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            ' Disconnects and disposes the connection even when an exception was thrown after
            ' Connect.
            If Not objSqlConnection Is Nothing Then
                With objSqlConnection
                    If .IsConnected Then
                        .DisConnect()
                    End If
                    .Dispose()
                End With
                objSqlConnection = Nothing
            End If
            If Not objScanDB Is Nothing Then
                objScanDB.Dispose()
                objScanDB = Nothing
            End If

            ' My.User.Name gives the Windows account of the current user, so with no stored value
            ' that account is preselected or typed.
            If strUsernameMem.Length = 0 Then strUsernameMem = My.User.Name
            If strUsernameMem.Length > 0 Then
                With cmbTargetControl
                    If .Items.Contains(strUsernameMem) Then
                        .SelectedIndex = .Items.IndexOf(strUsernameMem)
                    Else
                        .Text = strUsernameMem
                    End If
                End With
            End If
        End Try

        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Loads the column names of TableName from objDb_Config into vl. The list is cleared first, so
    ''' a missing connection or a blank table name leaves it empty rather than stale.
    ''' </summary>
    Private Sub Fill_FieldList(ByVal TableName As String, ByRef vl As Infragistics.Win.ValueList)
        Dim intCount As Integer
        Dim strFields() As String

        vl.ValueListItems.Clear()
        If objDb_Config Is Nothing OrElse TableName.Trim.Length = 0 Then Exit Sub

        strFields = objDb_Config.ListFields(TableName, clsDb_SQL.SQL_FieldInfo.NoInfo)
        If strFields IsNot Nothing AndAlso strFields.Length > 0 Then

            For intCount = 0 To strFields.Length - 1
                vl.ValueListItems.Add(strFields(intCount))
            Next

            vl.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        End If
    End Sub
    ''' <summary>
    ''' Loads only text columns longer than 20 characters, as candidates for mail address fields.
    ''' Example: an nvarchar column of length 50 is added, while a varchar of length 20 or an int
    ''' column is not. The type names are compared exactly in lower case.
    ''' </summary>
    Private Sub Fill_MailFieldList(ByVal TableName As String, ByRef vl As Infragistics.Win.ValueList)
        Dim objFields As Dictionary(Of String, clsFieldInfo)

        vl.ValueListItems.Clear()
        If objDb_Config Is Nothing OrElse TableName.Trim.Length = 0 Then Exit Sub

        objFields = objDb_Config.ListFields_Dic(TableName)
        If objFields IsNot Nothing Then
            For Each objInfo As clsFieldInfo In objFields.Values
                Select Case objInfo.Type
                    Case "nvarchar", "varchar"
                        If objInfo.Length > 20 Then vl.ValueListItems.Add(objInfo.Name)
                End Select
            Next
            vl.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        End If

    End Sub
    ''' <summary>
    ''' Loads the lookup values named by Source from the tables and columns set in
    ''' objConnector.Settings. When TypDirModel is 0, Type and Direction read an ID column and a
    ''' name column, so each item stores the ID as its value and shows the name. Otherwise they read
    ''' distinct non-empty names. Priority and States always read distinct non-empty names. An
    ''' unknown Source or incomplete settings leave vl empty.
    ''' </summary>
    Private Sub FillValues(ByVal Source As String, ByRef vl As Infragistics.Win.ValueList)
        Dim objDbTable As clsSQL_Table = Nothing
        Dim strDbTable As String
        Dim strIDField As String = String.Empty
        Dim strValueField As String = String.Empty

        vl.ValueListItems.Clear()

        Select Case Source
            Case "Type"
                strDbTable = objConnector.Settings.Table_TYP
                strValueField = objConnector.Settings.Type_Name
                If strValueField.Length > 0 And strDbTable.Length > 0 Then
                    If objConnector.Settings.TypDirModel = 0 Then
                        strIDField = objConnector.Settings.Type_ID
                        If strIDField.Length > 0 Then objDbTable = New clsSQL_Table(objDb_Config, "SELECT [" & strIDField & "], [" & strValueField & "] FROM [dbo].[" & strDbTable & "] ORDER BY [" & strValueField & "]", "Typ")
                    Else
                        ' Setting the ID field to the name column makes each distinct Type item
                        ' use its name as both value and text, for example "Call" and "Call".
                        strIDField = strValueField
                        objDbTable = New clsSQL_Table(objDb_Config, "SELECT DISTINCT [" & strValueField & "] FROM [dbo].[" & strDbTable & "] WHERE (ISNULL([" & strValueField & "], '') <> '') ORDER BY [" & strValueField & "]", "Typ")
                    End If
                End If
            Case "Direction"
                strDbTable = objConnector.Settings.Table_DIRECTION
                strValueField = objConnector.Settings.DIR_Name
                If strValueField.Length > 0 And strDbTable.Length > 0 Then
                    If objConnector.Settings.TypDirModel = 0 Then
                        strIDField = objConnector.Settings.DIR_ID
                        If strIDField.Length > 0 Then objDbTable = New clsSQL_Table(objDb_Config, "SELECT [" & strIDField & "], [" & strValueField & "] FROM [dbo].[" & strDbTable & "] ORDER BY [" & strValueField & "]", "Direction")
                    Else
                        ' The ID field stays empty here, so distinct Direction items are added by
                        ' name alone.
                        objDbTable = New clsSQL_Table(objDb_Config, "SELECT DISTINCT [" & strValueField & "] FROM [dbo].[" & strDbTable & "] WHERE (ISNULL([" & strValueField & "], '') <> '') ORDER BY [" & strValueField & "]", "Direction")
                    End If
                End If
            Case "Priority"
                strValueField = objConnector.Settings.Prio_Name
                If objConnector.Settings.Table_PRIO.Length > 0 AndAlso objConnector.Settings.Prio_Name.Length > 0 Then
                    ' Unlike Type and Direction, the table is not qualified with the dbo schema,
                    ' so it resolves through the connection's default schema.
                    objDbTable = New clsSQL_Table(objDb_Config, "SELECT DISTINCT [" & strValueField & "] FROM [" & objConnector.Settings.Table_PRIO & "] WHERE (ISNULL([" & strValueField & "], '') <> '') ORDER BY [" & strValueField & "]", "Prio")
                End If
            Case "States"
                strValueField = objConnector.Settings.Status_Name
                If objConnector.Settings.Table_STATUS.Length > 0 AndAlso objConnector.Settings.Status_Name.Length > 0 Then
                    objDbTable = New clsSQL_Table(objDb_Config, "SELECT DISTINCT [" & strValueField & "] FROM [" & objConnector.Settings.Table_STATUS & "] WHERE (ISNULL([" & strValueField & "], '') <> '') ORDER BY [" & strValueField & "]", "Status")
                End If
        End Select

        If Not objDbTable Is Nothing Then
            ' Items are added only when the query loads at least one row; on failure the list
            ' stays cleared.
            If objDbTable.Load(LoadOption.OverwriteChanges) AndAlso objDbTable.RowCount > 0 Then
                For Each row As System.Data.DataRow In objDbTable.Table.Rows
                    If strIDField.Length > 0 Then
                        vl.ValueListItems.Add(row(strIDField).ToString, row(strValueField).ToString)
                    Else
                        vl.ValueListItems.Add(row(strValueField).ToString)
                    End If
                Next
                vl.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
            End If
            ' The table object is disposed whether or not it loaded.
            objDbTable.Dispose()
        End If
    End Sub
    Private Sub TestConnection(ServerName As String, DbName As String, AuthMode As clsDb_SQL.SQL_AUTHORIZATIONTYPE, UserName As String, Password As String)
        Dim objScanDB As clsDb_SQL = Nothing
        Dim boolResult As Boolean = False

        Me.Cursor = Cursors.WaitCursor

        Try
            objScanDB = New clsDb_SQL(ServerName, DbName, AuthMode, UserName, Password, 30, 0, True, 100)
            boolResult = objScanDB.TestConnection
        Catch ex As Exception
        Finally
            If Not objScanDB Is Nothing Then
                objScanDB.Dispose()
            End If
        End Try

        Me.Cursor = Cursors.Default

        If boolResult Then
            MyMsgBox(GetCultureString("000503").Replace("@dbname", DbName), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000505"))
        Else
            MyMsgBox(GetCultureString("000504").Replace("@dbname", DbName), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, GetCultureString("000505"))
        End If
    End Sub
    ''' <summary>
    ''' Shows the project selection dialog, prefilled with the project history when there is one,
    ''' and returns the chosen project on OK. On cancel or an error it returns CurrentText
    ''' unchanged; errors are logged.
    ''' </summary>
    Private Function Get_cRMProject(CurrentText As String) As String
        Dim strResult As String = CurrentText
        ' Built outside the Try, so an error in its construction reaches the caller instead of
        ' being logged.
        Dim objEnvironment As New clscRM_Environment
        Dim objForm As frmSelectcRMProject = Nothing

        Try
            objForm = New frmSelectcRMProject
            Dim strProjects As String() = objEnvironment.ProjectHistory
            If strProjects IsNot Nothing AndAlso strProjects.Length > 0 Then
                objForm.Fill_ProjectCombo(strProjects)
            End If
            If objFormsManager.ShowForm(objForm, True) = DialogResult.OK Then strResult = objForm.SelectedProject
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally

        End Try

        Return strResult
    End Function
End Class
