' Stand-in for Microsoft SQL Server (part of the SQL Server stand-in, see Program.vb): reads the T-SQL the
' connector sends and writes it as PostgreSQL. Tokens, the statements of a batch (IF/ELSE, BEGIN/END,
' TRY/CATCH) and the rewriting of identifiers, types, functions, TOP and literals.
Namespace SqlServerStandIn

    Public Enum TK
        Word    ' keyword or bare identifier (also #temp names)
        Ident   ' [bracketed] or "quoted" identifier
        Str     ' string literal, text without quotes
        Num
        Hex     ' 0x... binary literal
        Var     ' @name or @@name
        Sym
        Raw     ' PostgreSQL text inserted by the stand-in (variable values)
    End Enum

    Public Class Tok
        Public K As TK
        Public T As String
        Public Sub New(k As TK, t As String)
            Me.K = k : Me.T = t
        End Sub
        Public ReadOnly Property U As String
            Get
                Return If(K = TK.Word, T.ToUpperInvariant(), "")
            End Get
        End Property
        ''' <summary>The name of an identifier-like token, else "".</summary>
        Public ReadOnly Property Name As String
            Get
                Return If(K = TK.Word OrElse K = TK.Ident, T, "")
            End Get
        End Property
        Public Function Is_(s As String) As Boolean
            Return (K = TK.Word OrElse K = TK.Sym) AndAlso String.Equals(T, s, StringComparison.OrdinalIgnoreCase)
        End Function
        Public Overrides Function ToString() As String
            Return T
        End Function
    End Class

    ''' <summary>A statement of a batch: a simple statement, IF, a BEGIN/END block or TRY/CATCH.</summary>
    Public Class Stmt
        Public Kind As String = "simple"   ' simple, if, block, try
        Public Toks As New List(Of Tok)     ' simple: its tokens; if: the condition
        Public Body As New List(Of Stmt)    ' block/try body; if: then (1 item)
        Public Other As New List(Of Stmt)   ' if: else (0..1); try: catch block
    End Class

    Public Module TSql

        ' ---------------- tokens ----------------
        Public Function Tokenize(sql As String) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0, n = sql.Length
            While i < n
                Dim c = sql(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                    While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                    Dim e = sql.IndexOf("*/", i + 2)
                    i = If(e < 0, n, e + 2)
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < n
                        If sql(i) = "'"c Then
                            If i + 1 < n AndAlso sql(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                            Exit While
                        End If
                        sb.Append(sql(i)) : i += 1
                    End While
                    i += 1
                    r.Add(New Tok(TK.Str, sb.ToString()))
                ElseIf c = "["c Then
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < n
                        If sql(i) = "]"c Then
                            If i + 1 < n AndAlso sql(i + 1) = "]"c Then sb.Append("]"c) : i += 2 : Continue While
                            Exit While
                        End If
                        sb.Append(sql(i)) : i += 1
                    End While
                    i += 1
                    r.Add(New Tok(TK.Ident, sb.ToString()))
                ElseIf c = """"c Then
                    ' A doubled quote inside a "quoted" identifier ends the identifier here,
                    ' whereas SQL Server reads it as one quote character.
                    Dim e = sql.IndexOf(""""c, i + 1)
                    If e < 0 Then e = n
                    r.Add(New Tok(TK.Ident, sql.Substring(i + 1, e - i - 1)))
                    i = e + 1
                ElseIf c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                    Dim s = i : i += 2
                    While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                    r.Add(New Tok(TK.Hex, sql.Substring(s + 2, i - s - 2)))
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                    Dim s = i
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                    End If
                    r.Add(New Tok(TK.Num, sql.Substring(s, i - s)))
                ElseIf c = "@"c OrElse c = "#"c OrElse Char.IsLetter(c) OrElse c = "_"c Then
                    Dim s = i : i += 1
                    While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c) : i += 1 : End While
                    r.Add(New Tok(If(c = "@"c, TK.Var, TK.Word), sql.Substring(s, i - s)))
                Else
                    Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                    If two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=" OrElse two = "::" Then
                        r.Add(New Tok(TK.Sym, two)) : i += 2
                    Else
                        r.Add(New Tok(TK.Sym, c.ToString())) : i += 1
                    End If
                End If
            End While
            Return r
        End Function

        ' ---------------- statements ----------------
        Private ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "IF", "ELSE", "BEGIN", "END", "DECLARE",
            "SET", "WHILE", "RETURN", "THROW", "COMMIT", "ROLLBACK", "EXEC", "EXECUTE", "USE", "PRINT", "TRUNCATE",
            "RAISERROR", "SAVE", "OPEN", "CLOSE", "FETCH", "DEALLOCATE", "BREAK", "CONTINUE", "MERGE", "GRANT"}

        Public Function Parse(toks As List(Of Tok)) As List(Of Stmt)
            Dim pos = 0
            Return ParseList(toks, pos, Nothing)
        End Function

        Private Function ParseList(toks As List(Of Tok), ByRef pos As Integer, endWord As String) As List(Of Stmt)
            Dim r As New List(Of Stmt)
            While pos < toks.Count
                If toks(pos).Is_(";") Then pos += 1 : Continue While
                If endWord IsNot Nothing AndAlso toks(pos).Is_("END") AndAlso
                   (endWord = "" OrElse (pos + 1 < toks.Count AndAlso toks(pos + 1).Is_(endWord))) Then
                    pos += If(endWord = "", 1, 2)
                    Return r
                End If
                r.Add(ParseOne(toks, pos))
            End While
            Return r
        End Function

        Private Function ParseOne(toks As List(Of Tok), ByRef pos As Integer) As Stmt
            While pos < toks.Count AndAlso toks(pos).Is_(";") : pos += 1 : End While
            Dim st As New Stmt()
            If pos >= toks.Count Then Return st
            Dim t = toks(pos)
            Dim nx = If(pos + 1 < toks.Count, toks(pos + 1), New Tok(TK.Sym, ";"))
            If t.Is_("IF") Then
                st.Kind = "if" : pos += 1
                st.Toks = ReadSimple(toks, pos, True)
                st.Body.Add(ParseOne(toks, pos))
                While pos < toks.Count AndAlso toks(pos).Is_(";") : pos += 1 : End While
                If pos < toks.Count AndAlso toks(pos).Is_("ELSE") Then pos += 1 : st.Other.Add(ParseOne(toks, pos))
            ElseIf t.Is_("BEGIN") AndAlso nx.Is_("TRY") Then
                st.Kind = "try" : pos += 2
                st.Body = ParseList(toks, pos, "TRY")
                If pos + 1 < toks.Count AndAlso toks(pos).Is_("BEGIN") AndAlso toks(pos + 1).Is_("CATCH") Then
                    pos += 2 : st.Other = ParseList(toks, pos, "CATCH")
                End If
            ElseIf t.Is_("BEGIN") AndAlso Not (nx.Is_("TRAN") OrElse nx.Is_("TRANSACTION")) Then
                st.Kind = "block" : pos += 1
                st.Body = ParseList(toks, pos, "")
            ElseIf t.Is_("CREATE") AndAlso (nx.Is_("TRIGGER") OrElse nx.Is_("PROCEDURE") OrElse nx.Is_("PROC") OrElse nx.Is_("FUNCTION")) Then
                st.Toks = toks.GetRange(pos, toks.Count - pos) : pos = toks.Count
            Else
                st.Toks = ReadSimple(toks, pos, False)
            End If
            Return st
        End Function

        ''' <summary>Reads tokens up to the next statement at paren depth 0 (or ';').</summary>
        Private Function ReadSimple(toks As List(Of Tok), ByRef pos As Integer, isCond As Boolean) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim depth = 0, caseDepth = 0
            Dim first = If(isCond, "", toks(pos).U)
            Dim sawSet = False
            While pos < toks.Count
                Dim t = toks(pos)
                If depth = 0 AndAlso (r.Count > 0 OrElse isCond) Then
                    If t.Is_(";") Then Exit While
                    If t.K = TK.Word AndAlso Starters.Contains(t.T) Then
                        Dim prev = If(r.Count > 0, r(r.Count - 1).U, "")
                        Dim cont = False
                        Select Case t.U
                            Case "SELECT" : cont = Not isCond AndAlso (prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse first = "INSERT" OrElse (first = "CREATE" AndAlso prev = "AS"))
                            Case "SET" : cont = first = "UPDATE" AndAlso Not sawSet : sawSet = True
                            Case "END", "ELSE" : cont = caseDepth > 0 : If t.U = "END" AndAlso cont Then caseDepth -= 1
                            Case "DELETE", "UPDATE", "INSERT" : cont = prev = "ON" OrElse prev = "," OrElse prev = "AFTER" OrElse prev = "FOR"
                        End Select
                        If Not cont Then Exit While
                        r.Add(t) : pos += 1 : Continue While
                    End If
                End If
                If t.Is_("(") Then depth += 1
                If t.Is_(")") Then depth -= 1
                If t.Is_("CASE") Then caseDepth += 1
                If t.Is_("END") AndAlso caseDepth > 0 Then caseDepth -= 1
                If t.Is_("SET") AndAlso first = "UPDATE" Then sawSet = True
                r.Add(t) : pos += 1
            End While
            Return r
        End Function

        ''' <summary>ORDER BY of a UNION names result columns: l.[EventSerial] becomes [EventSerial].</summary>
        Public Sub UnqualifyUnionOrder(toks As List(Of Tok))
            Dim d = 0, union = -1, order = -1
            For i = 0 To toks.Count - 1
                If toks(i).Is_("(") Then d += 1
                If toks(i).Is_(")") Then d -= 1
                If d = 0 AndAlso toks(i).Is_("UNION") Then union = i
                If d = 0 AndAlso toks(i).Is_("ORDER") Then order = i
            Next
            If union < 0 OrElse order < union Then Return
            For i = toks.Count - 3 To order Step -1
                If toks(i).Name <> "" AndAlso toks(i + 1).Is_(".") AndAlso toks(i + 2).Name <> "" Then toks.RemoveRange(i, 2)
            Next
        End Sub

        ''' <summary>UPDATE k SET k.[a] = ... FROM [t] k WHERE ... becomes UPDATE [t] k SET [a] = ... WHERE ...;
        ''' assignment targets lose their qualifier.</summary>
        Public Function FixUpdate(toks As List(Of Tok)) As List(Of Tok)
            Dim d = 0, setAt = -1, fromAt = -1, whereAt = toks.Count
            For i = 1 To toks.Count - 1
                If toks(i).Is_("(") Then d += 1
                If toks(i).Is_(")") Then d -= 1
                If d <> 0 Then Continue For
                If setAt < 0 AndAlso toks(i).Is_("SET") Then setAt = i
                If setAt > 0 AndAlso fromAt < 0 AndAlso toks(i).Is_("FROM") Then fromAt = i
                If setAt > 0 AndAlso toks(i).Is_("WHERE") Then whereAt = i : Exit For
            Next
            If setAt < 0 Then Return toks
            Dim aliasForm = fromAt > 0 AndAlso setAt = 2 AndAlso toks(whereAt - 1).Name.Equals(toks(1).Name, StringComparison.OrdinalIgnoreCase)
            Dim r As New List(Of Tok) From {toks(0)}
            r.AddRange(If(aliasForm, toks.GetRange(fromAt + 1, whereAt - fromAt - 1), toks.GetRange(1, setAt - 1)))
            r.Add(toks(setAt))
            Dim first = True
            For Each item In SplitTop(toks, setAt + 1, If(fromAt > 0, fromAt, whereAt))
                If item.Count > 3 AndAlso item(1).Is_(".") AndAlso item(3).Is_("=") Then item.RemoveRange(0, 2)
                If Not first Then r.Add(New Tok(TK.Sym, ","))
                r.AddRange(item) : first = False
            Next
            If fromAt > 0 AndAlso Not aliasForm Then r.AddRange(toks.GetRange(fromAt, whereAt - fromAt))
            r.AddRange(toks.GetRange(whereAt, toks.Count - whereAt))
            Return r
        End Function

        ' ---------------- helpers ----------------
        Public Function MatchParen(toks As List(Of Tok), open As Integer) As Integer
            Dim d = 0
            For i = open To toks.Count - 1
                If toks(i).Is_("(") Then d += 1
                If toks(i).Is_(")") Then d -= 1 : If d = 0 Then Return i
            Next
            Return toks.Count - 1
        End Function

        ''' <summary>Splits toks[a, b) at commas of depth 0.</summary>
        Public Function SplitTop(toks As List(Of Tok), a As Integer, b As Integer, Optional sep As String = ",") As List(Of List(Of Tok))
            Dim r As New List(Of List(Of Tok)), cur As New List(Of Tok), d = 0
            For i = a To b - 1
                Dim t = toks(i)
                If t.Is_("(") Then d += 1
                If t.Is_(")") Then d -= 1
                If d = 0 AndAlso t.Is_(sep) Then r.Add(cur) : cur = New List(Of Tok) : Continue For
                cur.Add(t)
            Next
            If cur.Count > 0 OrElse r.Count > 0 Then r.Add(cur)
            Return r
        End Function

        ''' <summary>T-SQL text of tokens, as SQL Server shows a default: (newid()), ((0)).</summary>
        Public Function SqlText(toks As IEnumerable(Of Tok)) As String
            Dim sb As New StringBuilder()
            Dim prevWord = False
            For Each t In toks
                Dim word = t.K <> TK.Sym
                If word AndAlso prevWord Then sb.Append(" "c)
                sb.Append(If(t.K = TK.Str, Lit(t.T), If(t.K = TK.Ident, "[" & t.T & "]", If(t.K = TK.Hex, "0x" & t.T, t.T))))
                prevWord = word
            Next
            Return "(" & sb.ToString() & ")"
        End Function

        Public Function Lit(s As String) As String
            Return "'" & s.Replace("'", "''") & "'"
        End Function

        Public Function QuoteName(name As String) As String
            Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
        End Function

        ''' <summary>PostgreSQL text of a value, as a literal of its SQL Server type.</summary>
        Public Function ValueLiteral(v As SqlValue) As String
            Dim o = v.Value
            Dim pgType = PgTypeOf(v.SqlType)
            If o Is Nothing OrElse TypeOf o Is DBNull Then Return "CAST(NULL AS " & pgType & ")"
            If TypeOf o Is String Then Return If(pgType = "citext" OrElse pgType = "text", Lit(DirectCast(o, String)), Lit(DirectCast(o, String)) & "::" & pgType)
            If TypeOf o Is Guid Then Return Lit(o.ToString()) & "::uuid"
            If TypeOf o Is Boolean Then Return If(DirectCast(o, Boolean), "1", "0")
            If TypeOf o Is DateTime Then Return Lit(DirectCast(o, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff")) & "::timestamp"
            If TypeOf o Is Byte() Then Return "'\x" & BitConverter.ToString(DirectCast(o, Byte())).Replace("-", "") & "'::bytea"
            If TypeOf o Is Double OrElse TypeOf o Is Single Then Return "CAST(" & Convert.ToDouble(o).ToString("R", Globalization.CultureInfo.InvariantCulture) & " AS float8)"
            If TypeOf o Is Decimal Then Return "CAST(" & DirectCast(o, Decimal).ToString(Globalization.CultureInfo.InvariantCulture) & " AS numeric)"
            Return Convert.ToString(o, Globalization.CultureInfo.InvariantCulture)
        End Function

        ' ---------------- types ----------------
        ''' <summary>A SQL Server type read from tokens: base name and its arguments.</summary>
        Public Class TypeSpec
            Public Name As String = "nvarchar"
            Public Length As Integer = 0      ' chars/bytes; -1 = max; 0 = not given
            Public Prec As Integer = 0
            Public Scale As Integer = 0
        End Class

        ''' <summary>Reads a type at toks(pos) ([varchar](30), nvarchar(max), decimal(18,2) ...).</summary>
        Public Function ReadType(toks As List(Of Tok), ByRef pos As Integer) As TypeSpec
            Dim ts As New TypeSpec()
            ts.Name = toks(pos).T.ToLowerInvariant() : pos += 1
            If ts.Name = "double" AndAlso pos < toks.Count AndAlso toks(pos).Is_("precision") Then ts.Name = "float" : pos += 1
            If pos < toks.Count AndAlso toks(pos).Is_("(") Then
                Dim close = MatchParen(toks, pos)
                Dim args = SplitTop(toks, pos + 1, close)
                If args.Count > 0 AndAlso args(0).Count > 0 Then
                    If args(0)(0).Is_("max") Then ts.Length = -1 Else ts.Length = CInt(Val(args(0)(0).T)) : ts.Prec = ts.Length
                End If
                If args.Count > 1 AndAlso args(1).Count > 0 Then ts.Scale = CInt(Val(args(1)(0).T))
                pos = close + 1
            End If
            Select Case ts.Name
                Case "decimal", "numeric" : If ts.Prec = 0 Then ts.Prec = 18
                Case "float" : If ts.Prec > 0 AndAlso ts.Prec <= 24 Then ts.Name = "real"
                Case "sysname" : ts.Name = "nvarchar" : ts.Length = 128
                Case "integer" : ts.Name = "int"
            End Select
            Return ts
        End Function

        Public Function PgTypeOf(sqlType As String, Optional len As Integer = 0, Optional prec As Integer = 0, Optional scale As Integer = 0) As String
            Select Case sqlType
                Case "uniqueidentifier" : Return "uuid"
                Case "int" : Return "integer"
                Case "bigint" : Return "bigint"
                ' bit and tinyint both become smallint, so a bit column keeps values other than 0
                ' and 1 (SQL Server turns any non-zero value into 1), and a tinyint accepts
                ' negative numbers and numbers above 255.
                Case "smallint", "tinyint", "bit" : Return "smallint"
                Case "float" : Return "float8"
                Case "real" : Return "real"
                Case "decimal", "numeric" : Return If(prec > 0, "numeric(" & prec & "," & scale & ")", "numeric")
                Case "money" : Return "numeric(19,4)"
                Case "smallmoney" : Return "numeric(10,4)"
                ' date is stored as timestamp, so a date value keeps any time part, unlike SQL
                ' Server's date, which drops it.
                Case "datetime", "smalldatetime", "datetime2", "date" : Return "timestamp"
                Case "time" : Return "time"
                Case "binary", "varbinary", "image", "timestamp", "rowversion" : Return "bytea"
                Case Else : Return "citext"
            End Select
        End Function

        ''' <summary>The PostgreSQL type for CAST/CONVERT to a SQL Server type (strings keep their length).</summary>
        Public Function CastType(ts As TypeSpec) As String
            Select Case ts.Name
                Case "char", "varchar", "nchar", "nvarchar"
                    Return If(ts.Length < 0, "text", "varchar(" & If(ts.Length > 0, ts.Length, 30) & ")")
                Case "text", "ntext", "xml" : Return "text"
                Case Else : Return PgTypeOf(ts.Name, ts.Length, ts.Prec, ts.Scale)
            End Select
        End Function

        ' ---------------- expressions ----------------
        Private ReadOnly DateUnits As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"year", "year"}, {"yy", "year"}, {"yyyy", "year"}, {"quarter", "quarter"}, {"qq", "quarter"}, {"month", "month"},
            {"mm", "month"}, {"m", "month"}, {"day", "day"}, {"dd", "day"}, {"d", "day"}, {"dayofyear", "doy"}, {"dy", "doy"},
            {"week", "week"}, {"wk", "week"}, {"weekday", "dow"}, {"dw", "dow"}, {"hour", "hour"}, {"hh", "hour"},
            {"minute", "minute"}, {"mi", "minute"}, {"n", "minute"}, {"second", "second"}, {"ss", "second"}, {"s", "second"},
            {"millisecond", "milliseconds"}, {"ms", "milliseconds"}}

        Private Function Unit(toks As List(Of Tok)) As String
            Dim u = If(toks.Count > 0, toks(0).T, "day")
            Return If(DateUnits.ContainsKey(u), DateUnits(u), u.ToLowerInvariant())
        End Function

        ''' <summary>Writes toks as PostgreSQL: identifiers, functions, TOP, literals.</summary>
        Public Function Emit(toks As List(Of Tok)) As String
            Return Emit(toks, 0, toks.Count)
        End Function

        Public Function Emit(toks As List(Of Tok), a As Integer, b As Integer) As String
            Dim sb As New StringBuilder()
            Dim limit As String = Nothing
            Dim afterDot = False
            Dim i = a
            While i < b
                Dim t = toks(i)
                Dim nx = If(i + 1 < b, toks(i + 1), Nothing)
                Dim piece As String
                ' schema and database prefixes: dbo., master.., master.dbo.
                If t.Name <> "" AndAlso nx IsNot Nothing AndAlso nx.Is_(".") AndAlso
                   (t.Name.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse t.Name.Equals("master", StringComparison.OrdinalIgnoreCase)) Then
                    ' Dropping the master prefix means that master..sysobjects reads the current
                    ' database's views, not master's as in SQL Server.
                    i += 2
                    If i < b AndAlso toks(i).Is_(".") Then i += 1
                    Continue While
                End If
                ' an empty database part: FROM.[dbo].[T] (FROM .dbo.T)
                If t.Is_(".") AndAlso i > a AndAlso {"FROM", "JOIN", "INTO", "UPDATE"}.Contains(toks(i - 1).U) Then
                    i += 1
                    Continue While
                End If
                If t.K = TK.Word AndAlso t.U = "TOP" Then
                    If nx IsNot Nothing AndAlso nx.Is_("(") Then
                        Dim c = MatchParen(toks, i + 1)
                        limit = Emit(toks, i + 2, c) : i = c + 1
                    Else
                        limit = nx.T : i += 2
                    End If
                    ' PERCENT is dropped, so TOP 10 PERCENT returns 10 rows rather than SQL
                    ' Server's tenth of the result.
                    If i < b AndAlso toks(i).Is_("PERCENT") Then i += 1
                    Continue While
                End If
                If t.K = TK.Word AndAlso nx IsNot Nothing AndAlso nx.Is_("(") Then
                    Dim close = Math.Min(MatchParen(toks, i + 1), b - 1)
                    Dim args = SplitTop(toks, i + 2, close)
                    Dim E = Function(k As Integer) If(k < args.Count, Emit(args(k)), "NULL")
                    Select Case t.U
                        ' coalesce resolves to a common type of both arguments, whereas SQL
                        ' Server's ISNULL returns the type of its first argument.
                        Case "ISNULL" : piece = "coalesce(" & E(0) & ", " & E(1) & ")"
                        Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP" : piece = "localtimestamp"
                        Case "GETUTCDATE" : piece = "(now() at time zone 'utc')"
                        ' NEWSEQUENTIALID gives a random uuid here, not one greater than the last
                        ' as in SQL Server.
                        Case "NEWID", "NEWSEQUENTIALID" : piece = "gen_random_uuid()"
                        ' date_part differs from SQL Server's DATEPART for weekday, which is 0 for
                        ' Sunday whatever DATEFIRST is (not 1 to 7), and for millisecond, which
                        ' includes the seconds, so 12:00:42.5 gives 42500 rather than 500.
                        Case "DATEPART" : piece = "CAST(date_part('" & Unit(args(0)) & "', " & E(1) & ") AS integer)"
                        Case "DATEADD" : piece = "(" & E(2) & " + (" & E(1) & ") * interval '1 " & Unit(args(0)) & "')"
                        Case "DATEDIFF" : piece = "tds_datediff('" & Unit(args(0)) & "', " & E(1) & ", " & E(2) & ")"
                        Case "CONVERT"
                            Dim p = 0
                            ' The third CONVERT argument, the style, is ignored, so
                            ' CONVERT(varchar, d, 104) gives PostgreSQL's default text of the
                            ' value and not the dd.mm.yyyy form SQL Server writes.
                            piece = "CAST(" & E(1) & " AS " & CastType(ReadType(args(0), p)) & ")"
                        Case "CAST"
                            Dim parts = SplitTop(toks, i + 2, close, "AS")
                            Dim p = 0
                            piece = "CAST(" & Emit(parts(0)) & " AS " & CastType(ReadType(parts(parts.Count - 1), p)) & ")"
                        ' ROUND's third argument, which in SQL Server makes it truncate instead of
                        ' round, is dropped.
                        Case "ROUND" : piece = "round(CAST(" & E(0) & " AS numeric), " & E(1) & ")"
                        Case "COUNT" : piece = "CAST(count(" & Emit(toks, i + 2, close) & ") AS integer)"
                        Case "LEN" : piece = "length(rtrim(" & E(0) & "))"
                        ' CHARINDEX's optional start position is dropped, so the search always
                        ' begins at the first character.
                        Case "CHARINDEX" : piece = "strpos(" & E(1) & ", " & E(0) & ")"
                        Case "SUBSTRING" : piece = "substr(" & E(0) & ", " & E(1) & ", " & E(2) & ")"
                        Case Else : piece = Ident(t) & "(" & Emit(toks, i + 2, close) & ")"
                    End Select
                    i = close + 1
                ElseIf t.Is_("(") Then
                    Dim close = Math.Min(MatchParen(toks, i), b - 1)
                    piece = "(" & Emit(toks, i + 1, close) & ")"
                    i = close + 1
                Else
                    Select Case t.K
                        Case TK.Str : piece = Lit(t.T)
                        Case TK.Hex : piece = "'\x" & t.T & "'::bytea"
                        Case TK.Word, TK.Ident : piece = If(t.Name.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase), "tds_info", Ident(t))
                        Case Else : piece = t.T
                    End Select
                    i += 1
                End If
                If sb.Length > 0 AndAlso piece <> "." AndAlso Not afterDot Then sb.Append(" "c)
                sb.Append(piece)
                afterDot = piece = "."
            End While
            If limit IsNot Nothing Then sb.Append(" LIMIT " & limit)
            Return sb.ToString()
        End Function

        ''' <summary>Identifiers go lower case (quoted when PostgreSQL would not fold them itself).</summary>
        Public Function Ident(t As Tok) As String
            If t.K = TK.Ident Then Return QuoteName(t.T)
            Dim w = t.T
            If w.StartsWith("#") OrElse w.Any(Function(ch) ch > ChrW(127)) Then Return QuoteName(w)
            Return w.ToLowerInvariant()
        End Function
    End Module

End Namespace
