Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Security
Imports System.Net.Mail
Imports System.Web.Configuration
Imports System.IO

''' <summary>
''' Lets an operator view, test and save the database and photo-folder settings kept in appSettings,
''' then restarts the site on them. Page_Load fills the fields from appSettings on the first request
''' only. cmdOK_Click checks that the photo folder exists and opens a test connection to the main
''' database, stopping without saving on either failure. It then tries a second catalog named CEP,
''' writes the settings to web.config and unloads the application before redirecting. The CEP keys
''' are filled only when that second connection opened, otherwise they are blanked.
''' </summary>
Public Class frm_setup
    Inherits System.Web.UI.Page

#Region "Eventos"

    ''' <summary>
    ''' Filling only when not a postback keeps what the user typed. Each of the four keys must
    ''' exist, since Trim on a missing setting (Nothing) raises NullReferenceException.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            GetUsuario.Text = ConfigurationManager.AppSettings("UserID").Trim
            txtServerName.Text = ConfigurationManager.AppSettings("ServerName").Trim
            txtDataBaseName.Text = ConfigurationManager.AppSettings("DataBaseName").Trim
            txtPathFoto.Text = ConfigurationManager.AppSettings("PathFoto").Trim

        End If
    End Sub

    '--------------------------------------------------------------------------------------
    Protected Sub cmdSair_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSair.Click
        Response.Redirect("../default.aspx")
    End Sub
    '--------------------------------------------------------------------------------------
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOK.Click
        Dim Cn As New SqlConnection
        Dim ConnectionString As String
        Dim ConnectionStringCep As String
        '-----------------------------------------------------------------
        ConnectionString = ""
        ConnectionStringCep = ""
        ' An empty password box keeps the stored password, read back through Decrypt with the same
        ' gWordCrypt that Crypt uses when saving below.
        If txtSenha.Text = "" Then
            txtSenha.Text = Decrypt(ConfigurationManager.AppSettings("Password").Trim, gWordCrypt)
        End If
        '-----------------------------------------------------------------
        '---- verifica se diretorio existe -------------------------------
        If Not Directory.Exists(txtPathFoto.Text) Then
            Val_txtPathFoto.IsValid = False
            Val_txtPathFoto.ErrorMessage = "Não existe o diretório" & " [" & txtPathFoto.Text & "]"
            txtPathFoto.Focus()
            Exit Sub
        End If

        '---- verifica conexão -------------------------------------------
        If GetUsuario.Text = "WinMode" Then
            ConnectionString = "data source=.\SQLEXPRESS;Integrated Security=SSPI;AttachDBFilename=|DataDirectory|\SalaoCabNW.mdf;User Instance=true"
        Else
            ' The builder formats the typed values into the string. Reusing it with only
            ' InitialCatalog changed gives the CEP string the same server and credentials.
            Dim csb As New SqlConnectionStringBuilder()
            csb.DataSource = txtServerName.Text
            csb.UserID = GetUsuario.Text
            csb.Password = txtSenha.Text
            csb.InitialCatalog = txtDataBaseName.Text
            ConnectionString = csb.ConnectionString
            csb.InitialCatalog = "CEP"
            ConnectionStringCep = csb.ConnectionString
        End If

        ' Any failure here, such as a bad login, an unreachable server or a malformed string,
        ' shows its message on the user validator and leaves web.config untouched.
        Try
            Cn = New SqlConnection(ConnectionString)
            Cn.Open()
        Catch ex As System.Data.SqlClient.SqlException
            ValGetUsuario.IsValid = False
            ValGetUsuario.ErrorMessage = ex.Message
            GetUsuario.Focus()
            Exit Sub

        Catch ex As Exception
            ValGetUsuario.IsValid = False
            ValGetUsuario.ErrorMessage = ex.Message
            GetUsuario.Focus()
            Exit Sub
        End Try

        Cn.Close()
        ' The CEP catalog is optional: a failure only clears isOk, and saving goes on.
        Dim isOk As Boolean = True
        Try
            Cn = New SqlConnection(ConnectionStringCep)
            Cn.Open()
        Catch ex As System.Data.SqlClient.SqlException
            isOk = False

        Catch ex As Exception
            isOk = False
        End Try
        Cn.Close()

        '---- grava dados no arquivo web.config --------------------------
        Dim vMapa As New WebConfigurationFileMap
        ' Mapping "/" to this application's physical folder makes OpenMappedWebConfiguration open
        ' this site's own web.config for writing.
        vMapa.VirtualDirectories.Add("/", New VirtualDirectoryMapping(HttpRuntime.AppDomainAppPath.TrimEnd("/"c), True))
        Dim configurationFile As System.Configuration.Configuration = WebConfigurationManager.OpenMappedWebConfiguration(vMapa, "/")
        ' Each key must already be present in web.config, because the indexer returns Nothing for
        ' a missing key and setting Value on it throws.
        configurationFile.AppSettings.Settings("UserID").Value = GetUsuario.Text
        configurationFile.AppSettings.Settings("Password").Value = Crypt(txtSenha.Text, gWordCrypt)
        configurationFile.AppSettings.Settings("ServerName").Value = txtServerName.Text
        configurationFile.AppSettings.Settings("DataBaseName").Value = txtDataBaseName.Text

        ' On success the CEP keys copy the main server and credentials with the fixed catalog CEP.
        ' On failure all four become empty strings.
        If isOk Then
            configurationFile.AppSettings.Settings("UserID_CEP").Value = GetUsuario.Text
            configurationFile.AppSettings.Settings("Password_CEP").Value = Crypt(txtSenha.Text, gWordCrypt)
            configurationFile.AppSettings.Settings("ServerName_CEP").Value = txtServerName.Text
            configurationFile.AppSettings.Settings("DataBaseName_CEP").Value = "CEP"
        Else
            configurationFile.AppSettings.Settings("UserID_CEP").Value = ""
            configurationFile.AppSettings.Settings("Password_CEP").Value = ""
            configurationFile.AppSettings.Settings("ServerName_CEP").Value = ""
            configurationFile.AppSettings.Settings("DataBaseName_CEP").Value = ""
        End If

        configurationFile.AppSettings.Settings("PathFoto").Value = txtPathFoto.Text
        ' Modified writes only changed settings. RefreshSection drops the cached appSettings so
        ' later reads in this domain see the new values.
        configurationFile.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
        '---- reinicia o site com os dados gravados ----------------------
        ' Mono does not restart the site for a web.config it saved itself: restart it, as IIS
        ' would. The answer goes out only once the host has let this application go, and the
        ' unload waits until it has gone out, so the next request starts on the saved settings.
        Dim vLiberado As New Threading.ManualResetEvent(False), vEnviado As New Threading.ManualResetEvent(False)
        ' At unload the handler signals vLiberado, then waits up to 30 seconds for vEnviado, so a
        ' response that never finishes cannot hold the unload forever.
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Threading.WaitHandle.SignalAndWait(vLiberado, vEnviado, 30000, False)
        CType(CType(Context, IServiceProvider).GetService(GetType(HttpWorkerRequest)), HttpWorkerRequest).SetEndOfSendNotification(Sub() vEnviado.Set(), Nothing)
        HttpRuntime.UnloadAppDomain()
        ' The 60-second limit lets the redirect go ahead even if the unload handler never runs.
        vLiberado.WaitOne(60000)
        Response.Redirect("../default.aspx")
    End Sub
    '--------------------------------------------------------------------------------------
    Protected Sub cmdSair0_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSair0.Click
        Dim DirInfo As DirectoryInfo
        Dim pathName As String

        ' This fixed folder is separate from the PathFoto setting. GetFiles lists only its
        ' top-level files, and each one is handed to Compress.
        pathName = "C:\SYDEVIK\_foto"
        DirInfo = New DirectoryInfo(pathName)
        '-----------------------------------------------------------------------------
        For Each fiFile As FileInfo In DirInfo.GetFiles
            Compress(fiFile)
        Next

    End Sub

#End Region

End Class
