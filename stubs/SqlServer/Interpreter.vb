' Part of the SQL Server stand-in: runs T-SQL batches. Variables, IF/WHILE, TRY/CATCH, RETURN and
' stored procedures run here; each query, DML or DDL statement runs on PostgreSQL, rewritten by
' PgTranslator, with the variables it uses as parameters.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql
Imports NpgsqlTypes

Public Class Variable
    Public PgType As String
    Public Value As Object = DBNull.Value
End Class

Public Class Scope
    Public ReadOnly Vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Public NoCount As Boolean
    Public InProc As Boolean
    Public ReturnValue As Integer
End Class

Friend Class ReturnSignal
    Inherits Exception
End Class

Friend Class BreakSignal
    Inherits Exception
End Class

Friend Class ContinueSignal
    Inherits Exception
End Class

Public Class Interpreter
    Implements IDisposable

    Public Shared ReadOnly Procedures As New ConcurrentDictionary(Of String, CreateProcedureStatement)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Names as the schema declares them, by their lower-case form.</summary>
    Public Shared ReadOnly Names As New ConcurrentDictionary(Of String, String)

    Private ReadOnly Pg As NpgsqlConnection
    Private Reply As Reply
    Private Current As Scope
    Private RowCount As Long
    Private LastError As SqlError

    Public Sub New(ByVal ConnectionString As String)
        Pg = New NpgsqlConnection(ConnectionString)
        Pg.Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Pg.Dispose()
    End Sub

    Public Shared Function Parse(ByVal Sql As String) As TSqlScript
        Dim Errors As IList(Of ParseError) = Nothing
        Dim Result = New TSql160Parser(True).Parse(New IO.StringReader(Sql), Errors)
        If Errors.Count > 0 Then Throw New SqlError(102, "Incorrect syntax (line " & Errors(0).Line & "): " & Errors(0).Message, 15)
        Return CType(Result, TSqlScript)
    End Function

    Public Shared Sub AddNames(ByVal Tokens As IEnumerable(Of TSqlParserToken))
        For Each T In Tokens
            If T.TokenType = TSqlTokenType.Identifier OrElse T.TokenType = TSqlTokenType.QuotedIdentifier Then
                Dim Name As String = PgTranslator.Unquote(T.Text)
                Names.TryAdd(Name.ToLowerInvariant(), Name)
            End If
        Next
    End Sub

    ''' <summary>Runs a batch (several, separated by GO) with the given variables.</summary>
    Public Function RunBatch(ByVal Sql As String, ByVal Params As Dictionary(Of String, SqlValue), Optional ByVal IsRpc As Boolean = False) As Reply
        Reply = New Reply
        ' Variables live in one Scope for every GO-separated batch of the call. A variable
        ' declared before GO therefore stays visible after it, whereas SQL Server ends every
        ' variable with its batch.
        Dim S As New Scope With {.InProc = IsRpc}
        For Each P In Params
            S.Vars(P.Key) = New Variable With {.PgType = TypeOfValue(P.Value.TypeName), .Value = P.Value.Value}
        Next
        ' The first error ends the whole call, including later GO batches. SQL Server goes on with
        ' the next batch after a batch-aborting error, and after many statement-level errors, such
        ' as a key violation, with the next statement.
        Try
            For Each B In Parse(Sql).Batches
                Try
                    ExecList(B.Statements, S)
                Catch ex As ReturnSignal
                End Try
            Next
        Catch ex As SqlError
            Reply.Items.Add(ex)
        Catch ex As PostgresException
            Reply.Items.Add(MapError(ex))
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is NpgsqlException
            Reply.Items.Add(New SqlError(245, ex.Message))
        End Try
        Return Reply
    End Function

    ''' <summary>An RPC call of a stored procedure by name, its parameters given by name.</summary>
    Public Function RunProcedureRpc(ByVal Name As String, ByVal Params As List(Of KeyValuePair(Of String, SqlValue))) As Reply
        Dim Vars As New Dictionary(Of String, SqlValue)(StringComparer.OrdinalIgnoreCase)
        For Each P In Params
            Vars(P.Key) = P.Value
        Next
        Return RunBatch("EXEC " & Name & " " & String.Join(", ", Params.Select(Function(P) P.Key & "=" & P.Key)), Vars, True)
    End Function

    Private Shared Function TypeOfValue(ByVal TypeName As String) As String
        Select Case TypeName
            Case "int" : Return "integer"
            Case "bigint" : Return "bigint"
            Case "bit" : Return "boolean"
            Case "decimal", "money" : Return "numeric"
            Case "float" : Return "double precision"
            Case "datetime", "datetime2", "date" : Return "timestamp(3)"
            Case "varbinary" : Return "bytea"
        End Select
        ' Text parameters go to PostgreSQL untyped, so that it converts them as SQL Server would.
        Return "unknown"
    End Function

    ''' <summary>Variables hold integers for every integer type narrower than bigint.</summary>
    Private Shared Function VarType(ByVal PgType As String) As String
        Return If(PgType = "smallint", "integer", PgType)
    End Function

    Private Function GetVar(ByVal Name As String, ByVal S As Scope) As Variable
        Dim V As Variable = Nothing
        If Not S.Vars.TryGetValue(Name, V) Then Throw New SqlError(137, "Must declare the scalar variable """ & Name & """.", 15)
        Return V
    End Function

    Public Function VarPgType(ByVal Name As String) As String
        Return CastTarget(GetVar(Name, Current).PgType)
    End Function

    Private Shared Function CastTarget(ByVal PgType As String) As String
        Return If(PgType = "unknown", "citext", PgType)
    End Function

    Public Shared Function Coerce(ByVal Value As Object, ByVal PgType As String) As Object
        If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
        Dim Inv As CultureInfo = CultureInfo.InvariantCulture
        Dim Base As String = PgType.Split("("c)(0)
        Select Case Base
            Case "integer"
                If TypeOf Value Is Boolean Then Return If(CBool(Value), 1, 0)
                Return Convert.ToInt32(Value, Inv)
            Case "bigint" : Return Convert.ToInt64(Value, Inv)
            Case "boolean"
                If TypeOf Value Is String Then Return CStr(Value).Trim() = "1" OrElse CStr(Value).Trim().Equals("true", StringComparison.OrdinalIgnoreCase)
                Return Convert.ToBoolean(Value, Inv)
            Case "numeric" : Return Convert.ToDecimal(Value, Inv)
            Case "double precision", "real" : Return Convert.ToDouble(Value, Inv)
            Case "timestamp", "date"
                If TypeOf Value Is DateOnly Then Return CType(Value, DateOnly).ToDateTime(TimeOnly.MinValue)
                If TypeOf Value Is Date Then Return DateTime.SpecifyKind(CDate(Value), DateTimeKind.Unspecified)
                Return Date.Parse(CStr(Value), Inv)
            Case "uuid" : Return If(TypeOf Value Is Guid, Value, Guid.Parse(CStr(Value)))
            Case "bytea" : Return Value
        End Select
        If TypeOf Value Is Date Then Return CDate(Value).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
        Return Convert.ToString(Value, Inv)
    End Function

    Private Shared Function DbType(ByVal PgType As String) As NpgsqlDbType
        Select Case PgType.Split("("c)(0)
            Case "integer" : Return NpgsqlDbType.Integer
            Case "bigint" : Return NpgsqlDbType.Bigint
            Case "boolean" : Return NpgsqlDbType.Boolean
            Case "numeric" : Return NpgsqlDbType.Numeric
            Case "double precision" : Return NpgsqlDbType.Double
            Case "real" : Return NpgsqlDbType.Real
            Case "timestamp" : Return NpgsqlDbType.Timestamp
            Case "date" : Return NpgsqlDbType.Date
            Case "time" : Return NpgsqlDbType.Time
            Case "uuid" : Return NpgsqlDbType.Uuid
            Case "bytea" : Return NpgsqlDbType.Bytea
            Case "unknown" : Return NpgsqlDbType.Unknown
        End Select
        Return NpgsqlDbType.Citext
    End Function

    Private Function ParamOf(ByVal Name As String, ByVal S As Scope) As NpgsqlParameter
        Select Case Name.ToLowerInvariant()
            Case "@@rowcount" : Return New NpgsqlParameter With {.NpgsqlDbType = NpgsqlDbType.Integer, .Value = CInt(RowCount)}
            ' LastError keeps the last error caught by TRY/CATCH, so @@ERROR stays nonzero after
            ' later statements succeed. SQL Server resets @@ERROR to 0 after each statement that
            ' succeeds.
            Case "@@error" : Return New NpgsqlParameter With {.NpgsqlDbType = NpgsqlDbType.Integer, .Value = If(LastError Is Nothing, 0, LastError.Number)}
            Case "@@error_message" : Return New NpgsqlParameter With {.NpgsqlDbType = NpgsqlDbType.Text, .Value = If(LastError Is Nothing, CObj(DBNull.Value), LastError.Message)}
        End Select
        Dim V As Variable = GetVar(Name, S)
        Return New NpgsqlParameter With {.NpgsqlDbType = DbType(V.PgType), .Value = V.Value}
    End Function

    Private Function Command(ByVal Sql As String, ByVal Vars As IEnumerable(Of String), ByVal S As Scope) As NpgsqlCommand
        Dim Cmd As New NpgsqlCommand(Sql, Pg) With {.CommandTimeout = 600}
        For Each Name In Vars
            Cmd.Parameters.Add(ParamOf(Name, S))
        Next
        Return Cmd
    End Function

    Private Function ReadRows(ByVal Cmd As NpgsqlCommand, ByRef ColumnNames As List(Of String), Optional ByVal ColumnTypes As List(Of String) = Nothing) As List(Of Object())
        Dim Rows As New List(Of Object())
        Try
            Using R As NpgsqlDataReader = Cmd.ExecuteReader()
                ColumnNames = Enumerable.Range(0, R.FieldCount).Select(Function(i) R.GetName(i)).ToList()
                If ColumnTypes IsNot Nothing Then ColumnTypes.AddRange(Enumerable.Range(0, R.FieldCount).Select(Function(i) R.GetDataTypeName(i)))
                While R.Read()
                    Dim Row(R.FieldCount - 1) As Object
                    R.GetValues(Row)
                    Rows.Add(Row)
                End While
            End Using
        Catch ex As PostgresException
            Throw MapError(ex, Cmd.CommandText)
        Finally
            Cmd.Dispose()
        End Try
        Return Rows
    End Function

    Private Function NonQuery(ByVal Cmd As NpgsqlCommand) As Integer
        Try
            Using Cmd
                Return Cmd.ExecuteNonQuery()
            End Using
        Catch ex As PostgresException
            Throw MapError(ex, Cmd.CommandText)
        End Try
    End Function

    Public Shared Function MapError(ByVal E As PostgresException, Optional ByVal Sql As String = "") As SqlError
        Select Case E.SqlState
            Case "23505" : Return New SqlError(2627, "Violation of UNIQUE KEY constraint '" & E.ConstraintName & "'. Cannot insert duplicate key in object '" & E.TableName & "'. " & E.MessageText, 14)
            Case "23503" : Return New SqlError(547, "The statement conflicted with the FOREIGN KEY constraint """ & E.ConstraintName & """. " & E.MessageText)
            Case "23502" : Return New SqlError(515, "Cannot insert the value NULL into column '" & E.ColumnName & "', table '" & E.TableName & "'; column does not allow nulls.")
            Case "22P02", "22007", "22008", "22003" : Return New SqlError(245, "Conversion failed: " & E.MessageText)
            Case "42P01" : Return New SqlError(208, "Invalid object name: " & E.MessageText)
            Case "42703" : Return New SqlError(207, "Invalid column name: " & E.MessageText)
            Case "22012" : Return New SqlError(8134, "Divide by zero error encountered.")
        End Select
        Return New SqlError(50000, E.MessageText & If(Sql = "", "", " [in: " & Sql & "]"))
    End Function

    ''' <summary>The value of a query's first column in its first row.</summary>
    Private Function Scalar(ByVal Sql As String, ByVal Vars As IEnumerable(Of String), ByVal S As Scope) As Object
        Dim Names As List(Of String) = Nothing
        Dim Rows = ReadRows(Command(Sql, Vars, S), Names)
        Return If(Rows.Count = 0, DBNull.Value, Rows(0)(0))
    End Function

    Private Function EvalAs(ByVal Expr As ScalarExpression, ByVal PgType As String, ByVal S As Scope) As Object
        Dim T As New PgTranslator(Expr.ScriptTokenStream, Me)
        Return Coerce(Scalar("SELECT CAST((" & T.Translate(Expr) & ") AS " & PgType & ")", T.Vars, S), PgType)
    End Function

    Private Function EvalPredicate(ByVal Pred As BooleanExpression, ByVal S As Scope) As Boolean
        Dim T As New PgTranslator(Pred.ScriptTokenStream, Me)
        Return CInt(Scalar("SELECT CASE WHEN (" & T.Translate(Pred) & ") THEN 1 ELSE 0 END", T.Vars, S)) = 1
    End Function

    ''' <summary>The column names of a query, without running it.</summary>
    Public Function DescribeColumns(ByVal Sql As String, ByVal Vars As List(Of String)) As List(Of String)
        Dim Names As List(Of String) = Nothing
        ReadRows(Command(Sql, Vars.ToList(), Current), Names)
        Return Names
    End Function

    Private Sub ExecList(ByVal Statements As IList(Of TSqlStatement), ByVal S As Scope)
        For Each St In Statements
            ExecStatement(St, S)
        Next
    End Sub

    Private Sub ExecStatement(ByVal St As TSqlStatement, ByVal S As Scope)
        Current = S
        Select Case True
            Case TypeOf St Is DeclareVariableStatement
                For Each D In CType(St, DeclareVariableStatement).Declarations
                    Dim V As New Variable With {.PgType = VarType(PgTranslator.PgType(D.DataType))}
                    ' Declaring the same name again silently replaces the variable, where SQL
                    ' Server reports that the variable name has already been declared.
                    S.Vars(D.VariableName.Value) = V
                    If D.Value IsNot Nothing Then V.Value = EvalAs(D.Value, V.PgType, S)
                Next
            Case TypeOf St Is SetVariableStatement
                Dim SV = CType(St, SetVariableStatement)
                Dim V As Variable = GetVar(SV.Variable.Name, S)
                Dim T As New PgTranslator(SV.ScriptTokenStream, Me)
                Dim Value As String = PgTranslator.Compound(T.Param(SV.Variable.Name), SV.AssignmentKind, T.Translate(SV.Expression))
                V.Value = Coerce(Scalar("SELECT CAST((" & Value & ") AS " & CastTarget(V.PgType) & ")", T.Vars, S), V.PgType)
            Case TypeOf St Is PredicateSetStatement
                Dim P = CType(St, PredicateSetStatement)
                If (P.Options And SetOptions.NoCount) <> 0 Then S.NoCount = P.IsOn
            ' These statements are accepted and ignored. PRINT sends no message, SET options other
            ' than NOCOUNT change nothing, and BEGIN, COMMIT and ROLLBACK TRANSACTION do nothing,
            ' so a ROLLBACK undoes nothing.
            Case TypeOf St Is SetCommandStatement, TypeOf St Is SetOnOffStatement, TypeOf St Is PrintStatement,
                 TypeOf St Is BeginTransactionStatement, TypeOf St Is CommitTransactionStatement, TypeOf St Is RollbackTransactionStatement
            Case TypeOf St Is IfStatement
                Dim I = CType(St, IfStatement)
                If EvalPredicate(I.Predicate, S) Then
                    ExecStatement(I.ThenStatement, S)
                ElseIf I.ElseStatement IsNot Nothing Then
                    ExecStatement(I.ElseStatement, S)
                End If
            Case TypeOf St Is WhileStatement
                Dim W = CType(St, WhileStatement)
                Do While EvalPredicate(W.Predicate, S)
                    Try
                        ExecStatement(W.Statement, S)
                    Catch ex As BreakSignal
                        Exit Do
                    Catch ex As ContinueSignal
                    End Try
                Loop
            Case TypeOf St Is BreakStatement : Throw New BreakSignal
            Case TypeOf St Is ContinueStatement : Throw New ContinueSignal
            Case TypeOf St Is BeginEndBlockStatement
                ExecList(CType(St, BeginEndBlockStatement).StatementList.Statements, S)
            Case TypeOf St Is TryCatchStatement
                Dim TC = CType(St, TryCatchStatement)
                Try
                    ExecList(TC.TryStatements.Statements, S)
                Catch ex As SqlError
                    RowCount = 0
                    LastError = ex
                    ExecList(TC.CatchStatements.Statements, S)
                End Try
            Case TypeOf St Is ReturnStatement
                Dim R = CType(St, ReturnStatement)
                If R.Expression IsNot Nothing Then S.ReturnValue = CInt(Coerce(EvalAs(R.Expression, "integer", S), "integer"))
                Throw New ReturnSignal
            Case TypeOf St Is RaiseErrorStatement
                Dim R = CType(St, RaiseErrorStatement)
                Dim Severity As Integer = CInt(EvalAs(R.SecondParameter, "integer", S))
                ' Unlike SQL Server, RAISERROR here substitutes no arguments into the message and
                ' takes its first parameter as text even when it is a message number. It also caps
                ' the severity at 18 and sends nothing at all for severity 10 or lower.
                If Severity >= 11 Then Throw New SqlError(50000, CStr(EvalAs(R.FirstParameter, "text", S)), CByte(Math.Min(Severity, 18)))
            Case TypeOf St Is ThrowStatement
                Dim Th = CType(St, ThrowStatement)
                ' THROW without arguments rethrows the last caught error even outside a CATCH
                ' block, where SQL Server rejects it.
                If Th.ErrorNumber Is Nothing Then Throw If(LastError, New SqlError(50000, "THROW without an error"))
                Throw New SqlError(CInt(EvalAs(Th.ErrorNumber, "integer", S)), CStr(EvalAs(Th.Message, "text", S)))
            Case TypeOf St Is ExecuteStatement
                ExecProcedure(CType(St, ExecuteStatement), S)
            Case TypeOf St Is CreateProcedureStatement
                Dim P = CType(St, CreateProcedureStatement)
                ' Procedures live only in this process-wide dictionary, keyed by name without
                ' schema, and not in the database. A second CREATE PROCEDURE silently replaces the
                ' first, where SQL Server reports that the object already exists, and nothing
                ' checks that CREATE PROCEDURE is alone in its batch.
                Procedures(P.ProcedureReference.Name.BaseIdentifier.Value) = P
            Case TypeOf St Is DropProcedureStatement
                For Each O In CType(St, DropProcedureStatement).Objects
                    ' Dropping a procedure that does not exist is silent here; SQL Server reports
                    ' an error unless IF EXISTS is given.
                    Procedures.TryRemove(O.BaseIdentifier.Value, Nothing)
                Next
            Case TypeOf St Is CreateFunctionStatement
                CreateFunction(CType(St, CreateFunctionStatement), S)
            Case TypeOf St Is SelectStatement
                RunSelect(CType(St, SelectStatement), S)
            Case TypeOf St Is InsertStatement, TypeOf St Is UpdateStatement, TypeOf St Is DeleteStatement
                Dim T As New PgTranslator(St.ScriptTokenStream, Me)
                RowCount = NonQuery(Command(T.Translate(St), T.Vars, S))
                If Not S.NoCount Then Reply.AddDone(RowCount, False, S.InProc)
            Case TypeOf St Is CreateTableStatement, TypeOf St Is CreateViewStatement, TypeOf St Is CreateIndexStatement, TypeOf St Is AlterTableStatement,
                 TypeOf St Is DropTableStatement, TypeOf St Is DropViewStatement, TypeOf St Is DropFunctionStatement, TypeOf St Is DropIndexStatement
                Dim T As New PgTranslator(St.ScriptTokenStream, Me)
                NonQuery(Command(T.Translate(St), T.Vars, S))
                AddNames(Enumerable.Range(St.FirstTokenIndex, St.LastTokenIndex - St.FirstTokenIndex + 1).Select(Function(i) St.ScriptTokenStream(i)))
            Case Else
                Throw New SqlError(40000, "The SQL Server stand-in does not support the statement " & St.GetType().Name)
        End Select
    End Sub

    Private Sub RunSelect(ByVal St As SelectStatement, ByVal S As Scope)
        Dim T As New PgTranslator(St.ScriptTokenStream, Me)
        Dim Sql As String = T.Translate(St)
        Dim PgNames As List(Of String) = Nothing
        Dim RS As New ResultSet
        Dim Rows = ReadRows(Command(Sql, T.Vars, S), PgNames, RS.Types)
        RowCount = Rows.Count
        If T.Assigned.Count > 0 Then
            If Rows.Count > 0 Then
                For i As Integer = 0 To T.Assigned.Count - 1
                    Dim V As Variable = GetVar(T.Assigned(i), S)
                    V.Value = Coerce(Rows.Last()(i), V.PgType)
                Next
            End If
            Return
        End If
        RS.Rows = Rows
        RS.Names.AddRange(ResultNames(St, PgNames))
        Reply.Items.Add(RS)
        Reply.AddDone(RowCount, True, S.InProc)
    End Sub

    ''' <summary>
    ''' Column names as SQL Server gives them: the alias or column name as the query writes it, ""
    ''' for an expression without one, and the declared name for columns of a *.
    ''' </summary>
    Private Shared Function ResultNames(ByVal St As SelectStatement, ByVal PgNames As List(Of String)) As List(Of String)
        Dim Q As QueryExpression = St.QueryExpression
        Do
            If TypeOf Q Is BinaryQueryExpression Then
                Q = CType(Q, BinaryQueryExpression).FirstQueryExpression
            ElseIf TypeOf Q Is QueryParenthesisExpression Then
                Q = CType(Q, QueryParenthesisExpression).QueryExpression
            Else
                Exit Do
            End If
        Loop
        Dim Spec = TryCast(Q, QuerySpecification)
        If Spec IsNot Nothing AndAlso Spec.SelectElements.Count = PgNames.Count AndAlso Spec.SelectElements.All(Function(E) TypeOf E Is SelectScalarExpression) Then
            Return Spec.SelectElements.Select(Function(E)
                                                  Dim SE = CType(E, SelectScalarExpression)
                                                  If SE.ColumnName IsNot Nothing Then Return SE.ColumnName.Value
                                                  Dim C = TryCast(SE.Expression, ColumnReferenceExpression)
                                                  If C IsNot Nothing AndAlso C.MultiPartIdentifier IsNot Nothing Then Return C.MultiPartIdentifier.Identifiers.Last().Value
                                                  Return ""
                                              End Function).ToList()
        End If
        Dim Local As New Dictionary(Of String, String)
        For i As Integer = St.FirstTokenIndex To St.LastTokenIndex
            Dim Tok = St.ScriptTokenStream(i)
            If Tok.TokenType = TSqlTokenType.Identifier OrElse Tok.TokenType = TSqlTokenType.QuotedIdentifier Then
                Dim Name As String = PgTranslator.Unquote(Tok.Text)
                Local.TryAdd(Name.ToLowerInvariant(), Name)
            End If
        Next
        Return PgNames.Select(Function(N)
                                  Dim Found As String = Nothing
                                  If N = "?column?" Then Return ""
                                  If Names.TryGetValue(N, Found) OrElse Local.TryGetValue(N, Found) Then Return Found
                                  Return N
                              End Function).ToList()
    End Function

    Private Shared Function IsDefault(ByVal E As ScalarExpression) As Boolean
        Return TypeOf E Is DefaultLiteral
    End Function

    Private Sub ExecProcedure(ByVal St As ExecuteStatement, ByVal Caller As Scope)
        Dim Spec = St.ExecuteSpecification
        Dim Ref = TryCast(Spec.ExecutableEntity, ExecutableProcedureReference)
        If Ref Is Nothing OrElse Ref.ProcedureReference.ProcedureReference Is Nothing Then Throw New SqlError(40000, "The SQL Server stand-in runs only EXEC of a named procedure")
        Dim Name As String = Ref.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value
        Dim Proc As CreateProcedureStatement = Nothing
        ' Only procedures created through this interpreter are found, so system procedures such as
        ' sp_executesql give error 2812 here.
        If Not Procedures.TryGetValue(Name, Proc) Then Throw New SqlError(2812, "Could not find stored procedure '" & Name & "'.")
        Dim Defs = Proc.Parameters
        Dim Given As New Dictionary(Of String, ExecuteParameter)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To Ref.Parameters.Count - 1
            Dim A = Ref.Parameters(i)
            If A.Variable Is Nothing AndAlso i >= Defs.Count Then Throw New SqlError(8144, "Procedure or function " & Name & " has too many arguments specified.")
            Given(If(A.Variable IsNot Nothing, A.Variable.Name, Defs(i).VariableName.Value)) = A
        Next
        Dim Callee As New Scope With {.NoCount = Caller.NoCount, .InProc = True}
        Dim T As New PgTranslator(St.ScriptTokenStream, Me)
        Dim Exprs As New List(Of String)
        For Each D In Defs
            Dim Type As String = VarType(PgTranslator.PgType(D.DataType))
            Dim A As ExecuteParameter = Nothing
            Dim Sql As String
            If Given.TryGetValue(D.VariableName.Value, A) AndAlso Not IsDefault(A.ParameterValue) Then
                Sql = T.Translate(A.ParameterValue)
            ElseIf D.Value IsNot Nothing Then
                Sql = New PgTranslator(D.ScriptTokenStream, Me).Translate(D.Value)
            ElseIf D.Modifier = ParameterModifier.Output Then
                Sql = "NULL"
            Else
                Throw New SqlError(201, "Procedure or function '" & Name & "' expects parameter '" & D.VariableName.Value & "', which was not supplied.")
            End If
            Exprs.Add("CAST((" & Sql & ") AS " & Type & ")")
            Callee.Vars(D.VariableName.Value) = New Variable With {.PgType = Type}
        Next
        If Exprs.Count > 0 Then
            Dim Names As List(Of String) = Nothing
            Dim Row = ReadRows(Command("SELECT " & String.Join(", ", Exprs), T.Vars, Caller), Names)(0)
            For i As Integer = 0 To Defs.Count - 1
                Callee.Vars(Defs(i).VariableName.Value).Value = Coerce(Row(i), Callee.Vars(Defs(i).VariableName.Value).PgType)
            Next
        End If
        Try
            ExecList(Proc.StatementList.Statements, Callee)
        Catch ex As ReturnSignal
        End Try
        Current = Caller
        For Each D In Defs
            Dim A As ExecuteParameter = Nothing
            ' The value is copied back whenever the caller writes OUTPUT, even for a parameter the
            ' procedure does not declare as OUTPUT, which SQL Server rejects.
            If Given.TryGetValue(D.VariableName.Value, A) AndAlso A.IsOutput AndAlso TypeOf A.ParameterValue Is VariableReference Then
                Dim V As Variable = GetVar(CType(A.ParameterValue, VariableReference).Name, Caller)
                V.Value = Coerce(Callee.Vars(D.VariableName.Value).Value, V.PgType)
            End If
        Next
        If Spec.Variable IsNot Nothing Then
            Dim V As Variable = GetVar(Spec.Variable.Name, Caller)
            V.Value = Coerce(Callee.ReturnValue, V.PgType)
        End If
    End Sub

    ''' <summary>
    ''' A function lives in PostgreSQL as a SQL function: an inline table-valued one returns its
    ''' SELECT, a scalar one the expression of its single RETURN.
    ''' </summary>
    Private Sub CreateFunction(ByVal F As CreateFunctionStatement, ByVal S As Scope)
        Dim Name As String = PgTranslator.Quote(If(F.Name.SchemaIdentifier Is Nothing, "dbo", F.Name.SchemaIdentifier.Value)) & "." & PgTranslator.Quote(F.Name.BaseIdentifier.Value)
        Dim Types = F.Parameters.Select(Function(P) PgTranslator.PgType(P.DataType)).ToList()
        Dim Params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim Nulls As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To F.Parameters.Count - 1
            Params(F.Parameters(i).VariableName.Value) = "$" & (i + 1)
            Nulls(F.Parameters(i).VariableName.Value) = "CAST(NULL AS " & Types(i) & ")"
        Next
        Dim Returns As String, Body As String
        If TypeOf F.ReturnType Is SelectFunctionReturnType Then
            Dim Query = CType(F.ReturnType, SelectFunctionReturnType).SelectStatement
            Body = New PgTranslator(F.ScriptTokenStream, Me) With {.FunctionParams = Params}.Translate(Query)
            Dim Probe As String = New PgTranslator(F.ScriptTokenStream, Me) With {.FunctionParams = Nulls}.Translate(Query)
            NonQuery(New NpgsqlCommand("CREATE TEMP VIEW tsql_describe AS " & Probe, Pg))
            Dim Names As List(Of String) = Nothing
            Dim Cols = ReadRows(New NpgsqlCommand("SELECT a.attname, format_type(a.atttypid, a.atttypmod) FROM pg_attribute a WHERE a.attrelid = 'tsql_describe'::regclass AND a.attnum > 0 AND NOT a.attisdropped ORDER BY a.attnum", Pg), Names)
            NonQuery(New NpgsqlCommand("DROP VIEW tsql_describe", Pg))
            Returns = "TABLE(" & String.Join(", ", Cols.Select(Function(C) PgTranslator.Quote(CStr(C(0))) & " " & CStr(C(1)))) & ")"
        ElseIf TypeOf F.ReturnType Is ScalarFunctionReturnType Then
            Dim Statements = F.StatementList.Statements
            While Statements.Count = 1 AndAlso TypeOf Statements(0) Is BeginEndBlockStatement
                Statements = CType(Statements(0), BeginEndBlockStatement).StatementList.Statements
            End While
            If Statements.Count <> 1 OrElse Not TypeOf Statements(0) Is ReturnStatement Then Throw New SqlError(40000, "The SQL Server stand-in runs scalar functions made of one RETURN")
            Body = "SELECT " & New PgTranslator(F.ScriptTokenStream, Me) With {.FunctionParams = Params}.Translate(CType(Statements(0), ReturnStatement).Expression)
            Returns = PgTranslator.PgType(CType(F.ReturnType, ScalarFunctionReturnType).DataType)
        Else
            Throw New SqlError(40000, "The SQL Server stand-in does not support multi-statement table-valued functions")
        End If
        NonQuery(New NpgsqlCommand("CREATE OR REPLACE FUNCTION " & Name & "(" & String.Join(", ", Types) & ") RETURNS " & Returns & " LANGUAGE sql STABLE AS $tsql$ " & Body & " $tsql$", Pg))
        AddNames(Enumerable.Range(F.FirstTokenIndex, F.LastTokenIndex - F.FirstTokenIndex + 1).Select(Function(i) F.ScriptTokenStream(i)))
    End Sub

End Class
