Imports System.Text.RegularExpressions
Imports System.Xml.Linq
#Disable Warning BC40000 ' System.Data.SqlClient: only the salon's DBA defining a package uses it
Imports System.Data.SqlClient

' A cashier logged in on the comanda screen (_comanda/frmAbreElradex.aspx), calling its
' servcomanda endpoints as the screen's client script does.
Public Class Caixa
    ''' <summary>
    ''' The logged-in session; every call this cashier makes goes through it, so the login and its
    ''' cookies carry over to each command.
    ''' </summary>
    Public ReadOnly Browser As Browser
    Public ReadOnly UserID As String ' the screen's gsCodUsuCxa, sent back as UserID

    ''' <summary>
    ''' Logs in before it reads the screen, so the page it loads is the cashier's own. It defaults
    ''' to the MASTER user, and the other tests pass a professional's login and password instead.
    ''' </summary>
    Public Sub New(ByVal vSite As Site, Optional ByVal vUser As String = "MASTER", Optional ByVal vSenha As String = "master")
        Browser = vSite.NewBrowser()
        Browser.Login(vUser, vSenha)
        ' Reads the value attribute of the tag whose id is gsCodUsuCxa, and only when id comes
        ' before value inside that tag. If the page has no such tag, the match fails and
        ' Groups(1).Value is an empty string, which is why the first test asserts that UserID is
        ' not empty.
        UserID = Regex.Match(Browser.Get("_comanda/frmAbreElradex.aspx"), "id=""gsCodUsuCxa""[^>]*value=""([^""]*)""").Groups(1).Value
    End Sub

    ''' <summary>
    ''' Passes the command name and the flat name, value, name, value array to Browser.Cmd
    ''' unchanged; Tab below does the same through Browser.Tab for the configuration screens'
    ''' commands.
    ''' </summary>
    Public Function Cmd(ByVal vTipo As String, ByVal ParamArray vArgs As String()) As XElement
        Return Browser.Cmd(vTipo, vArgs)
    End Function

    Public Function Tab(ByVal vTipo As String, ByVal ParamArray vArgs As String()) As XElement
        Return Browser.Tab(vTipo, vArgs)
    End Function

    ' A new client (the comanda's client form save); returns its code.
    Public Function NovoCliente(ByVal vNome As String) As String
        ' A blank txtCod makes the save create a client. Element reads only a direct child of the
        ' reply, and if CodCli is absent the .Value call throws NullReferenceException.
        Return Cmd("CLI_Grava", "txtCod", "", "txtNomCli", vNome).Element("CodCli").Value
    End Function

    ' A new comanda for the client, the professional (-1: none) as seller (first save); returns its code.
    Public Function NovaComanda(ByVal vCodCli As String, ByVal vNome As String, Optional ByVal vProf As String = "-1") As String
        ' A blank CodElradex makes this a first save that creates the comanda; the header test
        ' expects the returned sayCodElradex to be seven digits.
        Return Cmd("DPI_GravaElradex001", "CodElradex", "", "txtCod", vCodCli, "txtNomCli", vNome, "cboProf", vProf).Element("sayCodElradex").Value
    End Function

    ' Adds or changes a service line (the line's OK button).
    Public Function Servico(ByVal vCod As String, ByVal vCodCli As String, ByVal vServ As String, ByVal vProf As String, ByVal vPreco As String,
                            Optional ByVal vDesc As String = "0", Optional ByVal vPrecoDesc As String = Nothing, Optional ByVal vAssist As String() = Nothing) As XElement
        ' With vAssist Nothing, CBoxAssi is "0". With any array, even an empty one, it is "999".
        ' lblPrecoItem falls back to vPreco, so a call with price "50" and no discounted price
        ' sends 50 twice. Servico(..., "50", "10", "45") sends 50 as the price without discount,
        ' 45 as the line price and 10 as the discount.
        Dim vArgs As New List(Of String) From {"CodElradex", vCod, "txtCod", vCodCli, "CBoxTipo", vServ, "CBoxProf", vProf, "UserID", UserID,
            "CBoxAssi", If(vAssist Is Nothing, "0", "999"), "txtDesc", vDesc, "lblPrecoItemSemDesc", vPreco, "lblPrecoItem", If(vPrecoDesc, vPreco)}
        ' If(vAssist, {}) runs the loop zero times when there are no assistants; otherwise each
        ' assistant code adds its own ChkAssist_<code> = "1" pair, like the screen's ticked boxes.
        For Each vA In If(vAssist, {})
            vArgs.AddRange({"ChkAssist_" & vA, "1"})
        Next
        ' Returns the whole reply, so tests can read txtTotalServ, Flapacote or msgerr from it,
        ' including refusals.
        Return Cmd("DPI_GravaItem", vArgs.ToArray())
    End Function

    ' Saves the comanda's totals (the screen's save button).
    Public Sub Totais(ByVal vCod As String, ByVal vServ As String, Optional ByVal vProd As String = "0", Optional ByVal vEstac As String = "0", Optional ByVal vHora As String = "")
        ' Asserts erro = "0" here, so a refused save fails the calling test at once. Pending,
        ' paid, discount and pre-sale totals go as zero, and a blank vHora sends no parking hour.
        Assert.Equal("0", Cmd("DPI_GravaElradex003", "CodElradex", vCod, "txtTotalProd", vProd, "txtTotalEstac", vEstac, "txtTotalServ", vServ,
                              "txtTotalPend", "0", "txtVlrPago", "0", "TxtDescTotal", "0", "cboESTAC", vHora, "txtTotalPreVda", "0", "txtVlrPrePago", "0").Element("erro").Value)
    End Sub

    ' Receives a payment (the payment panel's OK): the panel's fields, changed by vArgs.
    Public Function Paga(ByVal vCod As String, ByVal vCodCli As String, ByVal ParamArray vArgs As String()) As XElement
        ' The defaults stand for an untouched payment panel: every amount is 0 and one cheque
        ' instalment is set. The keys are the form's field names, so a name given in vArgs that is
        ' not here is simply added.
        Dim vCampos As New Dictionary(Of String, String) From {
            {"CodElradex", vCod}, {"txtCod", vCodCli}, {"txtCod_cliPend", ""}, {"mFlaPagOutDem", "0"}, {"txtPrecoTotal", "0"}, {"txtPrecoSubTotal", "0"},
            {"txtVlrPago", "0"}, {"txtVlrTroco", "0"}, {"txtCaixinha", "0"}, {"txtVlrDinCheque", "0"}, {"txtVlrCheque", "0"}, {"cboParChq", "1"},
            {"txtVlrDeposito", "0"}, {"cboCtaDep0", "0"}, {"txtVlrCartaoDeb", "0"}, {"txtVlrCartao", "0"}, {"txtVlrDolar", "0"}, {"txtCotacao", "0"},
            {"txtVlrPendura", "0"}, {"txtTotalPend", "0"}, {"txtTotalEstac", "0"}, {"txtTotalPreVda", "0"}, {"txtVlrPrePago", "0"}}
        ' Four slots, 0 to 3, each for a debit card and a credit card row. Operator "0" means none
        ' is chosen, and the amounts are left blank.
        For i = 0 To 3
            vCampos("cboOperVista" & i) = "0" : vCampos("VlrPagCartaoDeb" & i) = ""
            vCampos("cboOperadora" & i) = "0" : vCampos("cboParcela" & i) = "" : vCampos("VlrPagCartao" & i) = ""
        Next
        ' Takes vArgs as name, value pairs, and a later pair overwrites an earlier one. The tests
        ' change a single field by appending one more pair with Concat. An odd count throws
        ' IndexOutOfRangeException at vArgs(i + 1).
        For i = 0 To vArgs.Length - 1 Step 2
            vCampos(vArgs(i)) = vArgs(i + 1)
        Next
        ' Flattens the dictionary back into the name, value sequence that Cmd expects.
        Return Cmd("DPI_GravaElradex004", vCampos.SelectMany(Function(p) {p.Key, p.Value}).ToArray())
    End Function
End Class

' What the tests sell, made once per site through the configuration screens' saves: two service
' groups and a package group, a professional with two assistants of her team and a second
' professional, a product, a price table, a parking hour, a credit card paid in up to three
' instalments, a debit card and a deposit account. Nothing writes package contents (HICADSRVPAC):
' the salon's DBA defines them in SQL, as this does.
Public Class CatalogoComanda
    ''' <summary>
    ''' Codes handed back by the server's saves in the constructor; the tests use them to match list
    ''' entries and to send them back.
    ''' </summary>
    Public Corte, Escova, Manicure, Pacote, Prof, Prof2, Assist1, Assist2, TabPreco, Cartao, Debito, Conta As String
    ''' <summary>
    ''' Unlike the fields above, these values are chosen by the test itself. Hora serves both as the
    ''' parking hour's label and as the key sent back, and SenhaProf is the password the payment
    ''' test logs the professional in with.
    ''' </summary>
    Public Const Produto As String = "760001", Hora As String = "13:37", SenhaProf As String = "c6ana"

    Private Shared ReadOnly mLock As New Object
    Private Shared mSite As Site, mCat As CatalogoComanda

    ''' <summary>
    ''' Brackets let Of be used as a name even though it is a keyword. Under the lock, a Site object
    ''' seen for the first time replaces the cached catalogue. The check compares references, so the
    ''' saves run once per Site object, and only the latest site's catalogue is kept.
    ''' </summary>
    Public Shared Function [Of](ByVal vSite As Site) As CatalogoComanda
        SyncLock mLock
            If mSite IsNot vSite Then mCat = New CatalogoComanda(vSite) : mSite = vSite
            Return mCat
        End SyncLock
    End Function

    ''' <summary>
    ''' Private, so a catalogue can only come from Of.
    ''' </summary>
    Private Sub New(ByVal vSite As Site)
        Dim vCx As New Caixa(vSite)
        ' The groups come first because each service save refers to its group code, C6, C7 or C8.
        vCx.Tab("TAB_GravaGrupo", "SeqReg", "", "txtCodGrupo", "C6", "txtDescGrupo", "C6 Cabelo", "txtOrdGrupo", "61")
        vCx.Tab("TAB_GravaGrupo", "SeqReg", "", "txtCodGrupo", "C7", "txtDescGrupo", "C7 Unhas", "txtOrdGrupo", "62")
        vCx.Tab("TAB_GravaGrupo", "SeqReg", "", "txtCodGrupo", "C8", "txtDescGrupo", "C8 Pacotes", "txtOrdGrupo", "63")
        Corte = NovoServico(vCx, "C6", "Corte C6", "50")
        Escova = NovoServico(vCx, "C6", "Escova C6", "30")
        Manicure = NovoServico(vCx, "C7", "Manicure C7", "20")
        ' The package is saved as an ordinary service priced 75. Only the SQL at the end marks it
        ' as a package and gives it contents.
        Pacote = NovoServico(vCx, "C8", "Pacote 3 escovas", "75")

        ' This first save creates the professional with groups C6 and C7 enabled, and the value it
        ' returns is kept as her code.
        Prof = NewStaff(vCx.Browser, "C6ANA", "C6ANA", "cboTipoProf", "P", "cboQtdAte", "4", "SERV_C6", "1", "SERV_C7", "1")
        ' This save needs her code, so it must follow the first. It makes her the head of her own
        ' team and sets the password and web flag used for the professional's login in the payment
        ' test.
        NewStaff(vCx.Browser, "C6ANA", "C6ANA", "txtCodigo", Prof, "cboTipoProf", "P", "cboQtdAte", "4", "cboEquipe", Prof, "txtSenha", SenhaProf, "chkHabWeb", "1") ' her own team
        ' Each assistant points cboEquipe at Prof's code, so these saves must follow Prof's
        ' creation. The CBoxProf lookup test then expects both of them.
        Assist1 = NewStaff(vCx.Browser, "C6BIA", "C6BIA", "cboTipoProf", "A", "cboEquipe", Prof)
        Assist2 = NewStaff(vCx.Browser, "C6CAU", "C6CAU", "cboTipoProf", "A", "cboEquipe", Prof)
        ' Prof2 belongs to no team. The payment test uses her as the second person who served, so
        ' the tip is split two ways.
        Prof2 = NewStaff(vCx.Browser, "C6DEB", "C6DEB", "cboTipoProf", "P")

        ' A product sold at 12.35 with every other numeric field at zero; the product tests start
        ' from that 12,35.
        vCx.Tab("PRO_Grava", "CodPrd", "", "txtCodPrd", Produto, "getDescricao", "Creme C6", "GetUN", "UN", "getPreco_Vend", "12.35",
                "txtCodInterno", "", "chkInterno", "0", "txtCodFam", "", "txtQtdDec", "0", "txtPerICMS", "0", "txtPerIPI", "0",
                "getPreco_Comp", "0", "getPreco_Func", "0", "txtQtdeMin", "0", "txtQtdeMax", "0", "txtQtdIni", "0")
        ' A 10 percent price table. The tests see a 50 service become 45 with DESC 10,00 under it.
        TabPreco = vCx.Tab("TAB_Grava", "Tabela", "StTipPreco", "SeqReg", "", "NomPre", "C6 VIP", "PercDesc", "10").Element("SeqReg").Value
        ' The parking hour with VALOR 8. No code is kept, because the tests look it up by Hora
        ' alone and expect 8,00.
        vCx.Tab("TAB_Grava", "Tabela", "HIESTAC", "SeqReg", "", "HORA", Hora, "VALOR", "8")
        ' cboQtdPar "3" is why the instalment lookup in the payment test lists 1, 2 and 3.
        Cartao = vCx.Tab("TAB_GravaCartao", "Tabela", "TabCartao", "SeqReg", "", "txtDesCartao", "C6 Visa", "txtTxAdm", "0",
                         "txtTxAdmPre", "0", "cboCodCtaDep", "0", "cboQtdPar", "3").Element("SeqReg").Value
        Debito = vCx.Tab("TAB_GravaCartao", "Tabela", "TabCartEle", "SeqReg", "", "txtDesCartao", "C6 Elo", "txtTxAdm", "0", "cboCodCtaDep", "0").Element("SeqReg").Value
        ' The deposit account that the screen's cboCtaDep0 must list and that the shared-payment
        ' test deposits into.
        Conta = vCx.Tab("TAB_Grava", "Tabela", "FinCtaBanco", "SeqReg", "", "CodBanco", "341", "CodAge", "61", "CodCta", "6161", "DesCta", "C6 Conta").Element("SeqReg").Value

        ' Using disposes the connection even if the command throws.
        Using vDb = vSite.OpenDatabase()
            ' Two statements in one batch share @Pac. The first flags the service as a package,
            ' and the second gives it 3 sessions of Escova with VALOR_TOT 25. The package test
            ' later sees Escova priced 25,00 for a client who bought it.
            Dim vSql As New SqlCommand("UPDATE HICADSRV SET FlaPacote = 1 WHERE CODIGO = @Pac " &
                                       "INSERT INTO HICADSRVPAC (COD_PAC, SERV, QTDE, VALOR_TOT) VALUES (@Pac, @Serv, 3, 25)", vDb)
            vSql.Parameters.AddWithValue("@Pac", Pacote)
            vSql.Parameters.AddWithValue("@Serv", Escova)
            vSql.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A blank SeqReg makes this save a new service, and the name fills both the long and the short
    ''' description. Descendants("codigo").First() throws if the reply carries no code.
    ''' </summary>
    Private Shared Function NovoServico(ByVal vCx As Caixa, ByVal vGrupo As String, ByVal vNome As String, ByVal vPreco As String) As String
        Return vCx.Tab("SER_Grava", "SeqReg", "", "cboGrupo", vGrupo, "cboGrupo_text", vGrupo, "txtEspecifica", vNome, "txtResumido", vNome,
                       "txtPreco", vPreco, "txtVlrMax", "0", "txtVlrMin", "0", "txtVlrEstac", "0").Descendants("codigo").First().Value
    End Function
End Class

''' <summary>
''' In xUnit, tests of the "Site" collection share that collection's fixture and never run in
''' parallel with each other; the Site reaches the constructor from it.
''' </summary>
<Collection("Site")>
Public Class ComandaTests
    Private ReadOnly mSite As Site
    Private ReadOnly mCat As CatalogoComanda

    ''' <summary>
    ''' xUnit builds a new instance for each test, and CatalogoComanda.Of lets all of them reuse one
    ''' catalogue.
    ''' </summary>
    Public Sub New(ByVal vSite As Site)
        mSite = vSite
        mCat = CatalogoComanda.Of(vSite)
    End Sub

    ''' <summary>
    ''' Searches at any depth and takes the first match. First throws InvalidOperationException when
    ''' the element is missing, so a missing field fails the test instead of reading as empty.
    ''' </summary>
    Private Shared Function V(ByVal vXml As XElement, ByVal vNome As String) As String
        Return vXml.Descendants(vNome).First().Value
    End Function

    ''' <summary>
    ''' vSelect goes into the pattern unescaped, which works for the plain names used here. The lazy
    ''' [\s\S]*? stops at the first &lt;/select&gt;, so only that one list's HTML is returned, or an
    ''' empty string if it is absent.
    ''' </summary>
    Private Shared Function Lista(ByVal vPage As String, ByVal vSelect As String) As String
        Return Regex.Match(vPage, "<select name=""" & vSelect & """[\s\S]*?</select>").Value
    End Function

    ' Of the comandas on the board, the one with this code.
    Private Shared Function NoQuadro(ByVal vQuadro As XElement, ByVal vCod As String) As XElement
        ' Looks only at direct ELRADEX children and returns Nothing when none matches, which the
        ' professional's board test relies on with Assert.Null.
        Return vQuadro.Elements("ELRADEX").FirstOrDefault(Function(x) x.Element("CODIGO").Value = vCod)
    End Function

    <Fact>
    Public Sub ScreenOpensWithItsListsAndSendsAnonymousUsersToLogin()
        ' A fresh browser that never logged in.
        Dim vAnon = mSite.NewBrowser()
        vAnon.Get("_comanda/frmAbreElradex.aspx")
        ' The screen sends it to the login page, carrying the screen as urldest.
        Assert.Equal("/default.aspx", vAnon.LastUrl.AbsolutePath)
        Assert.Contains("urldest=_comanda", vAnon.LastUrl.Query)

        Dim vCx As New Caixa(mSite)
        Dim vPage = vCx.Browser.Get("_comanda/frmAbreElradex.aspx")
        ' Each list must hold the catalogue's code as a value right before its label. The parking
        ' hour is matched by its label only.
        Assert.Contains("value=""" & mCat.TabPreco & """>C6 VIP", Lista(vPage, "cboTabPreco"))
        Assert.Contains("value=""" & mCat.Prof & """>C6ANA", Lista(vPage, "cboProf"))
        Assert.Contains(">" & CatalogoComanda.Hora & "<", Lista(vPage, "cboESTAC"))
        Assert.Contains("value=""" & mCat.Conta & """>C6 Conta", Lista(vPage, "cboCtaDep0"))
        Assert.Contains("value=""" & mCat.Cartao & """>C6 Visa", Lista(vPage, "cboOperadora0"))
        Assert.Contains("value=""" & mCat.Debito & """>C6 Elo", Lista(vPage, "cboOperVista0"))
        Assert.NotEmpty(vCx.UserID)
    End Sub

    <Fact>
    Public Sub HeaderIsCreatedNotedAndLoaded()
        Dim vCx As New Caixa(mSite)
        Dim vCli = vCx.NovoCliente("Bruna C6")
        ' the new comanda screen: the client's data and the professionals to tick
        Dim vTela = vCx.Cmd("DPI_LimpaTelaElradex", "txtCod", vCli)
        Assert.Equal("Bruna C6", V(vTela, "NomCli"))
        Assert.Contains(vTela.Descendants("item_prof"), Function(x) x.Element("CodProf").Value = mCat.Prof)
        ' Trim lets a group code padded with spaces still match "C6".
        Assert.Contains(vTela.Descendants("item_serv"), Function(x) x.Element("CodGrp").Value.Trim() = "C6")

        Dim vCod = vCx.Cmd("DPI_GravaElradex001", "CodElradex", "", "txtCod", vCli, "txtNomCli", "Bruna C6", "cboProf", mCat.Prof,
                           "cboTabPreco", mCat.TabPreco, "txtObs", "primeira").Element("sayCodElradex").Value
        Assert.Matches("^\d{7}$", vCod)
        Assert.Equal("0", V(vCx.Cmd("DPI_SalvaObs", "CodElradex", vCod, "txtObs", "quer cafe"), "erro"))

        Dim vComanda = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod)
        Assert.Equal(mCat.Prof, V(vComanda, "cboProf"))
        Assert.Equal(mCat.TabPreco, V(vComanda, "cboTabPreco"))
        Assert.Equal("quer cafe", V(vComanda, "txtObs"))
        Assert.Equal("0", V(vComanda, "mFlaFecha"))
        Assert.Equal(vCli, V(vComanda, "CodCli"))

        Dim vFicha = vCx.Cmd("DPI_PreencheFicha", "CodElradex", vCod)
        ' Comandas on the board carry the prefix B, while unlinked appointments carry A (see the
        ' appointment test).
        Assert.Equal("B" & vCod, V(vFicha, "ID"))
        ' Status 3 is expected on both the card and the board for an open comanda. The other tests
        ' see 2 once an appointment is linked and 99 once the comanda is paid.
        Assert.Equal("3", V(vFicha, "CodStatus"))
        Assert.Equal("Bruna", V(vFicha, "NOMCLI")) ' the board shows the first name
        Assert.Equal("3", NoQuadro(vCx.Cmd("DPI_ListaComanda", "Modo", "1"), vCod).Element("CodStatus").Value)

        ' A code that cannot be a comanda gets erro 1 and a message, not an exception.
        Dim vErro = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", "X000000")
        Assert.Equal("1", V(vErro, "erro"))
        Assert.Equal("Comanda invalida", V(vErro, "msgerr"))
    End Sub

    <Fact>
    Public Sub ServiceLookupsListServicesPricesProfessionalsAndAssistants()
        Dim vCx As New Caixa(mSite)
        Assert.Contains(vCx.Cmd("DPI_MostraProf").Descendants("item_prof"), Function(x) x.Element("CODIGO").Value = mCat.Prof)

        ' Only group C6, as seen by Prof's team under the price table, so Manicure (C7) must not
        ' appear. Sorting makes the check independent of the server's order, and "0" is the list's
        ' blank first entry.
        Dim vServ = vCx.Cmd("DPI_MostraServProf", "txtCod", "", "vCodSer", "C6", "vCodPreco", mCat.TabPreco, "CodEquipe", mCat.Prof)
        Assert.Equal({"0", mCat.Corte, mCat.Escova}, vServ.Element("servicos").Elements().Select(Function(x) x.Attribute("id").Value).OrderBy(Function(s) s))
        Assert.Equal({"0", mCat.Prof}, vServ.Element("profissional").Elements().Select(Function(x) x.Attribute("id").Value))

        ' the price table's factor 0.90 gives the service a 10% discount
        Dim vPreco = vCx.Cmd("DPI_obj_CBoxTipo_click", "txtCod", "", "vCodSer", mCat.Corte, "vCodPreco", mCat.TabPreco)
        ' VlrDesc holds the percentage, 10, not the amount, which would be 5 on 50; the service
        ' line's DESC 10,00 with a total of 45,00 agrees.
        Assert.Equal("50,00", V(vPreco, "VlrServ"))
        Assert.Equal("10,00", V(vPreco, "VlrDesc"))

        ' The assistants sit as children of the assistente element, with "0" as the blank entry.
        Dim vAssist = vCx.Cmd("DPI_obj_CBoxProf_click", "vCodPro", mCat.Prof).Elements("assistente").Elements().Select(Function(x) x.Attribute("id").Value)
        Assert.Equal({"0", mCat.Assist1, mCat.Assist2}, vAssist)

        Dim vEquipe = vCx.Cmd("TER_ListaAssist", "CodEquipe", mCat.Prof, "CodAssist", "").Descendants("item_assist")
        Dim vBia = vEquipe.First(Function(x) x.Element("Codigo").Value = mCat.Assist1)
        Assert.Equal(vBia.Element("abrev2").Value, vBia.Element("abrev").Value) ' her own team: no [team] prefix
    End Sub

    <Fact>
    Public Sub ServiceLinesWithAssistantsAndPackagesAreAddedAndRemoved()
        Dim vCx As New Caixa(mSite)
        Dim vCli = vCx.NovoCliente("Carla C6")
        Dim vCod = vCx.NovaComanda(vCli, "Carla C6", mCat.Prof)

        ' Price 50, 10 percent off, 45 charged, with both assistants ticked, so the saved line
        ' carries CODASSIST 999 instead of one code.
        Dim vItem = vCx.Servico(vCod, vCli, mCat.Corte, mCat.Prof, "50", "10", "45", {mCat.Assist1, mCat.Assist2})
        Assert.Equal("45,00", V(vItem, "txtTotalServ"))
        Assert.Equal("0", V(vItem, "Flapacote"))
        Dim vLinha = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod).Descendants("item_serv").First(Function(x) x.Element("Serv").Value = mCat.Corte)
        Assert.Equal("999", vLinha.Element("CODASSIST").Value) ' several assistants
        Assert.Equal("10,00", vLinha.Element("DESC").Value)
        Assert.Equal("45,00", vLinha.Element("VALOR_TOT").Value)

        ' the package is sold on this comanda; one of its sessions is used on the next one
        vItem = vCx.Servico(vCod, vCli, mCat.Pacote, mCat.Prof, "75")
        Assert.Equal("1", V(vItem, "Flapacote"))
        ' 45 for the cut plus 75 for the package gives 120.
        Assert.Equal("120,00", V(vItem, "txtTotalServ"))
        Dim vCod2 = vCx.NovaComanda(vCli, "Carla C6", mCat.Prof)
        ' With this client and no price table ("0"), Escova costs 25, the per-session value
        ' written into HICADSRVPAC, instead of its list price of 30.
        Assert.Equal("25,00", V(vCx.Cmd("DPI_obj_CBoxTipo_click", "txtCod", vCli, "vCodSer", mCat.Escova, "vCodPreco", "0"), "VlrServ"))
        vItem = vCx.Servico(vCod2, vCli, mCat.Escova, mCat.Prof, "25")
        ' Flapacote 2 marks a line paid by a package session, while 1 marked the package sale
        ' itself.
        Assert.Equal("2", V(vItem, "Flapacote"))
        Assert.Equal("0,00", V(vItem, "txtTotalServ")) ' already paid in the package
        ' her packages: the sessions left (001), and the one used with the comanda it was used on (002)
        Dim vPacotes = vCx.Cmd("CLI_ListaPacote", "txtCod", vCli).Elements("pac_cliente").ToList()
        ' Three sessions less the one used on the second comanda leaves QTDE 2, with no CODBAI
        ' because nothing has been used from this row.
        Assert.Equal({"001", mCat.Escova, "Pacote Escovas", "2", "75,00", ""}, {"TIPO", "SERV", "NOMPAC", "QTDE", "VALOR_TOT", "CODBAI"}.Select(Function(n) vPacotes(0).Element(n).Value))
        Assert.Equal({"002", mCat.Escova, vCod2}, {"TIPO", "SERV", "CODBAI"}.Select(Function(n) vPacotes(1).Element(n).Value))
        Assert.Equal("1", V(vCx.Cmd("CLI_MostraTela", "txtCod", vCli), "FlaTemPac"))

        ' The sold package cannot be removed. Removing the cut takes 45 off 120, which leaves 75.
        Dim vErro = vCx.Cmd("DPI_ExcluiItem", "CodElradex", vCod, "CodServ", mCat.Pacote)
        Assert.Contains("Este pacote nao pode ser removido", V(vErro, "msgerr"))
        Assert.Equal("75,00", V(vCx.Cmd("DPI_ExcluiItem", "CodElradex", vCod, "CodServ", mCat.Corte), "txtTotalServ"))

        ' a professional whose code another salon of the database also uses: one line, this salon's
        ' name; her assistant is listed once among the staff
        Dim vEva = NewStaff(vCx.Browser, "C6EVA", "C6EVA", "cboTipoProf", "P", "cboQtdAte", "4", "SERV_C7", "1")
        ' A second HICDFUNC row with the same CODIGO under SALAO '02'; the next assertions expect
        ' it to change nothing on this salon's screens.
        Using vDb = mSite.OpenDatabase()
            Dim vSql As New SqlCommand("INSERT INTO HICDFUNC (SALAO, CODIGO, NOME, ABREV, FLAGPROF) VALUES ('02', @Cod, 'Outra Casa', 'OUTRA', 'P')", vDb)
            vSql.Parameters.AddWithValue("@Cod", vEva)
            vSql.ExecuteNonQuery()
        End Using
        ' No seller is given, so the default -1 is sent.
        Dim vCod3 = vCx.NovaComanda(vCli, "Carla C6")
        vCx.Servico(vCod3, vCli, mCat.Manicure, vEva, "20")
        Assert.Equal({"C6EVA"}, vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod3).Descendants("item_serv").Where(Function(x) x.Element("Serv").Value = mCat.Manicure).Select(Function(x) x.Element("NOMPROF").Value))
        Dim vAssist = NewStaff(vCx.Browser, "C6FAY", "C6FAY", "cboTipoProf", "A", "cboEquipe", vEva)
        ' Assert.Single with a predicate fails on zero matches as well as on two.
        Assert.Single(vCx.Tab("USU_Lista").Descendants("item_user"), Function(x) x.Element("codigo").Value = vAssist)

        ' A blank client code. The comanda can still be created, but a package cannot be sold on
        ' it.
        Dim vSemCliente = vCx.NovaComanda("", "Avulso", mCat.Prof)
        Assert.Contains("sem um cliente selecionado", V(vCx.Servico(vSemCliente, "", mCat.Pacote, mCat.Prof, "75"), "msgerr"))
    End Sub

    <Fact>
    Public Sub ProductsAreAddedChangedWithSalonRoundingAndRemoved()
        Dim vCx As New Caixa(mSite)
        Dim vCod = vCx.NovaComanda("", "Avulso", mCat.Prof)
        ' Keying the code adds the product with quantity 1, so both the line and the product total
        ' show 12,35.
        Dim vItem = vCx.Cmd("DPI_obj_txtColCodigo_change", "CodElradex", vCod, "txtColCodigo", CatalogoComanda.Produto)
        Assert.Equal("Creme C6", V(vItem, "txtColDesc"))
        Assert.Equal("12,35", V(vItem, "txtColVlrTot"))
        Assert.Equal("12,35", V(vItem, "txtTotalProd"))
        ' The same product keyed again on the same comanda is refused.
        Assert.Equal("Produto ja foi lancado", V(vCx.Cmd("DPI_obj_txtColCodigo_change", "CodElradex", vCod, "txtColCodigo", CatalogoComanda.Produto), "msgerr"))
        Assert.Equal("Codigo invalido", V(vCx.Cmd("DPI_obj_txtColCodigo_change", "CodElradex", vCod, "txtColCodigo", "769999"), "msgerr"))

        ' 3 x (12.35 less 15%): each unit 10.4975 is rounded to 10.50 before the quantity
        vItem = vCx.Cmd("DPI_obj_txtColItemProd_change", "CodElradex", vCod, "CodMat", CatalogoComanda.Produto, "Campo", "txtColQtd",
                        "txtColQtd", "3", "txtColPerDesc", "15", "txtColVlrUnitario", "12.35", "UserID", vCx.UserID)
        ' 10.50 × 3 = 31.50. Rounding only the line total would give 31.4925, which is 31.49.
        Assert.Equal("31,50", V(vItem, "txtColVlrTot"))
        Assert.Equal("31,50", V(vItem, "txtTotalProd"))
        ' a lower unit price becomes a discount on the price without discount
        vItem = vCx.Cmd("DPI_obj_txtColItemProd_change", "CodElradex", vCod, "CodMat", CatalogoComanda.Produto, "Campo", "txtColVlrUnitario",
                        "txtColQtd", "3", "txtColPerDesc", "0", "txtColVlrUnitario", "9.88", "UserID", vCx.UserID)
        Assert.Equal("20,00", V(vItem, "txtColPerDesc"))
        Assert.Equal("29,64", V(vItem, "txtColVlrTot"))
        ' The quantity of 3 set earlier is kept after the unit price change.
        Assert.Equal("3", V(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod).Element("Produtos"), "txtColQtd"))

        ' After the delete, the product list is empty and the product total falls back to 0,00.
        Assert.Equal("0", V(vCx.Cmd("DPI_obj_txtColItemProd_Delete", "CodElradex", vCod, "CodMat", CatalogoComanda.Produto), "erro"))
        Assert.Empty(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod).Element("Produtos").Elements())
        Assert.Equal("0,00", V(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod), "txtTotalProd"))
    End Sub

    <Fact>
    Public Sub PriceTableOverallDiscountAndParkingFee()
        Dim vCx As New Caixa(mSite)
        Dim vCli = vCx.NovoCliente("Dora C6")
        Dim vCod = vCx.NovaComanda(vCli, "Dora C6", mCat.Prof)
        vCx.Servico(vCod, vCli, mCat.Corte, mCat.Prof, "50")

        ' Choosing the table on an open comanda recalculates the lines already on it: 50 becomes
        ' 45, with DESC 10.
        Dim vTab = vCx.Cmd("DPI_obj_cboTabPreco_Click", "CodElradex", vCod, "txtCod", vCli, "cboTabPreco", mCat.TabPreco)
        Dim vLinha = vTab.Descendants("item_serv").First(Function(x) x.Element("Serv").Value = mCat.Corte)
        Assert.Equal("10,00", vLinha.Element("DESC").Value)
        Assert.Equal("45,00", vLinha.Element("VALOR_TOT").Value)
        Assert.Equal("45,00", V(vTab, "txtTotalServ"))
        Assert.Equal(mCat.TabPreco, V(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod), "SeqPre")) ' the client's table too

        ' 2.25% of 50 leaves 48.875, which dbo.gFunArredondaSalao rounds to 48.88
        Dim vDesc = vCx.Cmd("DPI_obj_txtDescTotal_change", "CodElradex", vCod, "txtCod", vCli, "TxtDescTotal", "2.25", "UserID", vCx.UserID)
        ' The 48,88 comes from the undiscounted 50, not from the 45 the price table left.
        Assert.Equal("48,88", vDesc.Descendants("item_serv").First(Function(x) x.Element("Serv").Value = mCat.Corte).Element("VALOR_TOT").Value)
        Assert.Equal("48,88", V(vDesc, "txtTotalServ"))
        ' The overall discount is stored as the percentage that was keyed in.
        Assert.Equal("2,25", V(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod), "TxtDescTotal"))

        ' No comanda code is sent; the fee is looked up by the hour alone.
        Assert.Equal("8,00", V(vCx.Cmd("DPI_obj_cboESTAC_click", "cboESTAC", CatalogoComanda.Hora), "txtTotalEstac"))
    End Sub

    <Fact>
    Public Sub AppointmentsAreLinkedUnlinkedAndOpenedAndTheProfessionalsBoardFollows()
        Dim vCx As New Caixa(mSite)
        Dim vCli = vCx.NovoCliente("Elza C6")
        Dim vCod = vCx.NovaComanda(vCli, "Elza C6", mCat.Prof)
        ' The server's own date, sent back unchanged, so the booking lands on the day the board
        ' calls today.
        Dim vHoje = vCx.Cmd("DPI_ListaComanda", "Modo", "1").Element("DataAtual").Value

        ' chkEncaixe "1" books the slot as a fit-in, and the reply lists the professionals linked
        ' to the comanda, each with her appointment.
        Dim vAtend = vCx.Cmd("DPI_GravaAgenda", "CodElradex", vCod, "txtNomCli", "Elza C6", "txtCod", vCli, "txtData", vHoje,
                             "cboProf_agenda", mCat.Prof, "txtHora", "10:30", "chkSemPref", "0", "chkEncaixe", "1").Descendants("item_prof").First(Function(x) x.Element("CodProf").Value = mCat.Prof)
        Assert.Equal("10:30", vAtend.Element("Hora").Value)
        Assert.Equal("Sim", vAtend.Element("FlaEncaixe").Value)
        Dim vSeq = vAtend.Element("SeqRegAge").Value
        ' The same hour again, without the fit-in flag, is refused.
        Assert.Contains("Ja tem agendamento para esta hora", V(vCx.Cmd("DPI_GravaAgenda", "CodElradex", vCod, "txtNomCli", "Elza C6", "txtCod", vCli,
                                                                       "txtData", vHoje, "cboProf_agenda", mCat.Prof, "txtHora", "10:30"), "msgerr"))
        Dim vAgenda = vCx.Cmd("DPI_ListaAgenda", "CodElradex", vCod).Element("his_agenda")
        Assert.Equal("10:30", vAgenda.Element("Hora").Value)
        Assert.StartsWith("Encaixe", vAgenda.Element("obs").Value)

        ' the professional's board: Modo 0 picks 2 (her open comandas) when there is one
        Dim vQuadro = vCx.Cmd("DPI_ListaComanda", "Modo", "0", "CodEquipe", mCat.Prof)
        Assert.Equal("2", V(vQuadro, "Modo"))
        Assert.Equal("2", NoQuadro(vQuadro, vCod).Element("CodStatus").Value)
        ' Modo 3 does not list her open comanda.
        Assert.Null(NoQuadro(vCx.Cmd("DPI_ListaComanda", "Modo", "3", "CodEquipe", mCat.Prof), vCod))

        ' unlinked, it is her appointment again (Modo 1) and opens a new comanda screen
        Assert.Equal("0", V(vCx.Cmd("DPI_obj_sprMarcado_Delete", "SeqRegAge", vSeq), "erro"))
        Assert.Empty(vCx.Cmd("DPI_ListaComanda", "Modo", "2", "CodEquipe", mCat.Prof).Elements("ELRADEX").Where(Function(x) x.Element("CODIGO").Value = vCod))
        ' The appointment's number padded to seven digits behind A, so 42 would appear as
        ' A0000042.
        Assert.Contains(vCx.Cmd("DPI_ListaComanda", "Modo", "1", "CodEquipe", mCat.Prof).Elements("ELRADEX"), Function(x) x.Element("ID").Value = "A" & vSeq.PadLeft(7, "0"c))
        Dim vAge = vCx.Cmd("DPI_MostraTelaAge", "vCodAge", vSeq)
        Assert.Equal(vCli, V(vAge, "mCodCli"))
        ' On the appointment screen the professional's entry is S plus the appointment's number.
        Assert.Contains(vAge.Descendants("item_prof"), Function(x) x.Element("CODIGO").Value = "S" & vSeq AndAlso x.Element("Hora").Value = "10:30")
        Assert.Equal("Comanda invalida", V(vCx.Cmd("DPI_MostraTelaAge", "vCodAge", "999999"), "msgerr"))
        ' a notice on her agenda has no client: the screen opens without one
        Dim vAviso = vCx.Cmd("AGE_GravaAgeCli", "cbotipoAgenda", "S", "vAgenda_SeqReg", "0", "vAgenda_CodProf", mCat.Prof, "vAgenda_Data", Date.Today.ToString("yyyyMMdd"),
                             "vAgenda_Hora", "1500", "txtNomCli_txtTexto", "", "txtCodCli", "", "txtObs", "reuniao", "cboDuracao", "1")
        ' The notice is read back through the number its save returned.
        Dim vSemCli = vCx.Cmd("DPI_MostraTelaAge", "vCodAge", V(vAviso, "SeqReg"))
        Assert.Equal("", V(vSemCli, "mCodCli"))
        ' The screen opens with the payment panel enabled even though there is no client.
        Assert.Equal("1", V(vSemCli, "pnlPagto_enable"))

        ' ticked on the header's save, it is linked again; once she has a service it stays
        vCx.Cmd("DPI_GravaElradex001", "CodElradex", vCod, "txtCod", vCli, "txtNomCli", "Elza C6", "cboProf", mCat.Prof,
                "ChkAteProf_" & mCat.Prof, "1", "SeqRegAge_" & mCat.Prof, vSeq)
        ' FlaTemAge 1 shows the link made by the ChkAteProf_ and SeqRegAge_ pairs of that save.
        Assert.Equal("1", V(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod), "FlaTemAge"))
        vCx.Servico(vCod, vCli, mCat.Corte, mCat.Prof, "50")
        ' Once a service is on the comanda, unlinking is refused.
        Assert.Contains("nao pode ser apagado", V(vCx.Cmd("DPI_obj_sprMarcado_Delete", "SeqRegAge", vSeq), "msgerr"))
    End Sub

    <Fact>
    Public Sub ComandaIsTotalledPaidWithEveryMeansAndCancelled()
        Dim vCx As New Caixa(mSite)
        Dim vProf As New Caixa(mSite, "C6ANA", CatalogoComanda.SenhaProf) ' has neither CMDREC nor CMDCAN
        Dim vCli = vCx.NovoCliente("Fabi C6")
        Dim vCod = vCx.NovaComanda(vCli, "Fabi C6", mCat.Prof)
        vCx.Servico(vCod, vCli, mCat.Corte, mCat.Prof, "50")
        vCx.Servico(vCod, vCli, mCat.Manicure, mCat.Prof2, "20")
        vCx.Cmd("DPI_obj_txtColCodigo_change", "CodElradex", vCod, "txtColCodigo", CatalogoComanda.Produto)
        ' Services 50 + 20 = 70, the product 12.35 and parking 8 for the catalogue's hour.
        vCx.Totais(vCod, "70", "12.35", "8", CatalogoComanda.Hora)
        ' 70 + 12.35 + 8 = 90.35.
        Assert.Equal("90,35", V(vCx.Cmd("DPI_PreencheFicha", "CodElradex", vCod), "VLTOTAL"))
        Dim vSumario = vCx.Cmd("DPI_MostraTelaElradex_sumario", "CodElradex", vCod).Descendants("item_sumario")
        ' Sorted. Each service line names its professional in brackets, and the product line has
        ' no brackets.
        Assert.Equal({"Corte C6 [C6ANA]", "Creme C6", "Manicure C7 [C6DEB]"}, vSumario.Select(Function(x) x.Element("txtColDesc").Value).OrderBy(Function(s) s))
        ' Three instalments, from the card's cboQtdPar.
        Assert.Equal({"1", "2", "3"}, vCx.Cmd("DPI_obj_cboOperadora_Click", "Codigo", mCat.Cartao).Descendants("item_Parcela").Select(Function(x) x.Value))

        ' the tip is split between the two who served, once the salon splits tips that way
        Dim vEmpresa = vCx.Tab("EMP_MostraTela").Element("sysempresa").Elements().ToDictionary(Function(x) x.Name.LocalName, Function(x) x.Value)
        vEmpresa("cbogCxaAjud") = "1"
        vCx.Tab("EMP_Grava", vEmpresa.SelectMany(Function(p) {p.Key, p.Value}).ToArray())
        vCx = New Caixa(mSite) ' a new session goes on with the saved setting
        ' With the setting on, the tip list includes Prof as a professional (TIPO P).
        Assert.Contains(vCx.Cmd("DPI_ListaCaixinha").Elements("lista_caixinha"), Function(x) x.Element("COD_PROF").Value = mCat.Prof AndAlso x.Element("TIPO").Value = "P")
        ' 10.01 split between the two who served comes to 5,00 and 5,01, so the odd cent goes to
        ' one of them.
        Dim vRateio = vCx.Cmd("DPI_PreencheCaixinha", "CodElradex", vCod, "txtCaixinha", "10.01").Elements("rat_caixinha").ToList()
        ' Each tip field is VLR_CAIXINHA_ followed by the code twice, and the payment sends these
        ' names back with the amounts.
        Assert.Equal({"VLR_CAIXINHA_" & mCat.Prof & mCat.Prof, "VLR_CAIXINHA_" & mCat.Prof2 & mCat.Prof2}, vRateio.Select(Function(x) x.Element("CODIGO").Value).OrderBy(Function(s) s))
        Assert.Equal({"5,00", "5,01"}, vRateio.Select(Function(x) x.Element("VALOR").Value))

        ' 90.35 + 10.01 tip: cash 20.36, debit 20, credit 60 in three instalments
        Dim vPagto = {"txtPrecoTotal", "90.35", "txtPrecoSubTotal", "90.35", "txtVlrPago", "100.36", "txtCaixinha", "10.01", "txtTotalEstac", "8",
                      vRateio(0).Element("CODIGO").Value, "5", vRateio(1).Element("CODIGO").Value, "5.01", "txtVlrDinCheque", "20.36",
                      "txtVlrCartaoDeb", "20", "cboOperVista0", mCat.Debito, "VlrPagCartaoDeb0", "20",
                      "txtVlrCartao", "60", "cboOperadora0", mCat.Cartao, "cboParcela0", "3", "VlrPagCartao0", "60"}
        ' vPagto pays 20.36 + 20 + 60 = 100.36, which is 90.35 plus the 10.01 tip, and the tip
        ' fields carry 5 + 5.01. The professional's session sends the same payment and is refused.
        Assert.Contains("nao tem autorizacao de fazer o recebimento", V(vProf.Paga(vCod, vCli, vPagto), "msgerr"))
        ' Concat appends a second txtVlrPago that Paga applies last, so 80 replaces 100.36, and 80
        ' is below the 90.35 total.
        Assert.Equal("Valor do pagamento invalido", V(vCx.Paga(vCod, vCli, vPagto.Concat({"txtVlrPago", "80"}).ToArray()), "msgerr"))
        ' A tip of 9 no longer equals the split 5 + 5.01 = 10.01.
        Assert.Contains("soma das gorjetas", V(vCx.Paga(vCod, vCli, vPagto.Concat({"txtCaixinha", "9"}).ToArray()), "msgerr"))
        ' With parking at 0, the parts no longer add up to the 90.35 sent as the total.
        Assert.Contains("nao esta igual ao total", V(vCx.Paga(vCod, vCli, vPagto.Concat({"txtTotalEstac", "0"}).ToArray()), "msgerr"))
        Assert.Equal("0", V(vCx.Paga(vCod, vCli, vPagto), "erro"))

        Dim vPaga = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod)
        ' mFlaFecha 1 marks the comanda as closed.
        Assert.Equal("1", V(vPaga, "mFlaFecha"))
        Assert.Equal("100,36", V(vPaga, "txtVlrPago"))
        Assert.Equal("20,36", V(vPaga, "txtVlrDinCheque"))
        Assert.Equal("20,00", V(vPaga, "VlrPagCartaoDeb0"))
        Assert.Equal("3", V(vPaga, "cboParcela0"))
        Assert.Equal("60,00", V(vPaga, "VlrPagCartao0"))
        ' One tip row for each of the two people who served.
        Assert.Equal(2, vPaga.Descendants("item_caixinha").Count())
        ' A paid comanda shows status 99 on the board.
        Assert.Equal("99", NoQuadro(vCx.Cmd("DPI_ListaComanda", "Modo", "1"), vCod).Element("CodStatus").Value)
        ' Once the comanda is paid, new lines and line removals are refused.
        Assert.Contains("ja foi fechada", V(vCx.Servico(vCod, vCli, mCat.Escova, mCat.Prof, "30"), "msgerr"))
        Assert.Contains("ja foi paga", V(vCx.Cmd("DPI_ExcluiItem", "CodElradex", vCod, "CodServ", mCat.Corte), "msgerr"))
        ' The amounts come back padded, so they are trimmed, parsed with the invariant culture and
        ' sorted as decimals.
        Assert.Equal({5D, 5.01D}, vCx.Cmd("DPI_ImpCaixinha", "CodElradex", vCod).Descendants("vValor").Select(Function(x) Decimal.Parse(x.Value.Trim(), Globalization.CultureInfo.InvariantCulture)).OrderBy(Function(d) d))

        ' The cashier's own session sending the professional's UserID is refused, so the UserID
        ' sent counts toward the permission check.
        Assert.Contains("nao tem autorizacao de fazer o cancelamento", V(vCx.Cmd("DPI_obj_cmdCancPagto_Click", "CodElradex", vCod, "UserID", vProf.UserID), "msgerr"))
        Assert.Contains("nao tem autorizacao de fazer o cancelamento", V(vProf.Cmd("DPI_obj_cmdCancPagto_Click", "CodElradex", vCod, "UserID", vCx.UserID), "msgerr")) ' the cashier's id, from her own session
        ' The full reversal: closed flag 0, paid 0,00, credit slot cleared, status back to 3 and
        ' no tip rows.
        Assert.Equal("0", V(vCx.Cmd("DPI_obj_cmdCancPagto_Click", "CodElradex", vCod, "UserID", vCx.UserID), "erro"))
        Dim vCancelada = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vCod)
        Assert.Equal("0", V(vCancelada, "mFlaFecha"))
        Assert.Equal("0,00", V(vCancelada, "txtVlrPago"))
        Assert.Equal("0", V(vCancelada, "cboOperadora0"))
        Assert.Equal("3", V(vCx.Cmd("DPI_PreencheFicha", "CodElradex", vCod), "CodStatus"))
        Assert.Empty(vCx.Cmd("DPI_ImpCaixinha", "CodElradex", vCod).Descendants("item_caixinha"))

        ' Puts the tip setting back, so the company settings end as they started.
        vEmpresa("cbogCxaAjud") = "0"
        vCx.Tab("EMP_Grava", vEmpresa.SelectMany(Function(p) {p.Key, p.Value}).ToArray())
    End Sub

    <Fact>
    Public Sub OneComandaPaysAnotherAndThePaymentIsSharedOut()
        Dim vCx As New Caixa(mSite)
        Dim vCli = vCx.NovoCliente("Gina C6")
        Dim vOutra = vCx.NovaComanda(vCli, "Gina C6", mCat.Prof)
        Dim vPagadora = vCx.NovaComanda(vCli, "Gina C6", mCat.Prof)
        ' Each comanda gets one 50 cut and has its totals saved, so both are open at 50.
        For Each vCod In {vOutra, vPagadora}
            vCx.Servico(vCod, vCli, mCat.Corte, mCat.Prof, "50")
            vCx.Totais(vCod, "50")
        Next
        ' The paying comanda lists the other open comanda of the same client as one it can pay.
        Assert.Contains(vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vPagadora).Descendants("sprDemAdicional_codigo"), Function(x) x.Value = vOutra)

        ' cash 30, deposit 20, two cheques of 15 and 20 on the client's tab
        Assert.Equal("0", V(vCx.Paga(vPagadora, vCli, "ChkDemAdi_" & vOutra, "1", "txtPrecoTotal", "100", "txtPrecoSubTotal", "100", "txtVlrPago", "100",
                                     "txtVlrDinCheque", "30", "txtVlrDeposito", "20", "cboCtaDep0", mCat.Conta, "txtVlrPendura", "20", "txtVlrCheque", "30", "cboParChq", "1",
                                     "txtVlrParChq0", "15", "GetBanco0", "341", "GetNO_CHEQUE0", "1001", "txtData0", "15/01/2027",
                                     "txtVlrParChq1", "15", "GetBanco1", "341", "GetNO_CHEQUE1", "1002", "txtData1", "15/02/2027"), "erro"))
        ' ChkDemAdi_ ticked the other comanda, so the 100 paid covers both: 30 cash + 20 deposit +
        ' 20 on the tab + 30 in cheques. cboParChq was sent as 1, yet two cheque rows were filled
        ' in.
        Dim vPaga = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vPagadora)
        Assert.Equal("100,00", V(vPaga, "txtVlrPago"))
        Assert.Equal("20,00", V(vPaga, "txtVlrPendura"))
        ' The saved instalment count is 2, the number of cheque rows, not the 1 that was sent.
        Assert.Equal("2", V(vPaga, "cboParChq"))
        Assert.Equal("1002", V(vPaga, "GetNO_CHEQUE1"))
        Assert.Equal("15/02/2027", V(vPaga, "txtData1"))
        Assert.Equal("15,00", V(vPaga, "txtVlrParChq1"))
        ' RateiaPagto and RateiaPagtoParc give the other comanda its share of each means
        Dim vOutraPaga = vCx.Cmd("DPI_MostraTelaElradex", "CodElradex", vOutra)
        Assert.Equal(vPagadora, V(vOutraPaga, "COD_PAG"))
        Assert.Equal("1", V(vOutraPaga, "mFlaPagOutDem"))
        ' Each comanda is 50 of the 100, so the other comanda gets half of each means: cash 30 →
        ' 15, deposit 20 → 10, cheques 30 → 15, and the first cheque's 15 → 7,50.
        Assert.Equal("15,00", V(vOutraPaga, "txtVlrDinCheque"))
        Assert.Equal("10,00", V(vOutraPaga, "txtVlrDeposito"))
        Assert.Equal("15,00", V(vOutraPaga, "txtVlrCheque"))
        Assert.Equal("7,50", V(vOutraPaga, "txtVlrParChq0"))
        ' The double space is part of the expected text.
        Assert.Contains("foi pago pela  comanda", V(vCx.Cmd("DPI_obj_cmdCancPagto_Click", "CodElradex", vOutra, "UserID", vCx.UserID), "msgerr"))

        ' the tab is settled on a third comanda: the paying one's payment can no longer be cancelled
        Dim vTerceira = vCx.NovaComanda(vCli, "Gina C6", mCat.Prof)
        ' ChkCtaCli_ picks the paying comanda's 20 on the tab, and 20 in cash settles it.
        Assert.Equal("0", V(vCx.Paga(vTerceira, vCli, "ChkCtaCli_" & vPagadora, "1", "txtTotalPend", "20", "txtPrecoTotal", "20", "txtVlrPago", "20", "txtVlrDinCheque", "20"), "erro"))
        ' The message names the third comanda and today's date as dd/MM/yy, taken from the test
        ' machine's clock.
        Assert.Contains("foi efetuado na comanda Num.:[" & vTerceira & "] na data de " & Date.Today.ToString("dd/MM/yy"),
                        V(vCx.Cmd("DPI_obj_cmdCancPagto_Click", "CodElradex", vPagadora, "UserID", vCx.UserID), "msgerr"))
    End Sub
End Class
