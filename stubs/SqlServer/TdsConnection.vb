' SQL Server stand-in: one client connection speaking TDS 7.4 — PRELOGIN, LOGIN7, SQL batches,
' RPC (sp_executesql), attention — answered with tokens from what the engine returns.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Serves one client's TDS conversation: after PRELOGIN and LOGIN7 it reads each request, has the
''' engine session run a SQL batch or an sp_executesql call, and writes what the engine returns back
''' as result-set, count, error and return-value tokens.
''' </summary>
Public Class TdsConnection
    Private Const DoneMore = &H1, DoneError = &H2, DoneCount = &H10, DoneAttn = &H20
    Private Const TokDone = &HFD, TokDoneProc = &HFE, TokDoneInProc = &HFF
    Private Const ServerName = "localhost"

    Private ReadOnly _client As TcpClient
    Private ReadOnly _engine As SqlEngine
    Private ReadOnly _user As String
    Private ReadOnly _password As String
    Private _io As TdsPacketStream
    Private _session As EngineSession

    Public Sub New(client As TcpClient, engine As SqlEngine, user As String, password As String)
        _client = client
        _engine = engine
        _user = user
        _password = password
    End Sub

    Public Sub Run()
        Try
            _io = New TdsPacketStream(_client.GetStream())
            If Login() Then
                Do
                    Dim msg = _io.ReadMessage()
                    If msg Is Nothing Then Exit Do
                    _io.WriteMessage(Answer(msg))
                Loop
            End If
        Catch ex As IOException
            ' client went away
        Catch ex As Exception
            Console.WriteLine("connection dropped: " & ex.ToString())
        Finally
            If _session IsNot Nothing Then
                Try
                    _session.Close()
                Catch ex As Exception
                    Console.WriteLine("close failed: " & ex.Message)
                End Try
            End If
            _client.Close()
        End Try
    End Sub

    ' ---- PRELOGIN and LOGIN7 ----

    Private Function Login() As Boolean
        Dim msg = _io.ReadMessage()
        If msg IsNot Nothing AndAlso msg.Type = &H12 Then
            _io.WriteMessage(PreloginAnswer())
            msg = _io.ReadMessage()
        End If
        If msg Is Nothing OrElse msg.Type <> &H10 Then Return False

        Dim d = msg.Data
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2)
        Dim askedSize = BitConverter.ToInt32(d, 8)
        Dim user = field(40)
        Dim pwd(BitConverter.ToUInt16(d, 46) * 2 - 1) As Byte
        Buffer.BlockCopy(d, BitConverter.ToUInt16(d, 44), pwd, 0, pwd.Length)
        For i = 0 To pwd.Length - 1
            Dim b = pwd(i) Xor &HA5
            pwd(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim database = field(68)

        Dim w As New TdsWriter()
        If Not user.Equals(_user, StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(pwd) <> _password Then
            WriteError(w, &HAA, 18456, 14, "Login failed for user '" & user & "'.")
            WriteDone(w, TokDone, DoneError, 0)
            _io.WriteMessage(w.ToArray())
            Return False
        End If
        Try
            _session = _engine.Connect(database)
        Catch ex As ArgumentException
            WriteError(w, &HAA, 4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            WriteDone(w, TokDone, DoneError, 0)
            _io.WriteMessage(w.ToArray())
            Return False
        End Try
        _io.Spid = _session.Spid

        Dim size = _io.PacketSize
        If askedSize >= 512 AndAlso askedSize <= 32767 Then size = askedSize
        EnvChange(w, 1, _session.Database, "master")
        WriteError(w, &HAB, 5701, 0, "Changed database context to '" & _session.Database & "'.")
        w.U8(&HE3) : w.U16(8) : w.U8(7) : w.U8(5) : w.Bytes(Collation) : w.U8(0)
        EnvChange(w, 2, "us_english", "")
        Dim prog = "SQL Server stand-in"
        w.U8(&HAD) : w.U16(10 + prog.Length * 2)
        w.U8(1) : w.Bytes({&H74, 0, 0, 4}) : w.BVarChar(prog) : w.Bytes({11, 0, 8, &H34})
        EnvChange(w, 4, size.ToString(), _io.PacketSize.ToString())
        WriteDone(w, TokDone, 0, 0)
        _io.WriteMessage(w.ToArray())
        _io.PacketSize = size
        Return True
    End Function

    ' VERSION 11.0.2100, ENCRYPTION NOT_SUP, INSTOPT, THREADID, MARS off.
    Private Function PreloginAnswer() As Byte()
        Dim options = {New Byte() {11, 0, 8, &H34, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim w As New TdsWriter()
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.U8(i)
            w.U8(offset >> 8) : w.U8(offset)
            w.U8(0) : w.U8(options(i).Length)
            offset += options(i).Length
        Next
        w.U8(&HFF)
        For Each o In options
            w.Bytes(o)
        Next
        Return w.ToArray()
    End Function

    ' ---- requests ----

    Private Function Answer(msg As TdsMessage) As Byte()
        Dim w As New TdsWriter()
        If msg.Type = 6 Then    ' attention: nothing is running any more, acknowledge it
            WriteDone(w, TokDone, DoneAttn, 0)
            Return w.ToArray()
        End If
        Try
            If (msg.Status And &H18) <> 0 Then _session.Reset()
            Select Case msg.Type
                Case 1 : Batch(w, msg.Data)
                Case 3 : Rpc(w, msg.Data)
                ' Only SQL batches and RPC calls are served. Any other request type gets error
                ' 50000 here, including the transaction manager request that SqlClient sends for
                ' BeginTransaction, which SQL Server handles.
                Case Else : Throw New NotSupportedException("TDS request type " & msg.Type & " is not supported")
            End Select
        Catch ex As Exception
            w.Position = 0
            LogFailure(ex.Message, "")
            WriteError(w, &HAA, 50000, 16, ex.Message)
            WriteDone(w, TokDone, DoneError, 0)
        End Try
        Return w.ToArray()
    End Function

    ' ALL_HEADERS comes first in batch and RPC requests; its first field is its total length.
    Private Shared Function SkipHeaders(data As Byte()) As Integer
        If data.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(data, 0)
        Return If(total >= 4 AndAlso total <= data.Length, total, 0)
    End Function

    Private Sub Batch(w As TdsWriter, data As Byte())
        Dim start = SkipHeaders(data)
        Dim sql = Encoding.Unicode.GetString(data, start, data.Length - start)
        Dim items = Execute(Function() _session.ExecuteBatch(sql))
        WriteItems(w, items, sql, False)
    End Sub

    Private Sub Rpc(w As TdsWriter, data As Byte())
        Dim r As New TdsReader(data, SkipHeaders(data))
        Dim nameLen = r.U16()
        Dim proc = If(nameLen = &HFFFF, "#" & r.U16(), r.Chars(nameLen))
        r.U16()    ' option flags
        Dim params As New List(Of RpcParameter)
        While Not r.AtEnd
            Dim p As New RpcParameter With {.Name = r.BVarChar()}
            p.IsOutput = (r.U8() And 1) <> 0
            p.Value = ReadValue(r)
            params.Add(p)
        End While

        Dim sql = If(params.Count > 0, TryCast(params(0).Value, String), Nothing)
        Dim items As List(Of BatchItem)
        ' Only sp_executesql runs, named or as procedure id 10. Every other procedure, including
        ' system ones SQL Server provides such as sp_prepare, is answered with error 2812.
        If (proc <> "#10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) OrElse sql Is Nothing Then
            items = New List(Of BatchItem) From {New ErrorItem With {.Number = 2812, .Message = "Could not find stored procedure '" & proc & "'."}}
        Else
            Dim decls = If(params.Count > 1, TryCast(params(1).Value, String), "")
            Dim values = params.Skip(2).ToList()
            items = Execute(Function() _session.ExecuteSql(sql, If(decls, ""), values))
        End If

        Dim hadError = WriteItems(w, items, sql, True)
        ' The return status is always 0 here, whereas SQL Server sends the value the procedure
        ' returned.
        w.U8(&H79) : w.I32(0)    ' RETURNSTATUS
        For Each rv In items.OfType(Of ReturnValue)()
            Dim start = w.Position
            Try
                Dim name = If(rv.Name.StartsWith("@"), rv.Name, "@" & rv.Name)
                Dim ordinal = params.FindIndex(Function(p) p.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                Dim isMax = NeedsMax(rv.Value)
                w.U8(&HAC) : w.U16(Math.Max(ordinal, 0)) : w.BVarChar(name) : w.U8(1)
                w.I32(0) : w.U16(1)
                WriteTypeInfo(w, rv.Type, isMax)
                WriteValue(w, rv.Type, rv.Value, isMax)
            Catch ex As Exception
                w.Position = start
                LogFailure("output parameter " & rv.Name & ": " & ex.Message, sql)
            End Try
        Next
        WriteDone(w, TokDoneProc, If(hadError, DoneError, 0), 0)
    End Sub

    ' Any exception of the engine becomes an error of the request.
    Private Function Execute(run As Func(Of List(Of BatchItem))) As List(Of BatchItem)
        Try
            Return run()
        Catch ex As Exception
            Return New List(Of BatchItem) From {New ErrorItem With {.Message = ex.Message}}
        End Try
    End Function

    ' ---- results ----

    ' Writes the result sets, counts and errors; in a procedure each ends with DONEINPROC and
    ' DONEPROC follows, in a batch the last DONE is final. Returns whether an error was written.
    Private Function WriteItems(w As TdsWriter, items As List(Of BatchItem), sql As String, inProc As Boolean) As Boolean
        Dim results = items.Where(Function(i) Not TypeOf i Is ReturnValue).ToList()
        Dim token = If(inProc, TokDoneInProc, TokDone)
        Dim hadError = False
        If results.Count = 0 AndAlso Not inProc Then WriteDone(w, TokDone, 0, 0)
        For i = 0 To results.Count - 1
            Dim more = If(inProc OrElse i < results.Count - 1, DoneMore, 0)
            Dim start = w.Position
            Try
                hadError = WriteItem(w, results(i), token, more, sql) Or hadError
            Catch ex As Exception
                w.Position = start
                hadError = WriteItem(w, New ErrorItem With {.Message = ex.Message}, token, more, sql) Or hadError
            End Try
        Next
        Return hadError
    End Function

    Private Function WriteItem(w As TdsWriter, item As BatchItem, token As Integer, more As Integer, sql As String) As Boolean
        If TypeOf item Is ResultSet Then
            Dim rs = CType(item, ResultSet)
            Dim n = rs.Columns.Count
            Dim isMax(n - 1) As Boolean
            For c = 0 To n - 1
                Dim col = c
                If rs.Columns(c).Type = ColumnType.VarChar Then isMax(c) = rs.Rows.Any(Function(row) col < row.Length AndAlso NeedsMax(row(col)))
            Next
            w.U8(&H81) : w.U16(n)
            For c = 0 To n - 1
                ' Every column is declared nullable, unlike SQL Server, which reports each
                ' column's real nullability.
                w.I32(0) : w.U16(1)    ' user type, flags: nullable
                WriteTypeInfo(w, rs.Columns(c).Type, isMax(c))
                w.BVarChar(If(rs.Columns(c).Name, ""))
            Next
            For Each row In rs.Rows
                w.U8(&HD1)
                For c = 0 To n - 1
                    WriteValue(w, rs.Columns(c).Type, If(c < row.Length, row(c), Nothing), isMax(c))
                Next
            Next
            WriteDone(w, token, more Or DoneCount, rs.Rows.Count, &HC1)
            Return False
        ElseIf TypeOf item Is ErrorItem Then
            Dim e = CType(item, ErrorItem)
            If e.Severity <= 10 Then    ' informational (RAISERROR ... 10): an INFO token
                WriteError(w, &HAB, e.Number, e.Severity, e.Message, e.State, e.Procedure, e.LineNumber)
                WriteDone(w, token, more, 0)
                Return False
            End If
            LogFailure(e.Message, sql)
            WriteError(w, &HAA, e.Number, e.Severity, e.Message, e.State, e.Procedure, e.LineNumber)
            WriteDone(w, token, more Or DoneError, 0)
            Return True
        Else
            Dim count = CType(item, RowCount).Count
            WriteDone(w, token, more Or DoneCount, count)
            Return False
        End If
    End Function

    ' ---- tokens ----

    ' curCmd SELECT (&HC1) for result sets, INSERT (&HC3) otherwise: the client adds the count of
    ' non-SELECT statements to RecordsAffected.
    Private Shared Sub WriteDone(w As TdsWriter, token As Integer, status As Integer, count As Long, Optional curCmd As Integer = &HC3)
        w.U8(token) : w.U16(status) : w.U16(curCmd) : w.I64(count)
    End Sub

    ' ERROR (&HAA) or INFO (&HAB).
    Private Shared Sub WriteError(w As TdsWriter, token As Integer, number As Integer, severity As Integer, message As String,
                                  Optional state As Integer = 1, Optional proc As String = "", Optional line As Integer = 1)
        message = If(message, "")
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        proc = If(proc, "")
        w.U8(token)
        w.U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + ServerName.Length * 2 + 1 + Math.Min(proc.Length, 255) * 2 + 4)
        w.I32(number) : w.U8(state) : w.U8(severity)
        w.UsVarChar(message) : w.BVarChar(ServerName) : w.BVarChar(proc)
        w.I32(line)
    End Sub

    Private Shared Sub EnvChange(w As TdsWriter, type As Integer, newValue As String, oldValue As String)
        w.U8(&HE3) : w.U16(3 + newValue.Length * 2 + oldValue.Length * 2)
        w.U8(type) : w.BVarChar(newValue) : w.BVarChar(oldValue)
    End Sub
End Class
