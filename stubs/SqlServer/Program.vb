' SQL Server stand-in: the program that listens for SQL Server clients (TDS over TCP).
' Usage: SqlServer --port 14330 --data <folder> --scripts <folder> --user salao --password <pwd>
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program

    Public Function Main(args As String()) As Integer
        Dim port = 14330
        Dim dataFolder As String = Nothing, scriptFolder As String = Nothing
        Dim user = "", password = ""
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i).ToLowerInvariant()
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--data" : dataFolder = args(i + 1)
                Case "--scripts" : scriptFolder = args(i + 1)
                Case "--user" : user = args(i + 1)
                Case "--password" : password = args(i + 1)
                Case Else
                    Console.Error.WriteLine("unknown option " & args(i))
                    Return 2
            End Select
        Next
        If dataFolder Is Nothing OrElse scriptFolder Is Nothing Then
            Console.Error.WriteLine("usage: SqlServer [--port N] --data <folder> --scripts <folder> [--user U] [--password P]")
            Return 2
        End If

        Dim engine As New SqlEngine(dataFolder, scriptFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim conn As New TdsConnection(client, engine, user, password)
            Dim t As New Thread(AddressOf conn.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    ' One line per failing statement: the error and the start of the SQL.
    Public Sub LogFailure(message As String, sql As String)
        Dim text = If(sql, "").Replace(vbCr, " ").Replace(vbLf, " ")
        If text.Length > 200 Then text = text.Substring(0, 200)
        Console.WriteLine("error: " & message & " | sql: " & text)
    End Sub

End Module
