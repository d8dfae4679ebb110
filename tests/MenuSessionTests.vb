Imports System.Xml.Linq

' Main menu (frmMenu), the operator's session endpoints of servcomanda and the error page,
' called over HTTP as the pages and their script call them.
<Collection("Site")>
Public Class MenuSessionTests
    Private ReadOnly mSite As Site
    ''' <summary>
    ''' Shared because xUnit builds a new test-class object for each test; tests of one class run
    ''' one at a time, so the flag needs no lock.
    ''' </summary>
    Private Shared mOperador As Boolean

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    ' Operator T5OPER (password oper5): a professional with the rights CMD (1000) and LIS (7000)
    ' only, discounts up to 10% on services and 5% on products; made once through the staff endpoint.
    Private Sub Operador()
        If mOperador Then Return
        NewStaff(mSite.Master(), "T5OPER", "Operador", "txtSenha", "oper5", "cboTipoProf", "P", "chkHabWeb", "1", "txtPerDesSer", "10", "txtPerDesPro", "5",
                 "HABI_1000", "1", "HABI_7000", "1")
        ' Set only after NewStaff returns, so a failed creation is tried again by the next test
        ' that calls Operador.
        mOperador = True
    End Sub

    <Fact>
    Public Sub MenuShowsTheItemsOfTheUsersRights()
        Operador()
        Dim vAnon = mSite.NewBrowser()
        vAnon.Get("frmMenu.aspx")
        ' LastUrl is the address reached after redirects, so an anonymous request for the menu
        ' ends on the sign-in page.
        Assert.Equal("/default.aspx", vAnon.LastUrl.AbsolutePath)

        Dim vMenu = mSite.Master().Get("frmMenu.aspx")
        Assert.Contains("<span id=""UserID"">Master</span>", vMenu)
        For Each vLink In {"_comanda/frmAbreElradex.aspx", "_comanda/frmAgenda.aspx", "_report/frmFechamento.aspx",
                           "_report/frmReport.aspx", "_report/frmEstatistica.aspx", "_config/frmConSalao.aspx"}
            Assert.Contains("href=""" & vLink & """", vMenu)
        Next
        ' The menu depends on the user's rights rather than showing everything to Master:
        ' frmTermProf appears for the professional operator below but not here.
        Assert.DoesNotContain("frmTermProf.aspx", vMenu)

        Dim vOper = mSite.NewBrowser()
        vMenu = vOper.Login("T5OPER", "oper5")
        Assert.Equal("/frmMenu.aspx", vOper.LastUrl.AbsolutePath)
        ' The name is shown with only its first letter in upper case: T5OPER becomes T5oper, as
        ' MASTER becomes Master.
        Assert.Contains("<span id=""UserID"">T5oper</span>", vMenu)
        For Each vLink In {"_comanda/frmAbreElradex.aspx", "_comanda/frmAgenda.aspx", "_comanda/frmTermProf.aspx", "_report/frmReport.aspx"}
            Assert.Contains("href=""" & vLink & """", vMenu)
        Next
        For Each vLink In {"_report/frmFechamento.aspx", "_report/frmEstatistica.aspx", "_config/frmConSalao.aspx"}
            Assert.DoesNotContain(vLink, vMenu)
        Next
    End Sub

    <Fact>
    Public Sub SignInSwitchesTheOperator()
        Operador()
        Dim vBrowser = mSite.Master()
        ' Modo 0 switches the operator inside the master's session, so the later menu request
        ' shows T5oper's rights without a new sign-in.
        Dim vXml = vBrowser.Cmd("SEG_Login", "GetUsuario", "T5OPER", "GetSenha", "oper5", "Modo", "0")
        Assert.Equal("0", vXml.Element("erro").Value)
        Assert.Equal("T5oper", vXml.Element("gsNomUsuCxa").Value)
        ' The limits come back as text; Val reads the leading number and CDec turns it into a
        ' Decimal to compare with 10D and 5D.
        Assert.Equal(10D, CDec(Val(vXml.Element("gMaxDesCxa").Value)))
        Assert.Equal(5D, CDec(Val(vXml.Element("gMaxDesProCxa").Value)))
        Assert.Equal(vXml.Element("gCodFunVal").Value, vXml.Element("gsCodUsuCxa").Value)
        Dim vMenu = vBrowser.Get("frmMenu.aspx")
        Assert.Contains("<span id=""UserID"">T5oper</span>", vMenu)
        Assert.DoesNotContain("_config/frmConSalao.aspx", vMenu)
    End Sub

    <Fact>
    Public Sub SignInWithAWrongPasswordIsRefused()
        Dim vBrowser = mSite.Master()
        ' A refused sign-in leaves the session's operator as it was, which the menu check below
        ' confirms.
        Dim vXml = vBrowser.Cmd("SEG_Login", "GetUsuario", "001", "GetSenha", "errada", "Modo", "0")
        Assert.Equal("1", vXml.Element("erro").Value)
        Assert.Equal("Senha Invalida", vXml.Element("msgerr").Value)
        Assert.Contains("<span id=""UserID"">Master</span>", vBrowser.Get("frmMenu.aspx"))
    End Sub

    <Fact>
    Public Sub DiscountNeedsASupervisorWithinHisLimitAndTheDiscountRight()
        Operador()
        Dim vBrowser = mSite.Master()
        ' Modo 3 with 8% passes for T5OPER, whose service limit is 10%, and yields its code. Modo
        ' 4 with 6% is refused, and the message quotes 5,00%, the product limit.
        Dim vOper = vBrowser.Cmd("SEG_Login", "GetUsuario", "T5OPER", "GetSenha", "oper5", "Modo", "3", "PerDesc", "8").Element("gCodFunVal").Value
        Dim vXml = vBrowser.Cmd("SEG_Login", "GetUsuario", "T5OPER", "GetSenha", "oper5", "Modo", "4", "PerDesc", "6")
        Assert.Equal("Desconto acima do permitido para este usuario [5,00%]", vXml.Element("msgerr").Value)
        vXml = vBrowser.Cmd("SEG_Login", "GetUsuario", "NINGUEM", "GetSenha", "x", "Modo", "3", "PerDesc", "1")
        Assert.Equal("1|Usuario nao cadastrado", vXml.Element("erro").Value & "|" & vXml.Element("msgerr")?.Value)
        ' Staying within the limit is not enough: SEG_PegaHabSalao refuses T5OPER for lacking the
        ' discount right, while the master's code passes.
        vXml = vBrowser.Cmd("SEG_PegaHabSalao", "UserID", vOper)
        Assert.Equal("1", vXml.Element("erro").Value)
        Assert.Equal("Usuario sem permissao para dar desconto", vXml.Element("msgerr").Value)
        Dim vMaster = vBrowser.Cmd("SEG_Login", "GetUsuario", "MASTER", "GetSenha", "master", "Modo", "4", "PerDesc", "0").Element("gCodFunVal").Value
        Assert.Equal("0", vBrowser.Cmd("SEG_PegaHabSalao", "UserID", vMaster).Element("erro").Value)
        ' The same request from a session signed in as T5OPER is refused, so the answer depends on
        ' the calling session as well as on the UserID sent.
        Dim vOperador = mSite.NewBrowser()
        vOperador.Login("T5OPER", "oper5")
        Assert.Equal("1", vOperador.Cmd("SEG_PegaHabSalao", "UserID", vMaster).Element("erro").Value) ' the master's id, signed in elsewhere
    End Sub

    <Fact>
    Public Sub KeepAliveAnswersWhileSignedIn()
        ' DisableFormatting gives the exact one-line XML, so the answer may hold nothing but erro
        ' 0.
        Assert.Equal("<xmldata><erro>0</erro></xmldata>", mSite.Master().Cmd("SESSION_OK").ToString(SaveOptions.DisableFormatting))
    End Sub

    <Fact>
    Public Sub SignOffEndsTheOperatorsSession()
        Dim vBrowser = mSite.Master()
        Assert.Equal("0", vBrowser.Cmd("SEG_Logoff").Element("erro").Value)
        ' After SEG_Logoff the same browser gets erro 9, the no-session code, and the menu
        ' redirects it to the sign-in page.
        Assert.Equal("9", vBrowser.Cmd("SESSION_OK").Element("erro").Value)
        vBrowser.Get("frmMenu.aspx")
        Assert.Equal("/default.aspx", vBrowser.LastUrl.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WithoutASessionEveryTipoSendsToTheErrorPage()
        Dim vBrowser = mSite.NewBrowser()
        ' Without a session, DPI_AlteraData answers erro 9 with an absolute href to the error
        ' page, which the test then follows.
        Dim vXml = vBrowser.Cmd("DPI_AlteraData", "Data", "05/03/2024")
        Assert.Equal("9", vXml.Element("erro").Value)
        Dim vHref = New Uri(vXml.Element("href").Value)
        Assert.Equal("/_erro/frmErro.aspx", vHref.AbsolutePath)
        ' Only the path and query are kept, without the leading slash, as the other Get calls pass
        ' their pages.
        Dim vPage = vBrowser.Get(vHref.PathAndQuery.TrimStart("/"c))
        ' The raw HTML carries the accented letters as numeric entities, so the expected text is
        ' written with them.
        Assert.Contains("Sess&#227;o Expirada ou Usu&#225;rio n&#227;o Permitido", vPage)
        Assert.Contains("href=""../default.aspx""", vPage)
    End Sub

    <Fact>
    Public Sub ChangingTheWorkingDateChangesTheComandasDate()
        Dim vBrowser = mSite.Master()
        Assert.Equal("0", vBrowser.Cmd("DPI_AlteraData", "Data", "05/03/2024").Element("erro").Value)
        ' DPI_ListaComanda in Modo 1 reports the working date as DataAtual in dd/MM/yyyy form.
        Assert.Equal("05/03/2024", vBrowser.Cmd("DPI_ListaComanda", "Modo", "1").Element("DataAtual").Value)
    End Sub

    <Fact>
    Public Sub ABadWorkingDateIsRefused()
        Dim vBrowser = mSite.Master()
        ' 31/02/2024 is well-shaped but no such day exists, so the service checks the date itself,
        ' not only its format; the working date then stays at today.
        Dim vXml = vBrowser.Cmd("DPI_AlteraData", "Data", "31/02/2024")
        Assert.Equal("1", vXml.Element("erro").Value)
        Assert.Equal("Data Invalida", vXml.Element("msgerr").Value)
        Assert.Equal(Format(Now, "dd/MM/yyyy"), vBrowser.Cmd("DPI_ListaComanda", "Modo", "1").Element("DataAtual").Value)
    End Sub
End Class
