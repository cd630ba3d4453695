' Stand-in for Microsoft SQL Server (part of the SQL Server stand-in, see Program.vb): one client
' connection. Login, SQL batches, RPC calls (sp_executesql, sp_prepexec, sp_prepare, sp_execute,
' sp_unprepare), transaction requests, attention and connection reset; the batch interpreter (IF/ELSE,
' BEGIN/END, TRY/CATCH, DECLARE/SET, THROW, transactions) that hands each statement to PostgreSQL,
' records DDL in the catalogue and sends the results back with SQL Server's types.

Namespace SqlServerStandIn

    Public Class ReturnSignal
        Inherits Exception
    End Class

    Public Class ResultSet
        Public Cols As New List(Of ColInfo)
        Public Rows As New List(Of Object())
        Public Affected As Long = -1
    End Class

    Public Class Session
        Private ReadOnly client As TcpClient
        Private tds As TdsStream
        Public Database As String = "master"
        Private loginDb As String = "master"
        Private login As String = ""
        Private language As String = "us_english"
        Private pg As NpgsqlConnection
        Private vars As New Dictionary(Of String, SqlValue)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly prepared As New Dictionary(Of Integer, String())
        Private nextHandle As Integer = 1
        Private tranCount As Integer
        Private clientTx As Boolean
        Private txId As Long
        Private rowCount As Long
        Private inProc As Boolean
        Private batchText As String = ""
        Private ReadOnly verbose As Boolean = Settings.Item("Log") = "1"

        Public Sub New(c As TcpClient)
            client = c
        End Sub

        ' ================= connection =================
        Public Sub Run()
            Try
                tds = New TdsStream(client.GetStream())
                Do
                    Dim type As Byte, status As Byte
                    Dim msg = tds.ReadMessage(type, status)
                    If msg Is Nothing Then Exit Do
                    ' Both reset flags trigger the same full reset, which rolls back any open
                    ' transaction. In SQL Server, the 0x10 flag resets the connection but keeps
                    ' the current transaction.
                    If (status And &H8) <> 0 OrElse (status And &H10) <> 0 Then ResetSession()
                    Select Case type
                        Case &H12 : PreLogin()
                        Case &H10 : If Not HandleLogin(msg) Then Exit Do
                        Case &H1 : HandleBatch(msg)
                        Case &H3 : HandleRpc(msg)
                        Case &HE : HandleTm(msg)
                        ' Nothing is interrupted here, because a request runs to its end before
                        ' the attention message is even read. SQL Server stops the running request
                        ' when it receives an attention.
                        Case &H6 : tds.Done(&HFD, &H20, 0, 0) : tds.Flush()   ' attention: answered once the request is done
                    End Select
                Loop
            Catch ex As Exception
                If verbose Then Console.WriteLine("connection ended: " & ex.Message)
            Finally
                Close()
                client.Close()
            End Try
        End Sub

        Public Sub Close()
            If pg IsNot Nothing Then pg.Dispose() : pg = Nothing
        End Sub

        Private Sub PreLogin()
            Dim w = tds.W
            ' options: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS; then their data
            Dim opts As Byte()() = {New Byte() {9, 0, &H13, &H88, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
            Dim off = opts.Length * 5 + 1
            For i = 0 To opts.Length - 1
                w.Write(CByte(i)) : w.Write(CByte(off >> 8)) : w.Write(CByte(off And 255)) : w.Write(CByte(0)) : w.Write(CByte(opts(i).Length))
                off += opts(i).Length
            Next
            w.Write(CByte(&HFF))
            For Each o In opts : w.Write(o) : Next
            tds.Flush()
        End Sub

        Private Function HandleLogin(msg As Byte()) As Boolean
            Dim field = Function(at As Integer, scramble As Boolean) As String
                            Dim ofs = BitConverter.ToUInt16(msg, at), n = BitConverter.ToUInt16(msg, at + 2)
                            Dim b(n * 2 - 1) As Byte
                            Array.Copy(msg, ofs, b, 0, n * 2)
                            If scramble Then
                                For i = 0 To b.Length - 1
                                    Dim x = b(i) Xor &HA5
                                    b(i) = CByte(((x And &HF) << 4) Or (x >> 4))
                                Next
                            End If
                            Return Encoding.Unicode.GetString(b)
                        End Function
            Dim packetSize = BitConverter.ToInt32(msg, 8)
            login = field(40, False)
            Dim password = field(44, True)
            Dim lang = field(64, False)
            Dim db = field(68, False)
            Dim wantUser = Settings.Item("User")
            ' When the User setting is empty, every login name and password is accepted. SQL
            ' Server, by contrast, checks the credentials of each login.
            If wantUser <> "" AndAlso (Not login.Equals(wantUser, StringComparison.OrdinalIgnoreCase) OrElse password <> Settings.Item("Password")) Then
                SendLoginError(18456, "Login failed for user '" & login & "'.")
                Return False
            End If
            language = If(lang.Equals("Deutsch", StringComparison.OrdinalIgnoreCase) OrElse lang.Equals("British", StringComparison.OrdinalIgnoreCase) OrElse
                          lang.Equals("us_english", StringComparison.OrdinalIgnoreCase), lang, Settings.Item("Language"))
            Database = If(db = "", "master", db)
            loginDb = Database
            Try
                OpenPg()
            Catch ex As Exception
                Console.WriteLine("login to " & Database & " failed: " & ex.Message)
                SendLoginError(4060, "Cannot open database """ & Database & """ requested by the login. The login failed.")
                Return False
            End Try
            tds.EnvChange(1, Database, "master")
            tds.EnvChangeBytes(7, TdsStream.Collation, New Byte() {})
            tds.EnvChange(2, language, "")
            tds.LoginAck("Microsoft SQL Server", 9, 0, 5000)
            tds.EnvChange(4, packetSize.ToString(), "4096")
            tds.Done(&HFD, 0, 0, 0)
            tds.Flush()
            tds.PacketSize = Math.Max(512, packetSize)
            Return True
        End Function

        Private Sub SendLoginError(num As Integer, text As String)
            tds.ErrorToken(num, 14, text, Environment.MachineName)
            tds.Done(&HFD, 2, 0, 0)
            tds.Flush()
        End Sub

        Public Sub OpenPg()
            Catalog.EnsureDatabase(Database)
            pg = New NpgsqlConnection(Catalog.PgConnString(Database.ToLowerInvariant()))
            pg.Open()
            RunRaw("SET DateStyle = 'ISO, " & If(language.Equals("us_english", StringComparison.OrdinalIgnoreCase), "MDY", "DMY") & "'; SET tds.login = " & TSql.Lit(If(login = "", "sa", login)))
        End Sub

        Private Sub ChangeDatabase(name As String)
            If name.Equals(Database, StringComparison.OrdinalIgnoreCase) Then Return
            Dim old = Database
            ' Changing database rolls back the open transaction. In SQL Server, a USE inside a
            ' transaction leaves the transaction open.
            If tranCount > 0 Then RunRaw("ROLLBACK") : tranCount = 0
            Close()
            Database = name
            Try
                OpenPg()
            Catch ex As Exception
                Database = old : OpenPg()
                Throw New TSqlError(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
            End Try
            If tds IsNot Nothing Then tds.EnvChange(1, Database, old)
        End Sub

        Private Sub ResetSession()
            If tranCount > 0 Then RunRaw("ROLLBACK")
            tranCount = 0 : clientTx = False
            prepared.Clear()
            RunRaw("DISCARD TEMP")
            If Not Database.Equals(loginDb, StringComparison.OrdinalIgnoreCase) Then
                Close() : Database = loginDb : OpenPg()
            End If
        End Sub

        ' ================= requests =================
        Private Sub Respond(body As Action)
            Dim status = 0
            Try
                body()
            Catch ex As ReturnSignal
            Catch ex As TSqlError
                WriteError(ex.Number, ex.Message) : status = 2
            Catch ex As NpgsqlException
                WriteError(50000, ex.Message) : status = 2
                If pg Is Nothing OrElse pg.FullState.HasFlag(Data.ConnectionState.Broken) Then Close() : OpenPg() : tranCount = 0
            Catch ex As Exception When Not TypeOf ex Is IOException
                WriteError(50000, ex.Message) : status = 2
            End Try
            tds.Done(If(inProc, CByte(&HFE), CByte(&HFD)), status, 0, 0)
            tds.Flush()
        End Sub

        Private Sub WriteError(num As Integer, text As String)
            If verbose Then Console.WriteLine("  error " & num & ": " & text)
            If tds IsNot Nothing Then tds.ErrorToken(num, 16, text, Environment.MachineName)
        End Sub

        Private Sub HandleBatch(msg As Byte())
            Dim r As New TdsReader(msg)
            r.SkipAllHeaders()
            Dim text = Encoding.Unicode.GetString(msg, r.Pos, msg.Length - r.Pos)
            inProc = False
            vars.Clear()
            Respond(Sub() RunScript(text))
        End Sub

        ''' <summary>Runs a T-SQL batch with the current variables.</summary>
        Public Sub RunScript(text As String)
            If verbose Then Console.WriteLine("batch: " & text)
            batchText = text
            ExecList(TSql.Parse(TSql.Tokenize(text)))
        End Sub

        Private Shared ReadOnly ProcIds As New Dictionary(Of Integer, String) From {
            {10, "sp_executesql"}, {11, "sp_prepare"}, {12, "sp_execute"}, {13, "sp_prepexec"}, {15, "sp_unprepare"}}

        Private Sub HandleRpc(msg As Byte())
            Dim r As New TdsReader(msg)
            r.SkipAllHeaders()
            Dim n = r.U16()
            Dim proc As String
            If n = &HFFFF Then
                Dim id = r.U16()
                proc = If(ProcIds.ContainsKey(id), ProcIds(id), "#" & id)
            Else
                proc = r.Chars(n)
            End If
            r.U16()
            Dim names As New List(Of String), values As New List(Of SqlValue)
            While Not r.AtEnd AndAlso r.B(r.Pos) <> &H80 AndAlso r.B(r.Pos) <> &HFF
                names.Add(r.BVarChar()) : r.U8() : values.Add(r.TypedValue())
            End While
            inProc = True
            Dim handle = -1
            Respond(Sub()
                        vars.Clear()
                        Select Case proc.ToLowerInvariant().Replace("[", "").Replace("]", "").Replace("sys.", "")
                            Case "sp_executesql"
                                Bind(If(values.Count > 1, CStr(values(1).Value), ""), names, values, 2)
                                RunScript(CStr(values(0).Value))
                            Case "sp_prepexec", "sp_prepare"
                                handle = nextHandle : nextHandle += 1
                                prepared(handle) = {If(CStr(values(1).Value), ""), CStr(values(2).Value)}
                                If proc.EndsWith("prepexec") Then
                                    Bind(prepared(handle)(0), names, values, 3)
                                    RunScript(prepared(handle)(1))
                                End If
                            Case "sp_execute"
                                Dim h = CInt(values(0).Value)
                                If Not prepared.ContainsKey(h) Then Throw New TSqlError(8179, "Could not find prepared statement with handle " & h & ".")
                                Bind(prepared(h)(0), names, values, 1)
                                RunScript(prepared(h)(1))
                            Case "sp_unprepare"
                                prepared.Remove(CInt(values(0).Value))
                            Case Else
                                Throw New TSqlError(2812, "Could not find stored procedure '" & proc & "'.")
                        End Select
                        tds.ReturnStatus(0)
                        If handle > 0 Then tds.ReturnValueInt(0, names(0), handle)
                    End Sub)
        End Sub

        ''' <summary>Makes RPC parameters variables; unnamed ones take their names from the declaration.</summary>
        Private Sub Bind(decl As String, names As List(Of String), values As List(Of SqlValue), first As Integer)
            Dim declNames As New List(Of String), declTypes As New List(Of String)
            Dim dt = TSql.Tokenize(decl)
            For Each part In TSql.SplitTop(dt, 0, dt.Count)
                If part.Count > 1 AndAlso part(0).K = TK.Var Then
                    Dim p = If(part(1).Is_("AS"), 2, 1)
                    declNames.Add(part(0).T) : declTypes.Add(TSql.ReadType(part, p).Name)
                End If
            Next
            For i = first To values.Count - 1
                Dim k = i - first
                Dim nm = If(names(i) <> "", names(i), If(k < declNames.Count, declNames(k), "@p" & k))
                Dim v = values(i)
                Dim di = declNames.FindIndex(Function(x) x.Equals(nm, StringComparison.OrdinalIgnoreCase))
                If v.Value Is Nothing AndAlso di >= 0 Then v = New SqlValue(declTypes(di), Nothing)
                vars(nm) = v
            Next
        End Sub

        Private Sub HandleTm(msg As Byte())
            Dim r As New TdsReader(msg)
            r.SkipAllHeaders()
            Dim kind = r.U16()
            inProc = False
            Respond(Sub()
                        Select Case kind
                            Case 5
                                If tranCount = 0 Then RunRaw("BEGIN")
                                tranCount += 1 : txId += 1 : clientTx = True
                                tds.EnvChangeBytes(8, BitConverter.GetBytes(txId), New Byte() {})
                            Case 7 : EndTran(True, True)
                            Case 8 : EndTran(False, True)
                        End Select
                    End Sub)
        End Sub

        Private Sub EndTran(commit As Boolean, all As Boolean)
            If tranCount = 0 Then Throw New TSqlError(If(commit, 3902, 3903), "The " & If(commit, "COMMIT", "ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            tranCount = If(commit AndAlso Not all, tranCount - 1, 0)
            If tranCount = 0 Then
                RunRaw(If(commit, "COMMIT", "ROLLBACK"))
                Catalog.Invalidate(Database)
                If clientTx AndAlso tds IsNot Nothing Then tds.EnvChangeBytes(CByte(If(commit, 9, 10)), New Byte() {}, BitConverter.GetBytes(txId))
                clientTx = False
            End If
        End Sub

        ' ================= interpreter =================
        Private Sub ExecList(list As List(Of Stmt))
            For Each s In list : ExecStmt(s) : Next
        End Sub

        Private Sub ExecStmt(s As Stmt)
            Select Case s.Kind
                Case "if"
                    Dim rs = RunPg("SELECT CASE WHEN (" & TSql.Emit(Subst(s.Toks)) & ") THEN 1 ELSE 0 END")
                    ExecList(If(CInt(rs.Rows(0)(0)) = 1, s.Body, s.Other))
                Case "block" : ExecList(s.Body)
                Case "try"
                    Try
                        ExecList(s.Body)
                    Catch ex As TSqlError
                        ExecList(s.Other)
                    End Try
                Case Else
                    If s.Toks.Count > 0 Then ExecSimple(s.Toks)
            End Select
        End Sub

        ''' <summary>Replaces variables and @@ functions with literals.</summary>
        Private Function Subst(toks As List(Of Tok)) As List(Of Tok)
            Dim r As New List(Of Tok)
            For Each t In toks
                If t.K = TK.Var Then
                    Dim g = GlobalVar(t.T)
                    If g IsNot Nothing Then r.Add(New Tok(TK.Raw, g)) : Continue For
                    If vars.ContainsKey(t.T) Then r.Add(New Tok(TK.Raw, TSql.ValueLiteral(vars(t.T)))) : Continue For
                End If
                r.Add(t)
            Next
            Return r
        End Function

        Private Function GlobalVar(name As String) As String
            Select Case name.ToUpperInvariant()
                Case "@@LANGUAGE" : Return TSql.Lit(language)
                Case "@@VERSION" : Return TSql.Lit("Microsoft SQL Server 2005 - 9.00.5000.00 (stand-in on PostgreSQL)")
                Case "@@SERVERNAME" : Return TSql.Lit(Environment.MachineName)
                ' @@SPID is 51 on every connection, whereas SQL Server gives each session its own
                ' id.
                Case "@@SPID" : Return "51"
                Case "@@ROWCOUNT" : Return rowCount.ToString()
                Case "@@TRANCOUNT" : Return tranCount.ToString()
                ' @@ERROR and @@FETCH_STATUS are always 0 here. In SQL Server, @@ERROR holds the
                ' error number of the last statement and @@FETCH_STATUS the outcome of the last
                ' cursor fetch.
                Case "@@ERROR", "@@FETCH_STATUS" : Return "0"
            End Select
            Return Nothing
        End Function

        Private Sub ExecSimple(orig As List(Of Tok))
            Dim toks = Subst(orig)
            Dim first = toks(0).U
            Dim second = If(toks.Count > 1, toks(1).U, "")
            Select Case first
                Case "SELECT", "WITH"
                    TSql.UnqualifyUnionOrder(toks)
                    Dim rs As ResultSet
                    Try
                        rs = RunPg(TSql.Emit(toks))
                    Catch ex As TSqlError When ex.State = "42804" AndAlso TypeUnionNulls(toks)
                        rs = RunPg(TSql.Emit(toks))
                    End Try
                    NameColumns(rs, orig)
                    SendResult(rs)
                Case "INSERT", "UPDATE", "DELETE", "TRUNCATE", "MERGE"
                    If first = "DELETE" AndAlso second <> "FROM" Then toks.Insert(1, New Tok(TK.Word, "FROM"))
                    If first = "INSERT" AndAlso second <> "INTO" Then toks.Insert(1, New Tok(TK.Word, "INTO"))
                    If first = "UPDATE" Then toks = TSql.FixUpdate(toks)
                    Dim rs = RunPg(TSql.Emit(toks))
                    rowCount = Math.Max(0, rs.Affected)
                    Done(&H10, If(first = "INSERT", &HC3, If(first = "DELETE", &HC4, &HC5)), rowCount)
                Case "SET"
                    ' Only SET @variable = expression has an effect; session options such as SET
                    ' NOCOUNT ON are silently ignored, whereas SQL Server applies them. A variable
                    ' that was never declared is created here as nvarchar, where SQL Server fails
                    ' with "Must declare the scalar variable".
                    If toks.Count > 2 AndAlso orig(1).K = TK.Var AndAlso toks(2).Is_("=") Then
                        Dim nm = orig(1).T
                        Dim v = EvalScalar(toks.GetRange(3, toks.Count - 3))
                        vars(nm) = New SqlValue(If(vars.ContainsKey(nm), vars(nm).SqlType, "nvarchar"), v)
                    End If
                Case "DECLARE"
                    For Each part In TSql.SplitTop(orig, 1, orig.Count)
                        If part.Count < 2 OrElse part(0).K <> TK.Var Then Throw New TSqlError(102, "The stand-in supports only DECLARE @variable type.")
                        Dim p = If(part(1).Is_("AS"), 2, 1)
                        Dim ts = TSql.ReadType(part, p)
                        Dim v As Object = Nothing
                        If p < part.Count AndAlso part(p).Is_("=") Then v = EvalScalar(Subst(part.GetRange(p + 1, part.Count - p - 1)))
                        vars(part(0).T) = New SqlValue(ts.Name, v)
                    Next
                Case "CREATE" : ExecCreate(toks)
                Case "ALTER" : ExecAlter(toks)
                Case "DROP" : ExecDrop(toks)
                Case "BEGIN"
                    If tranCount = 0 Then RunRaw("BEGIN")
                    tranCount += 1
                Case "COMMIT" : EndTran(True, False)
                ' ROLLBACK always undoes every nesting level, even when it names a savepoint. In
                ' SQL Server, rolling back to a savepoint name undoes only the work done since
                ' that savepoint.
                Case "ROLLBACK" : EndTran(False, True)
                ' These statements are accepted and do nothing. In SQL Server, SAVE TRANSACTION
                ' sets a savepoint, PRINT sends a message to the client and GRANT changes
                ' permissions.
                Case "SAVE", "PRINT", "GRANT"
                ' Every RAISERROR ends the batch as an error, whatever its severity. In SQL
                ' Server, a low-severity RAISERROR is only a message, and a RAISERROR outside TRY
                ' lets the batch continue. A THROW without arguments gives number 50000 with empty
                ' text here, whereas SQL Server rethrows the error caught by the enclosing CATCH
                ' block.
                Case "THROW", "RAISERROR"
                    Dim args = TSql.SplitTop(toks, If(second = "(", 2, 1), toks.Count - If(second = "(", 1, 0))
                    Dim msgArg = If(first = "THROW", If(args.Count > 1, args(1), Nothing), args(0))
                    Dim text = If(msgArg IsNot Nothing AndAlso msgArg.Count > 0, If(msgArg(0).K = TK.Str, msgArg(0).T, CStr(EvalScalar(msgArg))), "")
                    Throw New TSqlError(If(first = "THROW" AndAlso args.Count > 0, CInt(Val(args(0)(0).T)), 50000), text)
                Case "EXEC", "EXECUTE"
                    ' Every EXEC fails with 2812 as though no stored procedure existed, unlike SQL
                    ' Server, which runs the named procedure.
                    Throw New TSqlError(2812, "Could not find stored procedure '" & toks(1).T & "'.")
                Case "USE" : ChangeDatabase(toks(1).T)
                Case "RETURN" : Throw New ReturnSignal()
                Case Else
                    Throw New TSqlError(156, "Incorrect syntax near the keyword '" & toks(0).T & "' (not supported by the SQL Server stand-in).")
            End Select
        End Sub

        ''' <summary>PostgreSQL types the NULLs of the first UNION branches as text; a bare NULL column
        ''' gets the type its other branches have. Returns False when nothing could be typed.</summary>
        Private Function TypeUnionNulls(toks As List(Of Tok)) As Boolean
            Dim bounds As New List(Of Integer()), d = 0, start = 0, changed = False
            For i = 0 To toks.Count
                If i < toks.Count AndAlso toks(i).Is_("(") Then d += 1
                If i < toks.Count AndAlso toks(i).Is_(")") Then d -= 1
                If i = toks.Count OrElse (d = 0 AndAlso (toks(i).Is_("UNION") OrElse toks(i).Is_("ORDER"))) Then
                    bounds.Add({start, i})
                    If i = toks.Count OrElse toks(i).Is_("ORDER") Then Exit For
                    start = i + If(toks(i + 1).Is_("ALL"), 2, 1)
                End If
            Next
            Dim types As New Dictionary(Of Integer, String), nulls As New List(Of Integer())
            For Each b In bounds
                Dim k = 0, itemStart = b(0) + 1
                d = 0
                For i = b(0) + 1 To b(1)
                    Dim t = If(i < b(1), toks(i), Nothing)
                    If t IsNot Nothing AndAlso t.Is_("(") Then d += 1
                    If t IsNot Nothing AndAlso t.Is_(")") Then d -= 1
                    If t Is Nothing OrElse (d = 0 AndAlso (t.Is_(",") OrElse t.Is_("FROM"))) Then
                        If toks(itemStart).Is_("NULL") AndAlso (i - itemStart = 1 OrElse toks(itemStart + 1).Is_("AS") OrElse i - itemStart = 2) Then nulls.Add({k, itemStart})
                        k += 1 : itemStart = i + 1
                        If t Is Nothing OrElse t.Is_("FROM") Then Exit For
                    End If
                Next
                Dim probe = RunPg("SELECT * FROM (" & TSql.Emit(toks, b(0), b(1)) & ") q LIMIT 0")
                For c = 0 To probe.Cols.Count - 1
                    If Not types.ContainsKey(c) AndAlso Not nulls.Any(Function(n) n(0) = c AndAlso n(1) > b(0) AndAlso n(1) < b(1)) Then types(c) = probe.Cols(c).PgType
                Next
            Next
            For Each n In nulls
                If types.ContainsKey(n(0)) Then toks(n(1)) = New Tok(TK.Raw, "CAST(NULL AS " & types(n(0)) & ")") : changed = True
            Next
            Return changed
        End Function

        Private Function EvalScalar(expr As List(Of Tok)) As Object
            Dim rs = RunPg("SELECT " & TSql.Emit(expr))
            Dim v = rs.Rows(0)(0)
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        Private Sub Done(status As Integer, cmd As Integer, count As Long)
            If tds Is Nothing Then Return
            tds.Done(If(inProc, CByte(&HFF), CByte(&HFD)), status Or 1, cmd, count)
        End Sub

        Private Sub SendResult(rs As ResultSet)
            rowCount = rs.Rows.Count
            If tds Is Nothing Then Return
            tds.ColMetadata(rs.Cols)
            For Each row In rs.Rows : tds.Row(rs.Cols, row) : Next
            Done(&H10, &HC1, rs.Rows.Count)
        End Sub

        Private Shared ReadOnly NotNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "select", "from", "where", "case", "when", "then", "else", "end", "and", "or", "not", "null", "as", "on", "join", "left",
            "inner", "is", "in", "exists", "top", "distinct", "order", "by", "union", "all", "like", "asc", "desc", "cast", "count"}

        ''' <summary>Gives result columns the spelling of the query (or of the recorded column).</summary>
        Private Sub NameColumns(rs As ResultSet, orig As List(Of Tok))
            Dim map As New Dictionary(Of String, String)
            For i = 0 To orig.Count - 1
                Dim t = orig(i)
                If t.Name = "" OrElse NotNames.Contains(t.Name) Then Continue For
                If t.K = TK.Word AndAlso i + 1 < orig.Count AndAlso orig(i + 1).Is_("(") Then Continue For
                Dim k = t.Name.ToLowerInvariant()
                If Not map.ContainsKey(k) Then map(k) = t.Name
            Next
            Dim star = Enumerable.Range(1, Math.Max(0, orig.Count - 1)).Any(Function(i) orig(i).Is_("*") AndAlso (orig(i - 1).Is_("SELECT") OrElse orig(i - 1).Is_(",") OrElse orig(i - 1).Is_(".")))
            For Each c In rs.Cols
                If c.Name.StartsWith(ChrW(1)) Then c.Name = c.Name.Substring(1) : Continue For
                c.Name = If(map.ContainsKey(c.Name), map(c.Name), If(star AndAlso c.Name <> "?column?", c.Name, ""))
            Next
        End Sub

        ' ================= DDL =================
        ''' <summary>The object name of a (possibly qualified) name starting at toks(pos); pos moves past it.</summary>
        Private Function ReadName(toks As List(Of Tok), ByRef pos As Integer) As String
            Dim name = toks(pos).T : pos += 1
            While pos + 1 < toks.Count AndAlso toks(pos).Is_(".")
                pos += 1
                If toks(pos).Is_(".") Then Continue While
                name = toks(pos).T : pos += 1
            End While
            Return name
        End Function

        Private Function Rec(sql As String, ParamArray args As Object()) As Object
            Return Catalog.Record(pg, sql, args)
        End Function

        Private Function ObjectId(name As String, xtypes As String) As Object
            Dim v = Rec("SELECT id FROM tds.objects WHERE name = @p0::citext AND xtype = ANY(string_to_array(@p1, ','))", name, xtypes)
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, Nothing, v)
        End Function

        Private Sub ExecCreate(toks As List(Of Tok))
            Dim pos = 1
            While toks(pos).Is_("UNIQUE") OrElse toks(pos).Is_("CLUSTERED") OrElse toks(pos).Is_("NONCLUSTERED") : pos += 1 : End While
            Dim what = toks(pos).U : pos += 1
            Select Case what
                Case "TABLE" : CreateTable(toks, pos)
                Case "INDEX"
                    Dim name = ReadName(toks, pos)
                    pos += 1 ' ON
                    Dim table = ReadName(toks, pos)
                    Dim close = TSql.MatchParen(toks, pos)
                    RunPg("CREATE " & If(toks(1).Is_("UNIQUE"), "UNIQUE ", "") & "INDEX " & TSql.QuoteName(name) & " ON " & TSql.QuoteName(table) & " " & TSql.Emit(toks, pos, close + 1))
                Case "VIEW"
                    Dim name = ReadName(toks, pos)
                    If ObjectId(name, "U,V,TR") IsNot Nothing Then Throw New TSqlError(2714, "There is already an object named '" & name & "' in the database.")
                    RunPg("CREATE VIEW " & TSql.QuoteName(name) & " AS " & TSql.Emit(toks, pos + 1, toks.Count))
                    Dim id = Rec("INSERT INTO tds.objects (name, lname, xtype, definition) VALUES (@p0, @p1, 'V', @p2) RETURNING id", name, name.ToLowerInvariant(), batchText)
                    ' the view's columns, typed from PostgreSQL and spelled as in the query
                    Dim probe = RunPg("SELECT * FROM " & TSql.QuoteName(name) & " WHERE false")
                    NameColumns(probe, toks)
                    Dim ord = 0
                    For Each c In probe.Cols
                        ord += 1
                        Rec("INSERT INTO tds.columns VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, true, NULL)", id, c.Name, c.Name.ToLowerInvariant(), ord, c.SqlType,
                            If(c.SqlType = "nvarchar" OrElse c.SqlType = "varbinary", CObj(c.Size), Nothing), c.Prec, c.Scale)
                    Next
                    Catalog.Invalidate(Database)
                Case "TRIGGER"
                    Dim name = ReadName(toks, pos)
                    pos += 1 ' ON
                    Dim table = ReadName(toks, pos)
                    Dim parent = ObjectId(table, "U,V")
                    If parent Is Nothing Then Throw New TSqlError(8197, "The object '" & table & "' does not exist or is invalid for this operation.")
                    If ObjectId(name, "U,V,TR") IsNot Nothing Then Throw New TSqlError(2714, "There is already an object named '" & name & "' in the database.")
                    Rec("INSERT INTO tds.objects (name, lname, xtype, parent_id, definition) VALUES (@p0, @p1, 'TR', @p2, @p3)", name, name.ToLowerInvariant(), parent, batchText)
                Case "TYPE"
                    Dim name = ReadName(toks, pos)
                    pos += 1 ' FROM
                    Dim ts = TSql.ReadType(toks, pos)
                    If Rec("SELECT count(*) FROM tds.types WHERE name = @p0::citext", name).ToString() <> "0" Then Throw New TSqlError(219, "The type '" & name & "' already exists, or you do not have permission to create it.")
                    Rec("INSERT INTO tds.types (name, base, length, nullable) VALUES (@p0, @p1, @p2, @p3)", name, ts.Name, ts.Length, Not (pos < toks.Count AndAlso toks(pos).Is_("NOT")))
                Case Else
                    Throw New TSqlError(156, "CREATE " & what & " is not supported by the SQL Server stand-in.")
            End Select
        End Sub

        Private Class ColDef
            Public Name As String
            Public Spec As TSql.TypeSpec
            Public Nullable As Boolean = True
            Public Deflt As String
            Public Sql As String
        End Class

        Private Shared ReadOnly SqlTypes As New HashSet(Of String) From {
            "bigint", "binary", "bit", "char", "date", "datetime", "datetime2", "decimal", "float", "image", "int", "money", "nchar", "ntext",
            "numeric", "nvarchar", "real", "smalldatetime", "smallint", "smallmoney", "text", "time", "timestamp", "tinyint",
            "uniqueidentifier", "varbinary", "varchar", "xml", "rowversion", "sql_variant"}

        ''' <summary>One column definition: name, type and options, as PostgreSQL text and as record.</summary>
        Private Function ColumnDef(el As List(Of Tok)) As ColDef
            Dim cd As New ColDef With {.Name = el(0).T}
            Dim p = 1
            cd.Spec = TSql.ReadType(el, p)
            If cd.Spec.Length = 0 AndAlso (cd.Spec.Name.Contains("char") OrElse cd.Spec.Name.Contains("binary")) Then cd.Spec.Length = 1
            If Not SqlTypes.Contains(cd.Spec.Name) Then
                Dim ut = Rec("SELECT base || '|' || length || '|' || nullable FROM tds.types WHERE name = @p0::citext", cd.Spec.Name)
                If ut Is Nothing OrElse TypeOf ut Is DBNull Then Throw New TSqlError(2715, "Column, parameter, or variable: Cannot find data type " & cd.Spec.Name & ".")
                Dim parts = ut.ToString().Split("|"c)
                cd.Spec = New TSql.TypeSpec With {.Name = parts(0), .Length = CInt(parts(1))}
                cd.Nullable = parts(2) = "true"
            End If
            Dim sb As New StringBuilder(TSql.QuoteName(cd.Name) & " " & TSql.PgTypeOf(cd.Spec.Name, cd.Spec.Length, cd.Spec.Prec, cd.Spec.Scale))
            While p < el.Count
                Dim t = el(p)
                Select Case t.U
                    Case "ROWGUIDCOL", "CLUSTERED", "NONCLUSTERED", "ASC", "DESC" : p += 1
                    Case "COLLATE", "CONSTRAINT", "ON", "TEXTIMAGE_ON" : p += 2
                    Case "WITH" : p = TSql.MatchParen(el, p + 1) + 1
                    Case "IDENTITY"
                        sb.Append(" GENERATED BY DEFAULT AS IDENTITY") : cd.Nullable = False : p += 1
                        If p < el.Count AndAlso el(p).Is_("(") Then p = TSql.MatchParen(el, p) + 1
                    Case "NOT" : sb.Append(" NOT NULL") : cd.Nullable = False : p += 2
                    Case "NULL" : sb.Append(" NULL") : p += 1
                    Case "PRIMARY" : sb.Append(" PRIMARY KEY") : cd.Nullable = False : p += 2
                    Case "UNIQUE" : sb.Append(" UNIQUE") : p += 1
                    Case "DEFAULT"
                        p += 1
                        Dim e = p + 1
                        If el(p).Is_("(") Then
                            e = TSql.MatchParen(el, p) + 1
                        ElseIf el(p).Is_("-") Then
                            e = p + 2
                        ElseIf e < el.Count AndAlso el(e).Is_("(") Then
                            e = TSql.MatchParen(el, e) + 1
                        End If
                        cd.Deflt = TSql.SqlText(el.GetRange(p, e - p))
                        sb.Append(" DEFAULT " & TSql.Emit(el, p, e)) : p = e
                    Case Else
                        sb.Append(" " & TSql.Emit(el, p, p + 1)) : p += 1
                End Select
            End While
            cd.Sql = sb.ToString()
            Return cd
        End Function

        ''' <summary>A table constraint (PRIMARY KEY/UNIQUE/FOREIGN KEY/CHECK) without SQL Server's storage options.</summary>
        Private Function ConstraintSql(el As List(Of Tok), pkCols As List(Of String)) As String
            Dim sb As New StringBuilder()
            Dim p = 0
            If el(0).Is_("CONSTRAINT") Then sb.Append("CONSTRAINT " & TSql.QuoteName(el(1).T) & " ") : p = 2
            Dim isPk = el(p).Is_("PRIMARY")
            While p < el.Count
                Dim t = el(p)
                If t.Is_("CLUSTERED") OrElse t.Is_("NONCLUSTERED") Then
                    p += 1
                ElseIf t.Is_("WITH") Then
                    p = TSql.MatchParen(el, p + 1) + 1
                ElseIf t.Is_("ON") AndAlso p + 1 < el.Count AndAlso el(p + 1).Name.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase) Then
                    p += 2
                ElseIf t.Is_("(") AndAlso (el(p - 1).Is_("KEY") OrElse el(p - 1).Is_("UNIQUE") OrElse el(p - 1).Is_("CLUSTERED") OrElse el(p - 1).Is_("NONCLUSTERED")) Then
                    Dim close = TSql.MatchParen(el, p)
                    Dim cols = TSql.SplitTop(el, p + 1, close).Select(Function(c) c(0).T).ToList()
                    If isPk Then pkCols.AddRange(cols)
                    sb.Append("(" & String.Join(", ", cols.Select(Function(c) TSql.QuoteName(c))) & ") ")
                    p = close + 1
                Else
                    Dim e = If(t.Is_("("), TSql.MatchParen(el, p) + 1, p + 1)
                    sb.Append(TSql.Emit(el, p, e) & " ") : p = e
                End If
            End While
            Return sb.ToString().Trim()
        End Function

        Private Shared Function IsConstraint(el As List(Of Tok)) As Boolean
            Return el.Count > 0 AndAlso (el(0).Is_("CONSTRAINT") OrElse el(0).Is_("PRIMARY") OrElse el(0).Is_("UNIQUE") OrElse el(0).Is_("FOREIGN") OrElse el(0).Is_("CHECK"))
        End Function

        Private Sub CreateTable(toks As List(Of Tok), pos As Integer)
            Dim name = ReadName(toks, pos)
            Dim temp = name.StartsWith("#")
            Dim close = TSql.MatchParen(toks, pos)
            Dim parts As New List(Of String), cols As New List(Of ColDef), pk As New List(Of String)
            For Each el In TSql.SplitTop(toks, pos + 1, close)
                If el.Count = 0 Then Continue For
                If IsConstraint(el) Then
                    parts.Add(ConstraintSql(el, pk))
                Else
                    Dim cd = ColumnDef(el) : cols.Add(cd) : parts.Add(cd.Sql)
                End If
            Next
            If Not temp AndAlso ObjectId(name, "U,V,TR") IsNot Nothing Then Throw New TSqlError(2714, "There is already an object named '" & name & "' in the database.")
            RunPg("CREATE " & If(temp, "TEMP ", "") & "TABLE " & TSql.QuoteName(name) & " (" & String.Join(", ", parts) & ")")
            If temp Then Return
            Dim id = Rec("INSERT INTO tds.objects (name, lname, xtype) VALUES (@p0, @p1, 'U') RETURNING id", name, name.ToLowerInvariant())
            Dim ord = 0
            For Each cd In cols
                ord += 1
                RecordColumn(id, cd, ord, pk.Any(Function(k) k.Equals(cd.Name, StringComparison.OrdinalIgnoreCase)))
            Next
            Catalog.Invalidate(Database)
        End Sub

        Private Sub RecordColumn(id As Object, cd As ColDef, ord As Integer, inPk As Boolean)
            Dim s = cd.Spec
            Rec("INSERT INTO tds.columns VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", id, cd.Name, cd.Name.ToLowerInvariant(), ord, s.Name,
                If(s.Name.Contains("char") OrElse s.Name.Contains("binary"), CObj(s.Length), Nothing), If(s.Prec > 0, CObj(s.Prec), Nothing), s.Scale,
                cd.Nullable AndAlso Not inPk, cd.Deflt)
        End Sub

        Private Sub ExecAlter(toks As List(Of Tok))
            If Not toks(1).Is_("TABLE") Then Throw New TSqlError(156, "Only ALTER TABLE is supported by the SQL Server stand-in.")
            Dim pos = 2
            Dim table = ReadName(toks, pos)
            Dim id = ObjectId(table, "U")
            If Not toks(pos).Is_("ADD") Then
                RunPg("ALTER TABLE " & TSql.QuoteName(table) & " " & TSql.Emit(toks, pos, toks.Count))
                Return
            End If
            Dim actions As New List(Of String), pk As New List(Of String), newCols As New List(Of ColDef)
            For Each cl In TSql.SplitTop(toks, pos + 1, toks.Count)
                Dim forAt = cl.FindIndex(Function(x) x.Is_("FOR"))
                Dim defAt = cl.FindIndex(Function(x) x.Is_("DEFAULT"))
                If defAt >= 0 AndAlso forAt > defAt Then
                    Dim col = cl(forAt + 1).T
                    actions.Add("ALTER COLUMN " & TSql.QuoteName(col) & " SET DEFAULT " & TSql.Emit(cl, defAt + 1, forAt))
                    If id IsNot Nothing Then
                        Rec("UPDATE tds.columns SET deflt = @p2 WHERE object_id = @p0 AND lname = @p1", id, col.ToLowerInvariant(),
                            TSql.SqlText(cl.GetRange(defAt + 1, forAt - defAt - 1)))
                    End If
                ElseIf IsConstraint(cl) Then
                    actions.Add("ADD " & ConstraintSql(cl, pk))
                Else
                    Dim cd = ColumnDef(If(cl(0).Is_("COLUMN"), cl.GetRange(1, cl.Count - 1), cl))
                    actions.Add("ADD COLUMN " & cd.Sql) : newCols.Add(cd)
                End If
            Next
            RunPg("ALTER TABLE " & TSql.QuoteName(table) & " " & String.Join(", ", actions))
            If id Is Nothing Then Return
            For Each k In pk
                Rec("UPDATE tds.columns SET nullable = false WHERE object_id = @p0 AND lname = @p1", id, k.ToLowerInvariant())
            Next
            For Each cd In newCols
                RecordColumn(id, cd, CInt(Rec("SELECT coalesce(max(ordinal), 0) + 1 FROM tds.columns WHERE object_id = @p0", id)), False)
            Next
            Catalog.Invalidate(Database)
        End Sub

        Private Sub ExecDrop(toks As List(Of Tok))
            Dim what = toks(1).U
            Dim pos = 2
            ' IF EXISTS is only skipped over, so the PostgreSQL DROP below still fails when the
            ' object is missing. SQL Server's DROP ... IF EXISTS does nothing in that case.
            If toks(pos).Is_("IF") Then pos += 2
            Dim name = ReadName(toks, pos)
            Select Case what
                Case "TABLE", "VIEW"
                    RunPg("DROP " & what & " " & TSql.QuoteName(name))
                    Rec("DELETE FROM tds.objects WHERE parent_id IN (SELECT id FROM tds.objects WHERE name = @p0::citext)", name)
                    Rec("DELETE FROM tds.objects WHERE name = @p0::citext", name)
                    Catalog.Invalidate(Database)
                Case "TRIGGER"
                    If ObjectId(name, "TR") Is Nothing Then Throw New TSqlError(3701, "Cannot drop the trigger '" & name & "', because it does not exist or you do not have permission.")
                    Rec("DELETE FROM tds.objects WHERE name = @p0::citext AND xtype = 'TR'", name)
                Case "TYPE"
                    ' Dropping a type that does not exist raises no error here, unlike SQL Server,
                    ' which reports that the type cannot be found.
                    Rec("DELETE FROM tds.types WHERE name = @p0::citext", name)
                Case "INDEX"
                    RunPg("DROP INDEX " & TSql.QuoteName(name))
                Case Else
                    Throw New TSqlError(156, "DROP " & what & " is not supported by the SQL Server stand-in.")
            End Select
        End Sub

        ' ================= PostgreSQL =================
        Private Sub RunRaw(sql As String)
            Using cmd As New NpgsqlCommand(sql, pg)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function ErrorNumber(state As String) As Integer
            Select Case state
                Case "42P01" : Return 208
                Case "42703" : Return 207
                Case "23505" : Return 2627
                Case "42P07", "42710" : Return 2714
                Case "23502" : Return 515
                Case "22P02", "22007", "22008" : Return 241
                Case "42601" : Return 102
                Case Else : Return 50000
            End Select
        End Function

        ''' <summary>Runs one PostgreSQL statement (under a savepoint inside transactions) and reads its result.</summary>
        Private Function RunPg(sql As String) As ResultSet
            If verbose Then Console.WriteLine("  pg: " & If(sql.Length > 2000, sql.Substring(0, 2000) & "...", sql))
            Dim decls = Catalog.DeclsOf(Database, pg)
            If tranCount > 0 Then RunRaw("SAVEPOINT tds_sp")
            Dim rs As New ResultSet()
            Try
                Using cmd As New NpgsqlCommand(sql, pg) With {.CommandTimeout = 0}
                    Using r = cmd.ExecuteReader()
                        If r.FieldCount > 0 Then
                            Dim schema = r.GetColumnSchema()
                            For i = 0 To r.FieldCount - 1
                                rs.Cols.Add(ColumnOf(r.GetName(i), r.GetDataTypeName(i), schema(i), decls))
                            Next
                            While r.Read()
                                Dim row(r.FieldCount - 1) As Object
                                r.GetValues(row)
                                rs.Rows.Add(row)
                            End While
                        End If
                        While r.NextResult() : End While
                        rs.Affected = r.RecordsAffected
                    End Using
                End Using
                If tranCount > 0 Then RunRaw("RELEASE SAVEPOINT tds_sp")
            Catch ex As PostgresException
                If tranCount > 0 Then RunRaw("ROLLBACK TO SAVEPOINT tds_sp")
                Dim msgText = ex.MessageText
                Dim m = Text.RegularExpressions.Regex.Match(msgText, "^(relation|column) ""([^""]+)"" does not exist")
                If m.Success Then msgText = "Invalid " & If(m.Groups(1).Value = "relation", "object", "column") & " name '" & m.Groups(2).Value & "'."
                Throw New TSqlError(ErrorNumber(ex.SqlState), msgText & If(ex.Detail IsNot Nothing, " " & ex.Detail, "")) With {.State = ex.SqlState}
            End Try
            Fit(rs)
            Return rs
        End Function

        Private Shared Function ColumnOf(name As String, pgType As String, sch As Schema.NpgsqlDbColumn, decls As Dictionary(Of String, ColDecl)) As ColInfo
            Dim c As New ColInfo With {.Name = name, .PgType = pgType}
            Dim key = sch.TableOID & ":" & sch.ColumnAttributeNumber
            If sch.TableOID <> 0 AndAlso decls.ContainsKey(key) Then
                Dim d = decls(key)
                If name = d.Name.ToLowerInvariant() Then c.Name = ChrW(1) & d.Name
                c.Size = If(d.Length > 0, d.Length, -1)
                Select Case d.SqlType
                    Case "tinyint", "smallint", "int", "bigint", "bit", "float", "real", "uniqueidentifier", "datetime" : c.SqlType = d.SqlType
                    Case "smalldatetime", "date", "datetime2" : c.SqlType = "datetime"
                    Case "decimal", "numeric" : c.SqlType = "decimal" : c.Prec = d.Prec : c.Scale = d.Scale
                    ' Money columns go to the client as decimal(19,4) and smallmoney as
                    ' decimal(10,4), whereas SQL Server sends them with its own money and
                    ' smallmoney types.
                    Case "money" : c.SqlType = "decimal" : c.Prec = 19 : c.Scale = 4
                    Case "smallmoney" : c.SqlType = "decimal" : c.Prec = 10 : c.Scale = 4
                    Case "binary", "varbinary", "image", "timestamp", "rowversion" : c.SqlType = "varbinary" : If c.Size > 8000 Then c.Size = -1
                    Case Else : c.SqlType = "nvarchar" : If c.Size > 4000 Then c.Size = -1
                End Select
                Return c
            End If
            c.Size = -1
            Select Case pgType
                Case "integer", "oid" : c.SqlType = "int"
                Case "bigint" : c.SqlType = "bigint"
                Case "smallint" : c.SqlType = "smallint"
                Case "boolean" : c.SqlType = "bit"
                Case "double precision" : c.SqlType = "float"
                Case "real" : c.SqlType = "real"
                Case "uuid" : c.SqlType = "uniqueidentifier"
                Case "bytea" : c.SqlType = "varbinary"
                Case "numeric"
                    c.SqlType = "decimal" : c.Prec = 38 : c.Scale = -1
                    If sch.NumericPrecision.HasValue AndAlso sch.NumericPrecision.Value > 0 Then c.Prec = sch.NumericPrecision.Value : c.Scale = If(sch.NumericScale, 0)
                Case Else
                    c.SqlType = If(pgType.StartsWith("timestamp") OrElse pgType = "date", "datetime", "nvarchar")
                    If c.SqlType = "nvarchar" Then c.Size = 4000
            End Select
            Return c
        End Function

        ''' <summary>Sizes that only the values tell: long strings go max, free decimals get their scale.</summary>
        Private Shared Sub Fit(rs As ResultSet)
            For i = 0 To rs.Cols.Count - 1
                Dim c = rs.Cols(i)
                If c.SqlType = "nvarchar" AndAlso c.Size > 0 Then
                    If rs.Rows.Any(Function(r) Not TypeOf r(i) Is DBNull AndAlso TdsStream.TextOf(r(i)).Length > c.Size) Then c.Size = -1
                ElseIf c.SqlType = "varbinary" AndAlso c.Size > 0 Then
                    If rs.Rows.Any(Function(r) TypeOf r(i) Is Byte() AndAlso DirectCast(r(i), Byte()).Length > c.Size) Then c.Size = -1
                ElseIf c.SqlType = "decimal" AndAlso c.Scale < 0 Then
                    c.Scale = 0
                    For Each r In rs.Rows
                        If TypeOf r(i) Is Decimal Then c.Scale = Math.Max(c.Scale, (Decimal.GetBits(DirectCast(r(i), Decimal))(3) >> 16) And 255)
                    Next
                    c.Scale = Math.Min(c.Scale, 20)
                End If
            Next
        End Sub
    End Class

End Namespace
