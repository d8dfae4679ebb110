' Runs as a custom setup step that prepares a local SQL Server named instance for the web
' application. Install checks that the instance's Windows service exists. If it does not, Install
' opens a download page and fails the installation. Otherwise it starts the service if it is
' stopped, connects to master with integrated security, and attaches two databases from a fixed
' folder. Every path that does not fail then opens the application's welcome page. Each progress
' or error message goes through gWebGravaLog, which sends it to a web service together with the OS
' serial number, machine name and OS version.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Management

<RunInstaller(True)> _
Public Class Installer1
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Holds the designer-created components; Dispose releases them.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if releasing the components throws.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Install needs the local SQL Server instance named SYDEVIK and the database files in
    ''' C:\SYDEVIK. Attach errors are only logged, and the welcome page opens whether or not they
    ''' succeeded.
    ''' </summary>
    Public Overrides Sub Install(ByVal statesaver As System.Collections.IDictionary)
        ' The base Install runs first, so the standard installer steps happen before the database
        ' work.
        MyBase.Install(statesaver)

        Dim lExisteServer As Boolean = False

        Dim lDirectory As String = "C:\SYDEVIK"
        Dim lServerName As String = System.Environment.MachineName

        Dim sc As ServiceController
        Dim ServiceName As String
        Dim lExisteServico As Boolean = False

        ServiceName = "MSSQL$SYDEVIK"
        ' Creating a ServiceController does not check the service. Reading Status throws when the
        ' service is absent, and the Catch below uses that to detect it.
        sc = New ServiceController(ServiceName)
        Try
            Call gWebGravaLog("MSSQL$SYDEVIK: " & sc.Status.ToString())
            lExisteServico = True
        Catch ex As Exception
            Call gWebGravaLog("Não tem MSSQL$SYDEVIK Instalado")
            lExisteServico = False
        End Try

        If Not lExisteServico Then
            MsgBox("Atenção, não tem o SQL Server instalado! você será direcionado a página para que faça a instalação.", vbExclamation)
            Call gWebGravaLog("Desistiu da instalação")
            NavigateWebURL("https://www.microsoft.com/pt-br/download/details.aspx?id=1695", "default")
            ' Throwing InstallException makes the installer report failure and roll back. The
            ' welcome page is therefore never opened on this path.
            Throw New System.Configuration.Install.InstallException("SQL Server não foi instalado")
        End If

        If lExisteServico Then

            lExisteServer = True

            ' Only Stopped or StopPending trigger a start. Any other state leaves lExisteServer
            ' True. WaitForStatus has no timeout, so it blocks until the service is Running.
            If sc.Status.Equals(ServiceControllerStatus.Stopped) _
            Or sc.Status.Equals(ServiceControllerStatus.StopPending) Then
                ' Start the service if the current status is 
                ' stopped or stop pending.
                Try
                    ' Start the service, and wait until its status 
                    ' is "Running".
                    sc.Start()
                    sc.WaitForStatus(ServiceControllerStatus.Running)

                    ' Display the current service status.
                    Call gWebGravaLog("The service is now " & sc.Status.ToString())

                    lExisteServer = True
                Catch ex As Exception
                    Call gWebGravaLog("Error in starting the service: " & ex.Message)
                    ' A failed start skips the connection and the attaches, but the welcome page
                    ' still opens.
                    lExisteServer = False
                End Try
            End If

            If lExisteServer Then
                ' existe

                Dim lConn_Ori As String

                Dim lDbConnec As Boolean = True
                Dim MyConnection_Ori As SqlConnection = Nothing

                ' ".\SYDEVIK" is the named instance on this machine. Integrated security connects
                ' as the account running the installer.
                lConn_Ori = "Server=.\SYDEVIK; INITIAL CATALOG=master;Integrated Security=True;"

                ' Any connection failure is logged and clears lDbConnec, which skips both
                ' attaches.
                Try
                    MyConnection_Ori = New SqlConnection(lConn_Ori)
                    MyConnection_Ori.Open()
                Catch sqlEx As SqlException
                    Call gWebGravaLog("Connect WM:" & sqlEx.Message.ToString())
                    lDbConnec = False
                Catch ex As Exception
                    Call gWebGravaLog("Connect WM:" & ex.Message.ToString())
                    lDbConnec = False
                End Try

                If lDbConnec Then
                    ' passou para o proximo passo

                    Dim vSQL As String = ""

                    vSQL = ""
                    ' Each sp_attach_db call is built as text, pointing at fixed file names inside
                    ' lDirectory.
                    vSQL = vSQL & "sp_attach_db "
                    vSQL = vSQL & "    @dbname      = 'SalaoCabNW', "
                    vSQL = vSQL & "    @filename1   = '" & lDirectory & "\SalaoCabNW.mdf', "
                    vSQL = vSQL & "    @filename2   = '" & lDirectory & "\SalaoCabNW.ldf' "

                    ' gSubExecutaSQL returns False on failure and leaves its message in gsErro. A
                    ' failed first attach does not stop the second.
                    If Not gSubExecutaSQL(MyConnection_Ori, vSQL) Then
                        ' deu erro
                        Call gWebGravaLog("Erro Attach SalaoCabNW:" & gsErro)
                    Else
                        ' passou
                        Call gWebGravaLog("Attachou SalaoCabNW")
                    End If

                    vSQL = ""
                    vSQL = vSQL & "sp_attach_db "
                    vSQL = vSQL & "    @dbname      = 'CEP', "
                    ' Only the data file is listed for CEP.
                    vSQL = vSQL & "    @filename1   = '" & lDirectory & "\CEP_Data.mdf' "

                    If Not gSubExecutaSQL(MyConnection_Ori, vSQL) Then
                        ' deu erro
                        Call gWebGravaLog("Erro Attach CEP:" & gsErro)
                    Else
                        ' passou
                        Call gWebGravaLog("Attachou CEP")
                    End If

                    ' The connection is closed only on the branch where it was opened.
                    MyConnection_Ori.Close()
                End If

            End If

        End If

        NavigateWebURL("http://localhost/salaocab/_welcome/welcome.aspx", "default")

    End Sub

    ''' <summary>
    ''' With "default", the URL goes straight to Process.Start, so the shell opens it with the
    ''' default handler. Any other value is tried as a browser executable, and on any exception the
    ''' call falls back to the shell.
    ''' </summary>
    Private Sub NavigateWebURL(ByVal URL As String, _
                               Optional ByVal browser As String = "default")
        If Not browser = "default" Then
            Try
                Process.Start(browser, URL)
            Catch ex As Exception
                Process.Start(URL)
            End Try
        Else
            Process.Start(URL)
        End If
    End Sub

    Public Sub gWebGravaLog(ByVal vLog As String)
        ' Each call creates its own service proxy and releases it afterwards. Every message
        ' carries the fixed tag INSTALL_SAL, which sets installer messages apart.
        Dim wsLog As br.com.sydevik.www.validaempresa
        Dim lSerial As String
        Dim lComputerName As String
        Dim lOSVersion As String
        lSerial = gFunPegaSerialNumber()
        lComputerName = System.Environment.MachineName
        lOSVersion = System.Environment.OSVersion.Version.ToString
        wsLog = New br.com.sydevik.www.validaempresa
        wsLog.gravalog(lSerial, "INSTALL_SAL", vLog, lOSVersion, lComputerName)
        wsLog = Nothing
    End Sub

    Public Function gFunPegaSerialNumber() As String

        'pega serial number do S.O.
        Dim searcher As _
            New ManagementObjectSearcher _
            ("Select * from Win32_OperatingSystem")

        Dim information As ManagementObjectCollection = _
            searcher.Get

        Dim vSerialNumber As String
        Dim info As ManagementObject
        For Each info In information
            vSerialNumber = info("SerialNumber").ToString

        Next

        gFunPegaSerialNumber = vSerialNumber

    End Function
End Class
