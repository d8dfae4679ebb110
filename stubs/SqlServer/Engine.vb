' SQL Server stand-in: the database engine. Each database is an SQLite file; T-SQL batches are
' parsed with ScriptDom and run by EngineSession (control flow interpreted here, data statements
' translated to SQLite by Translator). Procedures, functions and triggers are kept as T-SQL text in
' the table __tsql_objects of each database file.
Imports System.IO
Imports System.Threading
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

' A stored procedure, scalar function or trigger.
Friend Class DbObject
    Public Name As String
    Public Type As String          ' P, FN, TR
    Public Table As String         ' for triggers
    Public Body As TSqlStatement   ' ProcedureStatementBody / FunctionStatementBody / TriggerStatementBody
    Public Order As Long
End Class

Public Class SqlEngine
    Friend ReadOnly DataFolder As String
    Friend ReadOnly ScriptFolder As String
    Friend ReadOnly ExecLock As New Object
    ' The session whose transaction (BEGIN TRANSACTION) is open; other sessions' batches wait for it.
    Friend TranOwner As EngineSession
    Private _spid As Integer = 50
    Friend SchemaVersion As Integer
    Private ReadOnly Objects As New Dictionary(Of String, Dictionary(Of String, DbObject))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(dataFolder As String, scriptFolder As String)
        Me.DataFolder = Path.GetFullPath(dataFolder)
        Me.ScriptFolder = Path.GetFullPath(scriptFolder)
        Directory.CreateDirectory(Me.DataFolder)
        For Each f In Directory.GetFiles(Me.DataFolder, "tempdb.db*")
            File.Delete(f)
        Next
    End Sub

    Public Function Connect(database As String) As EngineSession
        SyncLock ExecLock
            Dim p = EnsureDb(database)
            ' Session ids come from a counter that only grows, from 51 upward, so an id is never
            ' reused, unlike SQL Server, which hands freed session ids to new connections.
            Return New EngineSession(Me, database, p, Interlocked.Increment(_spid))
        End SyncLock
    End Function

    Friend Function DbPath(db As String) As String
        Return Path.Combine(DataFolder, db.ToUpperInvariant() & ".db")
    End Function

    ' Returns the file of a database, creating it from its script when there is no file yet.
    Friend Function EnsureDb(db As String) As String
        Dim p = DbPath(db)
        If File.Exists(p) Then Return p
        Dim script = Path.Combine(ScriptFolder, db & ".sql")
        ' A missing database is built by running its .sql script into a .tmp file that is then
        ' moved into place, so a failed script leaves no database file. SQL Server instead rejects
        ' a login to a database that does not exist.
        If Not File.Exists(script) Then
            Dim alt = Directory.GetFiles(ScriptFolder, "*.sql").FirstOrDefault(Function(f) Path.GetFileNameWithoutExtension(f).Equals(db, StringComparison.OrdinalIgnoreCase))
            If alt Is Nothing Then Throw New ArgumentException("Cannot open database """ & db & """ requested by the login. The login failed.")
            script = alt
        End If
        Dim tmp = p & ".tmp"
        If File.Exists(tmp) Then File.Delete(tmp)
        Dim ses As New EngineSession(Me, db, tmp, 0)
        Try
            ses.RunScript(File.ReadAllText(script))
        Finally
            ses.Close()
        End Try
        SqliteConnection.ClearAllPools()
        File.Move(tmp, p)
        Return p
    End Function

    Friend Sub InvalidateSchema()
        Interlocked.Increment(SchemaVersion)
    End Sub

    ' Parses a stored object's text into its body statement.
    Friend Shared Function ParseObject(text As String) As TSqlStatement
        Dim parser As New TSql160Parser(True)
        Dim errs As IList(Of ParseError) = Nothing
        Dim frag = TryCast(parser.Parse(New StringReader(text), errs), TSqlScript)
        If frag Is Nothing OrElse frag.Batches.Count = 0 OrElse frag.Batches(0).Statements.Count = 0 Then Return Nothing
        Return frag.Batches(0).Statements(0)
    End Function

    Friend Sub LoadObjects(db As String, cn As SqliteConnection)
        If Objects.ContainsKey(db) Then Return
        Dim d As New Dictionary(Of String, DbObject)(StringComparer.OrdinalIgnoreCase)
        Using cmd = cn.CreateCommand()
            cmd.CommandText = "SELECT name, type, tbl, body, id FROM main.__tsql_objects ORDER BY id"
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim body = ParseObject(r.GetString(3))
                    If body Is Nothing Then Continue While
                    d(r.GetString(0)) = New DbObject With {.Name = r.GetString(0), .Type = r.GetString(1), .Table = If(r.IsDBNull(2), Nothing, r.GetString(2)), .Body = body, .Order = r.GetInt64(4)}
                End While
            End Using
        End Using
        Objects(db) = d
    End Sub

    Friend Function GetObject(db As String, name As String, type As String) As DbObject
        Dim d As Dictionary(Of String, DbObject) = Nothing
        If Not Objects.TryGetValue(db, d) Then Return Nothing
        Dim o As DbObject = Nothing
        If d.TryGetValue(name, o) AndAlso (type Is Nothing OrElse o.Type = type) Then Return o
        Return Nothing
    End Function

    Friend Function TriggersFor(db As String, table As String) As List(Of DbObject)
        Dim d As Dictionary(Of String, DbObject) = Nothing
        If Not Objects.TryGetValue(db, d) Then Return New List(Of DbObject)
        ' Triggers on a table fire in the order they were stored, unlike SQL Server, where only
        ' the first and last trigger can be set with sp_settriggerorder and the rest have no
        ' defined order.
        Return d.Values.Where(Function(o) o.Type = "TR" AndAlso table.Equals(o.Table, StringComparison.OrdinalIgnoreCase)).OrderBy(Function(o) o.Order).ToList()
    End Function

    Friend Sub SetObject(db As String, o As DbObject)
        Objects(db)(o.Name) = o
    End Sub

    Friend Sub RemoveObject(db As String, name As String)
        Objects(db).Remove(name)
    End Sub
End Class

Friend Class TableColumn
    Public Name As String
    Public Type As TType
    Public Length As Integer
    Public DeclType As String
    Public NotNull As Boolean
    Public IsIdentity As Boolean
End Class

Friend Class TableInfo
    Public Columns As New List(Of TableColumn)
    Public ByName As New Dictionary(Of String, TableColumn)(StringComparer.OrdinalIgnoreCase)
    Public Identity As TableColumn
End Class

Friend Class TVar
    Public Name As String      ' lower case, without @
    Public Type As TType
    Public Length As Integer = -1
    Public Value As Object = DBNull.Value
End Class

Friend Class TriggerCtx
    Public Table As TableName
    Public InsertedName As String
    Public DeletedName As String
End Class

Friend Class CursorState
    Public Query As SelectStatement
    Public Rows As List(Of Object())
    Public Pos As Integer
End Class

Friend Enum FrameKind
    Batch
    Proc
    Func
    Trigger
End Enum

Friend Class Frame
    Public Kind As FrameKind
    Public Vars As New Dictionary(Of String, TVar)(StringComparer.OrdinalIgnoreCase)
    Public Cursors As New Dictionary(Of String, CursorState)(StringComparer.OrdinalIgnoreCase)
    Public Trigger As TriggerCtx
    Public ReturnValue As Object = DBNull.Value
    Public GotoTarget As String
    Public ProcName As String = ""

    Public Function GetVar(name As String) As TVar
        Dim v As TVar = Nothing
        Vars.TryGetValue(name.TrimStart("@"c), v)
        Return v
    End Function

    Public Function DeclareVar(name As String, typeName As String) As TVar
        Dim v As New TVar With {.Name = name.TrimStart("@"c).ToLowerInvariant(), .Type = TypeOfName(typeName), .Length = Translator.TypeLength(typeName)}
        If v.Type <> TType.Text Then v.Length = -1
        Vars(v.Name) = v
        Return v
    End Function
End Class

' Raised to stop the whole batch (a trigger's ROLLBACK TRANSACTION, or an error under XACT_ABORT ON in a transaction).
Friend Class BatchAbortException
    Inherits Exception
    Public Number As Integer
    Public Sub New(number As Integer, msg As String)
        MyBase.New(msg)
        Me.Number = number
    End Sub
End Class

' ROLLBACK TRANSACTION inside a trigger.
Friend Class TriggerRollbackException
    Inherits Exception
End Class

Friend Enum Flow
    Normal
    Break
    [Continue]
    [Return]
    [Goto]
End Enum
