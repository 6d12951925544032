' Stand-in for Microsoft SQL Server, which cannot be had here: listens for TDS on 127.0.0.1 and runs
' the module's T-SQL on PostgreSQL (Npgsql), parsed with Microsoft.SqlServer.TransactSql.ScriptDom.
' It supports what the module's SQL uses; anything else comes back as a SQL error naming it.
'   dotnet SqlServer.dll --port 14330 --pg "Host=...;Database=icontact" --schema src/db [--reload]
' On start it creates the database when missing (or anew with --reload) and loads src/db/*.sql into
' it when its schema is not there yet; stored procedures are read from those files on every start.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Npgsql

''' <summary>
''' Serves the TDS protocol on top of PostgreSQL rather than a SQL Server engine. It prepares the
''' database with helper functions and operators, runs or rereads the schema scripts, then serves
''' each client on its own background thread. Unlike SQL Server, the procedure definitions are taken
''' from the script files at every start. The database every session uses is set on the command
''' line, not chosen by the login.
''' </summary>
Module Program

    ''' <summary>What PostgreSQL needs to run the rewritten T-SQL.</summary>
    Private Const Setup As String = "
CREATE EXTENSION IF NOT EXISTS citext;
CREATE SCHEMA IF NOT EXISTS dbo;
CREATE SCHEMA IF NOT EXISTS tsql_info;
CREATE VIEW tsql_info.tables AS SELECT CAST(table_catalog AS citext) AS table_catalog, CAST(table_schema AS citext) AS table_schema,
    CAST(table_name AS citext) AS table_name, CAST(table_type AS citext) AS table_type FROM information_schema.tables;
CREATE FUNCTION public.tsql_scope_identity() RETURNS bigint LANGUAGE plpgsql VOLATILE AS $$
BEGIN RETURN lastval(); EXCEPTION WHEN OTHERS THEN RETURN NULL; END $$;
CREATE FUNCTION public.tsql_concat(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = public.tsql_concat);
CREATE FUNCTION public.tsql_booleq(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = ($2 <> 0)';
CREATE FUNCTION public.tsql_booleq(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ($1 <> 0) = $2';
CREATE FUNCTION public.tsql_boolne(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> ($2 <> 0)';
CREATE FUNCTION public.tsql_boolne(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ($1 <> 0) <> $2';
CREATE OPERATOR public.= (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = public.tsql_booleq);
CREATE OPERATOR public.= (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = public.tsql_booleq);
CREATE OPERATOR public.<> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = public.tsql_boolne);
CREATE OPERATOR public.<> (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = public.tsql_boolne);
CREATE FUNCTION public.tsql_texteqint(text, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT CAST($1 AS integer) = $2';
CREATE FUNCTION public.tsql_texteqint(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = CAST($2 AS integer)';
CREATE FUNCTION public.tsql_textneint(text, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT CAST($1 AS integer) <> $2';
CREATE FUNCTION public.tsql_textneint(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> CAST($2 AS integer)';
CREATE OPERATOR public.= (LEFTARG = text, RIGHTARG = integer, FUNCTION = public.tsql_texteqint);
CREATE OPERATOR public.= (LEFTARG = integer, RIGHTARG = text, FUNCTION = public.tsql_texteqint);
CREATE OPERATOR public.<> (LEFTARG = text, RIGHTARG = integer, FUNCTION = public.tsql_textneint);
CREATE OPERATOR public.<> (LEFTARG = integer, RIGHTARG = text, FUNCTION = public.tsql_textneint);
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype;
CREATE FUNCTION public.tsql_datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
SELECT CAST(CASE $1
    WHEN 'year' THEN date_part('year', $3) - date_part('year', $2)
    WHEN 'quarter' THEN (date_part('year', $3) - date_part('year', $2)) * 4 + date_part('quarter', $3) - date_part('quarter', $2)
    WHEN 'month' THEN (date_part('year', $3) - date_part('year', $2)) * 12 + date_part('month', $3) - date_part('month', $2)
    WHEN 'week' THEN (CAST(date_trunc('week', $3 + INTERVAL '1 day') AS date) - CAST(date_trunc('week', $2 + INTERVAL '1 day') AS date)) / 7
    WHEN 'hour' THEN date_part('epoch', date_trunc('hour', $3) - date_trunc('hour', $2)) / 3600
    WHEN 'minute' THEN date_part('epoch', date_trunc('minute', $3) - date_trunc('minute', $2)) / 60
    WHEN 'second' THEN date_part('epoch', date_trunc('second', $3) - date_trunc('second', $2))
    ELSE CAST($3 AS date) - CAST($2 AS date) END AS integer) $$;
CREATE FUNCTION public.tsql_isnumeric(text) RETURNS integer LANGUAGE sql IMMUTABLE AS
    $$ SELECT CASE WHEN $1 ~ '^\s*[-+]?([0-9]+\.?[0-9]*|\.[0-9]+)\s*$' THEN 1 ELSE 0 END $$;
CREATE FUNCTION public.tsql_dt(text) RETURNS timestamp(3) LANGUAGE sql IMMUTABLE AS
    $$ SELECT CASE WHEN btrim($1) = '' THEN TIMESTAMP '1900-01-01' ELSE CAST($1 AS timestamp(3)) END $$;
CREATE FUNCTION public.tsql_dt(timestamp) RETURNS timestamp(3) LANGUAGE sql IMMUTABLE AS 'SELECT CAST($1 AS timestamp(3))';
CREATE FUNCTION public.tsql_isdate(text) RETURNS integer LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN PERFORM CAST($1 AS timestamp); RETURN 1; EXCEPTION WHEN OTHERS THEN RETURN 0; END $$;
CREATE TABLE public.tsql_meta (loaded timestamp);
"

    Sub Main(ByVal Args As String())
        AppContext.SetSwitch("Npgsql.EnableSqlRewriting", False)
        Dim Port As Integer = 14330
        Dim PgConn As String = "Host=127.0.0.1;Port=54329;Username=postgres;Database=icontact"
        Dim SchemaDir As String = "src/db"
        Dim Reload As Boolean = False
        For i As Integer = 0 To Args.Length - 1
            Select Case Args(i)
                Case "--port" : i += 1 : Port = CInt(Args(i))
                Case "--pg" : i += 1 : PgConn = Args(i)
                Case "--schema" : i += 1 : SchemaDir = Args(i)
                Case "--reload" : Reload = True
            End Select
        Next
        Dim Builder As New NpgsqlConnectionStringBuilder(PgConn) With {.SearchPath = "dbo,public"}
        Dim Database As String = Builder.Database
        Using Admin As New NpgsqlConnection(New NpgsqlConnectionStringBuilder(PgConn) With {.Database = "postgres"}.ConnectionString)
            Admin.Open()
            If Reload Then Exec(Admin, "DROP DATABASE IF EXISTS """ & Database & """ WITH (FORCE)")
            If New NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname = '" & Database & "'", Admin).ExecuteScalar().ToString() = "0" Then
                Exec(Admin, "CREATE DATABASE """ & Database & """")
            End If
        End Using
        Dim ConnStr As String = Builder.ConnectionString
        Dim Files = Directory.GetFiles(SchemaDir, "*.sql").OrderBy(Function(F) F, StringComparer.Ordinal).ToList()
        Dim Loaded As Boolean
        Using Pg As New NpgsqlConnection(ConnStr)
            Pg.Open()
            Loaded = CLng(New NpgsqlCommand("SELECT count(*) FROM pg_tables WHERE schemaname = 'public' AND tablename = 'tsql_meta'", Pg).ExecuteScalar()) > 0
            If Not Loaded Then
                For Each Statement In Setup.Replace(vbCr, "").Split(";" & vbLf).Where(Function(T) T.Trim() <> "")
                    Exec(Pg, Statement)
                Next
                Pg.ReloadTypes()
            End If
        End Using
        Using Engine As New Interpreter(ConnStr)
            For Each F In Files
                Dim Sql As String = File.ReadAllText(F)
                Dim Script = Interpreter.Parse(Sql)
                Interpreter.AddNames(Script.ScriptTokenStream)
                ' On an already loaded database, CREATE PROCEDURE statements are only registered
                ' in memory from the files, not run. SQL Server instead keeps procedures in the
                ' database itself.
                If Loaded Then
                    For Each B In Script.Batches
                        For Each St In B.Statements.OfType(Of Microsoft.SqlServer.TransactSql.ScriptDom.CreateProcedureStatement)()
                            Interpreter.Procedures(St.ProcedureReference.Name.BaseIdentifier.Value) = St
                        Next
                    Next
                Else
                    Dim Result = Engine.RunBatch(Sql, New Dictionary(Of String, SqlValue))
                    Dim Failed = Result.Items.OfType(Of SqlError)().FirstOrDefault()
                    If Failed IsNot Nothing Then
                        Console.Error.WriteLine(Path.GetFileName(F) & ": " & Failed.Message)
                        Environment.Exit(1)
                    End If
                End If
            Next
        End Using
        If Not Loaded Then
            Using Pg As New NpgsqlConnection(ConnStr)
                Pg.Open()
                Exec(Pg, "INSERT INTO public.tsql_meta VALUES (LOCALTIMESTAMP)")
            End Using
        End If
        ' Binds only the loopback address, on 14330 unless --port says otherwise, whereas SQL
        ' Server usually listens on 1433 on its configured interfaces.
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & Port & ", database " & Database)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Client.NoDelay = True
            Dim Worker As New Thread(Sub()
                                         Try
                                             Dim Session As New TdsSession(Client, New Interpreter(ConnStr))
                                             Session.Run()
                                         Catch ex As Exception
                                             Console.Error.WriteLine(ex.ToString())
                                         Finally
                                             Client.Dispose()
                                         End Try
                                     End Sub) With {.IsBackground = True}
            Worker.Start()
        Loop
    End Sub

    Private Sub Exec(ByVal Pg As NpgsqlConnection, ByVal Sql As String)
        Using Cmd As New NpgsqlCommand(Sql, Pg)
            Cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
