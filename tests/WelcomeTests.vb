Imports System.Net
Imports System.Net.NetworkInformation

' First-run pages: accept the terms, register, instructions.
<Collection("Site")>
Public Class WelcomeTests
    ''' <summary>
    ''' Shared fixture from the "Site" collection; each test opens its own browser from it, so
    ''' cookies and page state are not shared between tests.
    ''' </summary>
    Private ReadOnly mSite As Site

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    ''' <summary>
    ''' Builds the posted form as name/value pairs, always starting with cmdIniciar.x and
    ''' cmdIniciar.y, which is how an image button's click is submitted; later pairs overwrite
    ''' earlier keys, and an odd count throws on the missing value.
    ''' </summary>
    Private Shared Function Fields(ParamArray vPairs() As String) As Dictionary(Of String, String)
        Dim vFields As New Dictionary(Of String, String) From {{"cmdIniciar.x", "1"}, {"cmdIniciar.y", "1"}}
        For i = 0 To vPairs.Length - 1 Step 2
            vFields(vPairs(i)) = vPairs(i + 1)
        Next
        Return vFields
    End Function

    <Fact>
    Public Sub TermsMustBeTickedBeforeRegistering()
        Dim vBrowser = mSite.NewBrowser()
        Dim vPage = vBrowser.Get("_welcome/welcome.aspx")
        ' Posting with only the button fields leaves chkAgree out, which stands for an unticked
        ' box.
        Dim vAnswer = vBrowser.PostBack("_welcome/welcome.aspx", vPage, Fields())
        Assert.Contains("alert('Não foi selecionado o aceite de termos e condições')", vAnswer)
        Assert.EndsWith("/_welcome/welcome.aspx", vBrowser.LastUrl.AbsolutePath)

        ' Reuses the first page's state rather than the refused answer, so only chkAgree differs
        ' from the first post.
        vAnswer = vBrowser.PostBack("_welcome/welcome.aspx", vPage, Fields("chkAgree", "on"))
        Assert.EndsWith("/_welcome/welcome_register.aspx", vBrowser.LastUrl.AbsolutePath)
        Assert.Contains("txtEMail", vAnswer)
    End Sub

    <Fact>
    Public Sub RegistrationRefusesMissingOrInvalidEMailAndShortContact()
        Dim vBrowser = mSite.NewBrowser()
        Dim vPage = vBrowser.Get("_welcome/welcome_register.aspx")
        ' A blank-space e-mail is expected to count as unfilled, not as invalid.
        Dim vAnswer = vBrowser.PostBack("_welcome/welcome_register.aspx", vPage, Fields("txtEMail", " ", "txtNomContato", "Ana"))
        Assert.Matches("id=""Val_txtEMail""[^>]*>EMail não foi preenchido<", vAnswer)
        vAnswer = vBrowser.PostBack("_welcome/welcome_register.aspx", vPage, Fields("txtEMail", "ana@salao", "txtNomContato", "Ana"))
        Assert.Matches("id=""Val_txtEMail""[^>]*>EMail inválido<", vAnswer)
        ' The e-mail is now valid, so only the contact check can fail; " A " is expected to be
        ' refused with the "must be filled" message.
        vAnswer = vBrowser.PostBack("_welcome/welcome_register.aspx", vPage, Fields("txtEMail", "ana@salao.com.br", "txtNomContato", " A "))
        Assert.Matches("id=""Val_txtNomContato""[^>]*>Contato deve ser preenchida<", vAnswer)
        Assert.EndsWith("/_welcome/welcome_register.aspx", vBrowser.LastUrl.AbsolutePath)
    End Sub

    ' The maker's registration database cannot be reached here: the code skips it and goes on.
    <Fact>
    Public Sub RegistrationWithValidDataGoesOnToTheInstructions()
        Dim vBrowser = mSite.NewBrowser()
        Dim vPage = vBrowser.Get("_welcome/welcome_register.aspx")
        Dim vAnswer = vBrowser.PostBack("_welcome/welcome_register.aspx", vPage,
            Fields("txtEMail", "ana@salao.com.br", "txtNomContato", "Ana", "txtNomEmp", "Salão da Ana", "txtNumTel", "1133334444"))
        Assert.EndsWith("/_welcome/welcome_instrucao.aspx", vBrowser.LastUrl.AbsolutePath)
        Assert.Contains("lblMyIP", vAnswer)
    End Sub

    <Fact>
    Public Sub InstructionsShowThisServersAddressAndStartTheSystem()
        Dim vBrowser = mSite.NewBrowser()
        Dim vPage = vBrowser.Get("_welcome/welcome_instrucao.aspx")
        ' If the span is absent, the captured value is empty and IPAddress.Parse throws, failing
        ' the test.
        Dim vShown = Text.RegularExpressions.Regex.Match(vPage, "<span id=""lblMyIP"">([^<]+)</span>").Groups(1).Value
        ' Gathers every unicast address on the machine running the tests, so the page must report
        ' one of them.
        Dim vMine = NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(n) n.GetIPProperties().UnicastAddresses).Select(Function(a) a.Address)
        Assert.Contains(IPAddress.Parse(vShown), vMine)

        ' Only the button fields are posted; clicking is expected to open default.aspx.
        Dim vAnswer = vBrowser.PostBack("_welcome/welcome_instrucao.aspx", vPage, Fields())
        Assert.EndsWith("/default.aspx", vBrowser.LastUrl.AbsolutePath)
        Assert.Contains("GetUsuario", vAnswer)
    End Sub
End Class
