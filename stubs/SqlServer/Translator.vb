' Part of the SQL Server stand-in: rewrites one parsed T-SQL statement into PostgreSQL's dialect.
' Tokens pass through with names lower-cased and quoted, N'' literals made plain and variables made
' positional parameters; the nodes below are rewritten from the syntax tree.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Public Class PgTranslator
    Private ReadOnly Tokens As IList(Of TSqlParserToken)
    Private ReadOnly Engine As Interpreter
    Private ReadOnly Specials As New Dictionary(Of Integer, List(Of TSqlFragment))
    Private ReadOnly Busy As New HashSet(Of TSqlFragment)

    ''' <summary>The variables the SQL uses, in the order of their $n parameters.</summary>
    Public ReadOnly Vars As New List(Of String)
    ''' <summary>The variables that a SELECT @v = ... assigns, in the order of its columns.</summary>
    Public ReadOnly Assigned As New List(Of String)
    ''' <summary>In a function body: its parameters' SQL in place of the variables.</summary>
    Public FunctionParams As Dictionary(Of String, String)

    Public Sub New(ByVal Tokens As IList(Of TSqlParserToken), ByVal Engine As Interpreter)
        Me.Tokens = Tokens
        Me.Engine = Engine
    End Sub

    Private Class Collector
        Inherits TSqlFragmentVisitor
        Public Found As New List(Of TSqlFragment)
        Public Overrides Sub Visit(ByVal node As TSqlFragment)
            Dim Q = TryCast(node, QuerySpecification)
            Dim D = TryCast(node, DeleteSpecification)
            If TypeOf node Is FunctionCall OrElse TypeOf node Is ConvertCall OrElse TypeOf node Is CastCall OrElse TypeOf node Is TryConvertCall OrElse
                TypeOf node Is DataTypeReference OrElse TypeOf node Is ColumnDefinition OrElse TypeOf node Is SelectScalarExpression OrElse
                TypeOf node Is SelectSetVariable OrElse TypeOf node Is LikePredicate OrElse TypeOf node Is LeftFunctionCall OrElse
                TypeOf node Is RightFunctionCall OrElse TypeOf node Is IIfCall OrElse TypeOf node Is ParameterlessCall OrElse
                TypeOf node Is GlobalVariableExpression OrElse TypeOf node Is PivotedTableReference OrElse TypeOf node Is GlobalFunctionTableReference OrElse
                (Q IsNot Nothing AndAlso Q.TopRowFilter IsNot Nothing) OrElse (D IsNot Nothing AndAlso D.FromClause IsNot Nothing) Then
                Found.Add(node)
            End If
        End Sub
    End Class

    Public Function Translate(ByVal Node As TSqlFragment) As String
        Dim C As New Collector
        Node.Accept(C)
        For Each F In C.Found
            If F.FirstTokenIndex < 0 Then Continue For
            If Not Specials.ContainsKey(F.FirstTokenIndex) Then Specials(F.FirstTokenIndex) = New List(Of TSqlFragment)
            Specials(F.FirstTokenIndex).Add(F)
        Next
        Return Emit(Node)
    End Function

    Public Function Emit(ByVal Node As TSqlFragment) As String
        If Node Is Nothing Then Return ""
        If Not Busy.Contains(Node) AndAlso Specials.ContainsKey(Node.FirstTokenIndex) AndAlso Specials(Node.FirstTokenIndex).Contains(Node) Then
            Busy.Add(Node)
            Try
                Return Special(Node)
            Finally
                Busy.Remove(Node)
            End Try
        End If
        Busy.Add(Node)
        Try
            Return EmitRange(Node.FirstTokenIndex, Node.LastTokenIndex)
        Finally
            Busy.Remove(Node)
        End Try
    End Function

    Private Function EmitRange(ByVal First As Integer, ByVal Last As Integer, Optional ByVal SkipFirst As Integer = -1, Optional ByVal SkipLast As Integer = -1) As String
        Dim SB As New Text.StringBuilder
        Dim i As Integer = First
        While i <= Last
            If i >= SkipFirst AndAlso i <= SkipLast Then
                i = SkipLast + 1
                Continue While
            End If
            Dim Inner As TSqlFragment = Nothing
            If Specials.ContainsKey(i) Then
                Inner = Specials(i).Where(Function(F) Not Busy.Contains(F) AndAlso F.LastTokenIndex <= Last).OrderByDescending(Function(F) F.LastTokenIndex).FirstOrDefault()
            End If
            If Inner IsNot Nothing Then
                SB.Append(Emit(Inner))
                i = Inner.LastTokenIndex + 1
            Else
                SB.Append(TokenText(i))
                i += 1
            End If
        End While
        Return SB.ToString()
    End Function

    Public Shared Function Quote(ByVal Name As String) As String
        Dim Lower As String = Name.ToLowerInvariant()
        If Lower = "information_schema" Then Lower = "tsql_info"
        Return """" & Lower.Replace("""", """""") & """"
    End Function

    Public Shared Function Unquote(ByVal Text As String) As String
        If Text.StartsWith("[") Then Return Text.Substring(1, Text.Length - 2).Replace("]]", "]")
        If Text.StartsWith("""") Then Return Text.Substring(1, Text.Length - 2).Replace("""""", """")
        Return Text
    End Function

    Private Function NextIsParen(ByVal i As Integer) As Boolean
        For j As Integer = i + 1 To Tokens.Count - 1
            If Tokens(j).TokenType = TSqlTokenType.WhiteSpace Then Continue For
            Return Tokens(j).TokenType = TSqlTokenType.LeftParenthesis
        Next
        Return False
    End Function

    Private Function TokenText(ByVal i As Integer) As String
        Dim T As TSqlParserToken = Tokens(i)
        Select Case T.TokenType
            Case TSqlTokenType.WhiteSpace, TSqlTokenType.SingleLineComment, TSqlTokenType.MultilineComment, TSqlTokenType.Semicolon
                Return " "
            Case TSqlTokenType.EndOfFile
                Return ""
            Case TSqlTokenType.Variable
                Return Param(T.Text)
            Case TSqlTokenType.UnicodeStringLiteral
                Return T.Text.Substring(1)
            Case TSqlTokenType.QuotedIdentifier
                Return Quote(Unquote(T.Text))
            Case TSqlTokenType.Identifier
                If T.Text.Equals("CLUSTERED", StringComparison.OrdinalIgnoreCase) OrElse T.Text.Equals("NONCLUSTERED", StringComparison.OrdinalIgnoreCase) Then Return ""
                If NextIsParen(i) Then Return T.Text.ToLowerInvariant()
                Return Quote(T.Text)
        End Select
        If T.Text.Equals("CLUSTERED", StringComparison.OrdinalIgnoreCase) OrElse T.Text.Equals("NONCLUSTERED", StringComparison.OrdinalIgnoreCase) Then Return ""
        Return T.Text
    End Function

    ''' <summary>The SQL of a variable: its positional parameter, or a function parameter.</summary>
    Public Function Param(ByVal Name As String) As String
        If FunctionParams IsNot Nothing Then
            If FunctionParams.ContainsKey(Name) Then Return FunctionParams(Name)
            Throw New SqlError(137, "Must declare the scalar variable """ & Name & """.", 15)
        End If
        Dim Index As Integer = Vars.FindIndex(Function(V) V.Equals(Name, StringComparison.OrdinalIgnoreCase))
        If Index < 0 Then
            Vars.Add(Name)
            Index = Vars.Count - 1
        End If
        Return "$" & (Index + 1)
    End Function

    Private Function Args(ByVal List As IList(Of ScalarExpression)) As List(Of String)
        Return List.Select(Function(A) Emit(A)).ToList()
    End Function

    Private Function AsText(ByVal Sql As String) As String
        Return "CAST((" & Sql & ") AS text)"
    End Function

    ''' <summary>A date and time, '' counting as 1 Jan 1900 as on SQL Server.</summary>
    Private Function AsTimestamp(ByVal Sql As String) As String
        Return "tsql_dt(" & Sql & ")"
    End Function

    Private Shared Function DatePart(ByVal Text As String) As String
        Select Case Unquote(Text).ToLowerInvariant()
            Case "yy", "yyyy", "year" : Return "year"
            Case "qq", "q", "quarter" : Return "quarter"
            Case "mm", "m", "month" : Return "month"
            Case "dy", "y", "dayofyear" : Return "doy"
            Case "dd", "d", "day" : Return "day"
            Case "wk", "ww", "week" : Return "week"
            Case "dw", "w", "weekday" : Return "dow"
            Case "hh", "hour" : Return "hour"
            Case "mi", "n", "minute" : Return "minute"
            Case "ss", "s", "second" : Return "second"
            Case "ms", "millisecond" : Return "milliseconds"
        End Select
        Throw New SqlError(155, "'" & Text & "' is not a recognized datepart option.", 15)
    End Function

    Private Function PartOf(ByVal Expr As ScalarExpression) As String
        Return DatePart(Tokens(Expr.FirstTokenIndex).Text)
    End Function

    ''' <summary>The PostgreSQL type of a T-SQL data type.</summary>
    Public Shared Function PgType(ByVal DT As DataTypeReference) As String
        Dim Name As String = DT.Name.BaseIdentifier.Value.ToLowerInvariant()
        Dim P As New List(Of String)
        Dim S = TryCast(DT, ParameterizedDataTypeReference)
        If S IsNot Nothing Then P = S.Parameters.Select(Function(L) L.Value).ToList()
        Select Case Name
            Case "int", "integer" : Return "integer"
            Case "bigint" : Return "bigint"
            ' SQL Server's tinyint holds only 0 to 255. This stub maps it to smallint, which also
            ' accepts negative numbers and values up to 32767.
            Case "smallint", "tinyint" : Return "smallint"
            Case "bit" : Return "boolean"
            Case "decimal", "numeric" : Return If(P.Count > 0, "numeric(" & String.Join(",", P) & ")", "numeric(18,0)")
            ' On SQL Server, smallmoney ranges only from about -214,748.3648 to 214,748.3647. This
            ' stub gives it the same numeric(19,4) as money, so larger values are accepted without
            ' an overflow error.
            Case "money", "smallmoney" : Return "numeric(19,4)"
            Case "float" : Return "double precision"
            Case "real" : Return "real"
            ' SQL Server's datetime2 keeps up to 100-nanosecond precision, and smalldatetime
            ' rounds to the minute. This stub stores all three types at millisecond precision.
            Case "datetime", "datetime2", "smalldatetime" : Return "timestamp(3)"
            Case "date" : Return "date"
            Case "time" : Return "time"
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml" : Return "citext"
            Case "uniqueidentifier" : Return "uuid"
            Case "binary", "varbinary", "image" : Return "bytea"
        End Select
        Throw New SqlError(2715, "Column, parameter, or variable: Cannot find data type " & Name & ".", 16)
    End Function

    ''' <summary>The type of a CAST or CONVERT: strings keep their length.</summary>
    Private Shared Function CastType(ByVal DT As DataTypeReference) As String
        Dim T As String = PgType(DT)
        If T <> "citext" Then Return T
        Dim S = TryCast(DT, ParameterizedDataTypeReference)
        If S IsNot Nothing AndAlso S.Parameters.Count > 0 AndAlso S.Parameters(0).LiteralType = LiteralType.Integer Then Return "varchar(" & S.Parameters(0).Value & ")"
        Return "text"
    End Function

    Private Function Special(ByVal Node As TSqlFragment) As String
        Select Case True
            Case TypeOf Node Is QuerySpecification
                Dim Q = CType(Node, QuerySpecification)
                Dim Body As String = EmitRange(Q.FirstTokenIndex, Q.LastTokenIndex, Q.TopRowFilter.FirstTokenIndex, Q.TopRowFilter.LastTokenIndex)
                Return Body & " LIMIT (" & Emit(Q.TopRowFilter.Expression) & ") "
            Case TypeOf Node Is SelectScalarExpression
                Dim S = CType(Node, SelectScalarExpression)
                Return Emit(S.Expression) & If(S.ColumnName Is Nothing, "", " AS " & Quote(S.ColumnName.Value))
            Case TypeOf Node Is SelectSetVariable
                Dim S = CType(Node, SelectSetVariable)
                Assigned.Add(S.Variable.Name)
                Dim Value As String = Emit(S.Expression)
                If S.AssignmentKind <> AssignmentKind.Equals Then Value = Compound(Param(S.Variable.Name), S.AssignmentKind, Value)
                Return "CAST((" & Value & ") AS " & Engine.VarPgType(S.Variable.Name) & ")"
            Case TypeOf Node Is FunctionCall
                Return FunctionSql(CType(Node, FunctionCall))
            Case TypeOf Node Is ConvertCall, TypeOf Node Is TryConvertCall
                Dim DT As DataTypeReference, Value As ScalarExpression, Style As ScalarExpression
                If TypeOf Node Is ConvertCall Then
                    With CType(Node, ConvertCall) : DT = .DataType : Value = .Parameter : Style = .Style : End With
                Else
                    With CType(Node, TryConvertCall) : DT = .DataType : Value = .Parameter : Style = .Style : End With
                End If
                Dim T As String = CastType(DT)
                If (T = "text" OrElse T.StartsWith("varchar")) AndAlso Style IsNot Nothing Then
                    Dim Pattern As String
                    ' SQL Server accepts many more style numbers than these seven, such as 0, 104
                    ' or 121. In this stub those raise error 281 instead. When the target is not a
                    ' string, the style is ignored here, whereas SQL Server uses it to parse the
                    ' input.
                    Select Case CInt(CType(Style, Literal).Value)
                        Case 101 : Pattern = "MM/DD/YYYY"
                        Case 102 : Pattern = "YYYY.MM.DD"
                        Case 103 : Pattern = "DD/MM/YYYY"
                        Case 106 : Pattern = "DD Mon YYYY"
                        Case 108 : Pattern = "HH24:MI:SS"
                        Case 112 : Pattern = "YYYYMMDD"
                        Case 120 : Pattern = "YYYY-MM-DD HH24:MI:SS"
                        Case Else : Throw New SqlError(281, CType(Style, Literal).Value & " is not a valid style number when converting to a string.", 16)
                    End Select
                    Return "CAST(to_char(" & AsTimestamp(Emit(Value)) & ", '" & Pattern & "') AS " & T & ")"
                End If
                If T.StartsWith("timestamp") OrElse T = "date" Then Return "CAST(" & AsTimestamp(Emit(Value)) & " AS " & T & ")"
                Return "CAST((" & Emit(Value) & ") AS " & T & ")"
            Case TypeOf Node Is CastCall
                Dim C = CType(Node, CastCall)
                Return "CAST((" & Emit(C.Parameter) & ") AS " & CastType(C.DataType) & ")"
            Case TypeOf Node Is DataTypeReference
                Return " " & PgType(CType(Node, DataTypeReference)) & " "
            Case TypeOf Node Is ColumnDefinition
                Dim C = CType(Node, ColumnDefinition)
                Dim SB As New Text.StringBuilder(Quote(C.ColumnIdentifier.Value) & " " & PgType(C.DataType))
                If C.IdentityOptions IsNot Nothing Then SB.Append(" GENERATED BY DEFAULT AS IDENTITY")
                If C.DefaultConstraint IsNot Nothing Then SB.Append(" DEFAULT (" & Emit(C.DefaultConstraint.Expression) & ")")
                For Each K In C.Constraints
                    SB.Append(" " & Emit(K))
                Next
                Return SB.ToString()
            Case TypeOf Node Is LikePredicate
                Dim L = CType(Node, LikePredicate)
                Dim Pattern = TryCast(L.SecondExpression, StringLiteral)
                If Pattern IsNot Nothing AndAlso Pattern.Value.Contains("[") Then
                    Dim Similar As String = Pattern.Value.Replace("\", "\\")
                    For Each Ch In "|*+?{}()"
                        Similar = Similar.Replace(Ch, "\" & Ch)
                    Next
                    Return "(lower(" & AsText(Emit(L.FirstExpression)) & ")" & If(L.NotDefined, " NOT", "") & " SIMILAR TO lower('" & Similar.Replace("'", "''") & "'))"
                End If
                Return "(" & Emit(L.FirstExpression) & If(L.NotDefined, " NOT", "") & " ILIKE " & Emit(L.SecondExpression) &
                    If(L.EscapeExpression Is Nothing, "", " ESCAPE " & Emit(L.EscapeExpression)) & ")"
            Case TypeOf Node Is LeftFunctionCall
                Dim A = Args(CType(Node, LeftFunctionCall).Parameters)
                Return "left(" & AsText(A(0)) & ", " & A(1) & ")"
            Case TypeOf Node Is RightFunctionCall
                Dim A = Args(CType(Node, RightFunctionCall).Parameters)
                Return "right(" & AsText(A(0)) & ", " & A(1) & ")"
            Case TypeOf Node Is IIfCall
                Dim I = CType(Node, IIfCall)
                Return "(CASE WHEN " & Emit(I.Predicate) & " THEN " & Emit(I.ThenExpression) & " ELSE " & Emit(I.ElseExpression) & " END)"
            Case TypeOf Node Is ParameterlessCall
                Select Case CType(Node, ParameterlessCall).ParameterlessCallType
                    Case ParameterlessCallType.CurrentTimestamp : Return " LOCALTIMESTAMP(3) "
                    ' CURRENT_USER, SESSION_USER, SYSTEM_USER and USER all give the fixed name
                    ' 'dbo' in this stub. SQL Server returns the actual user or login name.
                    Case Else : Return " 'dbo' "
                End Select
            Case TypeOf Node Is GlobalVariableExpression
                Select Case CType(Node, GlobalVariableExpression).Name.ToUpperInvariant()
                    ' This stub gives @@IDENTITY the same function as SCOPE_IDENTITY. On SQL
                    ' Server, @@IDENTITY also reports identity values inserted by triggers outside
                    ' the current scope.
                    Case "@@IDENTITY" : Return " tsql_scope_identity() "
                    ' In this stub, @@TRANCOUNT is always 0, even inside an open transaction,
                    ' whereas SQL Server counts the nested BEGIN TRANSACTIONs.
                    Case "@@TRANCOUNT" : Return " 0 "
                    Case "@@SPID" : Return " pg_backend_pid() "
                    Case Else : Return " " & Param(CType(Node, GlobalVariableExpression).Name) & " "
                End Select
            Case TypeOf Node Is PivotedTableReference
                Return PivotSql(CType(Node, PivotedTableReference))
            Case TypeOf Node Is GlobalFunctionTableReference
                Dim G = CType(Node, GlobalFunctionTableReference)
                Dim A = Args(G.Parameters)
                Dim TableAlias As String = Quote(If(G.Alias Is Nothing, G.Name.Value, G.Alias.Value))
                Select Case G.Name.Value.ToUpperInvariant()
                    Case "STRING_SPLIT"
                        Return "(SELECT t.v AS value, CAST(t.o AS integer) AS ordinal FROM unnest(string_to_array(" & AsText(A(0)) & ", " & AsText(A(1)) & ")) WITH ORDINALITY AS t(v, o)) AS " & TableAlias
                    Case "GENERATE_SERIES"
                        Return "(SELECT t.v AS value FROM generate_series(CAST((" & A(0) & ") AS integer), CAST((" & A(1) & ") AS integer)) AS t(v)) AS " & TableAlias
                End Select
                Throw New SqlError(40000, "The SQL Server stand-in does not support " & G.Name.Value)
            Case TypeOf Node Is DeleteSpecification
                Return DeleteSql(CType(Node, DeleteSpecification))
        End Select
        Throw New InvalidOperationException(Node.GetType().Name)
    End Function

    Public Shared Function Compound(ByVal Current As String, ByVal Kind As AssignmentKind, ByVal Value As String) As String
        Select Case Kind
            Case AssignmentKind.AddEquals : Return "(" & Current & " + " & Value & ")"
            Case AssignmentKind.SubtractEquals : Return "(" & Current & " - " & Value & ")"
            Case AssignmentKind.MultiplyEquals : Return "(" & Current & " * " & Value & ")"
            Case AssignmentKind.DivideEquals : Return "(" & Current & " / " & Value & ")"
        End Select
        Return Value
    End Function

    Private Function FunctionSql(ByVal F As FunctionCall) As String
        If F.CallTarget IsNot Nothing Then Return EmitRange(F.FirstTokenIndex, F.LastTokenIndex)
        Dim P = F.Parameters
        Select Case F.FunctionName.Value.ToLowerInvariant()
            Case "isnull"
                If TypeOf P(1) Is StringLiteral Then Return "COALESCE(" & AsText(Emit(P(0))) & ", " & Emit(P(1)) & ")"
                Return "COALESCE(" & Emit(P(0)) & ", " & Emit(P(1)) & ")"
            Case "len" : Return "length(rtrim(" & AsText(Emit(P(0))) & "))"
            ' On SQL Server, GETUTCDATE returns UTC time and SYSDATETIME has 100-nanosecond
            ' precision. In this stub, all three calls give local time rounded to milliseconds.
            Case "getdate", "sysdatetime", "getutcdate" : Return " LOCALTIMESTAMP(3) "
            Case "scope_identity" : Return " tsql_scope_identity() "
            Case "dateadd" : Return "(" & AsTimestamp(Emit(P(2))) & " + (" & Emit(P(1)) & ") * INTERVAL '1 " & PartOf(P(0)) & "')"
            Case "datediff" : Return "tsql_datediff('" & PartOf(P(0)) & "', " & AsTimestamp(Emit(P(1))) & ", " & AsTimestamp(Emit(P(2))) & ")"
            Case "datepart"
                ' This stub fixes Sunday as day 1 and ignores SET DATEFIRST. On SQL Server, the
                ' weekday number shifts with that setting.
                If PartOf(P(0)) = "dow" Then Return "(CAST(extract(dow FROM " & AsTimestamp(Emit(P(1))) & ") AS integer) + 1)"
                Return "CAST(date_part('" & PartOf(P(0)) & "', " & AsTimestamp(Emit(P(1))) & ") AS integer)"
            Case "datename"
                Select Case PartOf(P(0))
                    Case "month" : Return "to_char(" & AsTimestamp(Emit(P(1))) & ", 'FMMonth')"
                    Case "dow" : Return "to_char(" & AsTimestamp(Emit(P(1))) & ", 'FMDay')"
                    Case Else : Return "CAST(CAST(date_part('" & PartOf(P(0)) & "', " & AsTimestamp(Emit(P(1))) & ") AS integer) AS text)"
                End Select
            Case "year", "month", "day"
                Return "CAST(date_part('" & F.FunctionName.Value.ToLowerInvariant() & "', " & AsTimestamp(Emit(P(0))) & ") AS integer)"
            Case "substring" : Return "substr(" & AsText(Emit(P(0))) & ", " & Emit(P(1)) & ", " & Emit(P(2)) & ")"
            ' CHARINDEX's optional third argument, the start position, is dropped in this stub, so
            ' the search always begins at the first character.
            Case "charindex" : Return "strpos(" & AsText(Emit(P(1))) & ", " & AsText(Emit(P(0))) & ")"
            Case "replace" : Return "replace(" & AsText(Emit(P(0))) & ", " & AsText(Emit(P(1))) & ", " & AsText(Emit(P(2))) & ")"
            Case "upper", "lower", "ltrim", "rtrim" : Return F.FunctionName.Value.ToLowerInvariant() & "(" & AsText(Emit(P(0))) & ")"
            Case "newid" : Return " gen_random_uuid() "
            Case "datefromparts" : Return "CAST(make_date(" & Emit(P(0)) & ", " & Emit(P(1)) & ", " & Emit(P(2)) & ") AS timestamp(3))"
            Case "ceiling" : Return "ceil(" & Emit(P(0)) & ")"
            Case "isnumeric" : Return "tsql_isnumeric(" & AsText(Emit(P(0))) & ")"
            Case "isdate" : Return "tsql_isdate(" & AsText(Emit(P(0))) & ")"
            ' SQL Server's STR rounds to the given number of decimals, by default none, and
            ' right-pads to the given length, by default 10. For example, STR(3.7) gives '
            ' 4'. This stub ignores both arguments and returns the value's plain text without
            ' leading spaces, '3.7'.
            Case "str" : Return "ltrim(" & AsText(Emit(P(0))) & ")"
            Case "error_message" : Return " " & Param("@@error_message") & " "
            Case "error_number" : Return " " & Param("@@error") & " "
            Case "count_big" : Return "count(" & If(P.Count = 0, "*", Emit(P(0))) & ")"
        End Select
        Return EmitRange(F.FirstTokenIndex, F.LastTokenIndex)
    End Function

    ''' <summary>
    ''' PIVOT as SQL Server runs it: every column of the source but the pivot and value columns
    ''' groups the rows, and each IN column aggregates the values of its rows.
    ''' </summary>
    Private Function PivotSql(ByVal P As PivotedTableReference) As String
        Dim Inner As String
        If TypeOf P.TableReference Is QueryDerivedTable Then
            Inner = "(" & Emit(CType(P.TableReference, QueryDerivedTable).QueryExpression) & ")"
        Else
            Inner = Emit(CType(P.TableReference, NamedTableReference).SchemaObject)
        End If
        Dim PivotCol As String = P.PivotColumn.MultiPartIdentifier.Identifiers.Last().Value.ToLowerInvariant()
        Dim ValueCol As String = CType(P.ValueColumns(0), ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value.ToLowerInvariant()
        Dim Groups = Engine.DescribeColumns("SELECT * FROM " & Inner & " AS pvt_src LIMIT 0", Vars).
            Where(Function(C) C <> PivotCol AndAlso C <> ValueCol).Select(Function(C) "pvt_src." & Quote(C)).ToList()
        Dim Agg As String = P.AggregateFunctionIdentifier.Identifiers.Last().Value.ToLowerInvariant()
        Dim Cols = P.InColumns.Select(Function(I) Agg & "(CASE WHEN lower(" & AsText("pvt_src." & Quote(PivotCol)) & ") = lower('" & I.Value.Replace("'", "''") &
            "') THEN pvt_src." & Quote(ValueCol) & " END) AS " & Quote(I.Value))
        Return "(SELECT " & String.Join(", ", Groups.Concat(Cols)) & " FROM " & Inner & " AS pvt_src" &
            If(Groups.Count > 0, " GROUP BY " & String.Join(", ", Groups), "") & ") AS " & Quote(P.Alias.Value)
    End Function

    ''' <summary>DELETE alias FROM t alias JOIN ... as DELETE FROM t alias USING ... WHERE.</summary>
    Private Function DeleteSql(ByVal D As DeleteSpecification) As String
        Dim Target As String = CType(D.Target, NamedTableReference).SchemaObject.BaseIdentifier.Value
        Dim Tables As New List(Of NamedTableReference)
        Dim Conditions As New List(Of String)
        Dim Walk As Action(Of TableReference) = Nothing
        Walk = Sub(T As TableReference)
                   If TypeOf T Is QualifiedJoin Then
                       Dim J = CType(T, QualifiedJoin)
                       ' SQL Server also accepts LEFT, RIGHT and FULL joins in DELETE ... FROM.
                       ' This stub rejects every join type other than INNER.
                       If J.QualifiedJoinType <> QualifiedJoinType.Inner Then Throw New SqlError(40000, "The SQL Server stand-in supports only INNER JOIN in DELETE ... FROM")
                       Walk(J.FirstTableReference)
                       Walk(J.SecondTableReference)
                       Conditions.Add("(" & Emit(J.SearchCondition) & ")")
                   Else
                       Tables.Add(CType(T, NamedTableReference))
                   End If
               End Sub
        For Each T In D.FromClause.TableReferences
            Walk(T)
        Next
        Dim Main = Tables.First(Function(T) If(T.Alias IsNot Nothing, T.Alias.Value, T.SchemaObject.BaseIdentifier.Value).Equals(Target, StringComparison.OrdinalIgnoreCase))
        Tables.Remove(Main)
        If D.WhereClause IsNot Nothing Then Conditions.Add("(" & Emit(D.WhereClause.SearchCondition) & ")")
        Return "DELETE FROM " & Emit(Main) & If(Tables.Count > 0, " USING " & String.Join(", ", Tables.Select(Function(T) Emit(T))), "") &
            If(Conditions.Count > 0, " WHERE " & String.Join(" AND ", Conditions), "")
    End Function

End Class
