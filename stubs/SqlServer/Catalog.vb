' Stand-in for Microsoft SQL Server (part of the SQL Server stand-in, see Program.vb): the catalogue. Each
' SQL Server database is a PostgreSQL database (lower-case name, the original name as its comment) with
' the stand-in's record (schema tds: objects with SQL Server names, columns with SQL Server types, user
' types) and views that answer SQL Server's catalogue names from it: sysobjects, syslanguages,
' sysdatabases, sys.types, sys.databases, sys.database_principals and INFORMATION_SCHEMA (schema tds_info).

Namespace SqlServerStandIn

    ''' <summary>A column as declared in T-SQL, found again by its PostgreSQL table oid and attribute number.</summary>
    Public Class ColDecl
        Public Name As String
        Public SqlType As String
        Public Length As Integer
        Public Prec As Integer
        Public Scale As Integer
    End Class

    Public Module Catalog

        Private ReadOnly Lock As New Object()
        Private ReadOnly Known As New HashSet(Of String)
        ' declared column types per database: "oid:attnum" -> decl; dropped after DDL
        Private ReadOnly Decls As New Dictionary(Of String, Dictionary(Of String, ColDecl))

        Public Function PgConnString(db As String) As String
            Return "Host=" & Settings.Item("PgHost") & ";Port=" & Settings.Item("PgPort") & ";Username=" & Settings.Item("PgUser") &
                   ";Password=" & Settings.Item("PgPassword") & ";Database=" & db & ";Enlist=false;Max Auto Prepare=0;Pooling=false"
        End Function

        ''' <summary>Creates the PostgreSQL database for a SQL Server database the first time it is named:
        ''' the record, the catalogue views and, except for master, the cRM tables of crm-schema.sql.</summary>
        Public Sub EnsureDatabase(name As String)
            Dim lname = name.ToLowerInvariant()
            SyncLock Lock
                If Known.Contains(lname) Then Return
                Using admin As New NpgsqlConnection(PgConnString("postgres"))
                    admin.Open()
                    Dim exists As Boolean
                    Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname = @n", admin)
                        cmd.Parameters.AddWithValue("n", lname)
                        exists = CLng(cmd.ExecuteScalar()) > 0
                    End Using
                    ' Any database name leads to a new PostgreSQL database here, whereas SQL
                    ' Server creates none without CREATE DATABASE and refuses to open one that
                    ' does not exist.
                    If Not exists Then
                        Using cmd As New NpgsqlCommand("CREATE DATABASE " & QuoteName(lname) & " TEMPLATE template0 ENCODING 'UTF8'", admin) : cmd.ExecuteNonQuery() : End Using
                        Using cmd As New NpgsqlCommand("COMMENT ON DATABASE " & QuoteName(lname) & " IS " & Lit(name), admin) : cmd.ExecuteNonQuery() : End Using
                        ' The functions the bootstrap installs do less than SQL Server's: db_name
                        ' takes no database id, suser_sname ignores its argument, object_id strips
                        ' any schema or database prefix and takes no type argument, objectproperty
                        ' knows four properties and gives NULL for the rest, and tds_datediff
                        ' counts seconds for every unit other than year, month, day, hour and
                        ' minute, so quarter, week and millisecond give other numbers than SQL
                        ' Server's DATEDIFF.
                        Using c As New NpgsqlConnection(PgConnString(lname))
                            c.Open()
                            ' The catalogue views answer less than SQL Server's: syslanguages
                            ' lists only three languages, sysdatabases gives the current time as
                            ' crdate and one fixed sid, sysobjects puts every object under uid 1,
                            ' sys.types omits types such as smallmoney and sysname and reports
                            ' each user type with system_type_id 167 whatever its base, and
                            ' INFORMATION_SCHEMA puts every object in schema dbo.
                            Using cmd As New NpgsqlCommand(Bootstrap, c) : cmd.ExecuteNonQuery() : End Using
                            c.ReloadTypes()
                        End Using
                        Console.WriteLine("Created database " & name)
                        If lname <> "master" Then
                            Dim script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm-schema.sql")
                            If File.Exists(script) Then
                                Dim s As New Session(Nothing) With {.Database = name}
                                s.OpenPg()
                                For Each part In Text.RegularExpressions.Regex.Split(File.ReadAllText(script), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline)
                                    s.RunScript(part)
                                Next
                                s.Close()
                            End If
                        End If
                    End If
                End Using
                Known.Add(lname)
            End SyncLock
        End Sub

        Public Sub Invalidate(db As String)
            SyncLock Lock
                Decls.Remove(db.ToLowerInvariant())
            End SyncLock
        End Sub

        ''' <summary>Declared types of the recorded tables and views of a database, by "oid:attnum".</summary>
        Public Function DeclsOf(db As String, conn As NpgsqlConnection) As Dictionary(Of String, ColDecl)
            Dim key = db.ToLowerInvariant()
            SyncLock Lock
                If Decls.ContainsKey(key) Then Return Decls(key)
            End SyncLock
            Dim d As New Dictionary(Of String, ColDecl)
            Using cmd As New NpgsqlCommand("SELECT k.oid::bigint, a.attnum::int, c.name, c.type, c.length, c.prec, c.scale" &
                                           " FROM tds.columns c JOIN tds.objects o ON o.id = c.object_id" &
                                           " JOIN pg_class k ON k.relname = o.lname AND k.relnamespace = 'public'::regnamespace" &
                                           " JOIN pg_attribute a ON a.attrelid = k.oid AND a.attname = c.lname", conn)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        d(r.GetInt64(0) & ":" & r.GetInt32(1)) = New ColDecl With {.Name = r.GetString(2), .SqlType = r.GetString(3),
                            .Length = If(r.IsDBNull(4), 0, r.GetInt32(4)), .Prec = If(r.IsDBNull(5), 0, r.GetInt32(5)), .Scale = If(r.IsDBNull(6), 0, r.GetInt32(6))}
                    End While
                End Using
            End Using
            SyncLock Lock
                Decls(key) = d
            End SyncLock
            Return d
        End Function

        ''' <summary>Runs a PostgreSQL statement with parameters @p0, @p1 ... on the record.</summary>
        Public Function Record(conn As NpgsqlConnection, sql As String, ParamArray args As Object()) As Object
            Using cmd As New NpgsqlCommand(sql, conn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(args(i), DBNull.Value))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ' The record and the catalogue views, created in every new database.
        Private Const Bootstrap As String = "
CREATE EXTENSION IF NOT EXISTS citext;
CREATE SCHEMA tds; CREATE SCHEMA sys; CREATE SCHEMA tds_info;
CREATE TABLE tds.objects (id serial PRIMARY KEY, name citext NOT NULL, lname text NOT NULL, xtype text NOT NULL,
  parent_id int, definition text, crdate timestamp DEFAULT localtimestamp);
CREATE TABLE tds.columns (object_id int REFERENCES tds.objects ON DELETE CASCADE, name text, lname text, ordinal int,
  type text, length int, prec int, scale int, nullable boolean, deflt text);
CREATE TABLE tds.types (name citext PRIMARY KEY, base text, length int, nullable boolean, crdate timestamp DEFAULT localtimestamp);
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
-- as in SQL Server, a (n)varchar compared with a uniqueidentifier is converted to it
CREATE CAST (varchar AS uuid) WITH INOUT AS IMPLICIT;
CREATE FUNCTION db_name() RETURNS citext LANGUAGE sql STABLE AS
  $$ SELECT coalesce(shobj_description(oid, 'pg_database'), datname)::citext FROM pg_database WHERE datname = current_database() $$;
CREATE FUNCTION suser_sname(bytea DEFAULT NULL) RETURNS citext LANGUAGE sql STABLE AS
  $$ SELECT current_setting('tds.login', true)::citext $$;
CREATE FUNCTION object_id(text) RETURNS int LANGUAGE sql STABLE AS
  $$ SELECT id FROM tds.objects WHERE name = regexp_replace(regexp_replace($1, '^.*\.', ''), '[\[\]""]', '', 'g')::citext LIMIT 1 $$;
CREATE FUNCTION objectproperty(int, text) RETURNS int LANGUAGE sql STABLE AS
  $$ SELECT CASE lower($2) WHEN 'isusertable' THEN (xtype = 'U')::int WHEN 'isview' THEN (xtype = 'V')::int
     WHEN 'istrigger' THEN (xtype = 'TR')::int WHEN 'istable' THEN (xtype = 'U')::int END FROM tds.objects WHERE id = $1 $$;
CREATE FUNCTION tds_datediff(text, timestamp, timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS
  $$ SELECT CASE $1 WHEN 'year' THEN date_part('year', $3) - date_part('year', $2)
     WHEN 'month' THEN (date_part('year', $3) - date_part('year', $2)) * 12 + date_part('month', $3) - date_part('month', $2)
     WHEN 'day' THEN $3::date - $2::date
     WHEN 'hour' THEN floor(extract(epoch FROM date_trunc('hour', $3) - date_trunc('hour', $2)) / 3600)
     WHEN 'minute' THEN floor(extract(epoch FROM date_trunc('minute', $3) - date_trunc('minute', $2)) / 60)
     ELSE floor(extract(epoch FROM date_trunc('second', $3) - date_trunc('second', $2))) END::int $$;
CREATE VIEW sysobjects AS SELECT name, id, xtype::citext AS xtype, 1 AS uid, coalesce(parent_id, 0) AS parent_obj,
  crdate, xtype::citext AS type FROM tds.objects;
CREATE VIEW syslanguages AS SELECT langid::smallint AS langid, dateformat::citext AS dateformat, datefirst::smallint AS datefirst,
  name::citext AS name, alias::citext AS alias FROM (VALUES (0, 'mdy', 7, 'us_english', 'English'), (1, 'dmy', 1, 'Deutsch', 'German'),
  (23, 'dmy', 1, 'British', 'British English')) v(langid, dateformat, datefirst, name, alias);
CREATE VIEW sysdatabases AS SELECT coalesce(shobj_description(oid, 'pg_database'), datname)::citext AS name, oid::int AS dbid,
  '\x01'::bytea AS sid, localtimestamp AS crdate FROM pg_database WHERE NOT datistemplate AND datname <> 'postgres';
CREATE VIEW sys.databases AS SELECT name, dbid AS database_id, sid AS owner_sid, crdate AS create_date FROM sysdatabases;
CREATE VIEW sys.types AS SELECT name::citext AS name, id AS system_type_id, id AS user_type_id, 4 AS schema_id, 0 AS is_nullable,
  0 AS is_user_defined FROM (VALUES ('bigint', 127), ('binary', 173), ('bit', 104), ('char', 175), ('date', 40), ('datetime', 61),
  ('decimal', 106), ('float', 62), ('image', 34), ('int', 56), ('money', 60), ('nchar', 239), ('ntext', 99), ('numeric', 108),
  ('nvarchar', 231), ('real', 59), ('smalldatetime', 58), ('smallint', 52), ('text', 35), ('tinyint', 48),
  ('uniqueidentifier', 36), ('varbinary', 165), ('varchar', 167), ('xml', 241)) v(name, id)
  UNION ALL SELECT name, 167, 256 + row_number() OVER ()::int, 1, (CASE WHEN nullable THEN 1 ELSE 0 END), 1 FROM tds.types;
CREATE VIEW sys.database_principals AS SELECT name::citext AS name, principal_id, type::citext AS type, type_desc::citext AS type_desc,
  sid, is_fixed_role FROM (VALUES ('public', 0, 'R', 'DATABASE_ROLE', '\x01'::bytea, 0), ('dbo', 1, 'S', 'SQL_USER', '\x01'::bytea, 0),
  ('guest', 2, 'S', 'SQL_USER', '\x00'::bytea, 0), ('INFORMATION_SCHEMA', 3, 'S', 'SQL_USER', NULL, 0), ('sys', 4, 'S', 'SQL_USER', NULL, 0),
  ('db_owner', 16384, 'R', 'DATABASE_ROLE', '\x01'::bytea, 1)) v(name, principal_id, type, type_desc, sid, is_fixed_role);
CREATE VIEW tds_info.tables AS SELECT db_name() AS table_catalog, 'dbo'::citext AS table_schema, name AS table_name,
  (CASE xtype WHEN 'U' THEN 'BASE TABLE' ELSE 'VIEW' END)::citext AS table_type FROM tds.objects WHERE xtype IN ('U', 'V');
CREATE VIEW tds_info.views AS SELECT db_name() AS table_catalog, 'dbo'::citext AS table_schema, name AS table_name,
  'NONE'::citext AS check_option, 'NO'::citext AS is_updatable FROM tds.objects WHERE xtype = 'V';
CREATE VIEW tds_info.routines AS SELECT db_name() AS specific_catalog, 'dbo'::citext AS specific_schema, name AS specific_name,
  db_name() AS routine_catalog, 'dbo'::citext AS routine_schema, name AS routine_name,
  (CASE xtype WHEN 'P' THEN 'PROCEDURE' ELSE 'FUNCTION' END)::citext AS routine_type, crdate AS created, crdate AS last_altered
  FROM tds.objects WHERE xtype IN ('P', 'FN', 'TF', 'IF');
CREATE VIEW tds_info.columns AS SELECT db_name() AS table_catalog, 'dbo'::citext AS table_schema, o.name AS table_name,
  c.name::citext AS column_name, c.ordinal AS ordinal_position, c.deflt::citext AS column_default,
  (CASE WHEN c.nullable THEN 'YES' ELSE 'NO' END)::citext AS is_nullable, c.type::citext AS data_type,
  (CASE WHEN c.type IN ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary') THEN c.length
        WHEN c.type IN ('text', 'image') THEN 2147483647 WHEN c.type = 'ntext' THEN 1073741823 END) AS character_maximum_length,
  (CASE WHEN c.type IN ('nchar', 'nvarchar') THEN (CASE WHEN c.length < 0 THEN -1 ELSE c.length * 2 END)
        WHEN c.type IN ('char', 'varchar', 'binary', 'varbinary') THEN c.length
        WHEN c.type IN ('text', 'image', 'ntext') THEN 2147483647 END) AS character_octet_length,
  (CASE c.type WHEN 'tinyint' THEN 3 WHEN 'smallint' THEN 5 WHEN 'int' THEN 10 WHEN 'bigint' THEN 19 WHEN 'float' THEN 53
        WHEN 'real' THEN 24 WHEN 'money' THEN 19 WHEN 'smallmoney' THEN 10 WHEN 'decimal' THEN c.prec WHEN 'numeric' THEN c.prec END)::smallint AS numeric_precision,
  (CASE WHEN c.type IN ('tinyint', 'smallint', 'int', 'bigint', 'money', 'smallmoney', 'decimal', 'numeric') THEN 10
        WHEN c.type IN ('float', 'real') THEN 2 END)::smallint AS numeric_precision_radix,
  (CASE WHEN c.type IN ('tinyint', 'smallint', 'int', 'bigint') THEN 0 WHEN c.type IN ('money', 'smallmoney') THEN 4
        WHEN c.type IN ('decimal', 'numeric') THEN c.scale END) AS numeric_scale,
  (CASE c.type WHEN 'datetime' THEN 3 WHEN 'smalldatetime' THEN 0 END)::smallint AS datetime_precision,
  NULL::citext AS character_set_catalog, NULL::citext AS character_set_schema,
  (CASE WHEN c.type IN ('char', 'varchar', 'text') THEN 'iso_1' WHEN c.type IN ('nchar', 'nvarchar', 'ntext') THEN 'UNICODE' END)::citext AS character_set_name,
  NULL::citext AS collation_catalog
  FROM tds.columns c JOIN tds.objects o ON o.id = c.object_id WHERE o.xtype IN ('U', 'V');
"

    End Module

End Namespace
