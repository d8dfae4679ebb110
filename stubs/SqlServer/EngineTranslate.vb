' SQL Server stand-in: turns ScriptDom's T-SQL syntax tree into SQLite SQL text, tracking T-SQL
' types so that +, /, comparisons and result columns behave as SQL Server's do. Variables become
' SQLite parameters (@v_name).
Imports System.Text
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports SD = Microsoft.SqlServer.TransactSql.ScriptDom

' A table or derived table visible in a query, by the name it is qualified with.
Friend Class ScopeEntry
    Public AliasName As String
    Public Schema As String          ' SQLite schema of a real table, or Nothing
    Public Table As String           ' real table whose column types apply, or Nothing
    Public Cols As Dictionary(Of String, TType)  ' columns of a derived table
End Class

' A resolved table name.
Friend Class TableName
    Public Schema As String   ' main, temp, tempdb, CEP, ...
    Public Name As String     ' SQLite table name
    Public TypeSchema As String
    Public TypeTable As String  ' where column types are looked up
    Public Original As String   ' the name as written (used as alias when mapped)
    Public ReadOnly Property Sql As String
        Get
            Return Translator.Q(Schema) & "." & Translator.Q(Name)
        End Get
    End Property
End Class

Friend Class Translator
    Private ReadOnly Ses As EngineSession
    Private ReadOnly Fr As Frame
    Public ReadOnly Params As New Dictionary(Of String, Object)
    Private ReadOnly Scopes As New List(Of List(Of ScopeEntry))
    Public RowLimit As Integer = 0   ' SET ROWCOUNT for the outermost SELECT
    Public InsertTargets As List(Of TableColumn)   ' INSERT ... SELECT: the columns filled

    Public Sub New(ses As EngineSession, fr As Frame)
        Me.Ses = ses
        Me.Fr = fr
    End Sub

    Public Shared Function Q(name As String) As String
        Return "[" & name.Replace("]", "") & "]"
    End Function

    Public Shared Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Private Shared Function Fail(msg As String) As Exception
        Return New TsqlException(102, msg)
    End Function

    ' ---------- names ----------

    Public Function ResolveTable(so As SchemaObjectName) As TableName
        Dim db = If(so.DatabaseIdentifier IsNot Nothing, so.DatabaseIdentifier.Value, "")
        ' Only the database and base name reach the lookup, and a schema part such as dbo. is
        ' dropped. Names that differ only by schema therefore land on one table, whereas SQL
        ' Server keeps them apart.
        Return ResolveTable(db, so.BaseIdentifier.Value)
    End Function

    Public Function ResolveTable(db As String, name As String) As TableName
        Dim t As New TableName With {.Original = name, .Name = name, .Schema = "main"}
        Dim ln = name.ToLowerInvariant()
        If name.StartsWith("##") Then
            t.Schema = "tempdb"
        ElseIf name.StartsWith("#") Then
            t.Schema = "temp"
        ElseIf Fr IsNot Nothing AndAlso Fr.Trigger IsNot Nothing AndAlso (ln = "inserted" OrElse ln = "deleted") AndAlso db = "" Then
            t.Schema = "temp"
            t.Name = If(ln = "inserted", Fr.Trigger.InsertedName, Fr.Trigger.DeletedName)
            t.TypeSchema = Fr.Trigger.Table.Schema
            t.TypeTable = Fr.Trigger.Table.Name
            Return t
        ElseIf db.Equals("tempdb", StringComparison.OrdinalIgnoreCase) AndAlso ln = "sysobjects" Then
            t.Schema = "temp" : t.Name = "tempdb_sysobjects"
        ElseIf ln = "sysobjects" OrElse ln = "syscolumns" OrElse ln = "sysindexes" Then
            t.Schema = "temp" : t.Name = ln
        ElseIf db <> "" AndAlso Not db.Equals(Ses.Database, StringComparison.OrdinalIgnoreCase) Then
            t.Schema = Ses.AttachDatabase(db)
        End If
        t.TypeSchema = t.Schema
        t.TypeTable = t.Name
        Return t
    End Function

    Private Function ColumnType(schema As String, table As String, col As String) As TType
        If table Is Nothing Then Return TType.Unknown
        Dim info = Ses.GetTable(schema, table)
        If info Is Nothing Then Return TType.Unknown
        Dim c As TableColumn = Nothing
        If info.ByName.TryGetValue(col, c) Then Return c.Type
        Return TType.Unknown
    End Function

    Private Function LookupColumn(parts As IList(Of Identifier)) As TType
        Dim col = parts(parts.Count - 1).Value
        If parts.Count >= 2 Then
            Dim q = parts(parts.Count - 2).Value
            For i = Scopes.Count - 1 To 0 Step -1
                For Each e In Scopes(i)
                    If e.AliasName.Equals(q, StringComparison.OrdinalIgnoreCase) Then Return EntryType(e, col)
                Next
            Next
            Return TType.Unknown
        End If
        For i = Scopes.Count - 1 To 0 Step -1
            For Each e In Scopes(i)
                Dim t = EntryType(e, col)
                If t <> TType.Unknown Then Return t
            Next
        Next
        Return TType.Unknown
    End Function

    Private Function EntryType(e As ScopeEntry, col As String) As TType
        If e.Cols IsNot Nothing Then
            Dim t As TType
            If e.Cols.TryGetValue(col, t) Then Return t
            Return TType.Unknown
        End If
        Return ColumnType(e.Schema, e.Table, col)
    End Function

    ' ---------- data types ----------

    Public Shared Function TypeName(dt As DataTypeReference) As String
        If dt Is Nothing Then Return "sql_variant"
        Dim n As String
        Dim ps As IList(Of Literal) = Nothing
        If TypeOf dt Is SqlDataTypeReference Then
            Dim s = DirectCast(dt, SqlDataTypeReference)
            n = s.SqlDataTypeOption.ToString().ToLowerInvariant()
            ps = s.Parameters
        ElseIf TypeOf dt Is ParameterizedDataTypeReference Then
            Dim p = DirectCast(dt, ParameterizedDataTypeReference)
            n = p.Name.BaseIdentifier.Value.ToLowerInvariant()
            ps = p.Parameters
        Else
            n = DirectCast(dt, DataTypeReference).ToString()
        End If
        If ps IsNot Nothing AndAlso ps.Count > 0 Then
            n &= "(" & String.Join(",", ps.Select(Function(l) If(TypeOf l Is MaxLiteral, "max", l.Value))) & ")"
        End If
        Return n
    End Function

    Public Shared Function TypeLength(typeName As String) As Integer
        Dim p = typeName.IndexOf("("c)
        If p < 0 Then
            If TypeOfName(typeName) = TType.Text AndAlso (typeName.StartsWith("char") OrElse typeName.StartsWith("varchar") OrElse typeName.StartsWith("nchar") OrElse typeName.StartsWith("nvarchar")) Then Return 1
            Return -1
        End If
        Dim l As Integer
        If Integer.TryParse(typeName.Substring(p + 1).TrimEnd(")"c).Split(","c)(0), l) Then Return l
        Return -1
    End Function

    ' ---------- scalar expressions ----------

    Public Function Expr(e As ScalarExpression, ByRef t As TType) As String
        t = TType.Unknown
        If TypeOf e Is IntegerLiteral Then
            Dim v = DirectCast(e, IntegerLiteral).Value
            Dim l As Long
            Long.TryParse(v, l)
            ' A literal above the int range is typed bigint here, whereas SQL Server types such a
            ' literal as decimal.
            t = If(l > Integer.MaxValue, TType.BigInt, TType.Int)
            Return v
        ElseIf TypeOf e Is NumericLiteral OrElse TypeOf e Is MoneyLiteral Then
            t = TType.Money
            Return DirectCast(e, Literal).Value.TrimStart("$"c)
        ElseIf TypeOf e Is RealLiteral Then
            t = TType.Float
            Return DirectCast(e, Literal).Value
        ElseIf TypeOf e Is StringLiteral Then
            t = TType.Text
            Return Lit(DirectCast(e, StringLiteral).Value)
        ElseIf TypeOf e Is NullLiteral Then
            Return "NULL"
        ElseIf TypeOf e Is DefaultLiteral Then
            Return "DEFAULT"
        ElseIf TypeOf e Is VariableReference Then
            Return VarRef(DirectCast(e, VariableReference).Name, t)
        ElseIf TypeOf e Is GlobalVariableExpression Then
            Return GlobalVar(DirectCast(e, GlobalVariableExpression).Name, t)
        ElseIf TypeOf e Is ColumnReferenceExpression Then
            Dim c = DirectCast(e, ColumnReferenceExpression)
            If c.ColumnType = SD.ColumnType.Wildcard Then Return "*"
            If c.MultiPartIdentifier Is Nothing Then Throw Fail("Unsupported column reference")
            Dim ids = c.MultiPartIdentifier.Identifiers
            t = LookupColumn(ids)
            Dim parts = ids.Skip(Math.Max(0, ids.Count - 2)).Select(Function(i) Q(i.Value))
            Return String.Join(".", parts)
        ElseIf TypeOf e Is ParenthesisExpression Then
            Return "(" & Expr(DirectCast(e, ParenthesisExpression).Expression, t) & ")"
        ElseIf TypeOf e Is UnaryExpression Then
            Dim u = DirectCast(e, UnaryExpression)
            Dim x = Expr(u.Expression, t)
            Select Case u.UnaryExpressionType
                Case UnaryExpressionType.Negative : Return "(-" & x & ")"
                Case UnaryExpressionType.BitwiseNot : Return "(~" & x & ")"
                Case Else : Return x
            End Select
        ElseIf TypeOf e Is BinaryExpression Then
            Return Binary(DirectCast(e, BinaryExpression), t)
        ElseIf TypeOf e Is FunctionCall Then
            Return Func(DirectCast(e, FunctionCall), t)
        ElseIf TypeOf e Is LeftFunctionCall Then
            Dim ps = DirectCast(e, LeftFunctionCall).Parameters
            t = TType.Text
            Return "t_left(" & Expr(ps(0), Nothing) & "," & Expr(ps(1), Nothing) & ")"
        ElseIf TypeOf e Is RightFunctionCall Then
            Dim ps = DirectCast(e, RightFunctionCall).Parameters
            t = TType.Text
            Return "t_right(" & Expr(ps(0), Nothing) & "," & Expr(ps(1), Nothing) & ")"
        ElseIf TypeOf e Is CastCall Then
            Dim c = DirectCast(e, CastCall)
            Return ConvertExpr(TypeName(c.DataType), c.Parameter, Nothing, t)
        ElseIf TypeOf e Is ConvertCall Then
            Dim c = DirectCast(e, ConvertCall)
            Return ConvertExpr(TypeName(c.DataType), c.Parameter, c.Style, t)
        ElseIf TypeOf e Is CoalesceExpression Then
            Dim c = DirectCast(e, CoalesceExpression)
            Return "coalesce(" & ArgList(c.Expressions, t) & ")"
        ElseIf TypeOf e Is NullIfExpression Then
            Dim n = DirectCast(e, NullIfExpression)
            Return "nullif(" & Expr(n.FirstExpression, t) & "," & Expr(n.SecondExpression, Nothing) & ")"
        ElseIf TypeOf e Is IIfCall Then
            Dim c = DirectCast(e, IIfCall)
            Dim t2 As TType
            Return "(CASE WHEN " & Bool(c.Predicate) & " THEN " & Expr(c.ThenExpression, t) & " ELSE " & Expr(c.ElseExpression, t2) & " END)"
        ElseIf TypeOf e Is SearchedCaseExpression Then
            Dim c = DirectCast(e, SearchedCaseExpression)
            Dim sb As New StringBuilder("(CASE")
            For Each w In c.WhenClauses
                Dim tt As TType
                sb.Append(" WHEN ").Append(Bool(w.WhenExpression)).Append(" THEN ").Append(Expr(w.ThenExpression, tt))
                If t = TType.Unknown Then t = tt
            Next
            If c.ElseExpression IsNot Nothing Then
                Dim tt As TType
                sb.Append(" ELSE ").Append(Expr(c.ElseExpression, tt))
                If t = TType.Unknown Then t = tt
            End If
            Return sb.Append(" END)").ToString()
        ElseIf TypeOf e Is SimpleCaseExpression Then
            Dim c = DirectCast(e, SimpleCaseExpression)
            Dim ti As TType
            Dim inp = Expr(c.InputExpression, ti)
            Dim sb As New StringBuilder("(CASE")
            For Each w In c.WhenClauses
                Dim tw As TType, tt As TType
                Dim wx = Expr(w.WhenExpression, tw)
                sb.Append(" WHEN ").Append(Compare(inp, ti, "=", wx, tw)).Append(" THEN ").Append(Expr(w.ThenExpression, tt))
                If t = TType.Unknown Then t = tt
            Next
            If c.ElseExpression IsNot Nothing Then
                Dim tt As TType
                sb.Append(" ELSE ").Append(Expr(c.ElseExpression, tt))
                If t = TType.Unknown Then t = tt
            End If
            Return sb.Append(" END)").ToString()
        ElseIf TypeOf e Is ScalarSubquery Then
            Dim types As New List(Of TType), names As New List(Of String)
            Dim s = Query(DirectCast(e, ScalarSubquery).QueryExpression, types, names, False)
            If types.Count > 0 Then t = types(0)
            Return "(" & s & ")"
        ElseIf TypeOf e Is ParameterlessCall Then
            Dim p = DirectCast(e, ParameterlessCall)
            If p.ParameterlessCallType = ParameterlessCallType.CurrentTimestamp Then t = TType.DateTime : Return "t_getdate()"
            ' Every other parameterless call (CURRENT_USER, SESSION_USER, SYSTEM_USER, USER) gives
            ' the fixed text dbo here, whereas SQL Server returns the actual user or login name.
            t = TType.Text
            Return "'dbo'"
        End If
        Throw Fail("Unsupported expression: " & e.GetType().Name)
    End Function

    Private Function ArgList(ps As IList(Of ScalarExpression), ByRef t As TType) As String
        Dim parts As New List(Of String)
        For Each p In ps
            Dim tt As TType
            parts.Add(Expr(p, tt))
            If t = TType.Unknown Then t = tt
        Next
        Return String.Join(",", parts)
    End Function

    Private Function VarRef(name As String, ByRef t As TType) As String
        Dim v = Fr.GetVar(name)
        If v Is Nothing Then Throw New TsqlException(137, "Must declare the scalar variable """ & name & """.", 15)
        t = v.Type
        Dim p = "@v_" & v.Name
        Params(p) = v.Value
        Return p
    End Function

    Private Function GlobalVar(name As String, ByRef t As TType) As String
        t = TType.Int
        Select Case name.ToUpperInvariant()
            Case "@@ROWCOUNT" : Return Ses.LastRowCount.ToString()
            Case "@@SPID" : Return Ses.Spid.ToString()
            Case "@@FETCH_STATUS" : Return Ses.FetchStatus.ToString()
            Case "@@TRANCOUNT" : Return Ses.TranCount.ToString()
            Case "@@IDENTITY"
                t = TType.Money
                Return If(Ses.LastIdentity.HasValue, Ses.LastIdentity.Value.ToString(), "NULL")
        End Select
        ' Only these five globals are known in this stub. Others that SQL Server has, such as
        ' @@ERROR and @@VERSION, stop translation with error 102.
        Throw Fail("Unsupported global variable " & name)
    End Function

    Private Function Rank(t As TType) As Integer
        Select Case t
            Case TType.Bit : Return 1
            Case TType.Int : Return 2
            Case TType.BigInt : Return 3
            Case TType.Money : Return 4
            Case TType.Float : Return 5
            Case TType.DateTime : Return 6
            Case Else : Return 0
        End Select
    End Function

    Private Function Wider(a As TType, b As TType) As TType
        If a = TType.Unknown Then Return b
        If b = TType.Unknown Then Return a
        Return If(Rank(a) >= Rank(b), a, b)
    End Function

    Private Function Binary(b As BinaryExpression, ByRef t As TType) As String
        Dim ta As TType, tb As TType
        Dim a = Expr(b.FirstExpression, ta)
        Dim c = Expr(b.SecondExpression, tb)
        Dim aNull = TypeOf b.FirstExpression Is NullLiteral, cNull = TypeOf b.SecondExpression Is NullLiteral
        Select Case b.BinaryExpressionType
            Case BinaryExpressionType.Add
                If ta = TType.DateTime AndAlso (IsNumeric(tb) OrElse tb = TType.Unknown) Then t = TType.DateTime : Return "t_dateadd('d'," & c & "," & a & ")"
                If tb = TType.DateTime AndAlso IsNumeric(ta) Then t = TType.DateTime : Return "t_dateadd('d'," & a & "," & c & ")"
                If (ta = TType.Text AndAlso (tb = TType.Text OrElse tb = TType.Unknown)) OrElse (tb = TType.Text AndAlso ta = TType.Unknown) Then
                    t = TType.Text
                    Return "(" & a & " || " & c & ")"
                End If
                If ta = TType.Text AndAlso IsNumeric(tb) Then t = tb : Return "(t_num(" & a & ") + " & c & ")"
                If tb = TType.Text AndAlso IsNumeric(ta) Then t = ta : Return "(" & a & " + t_num(" & c & "))"
                If ta = TType.Unknown OrElse tb = TType.Unknown Then
                    t = Wider(ta, tb)
                    If aNull OrElse cNull Then Return "NULL"
                    Return "t_add(" & a & "," & c & ")"
                End If
                t = Wider(ta, tb)
                Return "(" & a & " + " & c & ")"
            Case BinaryExpressionType.Subtract
                If ta = TType.DateTime AndAlso IsNumeric(tb) Then t = TType.DateTime : Return "t_dateadd('d',-(" & c & ")," & a & ")"
                t = Wider(ta, tb)
                If t = TType.Text Then t = TType.Float
                Return "(" & Num(a, ta) & " - " & Num(c, tb) & ")"
            Case BinaryExpressionType.Multiply
                t = Wider(ta, tb)
                If t = TType.Text Then t = TType.Float
                Return "(" & Num(a, ta) & " * " & Num(c, tb) & ")"
            Case BinaryExpressionType.Divide
                t = Wider(ta, tb)
                If t = TType.Text Then t = TType.Float
                If (ta = TType.Int OrElse ta = TType.BigInt OrElse ta = TType.Bit) AndAlso (tb = TType.Int OrElse tb = TType.BigInt OrElse tb = TType.Bit) Then
                    Return "t_div(" & a & "," & c & ")"
                End If
                If ta = TType.Unknown OrElse tb = TType.Unknown Then Return "t_div(" & Num(a, ta) & "," & Num(c, tb) & ")"
                Return "t_fdiv(" & Num(a, ta) & "," & Num(c, tb) & ")"
            Case BinaryExpressionType.Modulo
                t = Wider(ta, tb)
                Return "(" & Num(a, ta) & " % " & Num(c, tb) & ")"
            Case BinaryExpressionType.BitwiseAnd
                t = Wider(ta, tb) : Return "(" & a & " & " & c & ")"
            Case BinaryExpressionType.BitwiseOr
                t = Wider(ta, tb) : Return "(" & a & " | " & c & ")"
            Case Else
                t = Wider(ta, tb) : Return "((" & a & " | " & c & ") - (" & a & " & " & c & "))"
        End Select
    End Function

    Private Function Num(x As String, t As TType) As String
        If t = TType.Text Then Return "t_num(" & x & ")"
        Return x
    End Function

    Private Function DatePartArg(e As ScalarExpression) As String
        If TypeOf e Is ColumnReferenceExpression Then
            Return Lit(DirectCast(e, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value.ToLowerInvariant())
        End If
        If TypeOf e Is StringLiteral OrElse TypeOf e Is IdentifierLiteral Then Return Lit(DirectCast(e, Literal).Value.ToLowerInvariant())
        Return Expr(e, Nothing)
    End Function

    Private Function ConvertExpr(tname As String, p As ScalarExpression, style As ScalarExpression, ByRef t As TType) As String
        Dim src As TType
        Dim x = Expr(p, src)
        t = TypeOfName(tname)
        Dim st = If(style Is Nothing, "NULL", Expr(style, Nothing))
        Return "t_convert(" & Lit(tname) & "," & x & "," & st & "," & CInt(src).ToString() & ")"
    End Function

    Private Function Func(f As FunctionCall, ByRef t As TType) As String
        Dim name = f.FunctionName.Value.ToUpperInvariant()
        Dim ps = f.Parameters
        If f.CallTarget IsNot Nothing Then
            Return Udf(f, t)
        End If
        Dim a = Function(i As Integer) Expr(ps(i), Nothing)
        Select Case name
            Case "GETDATE"
                t = TType.DateTime : Return "t_getdate()"
            Case "DATEADD"
                t = TType.DateTime : Return "t_dateadd(" & DatePartArg(ps(0)) & "," & a(1) & "," & DateArg(ps(2)) & ")"
            Case "DATEDIFF"
                t = TType.Int : Return "t_datediff(" & DatePartArg(ps(0)) & "," & DateArg(ps(1)) & "," & DateArg(ps(2)) & ")"
            Case "DATEPART"
                t = TType.Int : Return "t_datepart(" & DatePartArg(ps(0)) & "," & DateArg(ps(1)) & ")"
            Case "SUBSTRING" : t = TType.Text : Return "t_substring(" & a(0) & "," & a(1) & "," & a(2) & ")"
            Case "RIGHT" : t = TType.Text : Return "t_right(" & a(0) & "," & a(1) & ")"
            Case "LEN" : t = TType.Int : Return "t_len(" & a(0) & ")"
            Case "DATALENGTH" : t = TType.Int : Return "t_datalength(" & a(0) & ")"
            Case "ROUND"
                Dim x = Expr(ps(0), t)
                Return "t_round(" & x & "," & a(1) & "," & If(ps.Count > 2, a(2), "NULL") & ")"
            Case "CHARINDEX" : t = TType.Int : Return "t_charindex(" & a(0) & "," & a(1) & "," & If(ps.Count > 2, a(2), "NULL") & ")"
            Case "REPLACE" : t = TType.Text : Return "t_replace(" & a(0) & "," & a(1) & "," & a(2) & ")"
            Case "REPLICATE" : t = TType.Text : Return "t_replicate(" & a(0) & "," & a(1) & ")"
            Case "SPACE" : t = TType.Text : Return "t_space(" & a(0) & ")"
            Case "STR" : t = TType.Text : Return "t_str(" & a(0) & "," & If(ps.Count > 1, a(1), "NULL") & "," & If(ps.Count > 2, a(2), "NULL") & ")"
            Case "LTRIM" : t = TType.Text : Return "t_ltrim(" & a(0) & ")"
            Case "RTRIM" : t = TType.Text : Return "t_rtrim(" & a(0) & ")"
            Case "UPPER" : t = TType.Text : Return "t_upper(" & a(0) & ")"
            Case "LOWER" : t = TType.Text : Return "t_lower(" & a(0) & ")"
            Case "CHAR" : t = TType.Text : Return "t_char(" & a(0) & ")"
            Case "ISNUMERIC" : t = TType.Int : Return "t_isnumeric(" & a(0) & ")"
            Case "ISDATE" : t = TType.Int : Return "t_isdate(" & a(0) & ")"
            Case "IDENT_CURRENT"
                t = TType.Money
                ' Only a string literal argument is read, and a variable or any other expression
                ' is looked up as an empty name. SQL Server accepts any expression that gives the
                ' table name.
                Dim tn = If(TypeOf ps(0) Is StringLiteral, DirectCast(ps(0), StringLiteral).Value, "")
                Dim v = Ses.IdentCurrent(tn.Split("."c).Last())
                Return If(v.HasValue, v.Value.ToString(), "NULL")
            Case "COUNT"
                t = TType.Int
                If ps.Count = 1 AndAlso TypeOf ps(0) Is ColumnReferenceExpression AndAlso DirectCast(ps(0), ColumnReferenceExpression).ColumnType = SD.ColumnType.Wildcard Then Return "count(*)"
                Return "count(" & If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "") & a(0) & ")"
            Case "SUM", "MIN", "MAX"
                Dim x = Expr(ps(0), t)
                ' SUM over a bit value yields int here, whereas SQL Server rejects bit as an
                ' operand of SUM.
                If t = TType.Bit AndAlso name = "SUM" Then t = TType.Int
                Dim coll = If(t = TType.Text AndAlso name <> "SUM", " COLLATE TSQL", "")
                Dim body = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "") & x & coll
                Return name.ToLowerInvariant() & "(" & body & ")"
        End Select
        ' A user function called without the dbo. prefix.
        If Ses.Engine.GetObject(Ses.Database, f.FunctionName.Value, "FN") IsNot Nothing Then Return Udf(f, t)
        ' The lookup just above also accepts a user function called without a schema, which SQL
        ' Server refuses for scalar functions with this same error 195. Built-ins missing from the
        ' list above, such as ABS or YEAR, also end here even though SQL Server has them.
        Throw New TsqlException(195, "'" & f.FunctionName.Value & "' is not a recognized built-in function name.", 15)
    End Function

    Private Function DateArg(e As ScalarExpression) As String
        Return Expr(e, Nothing)
    End Function

    Private Function Udf(f As FunctionCall, ByRef t As TType) As String
        Dim name = f.FunctionName.Value
        Dim def = Ses.Engine.GetObject(Ses.Database, name, "FN")
        If def Is Nothing Then Throw New TsqlException(4121, "Cannot find either column ""dbo"" or the user-defined function or aggregate ""dbo." & name & """, or the name is ambiguous.")
        Dim fb = DirectCast(def.Body, FunctionStatementBody)
        If TypeOf fb.ReturnType Is ScalarFunctionReturnType Then
            t = TypeOfName(TypeName(DirectCast(fb.ReturnType, ScalarFunctionReturnType).DataType))
        End If
        Dim args As New List(Of String) From {Lit(name)}
        For Each p In f.Parameters
            Dim tp As TType
            Dim x = Expr(p, tp)
            args.Add(x)
        Next
        Return "t_udf(" & String.Join(",", args) & ")"
    End Function

    ' ---------- boolean expressions ----------

    Public Function Compare(a As String, ta As TType, op As String, b As String, tb As TType) As String
        If ta = TType.DateTime AndAlso tb = TType.Text Then b = "t_todate(" & b & ")" : tb = TType.DateTime
        If tb = TType.DateTime AndAlso ta = TType.Text Then a = "t_todate(" & a & ")" : ta = TType.DateTime
        If ta = TType.Text AndAlso IsNumeric(tb) Then a = "t_num(" & a & ")"
        If tb = TType.Text AndAlso IsNumeric(ta) Then b = "t_num(" & b & ")"
        If ta = TType.Text AndAlso tb = TType.Text OrElse (ta = TType.Text AndAlso tb = TType.Unknown) OrElse (tb = TType.Text AndAlso ta = TType.Unknown) Then
            Return "((" & a & ") " & op & " (" & b & ") COLLATE TSQL)"
        End If
        Return "(" & a & " " & op & " " & b & ")"
    End Function

    Public Function Bool(e As BooleanExpression) As String
        If TypeOf e Is BooleanBinaryExpression Then
            Dim b = DirectCast(e, BooleanBinaryExpression)
            Dim op = If(b.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ")
            Return "(" & Bool(b.FirstExpression) & op & Bool(b.SecondExpression) & ")"
        ElseIf TypeOf e Is BooleanNotExpression Then
            Return "(NOT " & Bool(DirectCast(e, BooleanNotExpression).Expression) & ")"
        ElseIf TypeOf e Is BooleanParenthesisExpression Then
            Return "(" & Bool(DirectCast(e, BooleanParenthesisExpression).Expression) & ")"
        ElseIf TypeOf e Is BooleanComparisonExpression Then
            Dim c = DirectCast(e, BooleanComparisonExpression)
            Dim ta As TType, tb As TType
            Dim a = Expr(c.FirstExpression, ta)
            Dim b = Expr(c.SecondExpression, tb)
            Dim op As String
            Select Case c.ComparisonType
                Case BooleanComparisonType.Equals : op = "="
                Case BooleanComparisonType.GreaterThan : op = ">"
                Case BooleanComparisonType.LessThan : op = "<"
                Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : op = ">="
                Case BooleanComparisonType.LessThanOrEqualTo, BooleanComparisonType.NotGreaterThan : op = "<="
                Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : op = "<>"
                Case Else : Throw Fail("Unsupported comparison")
            End Select
            Return Compare(a, ta, op, b, tb)
        ElseIf TypeOf e Is BooleanIsNullExpression Then
            Dim n = DirectCast(e, BooleanIsNullExpression)
            Return "(" & Expr(n.Expression, Nothing) & If(n.IsNot, " IS NOT NULL)", " IS NULL)")
        ElseIf TypeOf e Is InPredicate Then
            Dim p = DirectCast(e, InPredicate)
            Dim ta As TType
            Dim a = Expr(p.Expression, ta)
            Dim list As String
            If p.Subquery IsNot Nothing Then
                Dim types As New List(Of TType), names As New List(Of String)
                list = Query(p.Subquery.QueryExpression, types, names, False)
                If ta = TType.Text AndAlso types.Count > 0 AndAlso IsNumeric(types(0)) Then a = "t_num(" & a & ")"
            Else
                Dim items As New List(Of String)
                For Each v In p.Values
                    Dim tv As TType
                    Dim x = Expr(v, tv)
                    If ta = TType.DateTime AndAlso tv = TType.Text Then x = "t_todate(" & x & ")"
                    If IsNumeric(ta) AndAlso tv = TType.Text Then x = "t_num(" & x & ")"
                    items.Add(x)
                Next
                list = String.Join(",", items)
            End If
            If ta = TType.Text Then a = "(" & a & ") COLLATE TSQL"
            Return "(" & a & If(p.NotDefined, " NOT IN (", " IN (") & list & "))"
        ElseIf TypeOf e Is LikePredicate Then
            Dim l = DirectCast(e, LikePredicate)
            Dim a = Expr(l.FirstExpression, Nothing)
            Dim b = Expr(l.SecondExpression, Nothing)
            ' The pattern goes to SQLite's LIKE unchanged, and that LIKE knows only % and _. SQL
            ' Server's bracket classes such as [a-c] are therefore matched as literal text.
            Dim s = "(" & a & If(l.NotDefined, " NOT LIKE ", " LIKE ") & b
            If l.EscapeExpression IsNot Nothing Then s &= " ESCAPE " & Expr(l.EscapeExpression, Nothing)
            Return s & ")"
        ElseIf TypeOf e Is BooleanTernaryExpression Then
            Dim b = DirectCast(e, BooleanTernaryExpression)
            Dim t1 As TType, t2 As TType, t3 As TType
            Dim x = Expr(b.FirstExpression, t1)
            Dim lo = Expr(b.SecondExpression, t2)
            Dim hi = Expr(b.ThirdExpression, t3)
            Dim s = "(" & Compare(x, t1, ">=", lo, t2) & " AND " & Compare(x, t1, "<=", hi, t3) & ")"
            If b.TernaryExpressionType = BooleanTernaryExpressionType.NotBetween Then s = "(NOT " & s & ")"
            Return s
        ElseIf TypeOf e Is ExistsPredicate Then
            Dim types As New List(Of TType), names As New List(Of String)
            Return "EXISTS (" & Query(DirectCast(e, ExistsPredicate).Subquery.QueryExpression, types, names, False) & ")"
        ElseIf TypeOf e Is SubqueryComparisonPredicate Then
            Dim p = DirectCast(e, SubqueryComparisonPredicate)
            Dim types As New List(Of TType), names As New List(Of String)
            Dim ta As TType
            Dim a = Expr(p.Expression, ta)
            Dim sq = Query(p.Subquery.QueryExpression, types, names, False)
            Dim op = ""
            Select Case p.ComparisonType
                Case BooleanComparisonType.Equals : op = "="
                Case BooleanComparisonType.GreaterThan : op = ">"
                Case BooleanComparisonType.LessThan : op = "<"
                Case BooleanComparisonType.GreaterThanOrEqualTo : op = ">="
                Case BooleanComparisonType.LessThanOrEqualTo : op = "<="
                Case Else : op = "<>"
            End Select
            ' ANY, SOME and ALL comparisons are refused here, though SQL Server supports them.
            If p.SubqueryComparisonPredicateType <> SubqueryComparisonPredicateType.None Then Throw Fail("Unsupported ANY/ALL comparison")
            Return Compare(a, ta, op, "(" & sq & ")", If(types.Count > 0, types(0), TType.Unknown))
        End If
        Throw Fail("Unsupported condition: " & e.GetType().Name)
    End Function

    ' ---------- queries ----------

    Private Sub PushScope()
        Scopes.Add(New List(Of ScopeEntry))
    End Sub

    Private Sub PopScope()
        Scopes.RemoveAt(Scopes.Count - 1)
    End Sub

    Private Function TableRef(r As TableReference) As String
        If TypeOf r Is NamedTableReference Then
            Dim n = DirectCast(r, NamedTableReference)
            Dim tn = ResolveTable(n.SchemaObject)
            Dim al = If(n.Alias IsNot Nothing, n.Alias.Value, tn.Original)
            Scopes.Last().Add(New ScopeEntry With {.AliasName = al, .Schema = tn.TypeSchema, .Table = tn.TypeTable})
            If n.Alias Is Nothing AndAlso tn.Name = tn.Original AndAlso tn.Schema = "main" Then Return Q(tn.Name)
            Return tn.Sql & " AS " & Q(al)
        ElseIf TypeOf r Is QualifiedJoin Then
            Dim j = DirectCast(r, QualifiedJoin)
            Dim a = TableRef(j.FirstTableReference)
            Dim b = TableRef(j.SecondTableReference)
            Dim kind As String
            Select Case j.QualifiedJoinType
                Case QualifiedJoinType.LeftOuter : kind = " LEFT JOIN "
                Case QualifiedJoinType.Inner : kind = " JOIN "
                ' Only inner and left outer joins are translated. RIGHT and FULL OUTER joins,
                ' which SQL Server supports, stop here. CROSS JOIN and APPLY arrive as another
                ' reference type and reach the error at the end of this method.
                Case Else : Throw Fail("Unsupported join")
            End Select
            Return a & kind & b & " ON " & Bool(j.SearchCondition)
        ElseIf TypeOf r Is JoinParenthesisTableReference Then
            Return "(" & TableRef(DirectCast(r, JoinParenthesisTableReference).Join) & ")"
        ElseIf TypeOf r Is QueryDerivedTable Then
            Dim d = DirectCast(r, QueryDerivedTable)
            Dim types As New List(Of TType), names As New List(Of String)
            Dim inner = Query(d.QueryExpression, types, names, False)
            Dim cols As New Dictionary(Of String, TType)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To names.Count - 1
                If names(i) <> "" AndAlso Not cols.ContainsKey(names(i)) Then cols(names(i)) = types(i)
            Next
            Scopes.Last().Add(New ScopeEntry With {.AliasName = d.Alias.Value, .Cols = cols})
            Return "(" & inner & ") AS " & Q(d.Alias.Value)
        End If
        Throw Fail("Unsupported table reference: " & r.GetType().Name)
    End Function

    Public Function FromList(refs As IList(Of TableReference)) As String
        Return String.Join(", ", refs.Select(Function(r) TableRef(r)))
    End Function

    ' Translates a query; fills the result column types and names.
    ' assignTargets: for SELECT @v = ..., receives the variable names in order.
    Public Function Query(q As QueryExpression, types As List(Of TType), names As List(Of String), top As Boolean, Optional assignTargets As List(Of String) = Nothing) As String
        Dim sql As String
        If TypeOf q Is QuerySpecification Then
            sql = Spec(DirectCast(q, QuerySpecification), types, names, top, assignTargets)
        ElseIf TypeOf q Is QueryParenthesisExpression Then
            Dim inner = DirectCast(q, QueryParenthesisExpression).QueryExpression
            sql = Query(inner, types, names, False, assignTargets)
            If TypeOf inner Is QuerySpecification AndAlso DirectCast(inner, QuerySpecification).TopRowFilter IsNot Nothing Then
                sql = "SELECT * FROM (" & sql & ")"
            End If
        ElseIf TypeOf q Is BinaryQueryExpression Then
            Dim b = DirectCast(q, BinaryQueryExpression)
            Dim t2 As New List(Of TType), n2 As New List(Of String)
            Dim a = Query(b.FirstQueryExpression, types, names, False, assignTargets)
            Dim c = Query(b.SecondQueryExpression, t2, n2, False)
            For i = 0 To Math.Min(types.Count, t2.Count) - 1
                If types(i) = TType.Unknown Then
                    types(i) = t2(i)
                ElseIf IsNumeric(types(i)) AndAlso IsNumeric(t2(i)) Then
                    types(i) = Wider(types(i), t2(i))
                End If
            Next
            Dim op As String
            Select Case b.BinaryQueryExpressionType
                Case BinaryQueryExpressionType.Union : op = If(b.All, " UNION ALL ", " UNION ")
                Case BinaryQueryExpressionType.Except : op = " EXCEPT "
                Case Else : op = " INTERSECT "
            End Select
            sql = a & op & c
            If b.OrderByClause IsNot Nothing Then
                ' SQLite resolves a compound ORDER BY with COLLATE against the member queries;
                ' sorting the compound as a subquery sorts on its output columns, as T-SQL does.
                sql = "SELECT * FROM (" & sql & ")"
                PushScope()
                Scopes.Last().Add(New ScopeEntry With {.AliasName = "", .Cols = New Dictionary(Of String, TType)(StringComparer.OrdinalIgnoreCase)})
                For i = 0 To names.Count - 1
                    If names(i) <> "" Then Scopes.Last()(0).Cols(names(i)) = types(i)
                Next
                sql &= OrderBy(b.OrderByClause, True)
                PopScope()
            End If
            If top AndAlso RowLimit > 0 Then sql &= " LIMIT " & RowLimit.ToString()
        Else
            Throw Fail("Unsupported query: " & q.GetType().Name)
        End If
        Return sql
    End Function

    Private Function OrderBy(o As OrderByClause, unionCols As Boolean) As String
        Dim items As New List(Of String)
        For Each el In o.OrderByElements
            Dim t As TType
            Dim x As String
            If unionCols AndAlso TypeOf el.Expression Is ColumnReferenceExpression Then
                x = Q(DirectCast(el.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value)
                t = LookupColumn(DirectCast(el.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers)
            Else
                x = Expr(el.Expression, t)
            End If
            If t = TType.Text Then x &= " COLLATE TSQL"
            If el.SortOrder = SortOrder.Descending Then x &= " DESC"
            items.Add(x)
        Next
        Return " ORDER BY " & String.Join(", ", items)
    End Function

    Private Function Spec(s As QuerySpecification, types As List(Of TType), names As List(Of String), top As Boolean, assignTargets As List(Of String)) As String
        PushScope()
        Try
            Dim from = ""
            If s.FromClause IsNot Nothing Then from = " FROM " & FromList(s.FromClause.TableReferences)
            Dim sb As New StringBuilder("SELECT ")
            If s.UniqueRowFilter = UniqueRowFilter.Distinct Then sb.Append("DISTINCT ")
            Dim cols As New List(Of String)
            For Each el In s.SelectElements
                If TypeOf el Is SelectStarExpression Then
                    Dim st = DirectCast(el, SelectStarExpression)
                    If st.Qualifier IsNot Nothing Then
                        cols.Add(Q(st.Qualifier.Identifiers.Last().Value) & ".*")
                    Else
                        cols.Add("*")
                    End If
                    types.Add(TType.Unknown) : names.Add("*")
                ElseIf TypeOf el Is SelectSetVariable Then
                    Dim sv = DirectCast(el, SelectSetVariable)
                    Dim t As TType
                    Dim x = Expr(sv.Expression, t)
                    If sv.AssignmentKind <> AssignmentKind.Equals Then
                        Dim vt As TType
                        Dim vx = VarRef(sv.Variable.Name, vt)
                        x = CompoundAssign(sv.AssignmentKind, vx, vt, x, t)
                    End If
                    cols.Add(x)
                    types.Add(t) : names.Add("")
                    If assignTargets IsNot Nothing Then assignTargets.Add(sv.Variable.Name)
                Else
                    Dim se = DirectCast(el, SelectScalarExpression)
                    Dim t As TType
                    Dim x = Expr(se.Expression, t)
                    If InsertTargets IsNot Nothing AndAlso Scopes.Count = 1 AndAlso cols.Count < InsertTargets.Count Then
                        Dim target = InsertTargets(cols.Count)
                        If target.Type = TType.DateTime AndAlso t <> TType.DateTime AndAlso x <> "NULL" Then x = "t_todate(" & x & ")"
                        If (target.Type = TType.Int OrElse target.Type = TType.BigInt) AndAlso (t = TType.Money OrElse t = TType.Float) Then x = "CAST(" & x & " AS INTEGER)"
                    End If
                    Dim nm As String = ""
                    If se.ColumnName IsNot Nothing Then
                        nm = se.ColumnName.Value
                    ElseIf TypeOf se.Expression Is ColumnReferenceExpression Then
                        Dim cr = DirectCast(se.Expression, ColumnReferenceExpression)
                        If cr.MultiPartIdentifier IsNot Nothing Then nm = cr.MultiPartIdentifier.Identifiers.Last().Value
                    End If
                    cols.Add(x & " AS " & Q(If(nm = "", "__c" & cols.Count.ToString(), nm)))
                    types.Add(t) : names.Add(nm)
                End If
            Next
            sb.Append(String.Join(", ", cols))
            sb.Append(from)
            If s.WhereClause IsNot Nothing Then sb.Append(" WHERE ").Append(Bool(s.WhereClause.SearchCondition))
            If s.GroupByClause IsNot Nothing Then
                Dim g As New List(Of String)
                For Each gs In s.GroupByClause.GroupingSpecifications
                    If TypeOf gs Is ExpressionGroupingSpecification Then
                        Dim t As TType
                        Dim x = Expr(DirectCast(gs, ExpressionGroupingSpecification).Expression, t)
                        If t = TType.Text Then x &= " COLLATE TSQL"
                        g.Add(x)
                    Else
                        ' Only plain expressions are grouped. ROLLUP, CUBE and GROUPING SETS,
                        ' which SQL Server supports, stop here.
                        Throw Fail("Unsupported GROUP BY")
                    End If
                Next
                sb.Append(" GROUP BY ").Append(String.Join(", ", g))
            End If
            ' HAVING is refused outright, though SQL Server supports it.
            If s.HavingClause IsNot Nothing Then Throw Fail("Unsupported HAVING")
            If s.OrderByClause IsNot Nothing Then
                ' ORDER BY may name the select list's aliases.
                Dim al As New ScopeEntry With {.AliasName = "", .Cols = New Dictionary(Of String, TType)(StringComparer.OrdinalIgnoreCase)}
                For i = 0 To names.Count - 1
                    If names(i) <> "" AndAlso names(i) <> "*" AndAlso Not al.Cols.ContainsKey(names(i)) Then al.Cols(names(i)) = types(i)
                Next
                Scopes.Last().Add(al)
                sb.Append(OrderBy(s.OrderByClause, False))
            End If
            If s.TopRowFilter IsNot Nothing Then
                ' Only the row count of TOP is used, and PERCENT and WITH TIES are ignored. TOP 10
                ' PERCENT thus returns ten rows rather than a tenth of them as in SQL Server.
                sb.Append(" LIMIT ").Append(Expr(s.TopRowFilter.Expression, Nothing))
            ElseIf top AndAlso RowLimit > 0 Then
                sb.Append(" LIMIT ").Append(RowLimit.ToString())
            End If
            Return sb.ToString()
        Finally
            PopScope()
        End Try
    End Function

    Public Function CompoundAssign(kind As AssignmentKind, vx As String, vt As TType, x As String, t As TType) As String
        Select Case kind
            Case AssignmentKind.AddEquals
                If vt = TType.Text Then Return "(" & vx & " || " & x & ")"
                Return "(" & vx & " + " & x & ")"
            Case AssignmentKind.SubtractEquals : Return "(" & vx & " - " & x & ")"
            Case AssignmentKind.MultiplyEquals : Return "(" & vx & " * " & x & ")"
            Case AssignmentKind.DivideEquals : Return "t_div(" & vx & "," & x & ")"
            Case Else : Return x
        End Select
    End Function

    ' Column values for an INSERT/UPDATE into a typed column.
    Public Function ValueFor(e As ScalarExpression, target As TableColumn) As String
        Dim t As TType
        Dim x = Expr(e, t)
        If target IsNot Nothing AndAlso target.Type = TType.DateTime AndAlso t <> TType.DateTime AndAlso x <> "NULL" AndAlso x <> "DEFAULT" Then
            Return "t_todate(" & x & ")"
        End If
        If target IsNot Nothing AndAlso (target.Type = TType.Int OrElse target.Type = TType.BigInt) AndAlso (t = TType.Money OrElse t = TType.Float) Then
            Return "CAST(" & x & " AS INTEGER)"
        End If
        If target IsNot Nothing AndAlso target.Type = TType.Text AndAlso t = TType.DateTime Then
            Return "t_convert('varchar'," & x & ",0," & CInt(TType.DateTime).ToString() & ")"
        End If
        Return x
    End Function

    ' Pushes the FROM of an UPDATE/DELETE so that its expressions see the tables.
    Public Function FromScope(refs As IList(Of TableReference)) As String
        PushScope()
        Return FromList(refs)
    End Function

    Public Sub AddScope(aliasName As String, tn As TableName)
        If Scopes.Count = 0 Then PushScope()
        Scopes.Last().Add(New ScopeEntry With {.AliasName = aliasName, .Schema = tn.TypeSchema, .Table = tn.TypeTable})
    End Sub

    Public Sub EndScope()
        If Scopes.Count > 0 Then PopScope()
    End Sub

    ' The table reference in a FROM clause that names the target table (by alias or by name), or Nothing.
    Public Shared Function FindTarget(refs As IList(Of TableReference), target As String) As NamedTableReference
        For Each r In refs
            Dim n = FindIn(r, target)
            If n IsNot Nothing Then Return n
        Next
        Return Nothing
    End Function

    Private Shared Function FindIn(r As TableReference, target As String) As NamedTableReference
        If TypeOf r Is NamedTableReference Then
            Dim n = DirectCast(r, NamedTableReference)
            If AliasOf(n).Equals(target, StringComparison.OrdinalIgnoreCase) Then Return n
            If n.SchemaObject.BaseIdentifier.Value.Equals(target, StringComparison.OrdinalIgnoreCase) Then Return n
        ElseIf TypeOf r Is JoinTableReference Then
            Dim j = DirectCast(r, JoinTableReference)
            Return If(FindIn(j.FirstTableReference, target), FindIn(j.SecondTableReference, target))
        ElseIf TypeOf r Is JoinParenthesisTableReference Then
            Return FindIn(DirectCast(r, JoinParenthesisTableReference).Join, target)
        End If
        Return Nothing
    End Function

    ' The name a table reference goes by in its query: its alias, else its table name.
    Public Shared Function AliasOf(n As NamedTableReference) As String
        Return If(n.Alias IsNot Nothing, n.Alias.Value, n.SchemaObject.BaseIdentifier.Value)
    End Function
End Class
