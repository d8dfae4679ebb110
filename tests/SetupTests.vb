Imports System.IO

' The connection setup tool (_admin/frm_setup.aspx), reached from the login page opened as localhost.
' It rewrites web.config, so it runs on a site of its own rather than the shared one.
Public Class SetupTests
    Implements IClassFixture(Of Site)
    ''' <summary>
    ''' The class's tests share this Site and run one at a time, so each one sees web.config as the
    ''' earlier ones left it.
    ''' </summary>
    Private ReadOnly mSite As Site

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    ''' <summary>
    ''' Posting the login page back with click coordinates for the image button cmdTool leads,
    ''' through the redirect HttpClient follows, to the setup page; callers check LastUrl for that.
    ''' </summary>
    Private Function OpenSetup(ByVal vBrowser As Browser) As String
        Return vBrowser.PostBack("default.aspx", vBrowser.Get("default.aspx"), New Dictionary(Of String, String) From {{"cmdTool.x", "1"}, {"cmdTool.y", "1"}})
    End Function

    ''' <summary>
    ''' Every hidden field of vPage rides along, view state included, so vPage must be the setup
    ''' page itself; an empty password or folder is posted as an empty field, not left out.
    ''' </summary>
    Private Shared Function Post(ByVal vBrowser As Browser, ByVal vPage As String, ByVal vButton As String, ByVal vPassword As String, ByVal vFolder As String) As String
        Return vBrowser.PostBack("_admin/frm_setup.aspx", vPage, New Dictionary(Of String, String) From {
            {vButton & ".x", "1"}, {vButton & ".y", "1"}, {"txtSenha", vPassword}, {"txtPathFoto", vFolder}})
    End Function

    <Fact>
    Public Sub SetupShowsTheSettingsAndWritesThemIntoWebConfig()
        Dim vConfig = Path.Combine(mSite.SiteDir, "web.config")
        ' Saving refuses a missing folder, so this one is created first; CreateDirectory also
        ' succeeds when it already exists.
        Dim vFolder = Directory.CreateDirectory(Path.Combine(mSite.Root, "fotos")).FullName
        ' Only the host changes, so the request still reaches this site's own port.
        Dim vBrowser = New Browser(mSite.BaseUrl.Replace("127.0.0.1", "localhost"))
        Dim vPage = OpenSetup(vBrowser)
        Assert.EndsWith("/_admin/frm_setup.aspx", vBrowser.LastUrl.AbsolutePath)
        Assert.Contains("value=""salao"" name=""GetUsuario""", vPage)
        Assert.Contains("value=""SALAO"" name=""txtDataBaseName""", vPage)
        ' The port is the free one Site wrote over 14330, so it is matched as digits.
        Assert.Matches("value=""127\.0\.0\.1,\d+"" name=""txtServerName""", vPage)
        Assert.DoesNotContain("Salao2026", vPage)

        Dim vAnswer = Post(vBrowser, vPage, "cmdOK", "Salao2026", vFolder)
        ' When the save fails, the answer page becomes the failure message.
        Assert.True(vBrowser.LastUrl.AbsolutePath.EndsWith("/default.aspx"), vAnswer)
        Dim vWritten = File.ReadAllText(vConfig)
        Assert.Contains("key=""PathFoto"" value=""" & vFolder & """", vWritten)
        ' Both passwords are stored as the same hex text rather than as typed, and the test
        ' compares that text verbatim.
        Assert.Contains("key=""Password"" value=""105566E1027B3513FC""", vWritten)
        Assert.Contains("key=""Password_CEP"" value=""105566E1027B3513FC""", vWritten)
        Assert.Contains("key=""DataBaseName_CEP"" value=""CEP""", vWritten)
        Assert.DoesNotContain("Salao2026", vWritten)
        Assert.Contains("tagPrefix=""ajaxToolkit""", vWritten)

        ' The site restarts on what was saved, as IIS restarts it when web.config changes: the page
        ' reads the new folder, and a login still works.
        Assert.Contains("value=""" & vFolder & """ name=""txtPathFoto""", OpenSetup(New Browser(mSite.BaseUrl.Replace("127.0.0.1", "localhost"))))
        Dim vMaster = mSite.NewBrowser()
        vMaster.Login("MASTER", "master")
        Assert.Equal("/frmMenu.aspx", vMaster.LastUrl.AbsolutePath)
    End Sub

    ' "Compactar" gzips the files of the installation's photo folder C:\SYDEVIK\_foto, which host/start
    ' gives a place in the FastCGI server's working folder RUN_DIR/win.
    <Fact>
    Public Sub CompactarGzipsThePhotoFolder()
        ' Only the file is written, so the photo folder must already exist under RUN_DIR;
        ' WriteAllText throws otherwise.
        Dim vFoto = Path.Combine(mSite.Root, "run", "win", "C:", "SYDEVIK", "_foto", "001.PNG")
        File.WriteAllText(vFoto, "foto")
        Dim vBrowser = New Browser(mSite.BaseUrl.Replace("127.0.0.1", "localhost"))
        Dim vAnswer = Post(vBrowser, OpenSetup(vBrowser), "cmdSair0", "Salao2026", "")
        ' The gzip lands beside the original, as 001.PNG.gz.
        Assert.True(File.Exists(vFoto & ".gz"), vAnswer)
    End Sub

    <Fact>
    Public Sub SetupRefusesMissingFolderAndWrongPasswordAndLeavesOnSair()
        Dim vConfig = Path.Combine(mSite.SiteDir, "web.config")
        ' Snapshot taken so the test can prove that the refused saves leave web.config untouched.
        Dim vOriginal = File.ReadAllText(vConfig)
        Dim vBrowser = New Browser(mSite.BaseUrl.Replace("127.0.0.1", "localhost"))
        Dim vPage = OpenSetup(vBrowser)
        Dim vMissing = Path.Combine(mSite.Root, "no-such-folder")
        Dim vAnswer = Post(vBrowser, vPage, "cmdOK", "Salao2026", vMissing)
        Assert.Contains("Não existe o diretório [" & vMissing & "]", vAnswer)

        ' With an existing folder but a wrong password, a login failure for user salao shows in
        ' the ValGetUsuario element.
        vAnswer = Post(vBrowser, vPage, "cmdOK", "errada", mSite.Root)
        Assert.Matches("id=""ValGetUsuario""[^>]*>Login failed for user 'salao'", vAnswer)
        Assert.Equal(vOriginal, File.ReadAllText(vConfig))

        ' vPage is still the setup page, so cmdSair posts back to it and leaves for the login
        ' page.
        Post(vBrowser, vPage, "cmdSair", "", "")
        Assert.EndsWith("/default.aspx", vBrowser.LastUrl.AbsolutePath)
    End Sub
End Class
