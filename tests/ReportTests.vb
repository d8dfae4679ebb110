Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

' The report launchers, the filter page and the report pages of _report/, run on one day of
' data made through the service pages as the screens call them: a service, a product, a
' professional and an assistant; comanda 1 (service with assistant + product, paid in cash,
' cheque and card with a tip), comanda 2 (service on a client's tab) and one product withdrawal.
' The data lives on a day of its own, so the day and month reports see only it.
<Collection("Site")>
Public Class ReportTests
    Private ReadOnly mSite As Site
    Private Shared mData As ReportData
    Private Shared ReadOnly mLock As New Object

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
        SyncLock mLock
            If mData Is Nothing Then mData = New ReportData(vSite)
        End SyncLock
    End Sub

    Private ReadOnly Property D As ReportData
        Get
            Return mData
        End Get
    End Property

    <Fact>
    Public Sub ReportMenuEnablesOnlyTheUsersRights()
        ' K1: a user holding only "Lista Servicos" (7011) and "Fechamento Diario" (4010)
        Dim vBrowser = mSite.NewBrowser()
        vBrowser.Login(D.CaixaUser, "caixa1")
        Dim vPage = vBrowser.Get("_report/frmReport.aspx")
        Assert.Contains("href=""frmSelData.aspx?Tipo=ListaServ""", vPage)
        Assert.DoesNotContain("Tipo=ListaComissProf", vPage)
        Assert.DoesNotContain("Tipo=ListaCheques", vPage)
        ' K3 for the same user: the cash-closing launcher offers only the day summary
        Assert.Equal({"FechaDia"}, Options(vBrowser.Get("_report/frmFechamento.aspx"), "SelListagem"))
    End Sub

    <Fact>
    Public Sub FilterPageShowsTheFiltersAndButtonOfItsReport()
        ' K2
        Dim vPage = D.Browser.Get("_report/frmSelData.aspx?Tipo=ListaComissProf")
        Assert.Contains("Comissão Profissional", WebUtility.HtmlDecode(vPage))
        Assert.Contains("BtnComissaoProf(this);", vPage)
        Assert.Contains(D.Prof, Options(vPage, "cboProfiss"))
    End Sub

    <Fact>
    Public Sub CashClosingLauncherListsTheReportsProfessionalsAndCashiers()
        ' K3
        Dim vPage = D.Browser.Get("_report/frmFechamento.aspx")
        Assert.Equal({"FechaDia", "FechaDiaProf", "FechaDetalhe", "FechaDetalheProf", "FechaDetalheAjud", "RelPendente", "FechaMes", "FechaMesProf"}, Options(vPage, "SelListagem"))
        Assert.Contains(D.Prof, Options(vPage, "cboProfiss"))
        Assert.Contains("001", Options(vPage, "cboCaixa"))
        KeepsWhatIsChosenOnAPostback("_report/frmFechamento.aspx", vPage, 8)
    End Sub

    <Fact>
    Public Sub StatisticsLauncherListsItsSixReports()
        ' K4
        Dim vAnon = mSite.NewBrowser()
        vAnon.Get("_report/frmEstatistica.aspx")
        Assert.Contains("urldest=_report%2ffrmEstatistica.aspx", vAnon.LastUrl.Query)
        Dim vPage = D.Browser.Get("_report/frmEstatistica.aspx")
        Assert.Equal({"EstCli", "EstSer", "EstHor", "EstCliMes", "EstSerMes", "EstHorMes"}, Options(vPage, "SelListagem"))
        Assert.Contains(D.Prof, Options(vPage, "cboProfiss"))
        KeepsWhatIsChosenOnAPostback("_report/frmEstatistica.aspx", vPage, 6)
    End Sub

    <Fact>
    Public Sub DaySummaryOfTheSalonAddsTheDaysComandasAndCharts()
        ' K5: services 100 + product 30; cheque 20, card 35, cash 30; tip 5; tab 50
        Dim vUrl = "_report/frmFecha_content.aspx?DataFat=" & D.Day & "&CodCxa=000"
        Dim vPage = ReportPage(vUrl)
        Assert.Equal("130,00", Span(vPage, "SayTotalVenda"))
        Assert.Equal("100,00", Span(vPage, "SayTotalServico"))
        Assert.Equal("20,00", Span(vPage, "SayTotCheque"))
        Assert.Equal("35,00", Span(vPage, "SayTotCartao"))
        Assert.Equal("85,00", Span(vPage, "SayTotalRecebido"))
        Assert.Equal("5,00", Span(vPage, "SayTotCaixinha"))
        ' BotGraf2: comandas per period of the day, both opened in one period
        Dim vChart = Text(D.Browser.PostBack(vUrl, vPage, New Dictionary(Of String, String) From {{"BotGraf2", ""}}))
        Assert.Matches("Período Qtde [MTN] 2\b", vChart)
    End Sub

    <Fact>
    Public Sub DaySummaryOfAProfessionalSplitsCashTermAndTab()
        ' K6: 40% of the two services; the tab's 50 gives 20 commission
        Dim vText = Text(ReportPage("_report/frmFechaProf_content.aspx?DataFat=" & D.Day & "&CodCxa=000&CodProf=" & D.Prof))
        Assert.Contains(D.ProfAbrev & " 2 2 29,41 0,00 20,59 50,00 11,76 8,24 20,00", vText)
    End Sub

    <Fact>
    Public Sub DetailedDayOfTheSalonListsItemsAndPayments()
        ' K7
        Dim vText = Text(ReportPage("_report/frmFechaDetalhe_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day))
        Assert.Contains(D.Comanda1 & " Carla RelK 80,00 Corte RelK " & D.ProfAbrev & " 40,00 50,00 0,00 50,00 Creme RelK 0,00 30,00 0,00 30,00", vText)
        Assert.Contains("Dinheiro 30,00 Cheque 20,00", vText)
        Assert.Contains(D.Comanda2 & " Dora RelK 50,00", vText)
    End Sub

    <Fact>
    Public Sub DetailedDayOfAProfessionalTotalsTheCommission()
        ' K8 (EXEC CriaComissao)
        Dim vText = Text(ReportPage("_report/frmFechaDetProf_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day & "&chkFlaFatura=false&cboProfiss=" & D.Prof))
        Assert.Contains("Profissional : Ana RelK", vText)
        Assert.Contains("TOTAL PROFISSIONAL (2) 11,76 8,24 20,00", vText)
        SameTimeAsAnEmptyDay("_report/frmFechaDetProf_content.aspx?chkFlaFatura=false&cboProfiss=" & D.Prof, "TOTAL PROFISSIONAL (2) 11,76 8,24 20,00")
    End Sub

    <Fact>
    Public Sub DetailedDayOfAnAssistantTotalsTheAssistantsCommission()
        ' K9 (EXEC CriaComissaoAju): 10% of the one service she helped on
        Dim vText = Text(ReportPage("_report/frmFechaDetAjud_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day & "&chkFlaFatura=false&cboProfiss=" & D.Assist))
        Assert.Contains("Profissional : Bia RelK", vText)
        Assert.Contains("TOTAL PROFISSIONAL (1) 2,94 2,06 0,00", vText)
        SameTimeAsAnEmptyDay("_report/frmFechaDetAjud_content.aspx?chkFlaFatura=false&cboProfiss=" & D.Assist, "TOTAL PROFISSIONAL (1) 2,94 2,06 0,00")
    End Sub

    <Fact>
    Public Sub UnpaidTabsListTheClientsServiceAndCommission()
        ' K10
        Dim vText = Text(ReportPage("_report/frmFechaPend_content.aspx"))
        Assert.Contains("Profissional : Ana RelK " & D.Client & " Dora RelK " & D.ShortDay & " " & D.Serv & " Corte RelK 50,00 20,00 TOTAL CLIENTE 50,00 20,00", vText)
    End Sub

    <Fact>
    Public Sub MonthClosingOfTheSalonExportsTheMonthsTotals()
        ' K11
        Dim vText = Text(D.Browser.Get("_report/frmFechaMes_content_exc.aspx?MesAno=" & D.MonthYear))
        Assert.Contains("Vendas Totais 130,00 130,00", vText)
        Assert.Contains("Bate Caixa 85,00 85,00", vText)
        Assert.Contains("Pendura (+) 50,00 50,00", vText)
    End Sub

    <Fact>
    Public Sub MonthClosingPerProfessionalAndItsExportTotalTheServices()
        ' K12
        Dim vUrl = "?MesAno=" & D.MonthYear
        Dim vText = Text(ReportPage("_report/frmFechaMesProf_content.aspx" & vUrl))
        Assert.Contains("Salão: " & D.MonthYear & " ", vText)
        Assert.Contains(D.ProfAbrev & " 100,00 100,00", vText)
        Assert.Contains(D.ProfAbrev & " 100,00 100,00", Text(D.Browser.Get("_report/frmFechaMesProf_content_exc.aspx" & vUrl)))
    End Sub

    <Fact>
    Public Sub StatisticsAndTheirExportCountTheServicesOfTheFamily()
        ' K13: by day of the month, and by month of the year in the export
        Dim vText = Text(ReportPage("_report/frmEstatistica_content.aspx?tipo=2&MesAno=" & D.MonthYear & "&cboProfiss=000"))
        Assert.Contains("Servicos (Salao Principal-Ana RelK) " & D.MonthYear & " Grupo RelK 2 2", vText)
        Dim vExport = Text(D.Browser.Get("_report/frmEstatistica_content_exc.aspx?tipo=102&MesAno=" & D.Year & "&cboProfiss=" & D.Prof))
        Assert.Contains("Servicos (Salao Principal-Ana RelK) " & D.Year & " Grupo RelK 2 2", vExport)
    End Sub

    <Fact>
    Public Sub CommissionOfTheProfessional()
        ' K14
        Dim vText = Text(ReportPage("_report/frmComissaoProf_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day & "&cboProfiss=" & D.Prof & "&chkFlaFatura=false"))
        Assert.Contains("Profissional : Ana RelK " & D.Serv & "-Corte RelK 2 20,00 0,00 20,00 100,00", vText)
    End Sub

    <Fact>
    Public Sub CommissionOfTheAssistant()
        ' K15
        Dim vText = Text(ReportPage("_report/frmComissaoAjud_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day & "&cboProfiss=" & D.Assist & "&chkFlaFatura=false"))
        Assert.Contains("Profissional : Bia RelK " & D.Serv & "-Corte RelK 1 5,00 0,00 5,00 50,00", vText)
    End Sub

    <Fact>
    Public Sub CommissionOfTheSubSalon()
        ' K16: the part received on the day (cash and cheque share of the service)
        Dim vText = Text(ReportPage("_report/frmComissaoSub_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day))
        Assert.Contains("Total 29,41 11,77 0,00 11,77", vText)
    End Sub

    <Fact>
    Public Sub ProductsWithdrawnByProfessionals()
        ' K17: one unit at the professional's price 20
        Dim vText = Text(ReportPage("_report/frmComProdProf_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day & "&cboProfiss=" & D.Prof))
        Assert.Contains("Profissional : Ana RelK Creme RelK 20,00 1,00 20,00 Total 20,00", vText)
    End Sub

    <Fact>
    Public Sub ProductsSold()
        ' K18
        Dim vText = Text(ReportPage("_report/relComProdVend_content.aspx?DataDe=" & D.Day & "&DataAte=" & D.Day & "&cboProfiss=000"))
        Assert.Contains(D.Comanda1 & " (" & D.Prod & ")Creme RelK 30,00 0,00 1,00 30,00 Total 30,00", vText)
    End Sub

    <Fact>
    Public Sub ChequesCardsTipsAndClientsWithTabs()
        ' K19
        Dim vPeriod = "?DataDe=" & D.Day & "&DataAte=" & D.Day
        Assert.Contains("341 998877 -Carla RelK 20,00 Total (1) 20,00", Text(ReportPage("_report/frmListaCheque_content.aspx" & vPeriod)))
        Assert.Contains("Carla RelK 35,00 0,00 35,00 Total (1) 35,00 0,00 35,00", Text(ReportPage("_report/frmListaCartao_content.aspx" & vPeriod)))
        Assert.Contains("Profissional: " & D.Prof & "-" & D.ProfAbrev & " " & D.Day & " " & D.Comanda1 & " Carla RelK 5,00 TOTAL 5,00", Text(ReportPage("_report/frmListaCaixinha_content.aspx" & vPeriod)))
        Assert.Contains(D.Client & " Dora RelK 5551234 " & D.ShortDay & " 50,00", Text(ReportPage("_report/frmListaCliPend_content.aspx")))
    End Sub

    <Fact>
    Public Sub ComandaConferenceAndChangeLog()
        ' K20: the closed comandas' logged value and items; the day's comanda change log
        Dim vText = Text(ReportPage("_report/frmConfElradex_content.aspx?DataFat=" & D.Day))
        Assert.Matches(D.Comanda1 & " Carla RelK 80,00 [0-9/: ]+ Corte RelK 50,00 [0-9/: ]+ BIARK", vText)
        Dim vToday = Format(Now, "dd/MM/yyyy")
        Dim vLog = Text(ReportPage("_report/frmOcoElradex-content.aspx?NomTab=HIMVCORP&DataDe=" & vToday & "&DataAte=" & vToday))
        Assert.Contains("ALT Inclusão da comanda " & D.Comanda2 & " " & D.Comanda2, vLog)
    End Sub

    <Fact>
    Public Sub ServiceAndProductCatalogues()
        ' K21
        Assert.Contains("Família : Grupo RelK " & D.Serv & " Corte RelK 50,00", Text(ReportPage("_report/frmListaServ_content.aspx")))
        Assert.Contains(D.Prod & " Creme RelK UN 30,00", Text(ReportPage("_report/frmListaProd_content.aspx?Tipo=0")))
        Assert.Contains(D.Prod & " Creme RelK 5", Text(ReportPage("_report/frmListaProd_content.aspx?Tipo=3")))
        Dim vFunc = Text(ReportPage("_report/frmListaProd_content.aspx?Tipo=1"))
        Assert.Contains("Lista de Produtos (Profissional)", vFunc)
        Assert.Contains(D.Prod & " Creme RelK UN 20,00", vFunc)
    End Sub

    <Fact>
    Public Sub ReportPageWithoutALoggedInUserSendsToTheErrorPage()
        Dim vPage = mSite.NewBrowser().Get("_report/frmFecha_content.aspx?DataFat=" & D.Day & "&CodCxa=000")
        Assert.Contains("parent.document.location.href='../_erro/frmErro.aspx'", WebUtility.HtmlDecode(vPage))
    End Sub

    ' A launcher posted back (Enter in a date field) with a period and a professional chosen:
    ' it keeps them, and lists its reports once.
    Private Sub KeepsWhatIsChosenOnAPostback(ByVal vUrl As String, ByVal vPage As String, ByVal vReports As Integer)
        Dim vBack = D.Browser.PostBack(vUrl, vPage, New Dictionary(Of String, String) From {{"txtDataDe", "01/03/2011"}, {"txtDataAte", D.Day}, {"cboProfiss", D.Prof}})
        Assert.Matches("value=""01/03/2011""[^>]*id=""txtDataDe""|id=""txtDataDe""[^>]*value=""01/03/2011""", vBack)
        Assert.Equal(vReports, Options(vBack, "SelListagem").Length)
        Assert.Matches("<option selected=""selected"" value=""" & D.Prof & """", vBack)
    End Sub

    ' A report page as its frame loads it: the first answer starts Timer1, whose tick posts back.
    Private Function ReportPage(ByVal vUrl As String, Optional ByVal vBrowser As Browser = Nothing) As String
        vBrowser = If(vBrowser, D.Browser)
        Return vBrowser.PostBack(vUrl, vBrowser.Get(vUrl), New Dictionary(Of String, String) From {{"__EVENTTARGET", "Timer1"}})
    End Function

    ' The report of the day run by four users while four others run it for a day without
    ' comandas, three times each: every run shows its own day's total.
    Private Sub SameTimeAsAnEmptyDay(ByVal vUrl As String, ByVal vTotal As String)
        Dim vRuns = Enumerable.Range(0, 8).AsParallel().WithDegreeOfParallelism(8).SelectMany(
            Function(i)
                Dim vDay = If(i Mod 2 = 0, D.Day, "16/03/2011")
                Dim vUser = mSite.Master()
                Return Enumerable.Range(0, 3).Select(Function(k) (vDay, Text(ReportPage(vUrl & "&DataDe=" & vDay & "&DataAte=" & vDay, vUser)))).ToList()
            End Function).ToList()
        For Each vRun In vRuns
            Assert.Contains(If(vRun.vDay = D.Day, vTotal, "TOTAL PROFISSIONAL (0) "), vRun.Item2)
        Next
    End Sub

    ' The page's visible text, one space between the pieces.
    Private Shared Function Text(ByVal vPage As String) As String
        vPage = Regex.Replace(vPage, "<script.*?</script>", " ", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(vPage, "<[^>]*>", " ")), "\s+", " ")
    End Function

    Private Shared Function Span(ByVal vPage As String, ByVal vId As String) As String
        Return Regex.Match(vPage, "id=""" & vId & """[^>]*>([^<]*)<").Groups(1).Value
    End Function

    Private Shared Function Options(ByVal vPage As String, ByVal vSelect As String) As String()
        Dim vList = Regex.Match(vPage, "<select[^>]*id=""(\w+_)?" & vSelect & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(vList, "<option[^>]*value=""([^""]*)""").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function
End Class

' The day of data the report tests read, made once through the service pages.
Public Class ReportData
    Public ReadOnly Browser As Browser
    Public ReadOnly Day As String = "15/03/2011", ShortDay As String = "15/03/11", MonthYear As String = "03/2011", Year As String = "2011"
    Public ReadOnly CaixaUser As String = "CAIXARK"
    Public Serv, Prod, Prof, ProfAbrev, Assist, Client, Comanda1, Comanda2 As String

    Public Sub New(ByVal vSite As Site)
        Dim vCx As New Caixa(vSite)
        Browser = vCx.Browser
        ' catalogue: group, service, product, professional (40% / assistant 10%), assistant, cashier, credit card
        Ok(vCx.Tab("TAB_GravaGrupo", "txtCodGrupo", "78", "txtDescGrupo", "Grupo RelK", "txtOrdGrupo", "78"))
        Serv = Ok(vCx.Tab("SER_Grava", "cboGrupo", "78", "cboGrupo_text", "Grupo RelK", "txtEspecifica", "Corte RelK", "txtResumido", "CorteRK", "txtPreco", "50"), "codigo")
        Prod = Ok(vCx.Tab("PRO_Grava", "getDescricao", "Creme RelK", "GetUN", "UN", "txtCodFam", "1", "getPreco_Vend", "30", "getPreco_Func", "20", "getPreco_Comp", "10", "txtQtdIni", "5",
                          "txtQtdDec", "0", "txtPerICMS", "0", "txtPerIPI", "0", "txtQtdeMin", "0", "txtQtdeMax", "0", "chkInterno", "0", "txtCodPrd", "780123"), "CODPRD")
        ProfAbrev = "ANARK"
        Prof = NewStaff(Browser, ProfAbrev, "Ana RelK", "cboTipoProf", "P", "cboQtdAte", "4", "txtComiss", "40", "txtComissAssi", "10", "SERV_" & Serv, "1")
        Assist = NewStaff(Browser, "BIARK", "Bia RelK", "cboTipoProf", "A", "cboQtdAte", "4", "txtComiss", "0", "txtComissAssi", "10")
        NewStaff(Browser, CaixaUser, "Caixa RelK", "cboTipoProf", "A", "cboQtdAte", "4", "txtSenha", "caixa1", "chkHabWeb", "1", "HABI_7011", "1", "HABI_4010", "1")
        Dim vCartao = Ok(vCx.Tab("TAB_GravaCartao", "Tabela", "TabCartao", "SeqReg", "", "txtDesCartao", "Cartao RelK", "txtTxAdm", "0", "txtTxAdmPre", "0",
                                 "cboCodCtaDep", "0", "cboQtdPar", "1"), "SeqReg")
        ' the comandas are made on the report day
        Ok(vCx.Cmd("DPI_AlteraData", "Data", Day))
        ' comanda 1: service with the assistant and a product; cash 30, cheque 20, card 35, tip 5
        Comanda1 = Ok(vCx.Cmd("DPI_GravaElradex001", "txtNomCli", "Carla RelK", "cboProf", "-1"), "sayCodElradex")
        Ok(vCx.Cmd("DPI_GravaItem", "CodElradex", Comanda1, "CBoxTipo", Serv, "CBoxProf", Prof, "CBoxAssi", Assist,
                   "UserID", vCx.UserID, "txtDesc", "0", "lblPrecoItemSemDesc", "50", "lblPrecoItem", "50"))
        Ok(vCx.Cmd("DPI_obj_txtColCodigo_change", "CodElradex", Comanda1, "txtColCodigo", Prod))
        Pay(vCx, Comanda1, "", 50, 30, "txtVlrPago", "85", "txtVlrDinCheque", "30", "txtVlrCheque", "20", "cboParChq", "0", "txtVlrParChq0", "20", "txtData0", Day,
            "GetBanco0", "341", "GetNO_CHEQUE0", "998877", "txtVlrCartao", "35", "VlrPagCartao0", "35", "cboOperadora0", vCartao, "cboParcela0", "1",
            "txtCaixinha", "5", "VLR_CAIXINHA_000" & Prof, "5")
        ' comanda 2: a client's service put on her tab
        Client = Ok(vCx.Cmd("CLI_Grava", "txtNomCli", "Dora RelK", "txtTEL_RES", "5551234"), "CodCli")
        Comanda2 = Ok(vCx.Cmd("DPI_GravaElradex001", "txtNomCli", "Dora RelK", "txtCod", Client, "cboProf", "-1"), "sayCodElradex")
        Ok(vCx.Cmd("DPI_GravaItem", "CodElradex", Comanda2, "txtCod", Client, "CBoxTipo", Serv, "CBoxProf", Prof, "CBoxAssi", "0",
                   "UserID", vCx.UserID, "txtDesc", "0", "lblPrecoItemSemDesc", "50", "lblPrecoItem", "50"))
        Pay(vCx, Comanda2, Client, 50, 0, "txtVlrPago", "50", "txtVlrPendura", "50", "cboParChq", "0")
        ' one unit of the product withdrawn by the professional
        Dim vSolic = vCx.Cmd("SAI_MostraTela").Descendants("item_cboSolic").First(Function(x) x.Value = "Ana RelK")
        Ok(vCx.Cmd("SAI_AdicionaItem", "CodSol", vSolic.Attribute("id").Value, "Codigo", Prod, "TipMov", "S"))
    End Sub

    ' Closes the comanda's totals (003) and pays it (004), as the cashier screen does.
    Private Shared Sub Pay(ByVal vCx As Caixa, ByVal vComanda As String, ByVal vClient As String, ByVal vServ As Integer, ByVal vProd As Integer, ByVal ParamArray vPayment As String())
        Dim vTotal = (vServ + vProd).ToString()
        vCx.Totais(vComanda, vServ.ToString(), vProd.ToString(), "0", "0")
        Ok(vCx.Paga(vComanda, vClient, vPayment.Concat({"txtPrecoTotal", vTotal, "txtPrecoSubTotal", vTotal}).ToArray()))
    End Sub

    ' A service page's answer, which must be <erro>0</erro>; returns the named element's text.
    Private Shared Function Ok(ByVal vXml As XElement, Optional ByVal vElement As String = "") As String
        Assert.True(vXml.Element("erro").Value = "0", vXml.ToString())
        If vElement = "" Then Return ""
        Return vXml.Descendants(vElement).First().Value
    End Function
End Class
