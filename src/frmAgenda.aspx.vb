Imports System.Configuration

Public Class frmAgenda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included; the date field is set to today in
    ''' day/month/four-digit-year form on the first request only.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim vConexao As String = ""
        '
        '----------------------------------------------------------------------------
        '-- Recupera os Parametros de Conexao com o Banco de Dados
        '----------------------------------------------------------------------------
        If Session("UserDB") = "WinMode" Then
            ' WinMode uses Windows login against a local file database and takes no credentials
            ' from the session.
            vConexao = "data source=.\SQLEXPRESS;" & _
            "Integrated Security=SSPI;" & _
            "AttachDBFilename=|DataDirectory|\SalaoCabNW.mdf;" & _
            "User Instance=true"
        Else
            ' A missing ServerName or DataBaseName setting makes Trim throw.
            vConexao = "server=" + System.Configuration.ConfigurationManager.AppSettings("ServerName").Trim() + _
                                ";User ID=" + _
                                Session("UserDB") + _
                                ";Password=" + _
                                Session("Password") + _
                                ";database=" + _
                                System.Configuration.ConfigurationManager.AppSettings("DataBaseName").Trim() + _
                                ""
        End If
        '
        '----------------------------------------------------------------------------
        '--- Confirma se Existe Usuario e Senha... Responsabilidade do Frame Set
        '----------------------------------------------------------------------------
        If Session("gsUserID") = "" Then
            ' A missing session value compares equal to "", so an expired session also redirects
            ' here. The redirect ends the request, so nothing below runs for visitors who are not
            ' logged in.
            Response.Redirect("../default.aspx?urldest=" & Server.UrlEncode("_comanda\frmAgenda.aspx"))
        Else
            gsCodUsuCxa.Value = Crypt(CStr(Session("gsUserID")), gWordCrypt)
            UserID.InnerHtml = Session("gsUserName")
        End If
        '
        '----------------------------------------------------------------------------
        '--- Configura o objeto MAGCombo
        '----------------------------------------------------------------------------
        txtNomCli.Connection = vConexao
        txtNomCli.onChange = "txtNomCli_onchange();"
        '
        '----------------------------------------------------------------------------
        '--- Inicializa Controles
        '----------------------------------------------------------------------------
        If Not IsPostBack Then
            txtDtaAlt.Text = Format(Now(), "dd/MM/yyyy")
        End If
        '
    End Sub

End Class
