Imports System.IO

<Collection("Site")>
Public Class LoginTests
    Private ReadOnly mSite As Site

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    <Fact>
    Public Sub LoginPageRunsTheLicenceCheckAndAsksForTheUser()
        Dim vBrowser = mSite.NewBrowser()
        Dim vPage = vBrowser.Get("default.aspx")
        Assert.Contains("GetUsuario", vPage)
        Assert.Contains("GetSenha", vPage)
        Assert.Contains("cmdOK", vPage)
        ' with no key stored, the check writes its own trial key (Mono keeps the registry under HOME)
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(mSite.HomeDir, ".mono", "registry"), "values.xml", SearchOption.AllDirectories))

        ' Both fields are posted empty as a click on the cmdOK image button (cmdOK.x and cmdOK.y
        ' carry the click point), so the page's own validation runs and must stop at the
        ' missing-user message instead of signing in.
        Dim vAnswer = vBrowser.PostBack("default.aspx", vPage, New Dictionary(Of String, String) From {
            {"GetUsuario", ""}, {"GetSenha", ""}, {"cmdOK.x", "1"}, {"cmdOK.y", "1"}})
        Assert.Contains("O usuário não foi preenchido", vAnswer)
    End Sub
End Class
