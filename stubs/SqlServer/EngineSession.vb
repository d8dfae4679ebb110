' SQL Server stand-in: one client connection. Runs T-SQL batches: control flow, variables,
' procedures, functions, triggers and cursors are interpreted here; data statements go to SQLite.
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Public Class EngineSession
    Friend ReadOnly Engine As SqlEngine
    Private ReadOnly Cn As SqliteConnection
    Private _spid As Integer
    Private _db As String
    Private Out As New List(Of BatchItem)
    Private ReadOnly Attached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Tables As New Dictionary(Of String, TableInfo)(StringComparer.OrdinalIgnoreCase)
    Private TablesVersion As Integer = -1
    Private SpCounter As Integer
    Private ReadOnly TriggerStack As New List(Of String)
    Private TriggerRolledBack As Boolean
    Private ReadOnly GlobalTemps As New List(Of String)

    Friend LastRowCount As Long
    Friend TranCount As Integer
    Private XactAbort As Boolean
    Friend FetchStatus As Integer = -1
    Friend LastIdentity As Long?
    Friend RowCountLimit As Integer

    Public ReadOnly Property Spid As Integer
        Get
            Return _spid
        End Get
    End Property

    Public ReadOnly Property Database As String
        Get
            Return _db
        End Get
    End Property

    Friend Sub New(engine As SqlEngine, database As String, file As String, spid As Integer)
        Me.Engine = engine
        _db = database.ToUpperInvariant()
        _spid = spid
        Cn = New SqliteConnection("Data Source=" & file & ";Pooling=False")
        Cn.Open()
        RegisterFunctions(Cn, AddressOf RunUdf, Function() DateToIso(Date.Now))
        Raw("PRAGMA busy_timeout = 10000")
        If spid <> 0 Then Raw("PRAGMA journal_mode = WAL")
        Raw("CREATE TABLE IF NOT EXISTS main.__tsql_objects (id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT COLLATE NOCASE, type TEXT, tbl TEXT COLLATE NOCASE, body TEXT)")
        Raw("ATTACH DATABASE " & Translator.Lit(Path.Combine(engine.DataFolder, "tempdb.db")) & " AS tempdb")
        Raw("CREATE TEMP VIEW sysobjects AS SELECT name AS name, rowid AS id, 'U' AS xtype, 'U' AS type, 1 AS uid FROM main.sqlite_master WHERE type = 'table' AND substr(name,1,7) <> 'sqlite_' AND name <> '__tsql_objects' " &
            "UNION ALL SELECT name, id + 1000000, type, type, 1 FROM main.__tsql_objects")
        Raw("CREATE TEMP VIEW syscolumns AS SELECT p.name AS name, m.rowid AS id, p.type AS xtype, p.cid + 1 AS colid FROM main.sqlite_master m JOIN pragma_table_info(m.name, 'main') p WHERE m.type = 'table'")
        Raw("CREATE TEMP VIEW sysindexes AS SELECT CASE WHEN instr(i.name,'$') > 0 THEN substr(i.name, instr(i.name,'$') + 1) ELSE i.name END AS name, m.rowid AS id FROM main.sqlite_master i JOIN main.sqlite_master m ON m.name = i.tbl_name AND m.type = 'table' WHERE i.type = 'index' AND substr(i.name,1,17) <> 'sqlite_autoindex_'")
        Raw("CREATE TEMP VIEW tempdb_sysobjects AS SELECT name AS name, rowid AS id, 'U' AS xtype, 'U' AS type FROM tempdb.sqlite_master WHERE type = 'table' UNION ALL SELECT name, rowid + 500000, 'U', 'U' FROM temp.sqlite_master WHERE type = 'table' AND substr(name,1,1) = '#'")
        engine.LoadObjects(_db, Cn)
    End Sub

    ' ---------- public API ----------

    Public Function ExecuteBatch(sql As String) As List(Of BatchItem)
        SyncLock Engine.ExecLock
            WaitForTransaction()
            Out = New List(Of BatchItem)
            Try
                RunText(sql, New Frame With {.Kind = FrameKind.Batch})
            Catch ex As BatchAbortException
                AddError(ex.Number, ex.Message, 16, Nothing)
            Catch ex As Exception
                AddError(50000, ex.Message, 16, Nothing)
            End Try
            Return Out
        End SyncLock
    End Function

    Public Function ExecuteSql(sql As String, paramDecls As String, params As List(Of RpcParameter)) As List(Of BatchItem)
        SyncLock Engine.ExecLock
            WaitForTransaction()
            Out = New List(Of BatchItem)
            Dim fr As New Frame With {.Kind = FrameKind.Batch}
            Dim outputs As New List(Of TVar)
            Try
                For Each d In SplitDecls(If(paramDecls, ""))
                    Dim m = System.Text.RegularExpressions.Regex.Match(d, "^\s*(@\w+)\s+(.+?)(\s+(OUTPUT|OUT))?\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If Not m.Success Then Continue For
                    Dim v = fr.DeclareVar(m.Groups(1).Value, m.Groups(2).Value.Trim().ToLowerInvariant())
                    Dim p = If(params, New List(Of RpcParameter)).FirstOrDefault(Function(x) x.Name.TrimStart("@"c).Equals(v.Name, StringComparison.OrdinalIgnoreCase))
                    ' A declared parameter with no matching entry in params stays NULL here. SQL
                    ' Server's sp_executesql instead raises error 8178 for a declared parameter
                    ' that is not supplied.
                    If p IsNot Nothing Then v.Value = ToStorage(p.Value, v.Type, v.Length)
                    If m.Groups(3).Success Then outputs.Add(v)
                Next
                RunText(sql, fr)
            Catch ex As BatchAbortException
                AddError(ex.Number, ex.Message, 16, Nothing)
            Catch ex As Exception
                AddError(50000, ex.Message, 16, Nothing)
            End Try
            For Each v In outputs
                Dim ct = ColumnTypeOf(v.Type)
                Out.Add(New ReturnValue With {.Name = "@" & v.Name, .Type = ct, .Value = ToClient(v.Value, ct)})
            Next
            Return Out
        End SyncLock
    End Function

    Public Sub Reset()
        SyncLock Engine.ExecLock
            EndTransaction()
            XactAbort = False
            Try
                Dim temps As New List(Of String)
                Using cmd = Cn.CreateCommand()
                    cmd.CommandText = "SELECT name FROM temp.sqlite_master WHERE type = 'table' AND substr(name,1,1) = '#'"
                    Using r = cmd.ExecuteReader()
                        While r.Read() : temps.Add(r.GetString(0)) : End While
                    End Using
                End Using
                For Each t In temps
                    Raw("DROP TABLE temp." & Translator.Q(t))
                Next
                If temps.Count > 0 Then Engine.InvalidateSchema()
            Catch
            End Try
            RowCountLimit = 0
            LastIdentity = Nothing
        End SyncLock
    End Sub

    Public Sub Close()
        SyncLock Engine.ExecLock
            EndTransaction()
            For Each t In GlobalTemps
                Try
                    Raw("DROP TABLE IF EXISTS tempdb." & Translator.Q(t))
                Catch
                End Try
            Next
            ' Global temporary tables this session created are dropped as soon as it closes. SQL
            ' Server keeps such a table until every other session using it has finished.
            If GlobalTemps.Count > 0 Then Engine.InvalidateSchema()
            Cn.Close()
            Cn.Dispose()
        End SyncLock
    End Sub

    ' Runs a database script: batches split on lines that hold only GO.
    Friend Sub RunScript(text As String)
        Dim batches As New List(Of String)
        Dim sb As New StringBuilder
        For Each line In text.Replace(vbCrLf, vbLf).Split(ChrW(10))
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                batches.Add(sb.ToString()) : sb.Clear()
            Else
                sb.Append(line).Append(vbLf)
            End If
        Next
        batches.Add(sb.ToString())
        Raw("BEGIN")
        For Each b In batches
            If b.Trim() = "" Then Continue For
            For Each item In ExecuteBatch(b)
                Dim er = TryCast(item, ErrorItem)
                If er IsNot Nothing AndAlso er.Severity > 10 Then
                    Console.Error.WriteLine("script " & _db & ": error " & er.Number & ": " & er.Message & " in: " & b.Trim().Split(ChrW(10))(0))
                End If
            Next
        Next
        Raw("COMMIT")
    End Sub

    ' ---------- SQLite helpers ----------

    Friend Sub Raw(sql As String)
        Using cmd = Cn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function MakeCmd(sql As String, params As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd = Cn.CreateCommand()
        cmd.CommandText = sql
        If params IsNot Nothing Then
            For Each kv In params
                cmd.Parameters.AddWithValue(kv.Key, If(kv.Value, DBNull.Value))
            Next
        End If
        Return cmd
    End Function

    Friend Function NonQuery(sql As String, params As Dictionary(Of String, Object)) As Integer
        Using cmd = MakeCmd(sql, params)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Friend Function Scalar(sql As String, Optional params As Dictionary(Of String, Object) = Nothing) As Object
        Using cmd = MakeCmd(sql, params)
            Dim v = cmd.ExecuteScalar()
            Return If(v, DBNull.Value)
        End Using
    End Function

    ' Runs a query: rows plus the declared type names of the result columns.
    Friend Function Rows(sql As String, params As Dictionary(Of String, Object), ByRef names As List(Of String), ByRef decls As List(Of String)) As List(Of Object())
        Dim result As New List(Of Object())
        names = New List(Of String)
        decls = New List(Of String)
        Using cmd = MakeCmd(sql, params)
            Using r = cmd.ExecuteReader()
                For i = 0 To r.FieldCount - 1
                    names.Add(r.GetName(i))
                    Dim d = ""
                    Try
                        d = r.GetDataTypeName(i)
                    Catch
                    End Try
                    decls.Add(d)
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    result.Add(row)
                End While
            End Using
        End Using
        Return result
    End Function

    Friend Function AttachDatabase(db As String) As String
        If db.Equals("tempdb", StringComparison.OrdinalIgnoreCase) Then Return "tempdb"
        If db.Equals(_db, StringComparison.OrdinalIgnoreCase) Then Return "main"
        If Not Attached.Contains(db) Then
            Dim p = Engine.EnsureDb(db)
            Raw("ATTACH DATABASE " & Translator.Lit(p) & " AS " & Translator.Q(db.ToUpperInvariant()))
            Attached.Add(db)
        End If
        Return db.ToUpperInvariant()
    End Function

    Friend Function GetTable(schema As String, name As String) As TableInfo
        If TablesVersion <> Engine.SchemaVersion Then
            Tables.Clear()
            TablesVersion = Engine.SchemaVersion
        End If
        Dim key = schema & "." & name
        Dim info As TableInfo = Nothing
        If Tables.TryGetValue(key, info) Then Return info
        Dim names As List(Of String) = Nothing, decls As List(Of String) = Nothing
        Dim rs = Rows("SELECT name, type, [notnull], pk FROM pragma_table_info(" & Translator.Lit(name) & ", " & Translator.Lit(schema) & ")", Nothing, names, decls)
        If rs.Count = 0 Then Return Nothing
        info = New TableInfo
        Dim auto = False
        If schema <> "temp" OrElse Not name.StartsWith("sys") Then
            Dim s = Scalar("SELECT sql FROM " & Translator.Q(schema) & ".sqlite_master WHERE type = 'table' AND name = " & Translator.Lit(name) & " COLLATE NOCASE")
            auto = TypeOf s Is String AndAlso CStr(s).ToUpperInvariant().Contains("AUTOINCREMENT")
        End If
        For Each r In rs
            Dim decl = CStr(r(1))
            Dim c As New TableColumn With {.Name = CStr(r(0)), .DeclType = decl, .Type = TypeOfName(decl), .Length = Translator.TypeLength(decl.ToLowerInvariant()), .NotNull = CLng(r(2)) <> 0}
            If auto AndAlso CLng(r(3)) = 1 AndAlso decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase) Then
                c.IsIdentity = True
                info.Identity = c
            End If
            info.Columns.Add(c)
            info.ByName(c.Name) = c
        Next
        Tables(key) = info
        Return info
    End Function

    Friend Function IdentCurrent(table As String) As Long?
        Try
            Dim v = Scalar("SELECT seq FROM main.sqlite_sequence WHERE name = " & Translator.Lit(table) & " COLLATE NOCASE")
            If IsNull(v) Then Return Nothing
            Return ToLong(v)
        Catch
            Return Nothing
        End Try
    End Function

    ' A transaction still open when the connection is reset or closed, or when a trigger or
    ' (under XACT_ABORT) an error ends it, is rolled back.
    Private Sub EndTransaction()
        Try
            If TranCount > 0 Then Raw("ROLLBACK")
        Catch
        End Try
        TranCount = 0
        ReleaseTransaction()
    End Sub

    Private Sub ReleaseTransaction()
        If Engine.TranOwner Is Me Then
            Engine.TranOwner = Nothing
            System.Threading.Monitor.PulseAll(Engine.ExecLock)
        End If
    End Sub

    ' Batches run one at a time. While another session holds a transaction open across batches,
    ' this one waits for it to end, as SQL Server's locks would make it wait, for at most the
    ' 10 seconds of the busy timeout; then it goes on.
    Private Sub WaitForTransaction()
        ' SQL Server's default lock timeout waits without limit. Here the wait gives up after 10
        ' seconds and the batch runs anyway.
        Dim vUntil = Date.UtcNow.AddSeconds(10)
        While Engine.TranOwner IsNot Nothing AndAlso Engine.TranOwner IsNot Me AndAlso Date.UtcNow < vUntil
            System.Threading.Monitor.Wait(Engine.ExecLock, vUntil - Date.UtcNow)
        End While
    End Sub

    ' ---------- errors ----------

    Private Sub AddError(number As Integer, message As String, severity As Integer, fr As Frame)
        Out.Add(New ErrorItem With {.Number = number, .Message = message, .Severity = severity, .Procedure = If(fr IsNot Nothing, fr.ProcName, "")})
    End Sub

    Private Shared Function MapSqlite(ex As SqliteException) As TsqlException
        Dim m = ex.Message
        Dim p = m.IndexOf("SQLite Error", StringComparison.Ordinal)
        Dim msg = m
        Dim q = m.IndexOf("'", StringComparison.Ordinal)
        If q >= 0 AndAlso m.StartsWith("SQLite Error") Then msg = m.Substring(q + 1).TrimEnd("."c).TrimEnd("'"c)
        Dim lm = msg.ToLowerInvariant()
        Dim after = Function(prefix As String) msg.Substring(lm.IndexOf(prefix) + prefix.Length).Trim()
        If lm.Contains("no such table:") Then
            Dim n = after("no such table:")
            If n.Contains(".") Then n = n.Substring(n.IndexOf("."c) + 1)
            Return New TsqlException(208, "Invalid object name '" & n & "'.")
        End If
        If lm.Contains("no such column:") Then Return New TsqlException(207, "Invalid column name '" & after("no such column:").Split("."c).Last() & "'.")
        ' Every SQLite uniqueness failure becomes 2627 and is worded as a PRIMARY KEY violation,
        ' with no constraint name or key value. SQL Server gives 2627 for PRIMARY KEY and UNIQUE
        ' constraints but 2601 for a unique index, and it names the constraint and the duplicate
        ' key.
        If lm.Contains("unique constraint failed") Then Return New TsqlException(2627, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object '" & after("unique constraint failed:").Split("."c)(0) & "'. The statement has been terminated.", 14)
        If lm.Contains("not null constraint failed") Then
            Dim tc = after("not null constraint failed:").Split("."c)
            Return New TsqlException(515, "Cannot insert the value NULL into column '" & tc.Last() & "', table '" & tc(0) & "'; column does not allow nulls. INSERT fails.")
        End If
        If lm.StartsWith("index ") AndAlso lm.Contains("already exists") Then
            Dim ix = msg.Split(" "c)(1)
            Return New TsqlException(1913, "The operation failed because an index or statistics with name '" & ix.Substring(ix.IndexOf("$"c) + 1) & "' already exists on table '" & ix.Split("$"c)(0) & "'.")
        End If
        If lm.Contains("no such index") Then Return New TsqlException(3701, "Cannot drop the index '" & after("no such index:").Replace("main.", "").Replace("$", ".") & "', because it does not exist or you do not have permission.", 11)
        If lm.Contains("already exists") Then
            Return New TsqlException(2714, "There is already an object named '" & msg.Split(" "c).Skip(1).FirstOrDefault() & "' in the database.")
        End If
        If lm.Contains("duplicate column name") Then Return New TsqlException(2705, "Column names in each table must be unique. Column name '" & after("duplicate column name:") & "' is specified more than once.")
        If lm.Contains("conversion failed") Then Return New TsqlException(If(lm.Contains("date"), 241, 245), msg)
        If lm.Contains("divide by zero") Then Return New TsqlException(8134, msg)
        If lm.Contains("must declare") Then Return New TsqlException(137, msg, 15)
        If lm.Contains("syntax error") Then Return New TsqlException(102, "Incorrect syntax: " & msg, 15)
        Return New TsqlException(50000, msg)
    End Function

    ' ---------- running text ----------

    Private Sub RunText(sql As String, fr As Frame)
        Dim parser As New TSql160Parser(True)
        Dim errs As IList(Of ParseError) = Nothing
        Dim frag = parser.Parse(New StringReader(sql), errs)
        If errs IsNot Nothing AndAlso errs.Count > 0 Then
            Dim e = errs(0)
            Dim near = NearToken(sql, e.Offset)
            AddError(102, If(near <> "", "Incorrect syntax near '" & near & "'.", "Incorrect syntax: " & e.Message), 15, fr)
            Return
        End If
        Dim script = DirectCast(frag, TSqlScript)
        For Each b In script.Batches
            Dim f = ExecList(b.Statements, fr)
            If f = Flow.Return Then Exit For
        Next
    End Sub

    Private Shared Function NearToken(sql As String, offset As Integer) As String
        If offset < 0 OrElse offset >= sql.Length Then Return ""
        Dim e = offset
        While e < sql.Length AndAlso Not Char.IsWhiteSpace(sql(e)) AndAlso (e = offset OrElse Char.IsLetterOrDigit(sql(e)) OrElse sql(e) = "_"c)
            e += 1
        End While
        Return sql.Substring(offset, e - offset)
    End Function

    Private Function ExecList(list As IList(Of TSqlStatement), fr As Frame) As Flow
        Dim i = 0
        While i < list.Count
            Dim f = ExecStmt(list(i), fr)
            If f = Flow.Goto Then
                Dim idx = -1
                For j = 0 To list.Count - 1
                    Dim l = TryCast(list(j), LabelStatement)
                    If l IsNot Nothing AndAlso l.Value.TrimEnd(":"c).Equals(fr.GotoTarget, StringComparison.OrdinalIgnoreCase) Then idx = j
                Next
                If idx < 0 Then Return f
                i = idx + 1
                Continue While
            End If
            If f <> Flow.Normal Then Return f
            i += 1
        End While
        Return Flow.Normal
    End Function

    Private Function ExecStmt(st As TSqlStatement, fr As Frame) As Flow
        Try
            Dim f = ExecInner(st, fr)
            Return f
        Catch ex As BatchAbortException
            Throw
        Catch ex As TriggerRollbackException
            Throw
        Catch ex As TsqlException
            If fr.Kind = FrameKind.Func Then Throw
            ' XACT_ABORT is honoured only inside an open transaction. With no transaction the
            ' error is reported and the batch goes on, whereas SQL Server with XACT_ABORT ON ends
            ' the batch on a run-time error either way.
            If XactAbort AndAlso TranCount > 0 Then EndTransaction() : Throw New BatchAbortException(ex.Number, ex.Message)
            AddError(ex.Number, ex.Message, ex.Severity, fr)
        Catch ex As SqliteException
            If fr.Kind = FrameKind.Func Then Throw
            Dim t = MapSqlite(ex)
            If XactAbort AndAlso TranCount > 0 Then EndTransaction() : Throw New BatchAbortException(t.Number, t.Message)
            AddError(t.Number, t.Message, t.Severity, fr)
        Catch ex As Exception
            If fr.Kind = FrameKind.Func Then Throw
            AddError(50000, ex.Message, 16, fr)
        End Try
        Return Flow.Normal
    End Function

    Private Function ExecInner(st As TSqlStatement, fr As Frame) As Flow
        Select Case True
            Case TypeOf st Is SelectStatement : ExecSelect(DirectCast(st, SelectStatement), fr)
            Case TypeOf st Is InsertStatement : ExecInsert(DirectCast(st, InsertStatement), fr)
            Case TypeOf st Is UpdateStatement : ExecUpdate(DirectCast(st, UpdateStatement), fr)
            Case TypeOf st Is DeleteStatement : ExecDelete(DirectCast(st, DeleteStatement), fr)
            Case TypeOf st Is DeclareVariableStatement
                For Each d In DirectCast(st, DeclareVariableStatement).Declarations
                    Dim v = fr.DeclareVar(d.VariableName.Value, Translator.TypeName(d.DataType))
                    If d.Value IsNot Nothing Then Assign(v, d.Value, fr)
                Next
            Case TypeOf st Is SetVariableStatement
                Dim s = DirectCast(st, SetVariableStatement)
                Dim v = fr.GetVar(s.Variable.Name)
                If v Is Nothing Then Throw New TsqlException(137, "Must declare the scalar variable """ & s.Variable.Name & """.", 15)
                If s.AssignmentKind = AssignmentKind.Equals Then
                    Assign(v, s.Expression, fr)
                Else
                    Dim tr As New Translator(Me, fr)
                    Dim t As TType, vt As TType
                    Dim x = tr.Expr(s.Expression, t)
                    Dim vx = tr.Expr(s.Variable, vt)
                    Dim val = Scalar("SELECT " & tr.CompoundAssign(s.AssignmentKind, vx, vt, x, t), tr.Params)
                    v.Value = ToStorage(val, v.Type, v.Length, t)
                End If
            Case TypeOf st Is IfStatement
                Dim s = DirectCast(st, IfStatement)
                If EvalBool(s.Predicate, fr) Then
                    Return ExecStmt(s.ThenStatement, fr)
                ElseIf s.ElseStatement IsNot Nothing Then
                    Return ExecStmt(s.ElseStatement, fr)
                End If
            Case TypeOf st Is BeginEndBlockStatement
                Return ExecList(DirectCast(st, BeginEndBlockStatement).StatementList.Statements, fr)
            Case TypeOf st Is WhileStatement
                Dim s = DirectCast(st, WhileStatement)
                While EvalBool(s.Predicate, fr)
                    Dim f = ExecStmt(s.Statement, fr)
                    If f = Flow.Break Then Exit While
                    If f = Flow.Return OrElse f = Flow.Goto Then Return f
                End While
            Case TypeOf st Is BreakStatement : Return Flow.Break
            Case TypeOf st Is ContinueStatement : Return Flow.Continue
            Case TypeOf st Is GoToStatement
                fr.GotoTarget = DirectCast(st, GoToStatement).LabelName.Value
                Return Flow.Goto
            Case TypeOf st Is LabelStatement
            Case TypeOf st Is ReturnStatement
                Dim s = DirectCast(st, ReturnStatement)
                If s.Expression IsNot Nothing Then
                    Dim t As TType
                    fr.ReturnValue = Eval(s.Expression, fr, t)
                End If
                Return Flow.Return
            Case TypeOf st Is RaiseErrorStatement : ExecRaiseError(DirectCast(st, RaiseErrorStatement), fr) : Return Flow.Normal
            ' These statements do nothing here. PRINT sends no message and USE does not change the
            ' database. SET IDENTITY_INSERT is neither required nor checked, so explicit identity
            ' values are accepted where SQL Server rejects them while it is OFF. ALTER COLUMN
            ' leaves the column unchanged.
            Case TypeOf st Is PrintStatement, TypeOf st Is UseStatement,
                 TypeOf st Is SetIdentityInsertStatement, TypeOf st Is SetCommandStatement,
                 TypeOf st Is AlterTableAlterColumnStatement
            Case TypeOf st Is SetRowCountStatement
                Dim t As TType
                RowCountLimit = CInt(ToLong(Eval(DirectCast(st, SetRowCountStatement).NumberRows, fr, t)))
            Case TypeOf st Is SetOnOffStatement
            Case TypeOf st Is PredicateSetStatement
                Dim s = DirectCast(st, PredicateSetStatement)
                ' Of the predicate SET options only XACT_ABORT is kept. SET NOCOUNT ON still
                ' leaves row counts in the output, where SQL Server stops sending them.
                If (s.Options And SetOptions.XactAbort) = SetOptions.XactAbort Then XactAbort = s.IsOn
            Case TypeOf st Is BeginTransactionStatement
                If TranCount = 0 Then
                    Raw("BEGIN IMMEDIATE")
                    Engine.TranOwner = Me
                End If
                TranCount += 1
            Case TypeOf st Is CommitTransactionStatement
                If TranCount = 0 Then Throw New TsqlException(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                TranCount -= 1
                If TranCount = 0 Then
                    Raw("COMMIT")
                    ReleaseTransaction()
                End If
            Case TypeOf st Is RollbackTransactionStatement
                If TriggerStack.Count > 0 Then
                    ' The trigger goes on to its end; then the statement is undone and the batch stops.
                    TriggerRolledBack = True
                    Return Flow.Normal
                End If
                ' A savepoint name on ROLLBACK TRANSACTION is ignored, so the whole transaction is
                ' rolled back. SQL Server rolls back only to that savepoint and keeps the
                ' transaction open.
                If TranCount = 0 Then Throw New TsqlException(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                EndTransaction()
            Case TypeOf st Is ExecuteStatement : ExecExecute(DirectCast(st, ExecuteStatement), fr)
            Case TypeOf st Is DeclareCursorStatement
                Dim s = DirectCast(st, DeclareCursorStatement)
                ' Declaring a cursor whose name already exists in this frame replaces the old one
                ' silently. SQL Server raises error 16915.
                fr.Cursors(s.Name.Value) = New CursorState With {.Query = s.CursorDefinition.Select}
            Case TypeOf st Is OpenCursorStatement
                Dim c = GetCursor(DirectCast(st, OpenCursorStatement).Cursor, fr)
                Dim tr As New Translator(Me, fr)
                Dim types As New List(Of TType), names As New List(Of String)
                Dim sql = tr.Query(c.Query.QueryExpression, types, names, False)
                Dim n As List(Of String) = Nothing, d As List(Of String) = Nothing
                c.Rows = Rows(sql, tr.Params, n, d)
                c.Pos = 0
                LastRowCount = c.Rows.Count
            Case TypeOf st Is FetchCursorStatement
                Dim s = DirectCast(st, FetchCursorStatement)
                Dim c = GetCursor(s.Cursor, fr)
                If c.Rows Is Nothing Then Throw New TsqlException(16917, "Cursor is not open.")
                ' The fetch direction (PRIOR, FIRST, ABSOLUTE, ...) is ignored, and every FETCH
                ' takes the next row. A FETCH without INTO returns no result set. A mismatch
                ' between the INTO variables and the columns goes unchecked, where SQL Server
                ' raises error 16924.
                If c.Pos < c.Rows.Count Then
                    Dim row = c.Rows(c.Pos)
                    c.Pos += 1
                    For i = 0 To s.IntoVariables.Count - 1
                        Dim v = fr.GetVar(s.IntoVariables(i).Name)
                        If v Is Nothing Then Throw New TsqlException(137, "Must declare the scalar variable """ & s.IntoVariables(i).Name & """.", 15)
                        If i < row.Length Then v.Value = ToStorage(row(i), v.Type, v.Length)
                    Next
                    FetchStatus = 0
                Else
                    FetchStatus = -1
                End If
            Case TypeOf st Is CloseCursorStatement
                ' Closing a cursor that is not open does nothing here. SQL Server raises error
                ' 16917.
                GetCursor(DirectCast(st, CloseCursorStatement).Cursor, fr).Rows = Nothing
            Case TypeOf st Is DeallocateCursorStatement
                Dim c = DirectCast(st, DeallocateCursorStatement).Cursor
                ' Deallocating an unknown cursor is silent here. SQL Server raises error 16916.
                fr.Cursors.Remove(c.Name.Value)
            Case TypeOf st Is CreateTableStatement : ExecCreateTable(DirectCast(st, CreateTableStatement), fr)
            Case TypeOf st Is AlterTableAddTableElementStatement : ExecAlterAdd(DirectCast(st, AlterTableAddTableElementStatement), fr)
            Case TypeOf st Is AlterTableDropTableElementStatement
                Dim s = DirectCast(st, AlterTableDropTableElementStatement)
                Dim tn = New Translator(Me, fr).ResolveTable(s.SchemaObjectName)
                For Each el In s.AlterTableDropTableElements
                    If el.TableElementType = TableElementType.Column Then
                        Raw("ALTER TABLE " & tn.Sql & " DROP COLUMN " & Translator.Q(el.Name.Value))
                    Else
                        Raw("DROP INDEX IF EXISTS " & Translator.Q(tn.Schema) & "." & Translator.Q(tn.Name & "$" & el.Name.Value))
                    End If
                Next
                Engine.InvalidateSchema()
            Case TypeOf st Is CreateIndexStatement
                Dim s = DirectCast(st, CreateIndexStatement)
                Dim tn = New Translator(Me, fr).ResolveTable(s.OnName)
                Dim cols = String.Join(", ", s.Columns.Select(Function(c) Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value) & If(c.SortOrder = SortOrder.Descending, " DESC", "")))
                Raw("CREATE " & If(s.Unique, "UNIQUE ", "") & "INDEX " & Translator.Q(tn.Schema) & "." & Translator.Q(tn.Name & "$" & s.Name.Value) & " ON " & Translator.Q(tn.Name) & " (" & cols & ")")
                Engine.InvalidateSchema()
            Case TypeOf st Is DropIndexStatement
                For Each c In DirectCast(st, DropIndexStatement).DropIndexClauses
                    Dim dc = TryCast(c, DropIndexClause)
                    If dc IsNot Nothing Then
                        Dim tn = New Translator(Me, fr).ResolveTable(dc.Object)
                        Raw("DROP INDEX " & Translator.Q(tn.Schema) & "." & Translator.Q(tn.Name & "$" & dc.Index.Value))
                    Else
                        Dim so = DirectCast(c, BackwardsCompatibleDropIndexClause).Index
                        Dim tn = New Translator(Me, fr).ResolveTable("", so.BaseIdentifier.Value)
                        Raw("DROP INDEX " & Translator.Q(tn.Schema) & "." & Translator.Q(tn.Name & "$" & so.ChildIdentifier.Value))
                    End If
                Next
                Engine.InvalidateSchema()
            Case TypeOf st Is DropTableStatement
                For Each so In DirectCast(st, DropTableStatement).Objects
                    Dim tn = New Translator(Me, fr).ResolveTable(so)
                    ' IF EXISTS is not consulted, so DROP TABLE IF EXISTS on a missing table still
                    ' raises 3701. SQL Server skips the table without an error.
                    If GetTable(tn.Schema, tn.Name) Is Nothing Then Throw New TsqlException(3701, "Cannot drop the table '" & so.BaseIdentifier.Value & "', because it does not exist or you do not have permission.")
                    Raw("DROP TABLE " & tn.Sql)
                    If tn.Schema = "main" Then
                        For Each t In Engine.TriggersFor(_db, tn.Name)
                            DropObject(t.Name, "TR", False)
                        Next
                    End If
                    Engine.InvalidateSchema()
                Next
            Case TypeOf st Is CreateProcedureStatement : StoreObject(DirectCast(st, ProcedureStatementBody), "P", DirectCast(st, ProcedureStatementBody).ProcedureReference.Name.BaseIdentifier.Value, Nothing)
            Case TypeOf st Is CreateFunctionStatement : StoreObject(DirectCast(st, FunctionStatementBody), "FN", DirectCast(st, FunctionStatementBody).Name.BaseIdentifier.Value, Nothing)
            Case TypeOf st Is CreateTriggerStatement
                Dim s = DirectCast(st, TriggerStatementBody)
                StoreObject(s, "TR", s.Name.BaseIdentifier.Value, s.TriggerObject.Name.BaseIdentifier.Value)
            Case TypeOf st Is DropProcedureStatement
                ' The same applies to DROP PROCEDURE, FUNCTION and TRIGGER: with IF EXISTS, a
                ' missing object still raises 3701 here, unlike SQL Server.
                For Each so In DirectCast(st, DropProcedureStatement).Objects : DropObject(so.BaseIdentifier.Value, "P", True) : Next
            Case TypeOf st Is DropFunctionStatement
                For Each so In DirectCast(st, DropFunctionStatement).Objects : DropObject(so.BaseIdentifier.Value, "FN", True) : Next
            Case TypeOf st Is DropTriggerStatement
                For Each so In DirectCast(st, DropTriggerStatement).Objects : DropObject(so.BaseIdentifier.Value, "TR", True) : Next
            Case Else
                ' Other SET options (TEXTSIZE, DATEFIRST, ...) change nothing here.
                If st.GetType().Name.StartsWith("Set") Then Return Flow.Normal
                ' Statements not handled above end with error 50000 here, although SQL Server runs
                ' them. Examples include TRY...CATCH, MERGE, ALTER PROCEDURE and SAVE TRANSACTION.
                Throw New TsqlException(50000, "Statement not supported by the stand-in: " & st.GetType().Name)
        End Select
        Return Flow.Normal
    End Function

    Private Function GetCursor(id As CursorId, fr As Frame) As CursorState
        Dim c As CursorState = Nothing
        If fr.Cursors.TryGetValue(id.Name.Value, c) Then Return c
        Throw New TsqlException(16916, "A cursor with the name '" & id.Name.Value & "' does not exist.")
    End Function

    ' ---------- expressions ----------

    Private Function Eval(e As ScalarExpression, fr As Frame, ByRef t As TType) As Object
        If TypeOf e Is IntegerLiteral Then t = TType.Int : Return ToLong(DirectCast(e, IntegerLiteral).Value)
        If TypeOf e Is StringLiteral Then t = TType.Text : Return DirectCast(e, StringLiteral).Value
        If TypeOf e Is NullLiteral Then t = TType.Unknown : Return DBNull.Value
        If TypeOf e Is VariableReference Then
            Dim v = fr.GetVar(DirectCast(e, VariableReference).Name)
            If v IsNot Nothing Then t = v.Type : Return v.Value
        End If
        Dim tr As New Translator(Me, fr)
        Dim sql = "SELECT " & tr.Expr(e, t)
        Return Scalar(sql, tr.Params)
    End Function

    Private Function EvalBool(b As BooleanExpression, fr As Frame) As Boolean
        Dim tr As New Translator(Me, fr)
        Dim sql = "SELECT CASE WHEN " & tr.Bool(b) & " THEN 1 ELSE 0 END"
        Return ToLong(Scalar(sql, tr.Params)) = 1
    End Function

    Private Sub Assign(v As TVar, e As ScalarExpression, fr As Frame)
        Dim t As TType
        Dim val = Eval(e, fr, t)
        v.Value = ToStorage(val, v.Type, v.Length, t)
    End Sub

    Private Sub ExecRaiseError(s As RaiseErrorStatement, fr As Frame)
        Dim t As TType
        Dim first = Eval(s.FirstParameter, fr, t)
        Dim sev = CInt(ToLong(Eval(s.SecondParameter, fr, t)))
        Dim state = CInt(ToLong(Eval(s.ThirdParameter, fr, t)))
        Dim msg As String
        Dim number = 50000
        ' A numeric first argument is not looked up in sys.messages. The text becomes "Error"
        ' followed by the number, where SQL Server uses the stored message.
        If TypeOf first Is Long Then
            number = CInt(first)
            msg = "Error " & number
        Else
            msg = If(IsNull(first), "", CStr(first))
            Dim args = s.OptionalParameters.Select(Function(p) Eval(p, fr, t)).ToList()
            Dim sb As New StringBuilder
            Dim k = 0, i = 0
            While i < msg.Length
                If msg(i) = "%"c AndAlso i + 1 < msg.Length Then
                    Dim j = i + 1
                    ' Flags, width and precision are skipped over and not applied, so %5d gives
                    ' the bare value. SQL Server pads and formats the value by them.
                    While j < msg.Length AndAlso "-+ #0123456789.lh".Contains(msg(j))
                        j += 1
                    End While
                    If j < msg.Length AndAlso "sdiuxXo".Contains(msg(j)) Then
                        sb.Append(If(k < args.Count, If(IsNull(args(k)), "(null)", ToStorage(args(k), TType.Text).ToString()), ""))
                        k += 1
                        i = j + 1
                        Continue While
                    End If
                    If msg(j) = "%"c Then sb.Append("%"c) : i = j + 1 : Continue While
                End If
                sb.Append(msg(i))
                i += 1
            End While
            msg = sb.ToString()
        End If
        Out.Add(New ErrorItem With {.Number = number, .Severity = sev, .State = Math.Max(state, 0), .Message = msg, .Procedure = fr.ProcName})
    End Sub

    ' ---------- SELECT ----------

    Private Sub ExecSelect(s As SelectStatement, fr As Frame)
        Dim tr As New Translator(Me, fr)
        ' SET ROWCOUNT limits only SELECT here. SQL Server also applies it to INSERT, UPDATE and
        ' DELETE.
        tr.RowLimit = RowCountLimit
        Dim types As New List(Of TType), names As New List(Of String), targets As New List(Of String)
        Dim sql = tr.Query(s.QueryExpression, types, names, True, targets)
        If s.Into IsNot Nothing Then
            SelectInto(s.Into, sql, tr.Params, types, names, fr)
            Return
        End If
        Dim n As List(Of String) = Nothing, d As List(Of String) = Nothing
        Dim rs = Rows(sql, tr.Params, n, d)
        LastRowCount = rs.Count
        If targets.Count > 0 Then
            If rs.Count > 0 Then
                Dim row = rs(rs.Count - 1)
                For i = 0 To targets.Count - 1
                    Dim v = fr.GetVar(targets(i))
                    If v Is Nothing Then Throw New TsqlException(137, "Must declare the scalar variable """ & targets(i) & """.", 15)
                    v.Value = ToStorage(row(i), v.Type, v.Length, types(i))
                Next
            End If
            Return
        End If
        If fr.Kind = FrameKind.Func Then Return
        Dim star = names.Contains("*")
        Dim result As New ResultSet
        For i = 0 To n.Count - 1
            Dim inferred = If(Not star AndAlso i < types.Count, types(i), TType.Unknown)
            Dim name = If(Not star AndAlso i < names.Count, names(i), n(i))
            result.Columns.Add(New ResultColumn With {.Name = name, .Type = ResultType(inferred, d(i), rs, i)})
        Next
        For Each row In rs
            Dim o(row.Length - 1) As Object
            For i = 0 To row.Length - 1
                o(i) = ToClient(row(i), result.Columns(i).Type)
            Next
            result.Rows.Add(o)
        Next
        Out.Add(result)
    End Sub

    Private Shared Function ResultType(inferred As TType, decl As String, rs As List(Of Object()), i As Integer) As ColumnType
        Dim t = inferred
        If t = TType.Unknown Then t = TypeOfName(decl)
        If t = TType.Unknown Then
            For Each r In rs
                If TypeOf r(i) Is Long Then t = TType.Int : Exit For
                If TypeOf r(i) Is Double Then t = TType.Float : Exit For
                If TypeOf r(i) Is String Then t = TType.Text : Exit For
            Next
        End If
        If t = TType.Unknown Then t = TType.Text
        If t = TType.Int Then
            For Each r In rs
                If TypeOf r(i) Is Double Then t = TType.Float : Exit For
                If TypeOf r(i) Is Long AndAlso (CLng(r(i)) > Integer.MaxValue OrElse CLng(r(i)) < Integer.MinValue) Then t = TType.BigInt
            Next
        End If
        Return ColumnTypeOf(t)
    End Function

    Private Shared Function SqlTypeFor(t As TType, decl As String) As String
        Dim dt = TypeOfName(decl)
        If dt <> TType.Unknown AndAlso (dt = t OrElse t = TType.Unknown) Then
            If decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase) Then Return "INT"
            If dt = TType.Text AndAlso Not decl.Contains("(") Then Return "VARCHAR(8000)"
            Return decl
        End If
        Select Case t
            Case TType.Int : Return "INT"
            Case TType.BigInt : Return "BIGINT"
            Case TType.Bit : Return "BIT"
            Case TType.Money : Return "MONEY"
            Case TType.Float : Return "FLOAT"
            Case TType.DateTime : Return "DATETIME"
            Case TType.Text : Return "VARCHAR(8000)"
            Case Else : Return ""
        End Select
    End Function

    Private Sub SelectInto(into As SchemaObjectName, sql As String, params As Dictionary(Of String, Object), types As List(Of TType), names As List(Of String), fr As Frame)
        Dim tn = New Translator(Me, fr).ResolveTable(into)
        If GetTable(tn.Schema, tn.Name) IsNot Nothing Then Throw New TsqlException(2714, "There is already an object named '" & tn.Original & "' in the database.")
        Dim n As List(Of String) = Nothing, d As List(Of String) = Nothing
        Rows("SELECT * FROM (" & sql & ") LIMIT 0", params, n, d)
        Dim star = names.Contains("*")
        Dim cols As New List(Of String)
        For i = 0 To n.Count - 1
            Dim t = If(Not star AndAlso i < types.Count, types(i), TType.Unknown)
            Dim ty = SqlTypeFor(t, d(i))
            cols.Add(Translator.Q(n(i)) & " " & ty & If(TypeOfName(ty) = TType.Text, " COLLATE TSQL", ""))
        Next
        Raw("CREATE TABLE " & tn.Sql & " (" & String.Join(", ", cols) & ")")
        If tn.Schema = "tempdb" Then GlobalTemps.Add(tn.Name)
        Engine.InvalidateSchema()
        LastRowCount = NonQuery("INSERT INTO " & tn.Sql & " " & sql, params)
        AddCount(LastRowCount, fr)
    End Sub

    Private Sub AddCount(n As Long, fr As Frame)
        If fr.Kind = FrameKind.Func OrElse fr.Kind = FrameKind.Trigger OrElse TriggerStack.Count > 0 Then Return
        Out.Add(New RowCount With {.Count = CInt(n)})
    End Sub

    ' ---------- INSERT / UPDATE / DELETE ----------

    Private Function TargetTable(t As TableReference, tr As Translator) As TableName
        Dim n = TryCast(t, NamedTableReference)
        If n Is Nothing Then Throw New TsqlException(50000, "Unsupported DML target")
        Return tr.ResolveTable(n.SchemaObject)
    End Function

    Private Function RequireTable(tn As TableName) As TableInfo
        Dim info = GetTable(tn.Schema, tn.Name)
        If info Is Nothing Then Throw New TsqlException(208, "Invalid object name '" & tn.Original & "'.")
        Return info
    End Function

    ''' <summary>
    ''' TOP and OUTPUT clauses are not read, here or in UPDATE and DELETE below. Every matching row
    ''' is written and no rows are returned, whereas SQL Server honours both clauses.
    ''' </summary>
    Private Sub ExecInsert(s As InsertStatement, fr As Frame)
        Dim spec = s.InsertSpecification
        Dim tr As New Translator(Me, fr)
        Dim tn = TargetTable(spec.Target, tr)
        Dim info = RequireTable(tn)
        Dim cols As List(Of TableColumn)
        If spec.Columns.Count > 0 Then
            cols = New List(Of TableColumn)
            For Each c In spec.Columns
                Dim nm = c.MultiPartIdentifier.Identifiers.Last().Value
                Dim col As TableColumn = Nothing
                If Not info.ByName.TryGetValue(nm, col) Then Throw New TsqlException(207, "Invalid column name '" & nm & "'.")
                cols.Add(col)
            Next
        Else
            cols = info.Columns.Where(Function(c) Not c.IsIdentity).ToList()
        End If
        Dim colSql = "(" & String.Join(", ", cols.Select(Function(c) Translator.Q(c.Name))) & ")"
        Dim src As String
        If TypeOf spec.InsertSource Is ValuesInsertSource Then
            Dim vs = DirectCast(spec.InsertSource, ValuesInsertSource)
            Dim rowsSql As New List(Of String)
            For Each rv In vs.RowValues
                ' A count mismatch in either direction raises 110 with the "fewer columns" text.
                ' SQL Server uses error 109 when the column list is longer than the values.
                If rv.ColumnValues.Count <> cols.Count Then Throw New TsqlException(110, "There are fewer columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement.", 15)
                Dim vals As New List(Of String)
                For i = 0 To cols.Count - 1
                    vals.Add(tr.ValueFor(rv.ColumnValues(i), cols(i)))
                Next
                rowsSql.Add("(" & String.Join(", ", vals) & ")")
            Next
            src = "VALUES " & String.Join(", ", rowsSql)
        ElseIf TypeOf spec.InsertSource Is SelectInsertSource Then
            Dim types As New List(Of TType), names As New List(Of String)
            tr.InsertTargets = cols
            src = tr.Query(DirectCast(spec.InsertSource, SelectInsertSource).Select, types, names, False)
            tr.InsertTargets = Nothing
        Else
            Throw New TsqlException(50000, "INSERT ... EXEC is not supported by the stand-in")
        End If
        Dim sql = "INSERT INTO " & tn.Sql & " " & colSql & " " & src
        RunDml(tn, "INSERT", sql, tr.Params, Nothing, info, fr)
    End Sub

    Private Sub ExecUpdate(s As UpdateStatement, fr As Frame)
        Dim spec = s.UpdateSpecification
        Dim tr As New Translator(Me, fr)
        Dim targetRef = DirectCast(spec.Target, NamedTableReference)
        Dim refs = If(spec.FromClause IsNot Nothing, spec.FromClause.TableReferences, Nothing)
        Dim al As String = Nothing
        Dim tn = DmlTarget(targetRef, refs, tr, al)
        Dim info = RequireTable(tn)
        Dim setCols As New List(Of String), setVals As New List(Of String)
        Dim fromSql = DmlScope(targetRef, refs, tn, tr, al)
        For Each sc In spec.SetClauses
            Dim a = TryCast(sc, AssignmentSetClause)
            If a Is Nothing Then Throw New TsqlException(50000, "Unsupported SET clause")
            If a.Column Is Nothing Then Throw New TsqlException(50000, "SET @variable in UPDATE is not supported by the stand-in")
            Dim nm = a.Column.MultiPartIdentifier.Identifiers.Last().Value
            Dim col As TableColumn = Nothing
            If Not info.ByName.TryGetValue(nm, col) Then Throw New TsqlException(207, "Invalid column name '" & nm & "'.")
            Dim v = tr.ValueFor(a.NewValue, col)
            If a.AssignmentKind <> AssignmentKind.Equals Then
                v = tr.CompoundAssign(a.AssignmentKind, Translator.Q(al) & "." & Translator.Q(nm), col.Type, v, TType.Unknown)
            End If
            setCols.Add(Translator.Q(col.Name))
            setVals.Add(v)
        Next
        Dim where = If(spec.WhereClause IsNot Nothing AndAlso spec.WhereClause.SearchCondition IsNot Nothing, " WHERE " & tr.Bool(spec.WhereClause.SearchCondition), "")
        tr.EndScope()
        Dim sql As String, rowidSql As String
        If fromSql Is Nothing Then
            Dim sets = String.Join(", ", Enumerable.Range(0, setCols.Count).Select(Function(i) setCols(i) & " = " & setVals(i)))
            sql = "UPDATE " & tn.Sql & " AS " & Translator.Q(al) & " SET " & sets & where
            rowidSql = "SELECT " & Translator.Q(al) & ".rowid FROM " & tn.Sql & " AS " & Translator.Q(al) & where
        Else
            Dim inner = "SELECT " & Translator.Q(al) & ".rowid AS __rid" & String.Concat(Enumerable.Range(0, setVals.Count).Select(Function(i) ", " & setVals(i) & " AS __v" & i.ToString())) & " FROM " & fromSql & where
            Dim sets = String.Join(", ", Enumerable.Range(0, setCols.Count).Select(Function(i) setCols(i) & " = __u.__v" & i.ToString()))
            sql = "UPDATE " & tn.Sql & " AS __t SET " & sets & " FROM (" & inner & ") AS __u WHERE __t.rowid = __u.__rid"
            rowidSql = "SELECT __rid FROM (" & inner & ")"
        End If
        RunDml(tn, "UPDATE", sql, tr.Params, rowidSql, info, fr)
    End Sub

    ' The table an UPDATE or DELETE writes; al gets the alias it has in the statement's FROM clause,
    ' or stays Nothing when the clause doesn't name it.
    Private Function DmlTarget(targetRef As NamedTableReference, refs As IList(Of TableReference), tr As Translator, ByRef al As String) As TableName
        Dim hit = If(refs IsNot Nothing, Translator.FindTarget(refs, targetRef.SchemaObject.BaseIdentifier.Value), Nothing)
        If hit Is Nothing Then Return tr.ResolveTable(targetRef.SchemaObject)
        al = Translator.AliasOf(hit)
        Return tr.ResolveTable(hit.SchemaObject)
    End Function

    ' Puts the target of an UPDATE or DELETE in the translator's scope: under al, its alias in the
    ' FROM clause, else under its own alias or name. Returns the FROM clause's SQL, with the target
    ' added when the clause doesn't name it, or Nothing when there is no FROM clause.
    Private Function DmlScope(targetRef As NamedTableReference, refs As IList(Of TableReference), tn As TableName, tr As Translator, ByRef al As String) As String
        If refs Is Nothing Then
            al = tn.Original
            tr.AddScope(al, tn)
            Return Nothing
        End If
        Dim fromSql = tr.FromScope(refs)
        If al Is Nothing Then
            al = If(targetRef.Alias IsNot Nothing, targetRef.Alias.Value, tn.Original)
            tr.AddScope(al, tn)
            fromSql = tn.Sql & " AS " & Translator.Q(al) & ", " & fromSql
        End If
        Return fromSql
    End Function

    Private Sub ExecDelete(s As DeleteStatement, fr As Frame)
        Dim spec = s.DeleteSpecification
        Dim tr As New Translator(Me, fr)
        Dim targetRef = DirectCast(spec.Target, NamedTableReference)
        Dim refs = If(spec.FromClause IsNot Nothing, spec.FromClause.TableReferences, Nothing)
        Dim al As String = Nothing
        Dim tn = DmlTarget(targetRef, refs, tr, al)
        Dim info = RequireTable(tn)
        Dim fromSql = DmlScope(targetRef, refs, tn, tr, al)
        Dim where = If(spec.WhereClause IsNot Nothing AndAlso spec.WhereClause.SearchCondition IsNot Nothing, " WHERE " & tr.Bool(spec.WhereClause.SearchCondition), "")
        tr.EndScope()
        Dim rowidSql As String
        If fromSql Is Nothing Then
            rowidSql = "SELECT " & Translator.Q(al) & ".rowid FROM " & tn.Sql & " AS " & Translator.Q(al) & where
        Else
            rowidSql = "SELECT " & Translator.Q(al) & ".rowid FROM " & fromSql & where
        End If
        Dim sql As String
        If fromSql Is Nothing Then
            sql = "DELETE FROM " & tn.Sql & " AS " & Translator.Q(al) & where
        Else
            sql = "DELETE FROM " & tn.Sql & " WHERE rowid IN (" & rowidSql & ")"
        End If
        RunDml(tn, "DELETE", sql, tr.Params, rowidSql, info, fr)
    End Sub

    ' Runs an INSERT/UPDATE/DELETE, firing the table's triggers with Inserted/Deleted.
    Private Sub RunDml(tn As TableName, kind As String, sql As String, params As Dictionary(Of String, Object), rowidSql As String, info As TableInfo, fr As Frame)
        Dim triggers As New List(Of DbObject)
        If tn.Schema = "main" Then
            For Each t In Engine.TriggersFor(_db, tn.Name)
                Dim tb = DirectCast(t.Body, TriggerStatementBody)
                If TriggerStack.Contains(t.Name) Then Continue For
                If tb.TriggerActions.Any(Function(a) a.TriggerActionType.ToString().Equals(kind, StringComparison.OrdinalIgnoreCase)) Then triggers.Add(t)
            Next
        End If
        If triggers.Count = 0 Then
            Dim n = NonQuery(sql, params)
            LastRowCount = n
            If kind = "INSERT" AndAlso info.Identity IsNot Nothing AndAlso n > 0 Then LastIdentity = ToLong(Scalar("SELECT last_insert_rowid()"))
            AddCount(n, fr)
            Return
        End If
        SpCounter += 1
        Dim sp = "dml" & SpCounter.ToString()
        Dim level = TriggerStack.Count + 1
        Dim ins = "__ins" & SpCounter.ToString(), del = "__del" & SpCounter.ToString()
        Raw("SAVEPOINT " & sp)
        Try
            Raw("CREATE TEMP TABLE " & Translator.Q(ins) & " AS SELECT * FROM " & tn.Sql & " WHERE 0")
            Raw("CREATE TEMP TABLE " & Translator.Q(del) & " AS SELECT * FROM " & tn.Sql & " WHERE 0")
            Dim n As Integer
            Select Case kind
                Case "INSERT"
                    Dim before = Scalar("SELECT coalesce(max(rowid), 0) FROM " & tn.Sql)
                    n = NonQuery(sql, params)
                    If info.Identity IsNot Nothing AndAlso n > 0 Then LastIdentity = ToLong(Scalar("SELECT last_insert_rowid()"))
                    Raw("INSERT INTO temp." & Translator.Q(ins) & " SELECT * FROM " & tn.Sql & " WHERE rowid > " & ToLong(before).ToString())
                Case "DELETE"
                    NonQuery("INSERT INTO temp." & Translator.Q(del) & " SELECT * FROM " & tn.Sql & " WHERE rowid IN (" & rowidSql & ")", params)
                    n = NonQuery(sql, params)
                Case Else
                    Dim rid = "__rid" & SpCounter.ToString()
                    NonQuery("CREATE TEMP TABLE " & Translator.Q(rid) & " AS " & rowidSql.Replace("SELECT __rid FROM", "SELECT DISTINCT __rid AS r FROM").Replace(".rowid FROM", ".rowid AS r FROM"), params)
                    Raw("INSERT INTO temp." & Translator.Q(del) & " SELECT * FROM " & tn.Sql & " WHERE rowid IN (SELECT r FROM temp." & Translator.Q(rid) & ")")
                    n = NonQuery(sql, params)
                    Raw("INSERT INTO temp." & Translator.Q(ins) & " SELECT * FROM " & tn.Sql & " WHERE rowid IN (SELECT r FROM temp." & Translator.Q(rid) & ")")
                    Raw("DROP TABLE temp." & Translator.Q(rid))
            End Select
            LastRowCount = n
            AddCount(n, fr)
            For Each t In triggers
                Dim tf As New Frame With {.Kind = FrameKind.Trigger, .ProcName = t.Name,
                    .Trigger = New TriggerCtx With {.Table = tn, .InsertedName = ins, .DeletedName = del}}
                TriggerStack.Add(t.Name)
                Try
                    LastRowCount = n
                    ExecList(DirectCast(t.Body, TriggerStatementBody).StatementList.Statements, tf)
                Finally
                    TriggerStack.RemoveAt(TriggerStack.Count - 1)
                End Try
                If TriggerRolledBack Then Throw New TriggerRollbackException()
            Next
            Raw("DROP TABLE temp." & Translator.Q(ins))
            Raw("DROP TABLE temp." & Translator.Q(del))
            Raw("RELEASE " & sp)
            LastRowCount = n
        Catch ex As TriggerRollbackException
            Raw("ROLLBACK TO " & sp)
            Raw("RELEASE " & sp)
            If TriggerStack.Count > 0 Then Throw
            TriggerRolledBack = False
            EndTransaction()
            Throw New BatchAbortException(3609, "The transaction ended in the trigger. The batch has been aborted.")
        Catch ex As Exception
            Try
                Raw("ROLLBACK TO " & sp)
                Raw("RELEASE " & sp)
            Catch
            End Try
            Throw
        End Try
    End Sub

    ' ---------- DDL ----------

    Private Function ColumnSql(c As ColumnDefinition, tr As Translator, asRowid As Boolean, forAlter As Boolean) As String
        Dim tname = Translator.TypeName(c.DataType)
        Dim sb As New StringBuilder(Translator.Q(c.ColumnIdentifier.Value))
        If c.IdentityOptions IsNot Nothing AndAlso asRowid Then
            Return sb.Append(" INTEGER PRIMARY KEY AUTOINCREMENT").ToString()
        End If
        If c.ComputedColumnExpression IsNot Nothing Then Throw New TsqlException(50000, "Computed columns are not supported by the stand-in")
        sb.Append(" ").Append(tname.ToUpperInvariant())
        Dim notNull = False
        Dim isPk = False
        Dim isUnique = False
        For Each k In c.Constraints
            If TypeOf k Is NullableConstraintDefinition Then
                notNull = Not DirectCast(k, NullableConstraintDefinition).Nullable
            ElseIf TypeOf k Is UniqueConstraintDefinition AndAlso DirectCast(k, UniqueConstraintDefinition).Columns.Count = 0 Then
                If DirectCast(k, UniqueConstraintDefinition).IsPrimaryKey Then isPk = True Else isUnique = True
            ElseIf TypeOf k Is DefaultConstraintDefinition Then
                If c.DefaultConstraint Is Nothing Then c.DefaultConstraint = DirectCast(k, DefaultConstraintDefinition)
            End If
        Next
        Dim hasDefault = c.DefaultConstraint IsNot Nothing
        If TypeOfName(tname) = TType.Text Then sb.Append(" COLLATE TSQL")
        ' In ALTER TABLE ADD, a NOT NULL column without a default is added as nullable. SQL Server
        ' rejects such a column on a table that has rows, and enforces NOT NULL on an empty one.
        If (notNull OrElse isPk) AndAlso Not (forAlter AndAlso Not hasDefault) Then sb.Append(" NOT NULL")
        If hasDefault Then
            Dim t As TType
            Dim d = tr.Expr(c.DefaultConstraint.Expression, t)
            If TypeOfName(tname) = TType.DateTime AndAlso t = TType.Text Then d = "t_todate(" & d & ")"
            sb.Append(" DEFAULT (").Append(d).Append(")")
        End If
        ' PRIMARY KEY and UNIQUE written on a column in ALTER TABLE ADD are dropped here, so
        ' nothing enforces them. SQL Server enforces them.
        If isPk AndAlso Not forAlter Then sb.Append(If(asRowid, " UNIQUE", " PRIMARY KEY"))
        If isUnique AndAlso Not forAlter Then sb.Append(" UNIQUE")
        Return sb.ToString()
    End Function

    Private Sub ExecCreateTable(s As CreateTableStatement, fr As Frame)
        Dim tr As New Translator(Me, fr)
        Dim tn = tr.ResolveTable(s.SchemaObjectName)
        If GetTable(tn.Schema, tn.Name) IsNot Nothing Then Throw New TsqlException(2714, "There is already an object named '" & tn.Original & "' in the database.")
        Dim def = s.Definition
        Dim hasIdentity = def.ColumnDefinitions.Any(Function(c) c.IdentityOptions IsNot Nothing)
        Dim parts As New List(Of String)
        Dim seed As Long = 1
        For Each c In def.ColumnDefinitions
            parts.Add(ColumnSql(c, tr, hasIdentity, False))
            ' Only the seed is taken; the increment in IDENTITY(seed, increment) is ignored and
            ' values step by one. SQL Server steps by the given increment.
            If c.IdentityOptions IsNot Nothing AndAlso c.IdentityOptions.IdentitySeed IsNot Nothing Then
                Dim t As TType
                seed = ToLong(Eval(c.IdentityOptions.IdentitySeed, fr, t))
            End If
        Next
        Dim constraints As New List(Of ConstraintDefinition)(def.TableConstraints)
        For Each c In def.ColumnDefinitions
            constraints.AddRange(c.Constraints.Where(Function(k) TypeOf k Is UniqueConstraintDefinition AndAlso DirectCast(k, UniqueConstraintDefinition).Columns.Count > 0))
        Next
        ' Only PRIMARY KEY and UNIQUE constraints are kept. CHECK and FOREIGN KEY constraints are
        ' dropped without an error and never enforced, unlike in SQL Server.
        For Each k In constraints
            Dim u = TryCast(k, UniqueConstraintDefinition)
            If u Is Nothing Then Continue For
            Dim cols = String.Join(", ", u.Columns.Select(Function(c) Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value)))
            If u.IsPrimaryKey AndAlso Not hasIdentity Then
                parts.Add("PRIMARY KEY (" & cols & ")")
            ElseIf Not (u.IsPrimaryKey AndAlso u.Columns.Count = 1 AndAlso def.ColumnDefinitions.Any(Function(c) c.IdentityOptions IsNot Nothing AndAlso c.ColumnIdentifier.Value.Equals(u.Columns(0).Column.MultiPartIdentifier.Identifiers.Last().Value, StringComparison.OrdinalIgnoreCase))) Then
                parts.Add("UNIQUE (" & cols & ")")
            End If
        Next
        Raw("CREATE TABLE " & tn.Sql & " (" & String.Join(", ", parts) & ")")
        If tn.Schema = "tempdb" Then GlobalTemps.Add(tn.Name)
        If hasIdentity AndAlso seed <> 1 Then
            Raw("INSERT INTO " & Translator.Q(tn.Schema) & ".sqlite_sequence (name, seq) VALUES (" & Translator.Lit(tn.Name) & ", " & (seed - 1).ToString() & ")")
        End If
        Engine.InvalidateSchema()
    End Sub

    Private Sub ExecAlterAdd(s As AlterTableAddTableElementStatement, fr As Frame)
        Dim tr As New Translator(Me, fr)
        Dim tn = tr.ResolveTable(s.SchemaObjectName)
        RequireTable(tn)
        For Each c In s.Definition.ColumnDefinitions
            If c.IdentityOptions IsNot Nothing Then
                AddIdentityColumn(tn, c, tr)
                Continue For
            End If
            Raw("ALTER TABLE " & tn.Sql & " ADD COLUMN " & ColumnSql(c, tr, False, True))
            Engine.InvalidateSchema()
        Next
        ' ALTER TABLE ADD likewise keeps only PRIMARY KEY and UNIQUE, both as a unique index. An
        ' added PRIMARY KEY therefore does not make its columns NOT NULL, as it would in SQL
        ' Server.
        For Each k In s.Definition.TableConstraints
            Dim u = TryCast(k, UniqueConstraintDefinition)
            If u Is Nothing Then Continue For
            Dim nm = If(k.ConstraintIdentifier IsNot Nothing, k.ConstraintIdentifier.Value, "UQ_" & tn.Name)
            Dim cols = String.Join(", ", u.Columns.Select(Function(c) Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value)))
            Raw("CREATE UNIQUE INDEX " & Translator.Q(tn.Schema) & "." & Translator.Q(tn.Name & "$" & nm) & " ON " & Translator.Q(tn.Name) & " (" & cols & ")")
            Engine.InvalidateSchema()
        Next
    End Sub

    ' SQLite cannot add an autoincrement column, so the table is rebuilt with it; existing rows are
    ' numbered in rowid order, as SQL Server numbers them when it adds an IDENTITY column.
    Private Sub AddIdentityColumn(tn As TableName, c As ColumnDefinition, tr As Translator)
        If GetTable(tn.Schema, tn.Name).Identity IsNot Nothing Then Throw New TsqlException(2744, "Multiple identity columns specified for table '" & tn.Name & "'. Only one identity column per table is allowed.")
        Dim master = Translator.Q(tn.Schema) & ".sqlite_master"
        Dim create = CStr(Scalar("SELECT sql FROM " & master & " WHERE type = 'table' AND name = " & Translator.Lit(tn.Name) & " COLLATE NOCASE"))
        Dim names As List(Of String) = Nothing, decls As List(Of String) = Nothing
        Dim indexes = Rows("SELECT sql FROM " & master & " WHERE type = 'index' AND sql IS NOT NULL AND tbl_name = " & Translator.Lit(tn.Name) & " COLLATE NOCASE", Nothing, names, decls)
        Dim cols = String.Join(", ", GetTable(tn.Schema, tn.Name).Columns.Select(Function(x) Translator.Q(x.Name)))
        Dim tmp = Translator.Q(tn.Schema) & "." & Translator.Q(tn.Name & "$identity")
        Dim body = create.Substring(create.IndexOf("("c)).Replace("PRIMARY KEY (", "UNIQUE (")
        Raw("CREATE TABLE " & tmp & " " & body.Substring(0, body.LastIndexOf(")"c)) & ", " & ColumnSql(c, tr, True, False) & ")")
        Raw("INSERT INTO " & tmp & " (" & cols & ") SELECT " & cols & " FROM " & tn.Sql & " ORDER BY rowid")
        Raw("DROP TABLE " & tn.Sql)
        Raw("ALTER TABLE " & tmp & " RENAME TO " & Translator.Q(tn.Name))
        For Each ix In indexes
            Raw(CStr(ix(0)).Replace("CREATE INDEX ", "CREATE INDEX " & Translator.Q(tn.Schema) & ".").Replace("CREATE UNIQUE INDEX ", "CREATE UNIQUE INDEX " & Translator.Q(tn.Schema) & "."))
        Next
        Engine.InvalidateSchema()
    End Sub

    Private Sub StoreObject(body As TSqlStatement, type As String, name As String, table As String)
        Dim text = body.ScriptTokenStream.Skip(body.FirstTokenIndex).Take(body.LastTokenIndex - body.FirstTokenIndex + 1).Select(Function(tk) tk.Text)
        Dim sql = String.Concat(text)
        Dim existing = Engine.GetObject(_db, name, Nothing)
        If existing IsNot Nothing Then Throw New TsqlException(2714, "There is already an object named '" & name & "' in the database.")
        Dim p As New Dictionary(Of String, Object) From {{"@n", name}, {"@t", type}, {"@b", sql}, {"@tb", If(CObj(table), DBNull.Value)}}
        NonQuery("DELETE FROM main.__tsql_objects WHERE name = @n", p)
        NonQuery("INSERT INTO main.__tsql_objects (name, type, tbl, body) VALUES (@n, @t, @tb, @b)", p)
        Dim id = ToLong(Scalar("SELECT last_insert_rowid()"))
        Engine.SetObject(_db, New DbObject With {.Name = name, .Type = type, .Table = table, .Body = body, .Order = id})
    End Sub

    Private Sub DropObject(name As String, type As String, mustExist As Boolean)
        Dim o = Engine.GetObject(_db, name, type)
        If o Is Nothing Then
            If mustExist Then
                Dim what = If(type = "P", "procedure", If(type = "FN", "function", "trigger"))
                Throw New TsqlException(3701, "Cannot drop the " & what & " '" & name & "', because it does not exist or you do not have permission.", 11)
            End If
            Return
        End If
        NonQuery("DELETE FROM main.__tsql_objects WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", name}})
        Engine.RemoveObject(_db, name)
    End Sub

    ' ---------- EXEC ----------

    Private Sub ExecExecute(s As ExecuteStatement, fr As Frame)
        Dim spec = s.ExecuteSpecification
        If TypeOf spec.ExecutableEntity Is ExecutableStringList Then
            Dim sb As New StringBuilder
            For Each v In DirectCast(spec.ExecutableEntity, ExecutableStringList).Strings
                Dim t As TType
                Dim val = Eval(v, fr, t)
                If Not IsNull(val) Then sb.Append(ToStorage(val, TType.Text).ToString())
            Next
            RunText(sb.ToString(), New Frame With {.Kind = FrameKind.Batch, .ProcName = fr.ProcName})
            Return
        End If
        Dim pr = DirectCast(spec.ExecutableEntity, ExecutableProcedureReference)
        If pr.ProcedureReference Is Nothing OrElse pr.ProcedureReference.ProcedureReference Is Nothing Then Throw New TsqlException(50000, "Unsupported EXEC form")
        Dim name = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value
        Dim rv = CallProc(name, pr.Parameters, fr)
        If spec.Variable IsNot Nothing Then
            Dim v = fr.GetVar(spec.Variable.Name)
            If v IsNot Nothing Then v.Value = ToStorage(rv, v.Type, v.Length)
        End If
    End Sub

    Private Function CallProc(name As String, args As IList(Of ExecuteParameter), fr As Frame) As Object
        Dim def = Engine.GetObject(_db, name, "P")
        If def Is Nothing Then Throw New TsqlException(2812, "Could not find stored procedure '" & name & "'.")
        Dim body = DirectCast(def.Body, ProcedureStatementBody)
        Dim pf As New Frame With {.Kind = FrameKind.Proc, .ProcName = def.Name}
        Dim supplied As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim outputs As New List(Of Tuple(Of TVar, String))
        For Each p In body.Parameters
            Dim v = pf.DeclareVar(p.VariableName.Value, Translator.TypeName(p.DataType))
            If p.Value IsNot Nothing Then
                Dim t As TType
                v.Value = ToStorage(Eval(p.Value, pf, t), v.Type, v.Length, t)
            End If
        Next
        For i = 0 To args.Count - 1
            Dim a = args(i)
            Dim p As ProcedureParameter
            If a.Variable IsNot Nothing Then
                p = body.Parameters.FirstOrDefault(Function(x) x.VariableName.Value.Equals(a.Variable.Name, StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then Throw New TsqlException(8145, a.Variable.Name & " is not a parameter for procedure " & def.Name & ".")
            Else
                If i >= body.Parameters.Count Then Throw New TsqlException(8144, "Procedure or function " & def.Name & " has too many arguments specified.")
                p = body.Parameters(i)
            End If
            Dim v = pf.GetVar(p.VariableName.Value)
            supplied.Add(v.Name)
            If TypeOf a.ParameterValue Is DefaultLiteral Then Continue For
            Dim t As TType
            v.Value = ToStorage(Eval(a.ParameterValue, fr, t), v.Type, v.Length, t)
            If a.IsOutput AndAlso TypeOf a.ParameterValue Is VariableReference Then
                outputs.Add(Tuple.Create(v, DirectCast(a.ParameterValue, VariableReference).Name))
            End If
        Next
        For Each p In body.Parameters
            If p.Value Is Nothing AndAlso Not supplied.Contains(p.VariableName.Value.TrimStart("@"c)) Then
                Throw New TsqlException(201, "Procedure or function '" & def.Name & "' expects parameter '" & p.VariableName.Value & "', which was not supplied.")
            End If
        Next
        pf.ReturnValue = 0L
        ' SET options made inside a procedure end with it.
        Dim savedRowCount = RowCountLimit
        Try
            ExecList(body.StatementList.Statements, pf)
        Finally
            RowCountLimit = savedRowCount
        End Try
        For Each o In outputs
            Dim target = fr.GetVar(o.Item2)
            If target IsNot Nothing Then target.Value = ToStorage(o.Item1.Value, target.Type, target.Length, o.Item1.Type)
        Next
        Return If(IsNull(pf.ReturnValue), 0L, pf.ReturnValue)
    End Function

    ' Called by SQLite for t_udf(name, args...): runs a scalar user function.
    Private Function RunUdf(args As Object()) As Object
        Dim name = CStr(args(0))
        Dim def = Engine.GetObject(_db, name, "FN")
        If def Is Nothing Then Throw New TsqlException(4121, "Cannot find the user-defined function " & name & ".")
        Dim body = DirectCast(def.Body, FunctionStatementBody)
        Dim ff As New Frame With {.Kind = FrameKind.Func, .ProcName = def.Name}
        For i = 0 To body.Parameters.Count - 1
            Dim p = body.Parameters(i)
            Dim v = ff.DeclareVar(p.VariableName.Value, Translator.TypeName(p.DataType))
            ' Missing arguments leave their parameters NULL and extra arguments are ignored. SQL
            ' Server rejects a call with the wrong number of arguments.
            If i + 1 < args.Length Then v.Value = ToStorage(args(i + 1), v.Type, v.Length)
        Next
        Dim savedRows = LastRowCount
        ExecList(body.StatementList.Statements, ff)
        LastRowCount = savedRows
        Dim rt = TryCast(body.ReturnType, ScalarFunctionReturnType)
        If rt Is Nothing Then Return ff.ReturnValue
        Dim tname = Translator.TypeName(rt.DataType)
        Return ToStorage(ff.ReturnValue, TypeOfName(tname), Translator.TypeLength(tname))
    End Function

    Private Shared Function SplitDecls(s As String) As List(Of String)
        Dim result As New List(Of String)
        Dim depth = 0, start = 0
        For i = 0 To s.Length - 1
            If s(i) = "("c Then depth += 1
            If s(i) = ")"c Then depth -= 1
            If s(i) = ","c AndAlso depth = 0 Then result.Add(s.Substring(start, i - start)) : start = i + 1
        Next
        If s.Trim() <> "" Then result.Add(s.Substring(start))
        Return result
    End Function
End Class
