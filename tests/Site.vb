Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
#Disable Warning BC40000 ' System.Data.SqlClient: only the tests' own database set-up uses it
Imports System.Data.SqlClient

' Starts the site the way the README does (host/start), on free ports, from a copy of src/
' whose web.config points at the SQL Server stand-in's port, with its own data folder and HOME.
Public Class Site
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "garroTo-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly SiteDir As String = Path.Combine(Root, "site")
    Public ReadOnly HomeDir As String = Path.Combine(Root, "home")
    Public ReadOnly BaseUrl As String
    Private ReadOnly mHost As Process
    Private ReadOnly mSqlServer As String

    Public Sub New()
        Dim vRepo = FindRepo()
        Dim vWebPort = FreePort(), vSqlPort = FreePort()
        CopyDir(Path.Combine(vRepo, "src"), SiteDir)
        Dim vConfig = Path.Combine(SiteDir, "web.config")
        mSqlServer = "127.0.0.1," & vSqlPort
        File.WriteAllText(vConfig, File.ReadAllText(vConfig).Replace("127.0.0.1,14330", mSqlServer))
        Directory.CreateDirectory(HomeDir)
        Dim vInfo As New ProcessStartInfo(Path.Combine(vRepo, "host", "start")) With {
            .RedirectStandardOutput = True, .RedirectStandardError = True, .UseShellExecute = False}
        vInfo.Environment("WEB_PORT") = vWebPort.ToString()
        vInfo.Environment("SQL_PORT") = vSqlPort.ToString()
        vInfo.Environment("SITE_DIR") = SiteDir
        vInfo.Environment("DATA_DIR") = Path.Combine(Root, "data")
        vInfo.Environment("RUN_DIR") = Path.Combine(Root, "run")
        vInfo.Environment("HOME") = HomeDir
        mHost = Process.Start(vInfo)
        AddHandler mHost.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing Then Console.Error.WriteLine(e.Data)
        mHost.BeginErrorReadLine()
        Dim vLine As String
        Do
            vLine = mHost.StandardOutput.ReadLine()
            If vLine Is Nothing Then Throw New InvalidOperationException("host/start ended before it served the site")
        Loop Until vLine.Contains("/default.aspx")
        BaseUrl = "http://127.0.0.1:" & vWebPort & "/"
        ' drain the rest of the host's output so it never blocks
        Threading.Tasks.Task.Run(Sub() mHost.StandardOutput.ReadToEnd())
    End Sub

    Public Function NewBrowser() As Browser
        Return New Browser(BaseUrl)
    End Function

    ' The salon database straight through SqlClient, opened, for what the salon's DBA defines in SQL.
    Public Function OpenDatabase() As SqlConnection
        Dim vDb As New SqlConnection("Server=" & mSqlServer & ";Database=SALAO;User ID=salao;Password=Salao2026;Encrypt=False;Pooling=False")
        vDb.Open()
        Return vDb
    End Function

    ' A browser logged in as the master user.
    Public Function Master() As Browser
        Dim vBrowser = NewBrowser()
        vBrowser.Login("MASTER", "master")
        Return vBrowser
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mHost.HasExited Then mHost.Kill(True) : mHost.WaitForExit(10000)
        Try
            Directory.Delete(Root, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Function FindRepo() As String
        Dim vDir = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(vDir, "host", "start"))
            vDir = Path.GetDirectoryName(vDir)
        Loop
        Return vDir
    End Function

    Private Shared Function FreePort() As Integer
        Dim vListener As New TcpListener(IPAddress.Loopback, 0)
        vListener.Start()
        Dim vPort = CType(vListener.LocalEndpoint, IPEndPoint).Port
        vListener.Stop()
        Return vPort
    End Function

    Private Shared Sub CopyDir(ByVal vFrom As String, ByVal vTo As String)
        Directory.CreateDirectory(vTo)
        For Each vFile In Directory.GetFiles(vFrom)
            File.Copy(vFile, Path.Combine(vTo, Path.GetFileName(vFile)))
        Next
        For Each vSub In Directory.GetDirectories(vFrom)
            If Path.GetFileName(vSub) <> "obj" Then CopyDir(vSub, Path.Combine(vTo, Path.GetFileName(vSub)))
        Next
    End Sub
End Class

' One user's browser: keeps the session cookie and posts forms back with their hidden fields.
Public Class Browser
    Private ReadOnly mClient As HttpClient
    Public LastUrl As Uri

    Public Sub New(ByVal vBase As String)
        mClient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True}) With {
            .BaseAddress = New Uri(vBase), .Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    Public Function [Get](ByVal vUrl As String) As String
        Return Read(mClient.GetAsync(vUrl).Result)
    End Function

    ' Posts the page's form back: every input the page holds, overridden by vFields.
    Public Function PostBack(ByVal vUrl As String, ByVal vPage As String, ByVal vFields As Dictionary(Of String, String)) As String
        Dim vForm As New Dictionary(Of String, String)
        For Each vMatch As Match In Regex.Matches(vPage, "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            Dim vName = Regex.Match(vMatch.Value, "name=""([^""]*)""").Groups(1).Value
            vForm(vName) = WebUtility.HtmlDecode(Regex.Match(vMatch.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each vPair In vFields
            vForm(vPair.Key) = vPair.Value
        Next
        Return Read(mClient.PostAsync(vUrl, New FormUrlEncodedContent(vForm)).Result)
    End Function

    ' Logs in through the login page as the browser does; returns the page it lands on.
    Public Function Login(ByVal vUser As String, ByVal vPassword As String) As String
        Return PostBack("default.aspx", [Get]("default.aspx"), New Dictionary(Of String, String) From {
            {"GetUsuario", vUser}, {"GetSenha", vPassword}, {"cmdOK.x", "1"}, {"cmdOK.y", "1"}})
    End Function

    ' Posts a raw text body, as a client script's XMLHttpRequest.send(text) does.
    Public Function PostText(ByVal vUrl As String, ByVal vBody As String) As String
        Return Read(mClient.PostAsync(vUrl, New StringContent(vBody)).Result)
    End Function

    ' The response body as bytes (images).
    Public Function GetBytes(ByVal vUrl As String) As Byte()
        Return mClient.GetByteArrayAsync(vUrl).Result
    End Function

    ' servcomanda.aspx?tipo=NAME&key=value...: the XML answer's root (xmldata).
    Public Function Cmd(ByVal vTipo As String, ByVal ParamArray vArgs As String()) As XElement
        Return Ask("_comanda/servcomanda.aspx", vTipo, vArgs)
    End Function

    ' servtabela.aspx?tipo=NAME&key=value...: the XML answer's root.
    Public Function Tab(ByVal vTipo As String, ByVal ParamArray vArgs As String()) As XElement
        Return Ask("_config/servtabela.aspx", vTipo, vArgs)
    End Function

    ' Passwords (txtSenha, GetSenha) are posted in the body, as the screens send them; the rest goes in the URL.
    Private Function Ask(ByVal vPage As String, ByVal vTipo As String, ByVal vArgs As String()) As XElement
        Dim vUrl = vPage & "?tipo=" & vTipo
        Dim vBody As New Dictionary(Of String, String)
        For i = 0 To vArgs.Length - 1 Step 2
            If vArgs(i) = "txtSenha" OrElse vArgs(i) = "GetSenha" Then
                vBody(vArgs(i)) = vArgs(i + 1)
            Else
                vUrl &= "&" & Uri.EscapeDataString(vArgs(i)) & "=" & Uri.EscapeDataString(vArgs(i + 1))
            End If
        Next
        If vBody.Count = 0 Then Return XElement.Parse([Get](vUrl))
        Return XElement.Parse(Read(mClient.PostAsync(vUrl, New FormUrlEncodedContent(vBody)).Result))
    End Function

    Private Function Read(ByVal vResponse As HttpResponseMessage) As String
        LastUrl = vResponse.RequestMessage.RequestUri
        Return vResponse.Content.ReadAsStringAsync().Result
    End Function
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
