Imports System.Xml.Linq

' Configuration pages (master frmConfig1) and the servtabela service, called with the query
' keys the code reads, as the pages' script calls it.
<Collection("Site")>
Public Class ConfigTests
    ''' <summary>
    ''' The shared Site fixture for the "Site" collection, passed in by xUnit. Every test in the
    ''' collection uses the same site, so rows saved here stay visible to later tests unless a test
    ''' deletes them. Test data uses names and codes starting with "T9".
    ''' </summary>
    Private ReadOnly mSite As Site

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    <Fact>
    Public Sub MasterShowsTheAllowedMenuAndPagesCheckTheirRights()
        ' A browser that never logged in comes first. The salon page must send it back to
        ' default.aspx, and USU_Lista must answer with erro 9 instead of a list.
        Dim vAnon = mSite.NewBrowser()
        vAnon.Get("_config/frmConSalao.aspx")
        Assert.Equal("/default.aspx", vAnon.LastUrl.AbsolutePath)
        Assert.Equal("9", vAnon.Tab("USU_Lista").Element("erro").Value)

        Dim vMaster = mSite.Master()
        ' For master, each configuration page must open at its own URL with no redirect. Each page
        ' must also render the enabled link to the clients page, so the whole menu is shown to
        ' master.
        For Each vPage In {"frmConSalao", "frmConTabela", "frmConUsers", "frmConServico", "frmConProduto", "frmConFornecedor", "frmConCliente"}
            Dim vHtml = vMaster.Get("_config/" & vPage & ".aspx")
            Assert.Equal("/_config/" & vPage & ".aspx", vMaster.LastUrl.AbsolutePath)
            Assert.Contains("href=""frmConCliente.aspx"">Clientes</a>", vHtml)
        Next

        ' a user with the salon-settings right (2005 TABSAL) and CONFIG (1999) only
        Dim vCodigo = NewStaff(vMaster, "T9MENU", "Menu", "chkHabWeb", "1", "txtSenha", "menu9", "HABI_1999", "1", "HABI_2005", "1")
        Dim vUser = mSite.NewBrowser()
        vUser.Login("T9MENU", "menu9")
        ' The restricted user can open the salon page. Staff and Tables still appear in the menu,
        ' but as anchors carrying a disabled attribute. The regex allows other attributes before
        ' and after it.
        Dim vSalao = vUser.Get("_config/frmConSalao.aspx")
        Assert.Equal("/_config/frmConSalao.aspx", vUser.LastUrl.AbsolutePath)
        Assert.Contains("href=""frmConSalao.aspx"">Salão</a>", vSalao)
        Assert.Matches("<a [^>]*disabled[^>]*>Funcionários</a>", vSalao)
        Assert.Matches("<a [^>]*disabled[^>]*>Tabelas</a>", vSalao)
        ' Opening a page the user has no right to ends on the error page instead of the requested
        ' page.
        vUser.Get("_config/frmConUsers.aspx")
        Assert.Equal("/_erro/frmErro.aspx", vUser.LastUrl.AbsolutePath)
        vUser.Get("_config/frmConTabela.aspx")
        Assert.Equal("/_erro/frmErro.aspx", vUser.LastUrl.AbsolutePath)
        ' Without the staff right, USU_Lista sends no users element.
        Assert.Null(vUser.Tab("USU_Lista").Element("users"))
        ' This deletion runs only if every assert above passed. A failing Assert throws, which
        ' would leave T9MENU in the shared database.
        vMaster.Tab("USU_Exclui", "txtCodigo", vCodigo, "txtAbrev", "T9MENU")
    End Sub

    <Fact>
    Public Sub SalonSettingsAreSavedAndShown()
        Dim vBrowser = mSite.Master()
        ' Snapshot of the current settings. Its values are sent back for the fields that must not
        ' change.
        Dim vAntes = vBrowser.Tab("EMP_MostraTela").Element("sysempresa")
        ' the settings the rest of the site reads go back unchanged; the company row, two
        ' parameters nothing else reads and Sunday's hours change
        Dim vMesmos = {"txtNomEmp", "txtRazSoc", "txtDocCGC", "cbogStandAlone", "cbognParFechaPend", "cbognParDescValor", "txtgMaxDesCxa", "cbogParArred", "cbogCxaAjud",
                       "cbogParShowValor", "cbogImprCart"}.SelectMany(Function(n) {n, vAntes.Element(n).Value})
        ' SelectMany turns each name in vMesmos into a name/value pair taken from the snapshot.
        ' These pairs go after the changed fields, so the whole save is one flat key/value list.
        ' erro "0" means the save succeeded.
        Assert.Equal("0", vBrowser.Tab("EMP_Grava", {"txtEndCid", "Campinas", "txtEmail", "t9@salao.com", "txtAliISS", "2,5", "cbognFlaPendura", "1", "txtgMaxDesAju", "3,5",
                                                    "txtHorIni1", "08:30", "txtHorFim1", "12:00"}.Concat(vMesmos).ToArray()).Element("erro").Value)

        Dim vDepois = vBrowser.Tab("EMP_MostraTela").Element("sysempresa")
        Assert.Equal("Campinas", vDepois.Element("txtEndCid").Value)
        Assert.Equal("t9@salao.com", vDepois.Element("txtEmail").Value)
        ' Decimals come back with two places and a comma. "2,5" is read back as "2,50", and "3,5"
        ' later as "3,50".
        Assert.Equal("2,50", vDepois.Element("txtAliISS").Value)
        Assert.Equal("1", vDepois.Element("cbognFlaPendura").Value)
        Assert.Equal("3,50", vDepois.Element("txtgMaxDesAju").Value)
        Assert.Equal("08:30", vDepois.Element("txtHorIni1").Value)
        Assert.Equal("12:00", vDepois.Element("txtHorFim1").Value)
        ' A field that was only sent back must read the same as in the snapshot.
        Assert.Equal(vAntes.Element("txtNomEmp").Value, vDepois.Element("txtNomEmp").Value)

        ' an empty mask deletes the day's hours again
        vBrowser.Tab("EMP_Grava", {"txtHorIni1", "__:__"}.Concat(vMesmos).ToArray())
        ' After "__:__" is saved as the start time, the txtHorIni1 element is missing from
        ' sysempresa, not empty.
        Assert.Null(vBrowser.Tab("EMP_MostraTela").Element("sysempresa").Element("txtHorIni1"))
    End Sub

    <Fact>
    Public Sub StaffAreListedShownSavedAndDeleted()
        Dim vBrowser = mSite.Master()
        ' An empty txtCodigo creates a new staff row. The user element in the reply holds the
        ' generated codigo and the list name. With cboEquipe "000", that name is the bare
        ' abbreviation.
        Dim vUser = vBrowser.Tab("USU_Grava", "txtCodigo", "", "txtAbrev", "T9ANA", "txtNome", "Ana Teste", "cboTipoProf", "P", "cboQtdAte", "2", "txtComiss", "40",
                                 "txtComissAssi", "10,5", "chkHabWeb", "1", "cboEquipe", "000", "txtHorIni1_2", "09:00", "txtHorFim1_2", "18:00").Element("user")
        Dim vCodigo = vUser.Element("codigo").Value
        Assert.Equal("T9ANA", vUser.Element("nome").Value)

        ' Hours saved as txtHorIni1_2 come back under txtHorIni_1_2. Commissions come back with
        ' two decimals: "40" as "40,00" and "10,5" as "10,50".
        Dim vTela = vBrowser.Tab("USU_MostraTela", "codigo", vCodigo).Element("user")
        Assert.Equal("Ana Teste", vTela.Element("NOME").Value)
        Assert.Equal("40,00", vTela.Element("COMISSAO").Value)
        Assert.Equal("10,50", vTela.Element("ComAss").Value)
        Assert.Equal("09:00", vTela.Element("txtHorIni_1_2").Value)
        Assert.Equal("18:00", vTela.Element("txtHorFim_1_2").Value)

        ' Saving again with the existing code edits that row, and only some fields are sent.
        ' Commission "45" then reads "45,00".
        vBrowser.Tab("USU_Grava", "txtCodigo", vCodigo, "txtAbrev", "T9ANA", "txtNome", "Ana Maria", "txtComiss", "45")
        Assert.Equal("45,00", vBrowser.Tab("USU_MostraTela", "codigo", vCodigo).Element("user").Element("COMISSAO").Value)
        ' The list must hold an item_user with this code whose name is still the abbreviation.
        Assert.Contains(vBrowser.Tab("USU_Lista").Descendants("item_user"), Function(x) x.Element("codigo").Value = vCodigo AndAlso x.Element("nome").Value = "T9ANA")

        ' a team leader whose abbreviation has "&"
        Dim vChefe = NewStaff(vBrowser, "T9A&B", "Chefe", "cboTipoProf", "P")
        ' With a team leader code in cboEquipe, the list name becomes the abbreviation plus the
        ' leader's abbreviation in brackets: "T9BIA[T9A&B]". The "&" must pass through the request
        ' and the XML; LINQ to XML gives back the unescaped text.
        Dim vBia = vBrowser.Tab("USU_Grava", "txtCodigo", "", "txtAbrev", "T9BIA", "txtNome", "Bia", "cboTipoProf", "A", "cboEquipe", vChefe).Element("user")
        Assert.Equal("T9BIA[T9A&B]", vBia.Element("nome").Value)
        Assert.Contains(vBrowser.Tab("USU_Lista").Descendants("nome"), Function(x) x.Value = "T9BIA[T9A&B]")
        ' The assistant is removed before the leader her row points to.
        vBrowser.Tab("USU_Exclui", "txtCodigo", vBia.Element("codigo").Value, "txtAbrev", "T9BIA")
        vBrowser.Tab("USU_Exclui", "txtCodigo", vChefe, "txtAbrev", "T9A&B")
        ' erro "0" on deletion, then the code must be absent from the list.
        Assert.Equal("0", vBrowser.Tab("USU_Exclui", "txtCodigo", vCodigo, "txtAbrev", "T9ANA").Element("erro").Value)
        Assert.DoesNotContain(vBrowser.Tab("USU_Lista").Descendants("codigo"), Function(x) x.Value = vCodigo)
    End Sub

    <Fact>
    Public Sub StaffRefusesADuplicateAbbreviationAndDeletingTheMaster()
        Dim vBrowser = mSite.Master()
        ' An empty code with abbreviation "MASTER" is a creation attempt. It is refused with erro
        ' "1" and the duplicate message.
        Dim vDup = vBrowser.Tab("USU_Grava", "txtCodigo", "", "txtAbrev", "MASTER", "txtNome", "Outro")
        Assert.Equal("1", vDup.Element("erro").Value)
        Assert.Equal("UserID duplicado", vDup.Element("msgerr").Value)
        ' Two ways of naming the master are both refused. One is code "001" with an empty
        ' abbreviation. The other is code "999" with the lower-case abbreviation "master".
        For Each vCaso In {({"001", ""}), ({"999", "master"})}
            Assert.Equal("Usuario Master nao pode ser excluido", vBrowser.Tab("USU_Exclui", "txtCodigo", vCaso(0), "txtAbrev", vCaso(1)).Element("msgerr").Value)
        Next
        ' After both refusals, the master row with code "001" is still listed.
        Assert.Contains(vBrowser.Tab("USU_Lista").Descendants("codigo"), Function(x) x.Value = "001")
    End Sub

    <Fact>
    Public Sub AuxiliaryTablesAreSavedShownAndDeleted()
        Dim vBrowser = mSite.Master()
        ' Tela returns one table's TAB_MostraTela reply as unindented XML text. The expected
        ' fragments have no whitespace between elements, so Contains can match them directly.
        Dim Tela = Function(vTabela As String) vBrowser.Tab("TAB_MostraTela", "Tabela", vTabela).ToString(SaveOptions.DisableFormatting)
        ' Each case holds a table name, the field pairs to save and the expected row text, with
        ' {0} for the SeqReg the save returns. The formatting differs by field: VALOR "6,5"
        ' becomes "6,50", PercDesc "15" becomes "15,00", and CodOrd "7" stays "7".
        Dim vCasos = {
            ("HICDCARGO", {"NomCar", "T9Cargo", "CodOrd", "7"}, "<SeqReg>{0}</SeqReg><NomCar>T9Cargo</NomCar><CodOrd>7</CodOrd>"),
            ("HIESTAC", {"HORA", "23:45", "VALOR", "6,5"}, "<SeqReg>{0}</SeqReg><HORA>23:45</HORA><VALOR>6,50</VALOR>"),
            ("StTipPreco", {"NomPre", "T9Vip", "PercDesc", "15"}, "<SeqReg>{0}</SeqReg><NomPre>T9Vip</NomPre><PercDesc>15,00</PercDesc>"),
            ("FinCtaBanco", {"CodBanco", "341", "CodAge", "77", "CodCta", "999", "DesCta", "T9Conta"}, "<SeqReg>{0}</SeqReg><CodBanco>341</CodBanco><CodAge>77</CodAge><CodCta>999</CodCta><DesCta>T9Conta</DesCta>"),
            ("StFamilia", {"Descricao", "T9Familia"}, "<SeqReg>{0}</SeqReg><Descricao>T9Familia</Descricao>")}
        For Each vCaso In vCasos
            ' An empty SeqReg makes the save create a row. The SeqReg from the reply goes into the
            ' expected fragment through String.Format.
            Dim vSeqReg = vBrowser.Tab("TAB_Grava", {"Tabela", vCaso.Item1, "SeqReg", ""}.Concat(vCaso.Item2).ToArray()).Element("SeqReg").Value
            Assert.Contains(String.Format(vCaso.Item3, vSeqReg), Tela(vCaso.Item1))
            If vCaso.Item1 = "HIESTAC" Then
                ' For HIESTAC the SeqReg is the hour without its colon, so 23:45 gives "2345".
                ' Saving the same hour again as a new row is refused.
                Assert.Equal("2345", vSeqReg)
                Assert.Equal("Ja existe este horario cadastrado", vBrowser.Tab("TAB_Grava", "Tabela", "HIESTAC", "SeqReg", "", "HORA", "23:45", "VALOR", "1").Element("msgerr").Value)
                ' the midnight rate (SeqReg 0000) is edited, not taken for a new one
                Assert.Equal("0000", vBrowser.Tab("TAB_Grava", "Tabela", "HIESTAC", "SeqReg", "", "HORA", "00:00", "VALOR", "5").Element("SeqReg").Value)
                ' Saving with SeqReg "0000" edits the midnight row and the reply has no msgerr
                ' element. VALOR "7" then shows as "7,00", and the row is deleted afterwards.
                Assert.Null(vBrowser.Tab("TAB_Grava", "Tabela", "HIESTAC", "SeqReg", "0000", "HORA", "00:00", "VALOR", "7").Element("msgerr"))
                Assert.Contains("<SeqReg>0000</SeqReg><HORA>00:00</HORA><VALOR>7,00</VALOR>", Tela("HIESTAC"))
                vBrowser.Tab("TAB_Exclui", "Tabela", "HIESTAC", "SeqReg", "0000")
            End If
            If vCaso.Item1 = "HICDCARGO" Then
                ' Sending the returned SeqReg edits the cargo row in place. Both NomCar and CodOrd
                ' change.
                vBrowser.Tab("TAB_Grava", "Tabela", "HICDCARGO", "SeqReg", vSeqReg, "NomCar", "T9Chefe", "CodOrd", "8")
                Assert.Contains("<SeqReg>" & vSeqReg & "</SeqReg><NomCar>T9Chefe</NomCar><CodOrd>8</CodOrd>", Tela("HICDCARGO"))
            End If
            ' The check after deletion looks for the SeqReg followed by the first sent field and a
            ' value starting with "T9". For HICDCARGO that is "<SeqReg>n</SeqReg><NomCar>T9".
            Assert.Equal("0", vBrowser.Tab("TAB_Exclui", "Tabela", vCaso.Item1, "SeqReg", vSeqReg).Element("erro").Value)
            Assert.DoesNotContain("<SeqReg>" & vSeqReg & "</SeqReg><" & vCaso.Item2(0) & ">T9", Tela(vCaso.Item1))
        Next
    End Sub

    <Fact>
    Public Sub CardOperatorsAndServiceGroupsAreSavedAndShown()
        Dim vBrowser = mSite.Master()
        ' Saving uses form names such as txtDesCartao and txtTxAdm, but TAB_MostraCartao answers
        ' with DesCart, TaxaAdm and so on. "3,5" reads back as "3,50" and "4,2" as "4,20".
        Dim vCredito = vBrowser.Tab("TAB_GravaCartao", "Tabela", "TabCartao", "SeqReg", "", "txtDesCartao", "T9Visa", "txtTxAdm", "3,5", "txtTxAdmPre", "4,2",
                                     "cboQtdPar", "3", "cboCodCtaDep", "1").Element("SeqReg").Value
        Dim vCartao = vBrowser.Tab("TAB_MostraCartao", "NomTab", "TabCartao", "SeqReg", vCredito).Element("CartaoCred")
        Assert.Equal("T9Visa|3,50|4,20|3|1", String.Join("|", {"DesCart", "TaxaAdm", "TxAdmPre", "QtdParc", "CodCtaDep"}.Select(Function(n) vCartao.Element(n).Value)))
        ' Saving with the returned SeqReg edits the same operator. TaxaAdm "2" then reads "2,00",
        ' QtdParc "2" and CodCtaDep "0".
        vBrowser.Tab("TAB_GravaCartao", "Tabela", "TabCartao", "SeqReg", vCredito, "txtDesCartao", "T9Visa", "txtTxAdm", "2", "txtTxAdmPre", "2", "cboQtdPar", "2", "cboCodCtaDep", "0")
        vCartao = vBrowser.Tab("TAB_MostraCartao", "NomTab", "TabCartao", "SeqReg", vCredito).Element("CartaoCred")
        Assert.Equal("2,00|2|0", vCartao.Element("TaxaAdm").Value & "|" & vCartao.Element("QtdParc").Value & "|" & vCartao.Element("CodCtaDep").Value)

        ' A debit operator goes in TabCartEle with fewer fields. It is read through the same
        ' CartaoCred element.
        Dim vDebito = vBrowser.Tab("TAB_GravaCartao", "Tabela", "TabCartEle", "SeqReg", "", "txtDesCartao", "T9Maestro", "txtTxAdm", "1,5", "cboCodCtaDep", "1").Element("SeqReg").Value
        vCartao = vBrowser.Tab("TAB_MostraCartao", "NomTab", "TabCartEle", "SeqReg", vDebito).Element("CartaoCred")
        Assert.Equal("T9Maestro|1,50|1", vCartao.Element("DesCart").Value & "|" & vCartao.Element("TaxaAdm").Value & "|" & vCartao.Element("CodCtaDep").Value)

        ' For a service group, the returned SeqReg is the group code that was sent, "86".
        Assert.Equal("86", vBrowser.Tab("TAB_GravaGrupo", "SeqReg", "", "txtCodGrupo", "86", "txtDescGrupo", "T9Grupo", "txtOrdGrupo", "40", "txtAliISS", "5", "txtCodSerNFE", "0601").Element("SeqReg").Value)
        vBrowser.Tab("TAB_GravaGrupo", "SeqReg", "86", "txtDescGrupo", "T9Unhas", "txtOrdGrupo", "40", "txtAliISS", "2")
        Dim vGrupo = vBrowser.Tab("TAB_MostraGrupo", "NomTab", "TabGrpElradex", "SeqReg", "86").Element("TabGrpElradex")
        ' The edit did not send txtCodSerNFE, and CodSerNFE then reads empty although "0601" was
        ' saved first. AliISS "2" reads "2,00".
        Assert.Equal("T9Unhas|2,00|", vGrupo.Element("DESGRP").Value & "|" & vGrupo.Element("AliISS").Value & "|" & vGrupo.Element("CodSerNFE").Value)

        ' Each row is deleted through TAB_Exclui using its own table name, and every deletion must
        ' return erro "0".
        For Each vCaso In {({"TabCartao", vCredito}), ({"TabCartEle", vDebito}), ({"TabGrpElradex", "86"})}
            Assert.Equal("0", vBrowser.Tab("TAB_Exclui", "Tabela", vCaso(0), "SeqReg", vCaso(1)).Element("erro").Value)
        Next
        ' The pattern is a regex alternation. None of the three names may appear in TAB_MostraTela
        ' called without a table.
        Assert.DoesNotMatch("T9Visa|T9Maestro|T9Unhas", vBrowser.Tab("TAB_MostraTela").ToString())
    End Sub

    <Fact>
    Public Sub ServicesAreSavedShownAndListed()
        Dim vBrowser = mSite.Master()
        ' A new service in group 87 comes back as a single item_servico. Its expected code
        ' "870001" starts with the group number.
        Dim vItem = vBrowser.Tab("SER_Grava", "SeqReg", "", "cboGrupo", "87", "cboGrupo_text", "T9", "txtEspecifica", "T9 Corte", "txtResumido", "T9Corte", "txtPreco", "45,5",
                                 "txtVlrMax", "60", "txtVlrMin", "40", "txtVlrEstac", "0").Descendants("item_servico").Single()
        Dim vCodigo = vItem.Element("codigo").Value
        Assert.Equal("870001", vCodigo)
        Dim vTela = vBrowser.Tab("SER_MostraTela", "SeqReg", vCodigo).Element("HICADSRV")
        ' VlrMin "40" reads "40,00", VlrMax "60" reads "60,00" and PRECO "45,5" reads "45,50".
        Assert.Equal("87|T9 Corte|45,50|40,00|60,00", String.Join("|", {"CODGRP", "ESPECIFICA", "PRECO", "VlrMin", "VlrMax"}.Select(Function(n) vTela.Element(n).Value)))

        ' Saving again with the code returns a single PRECO, now "50,00".
        Assert.Equal("50,00", vBrowser.Tab("SER_Grava", "SeqReg", vCodigo, "cboGrupo_text", "T9", "txtEspecifica", "T9 Corte longo", "txtResumido", "T9Corte",
                                           "txtPreco", "50").Descendants("PRECO").Single().Value)
        ' The list filtered by "T9 Corte" must have this service first, with the edited
        ' description.
        Dim vLista = vBrowser.Tab("SER_Lista", "View", "1", "CodPhone", "T9 Corte").Descendants("item_servico").First()
        Assert.Equal(vCodigo & "|T9 Corte longo|50,00", vLista.Element("codigo").Value & "|" & vLista.Element("Especifica").Value & "|" & vLista.Element("PRECO").Value)
    End Sub

    <Fact>
    Public Sub ProductsAreSavedWithInitialStockShownListedAndChecked()
        Dim vBrowser = mSite.Master()
        ' Grava appends the same unit, cost, staff price and min/max quantities to every save.
        ' Callers pass only the fields that differ.
        Dim Grava = Function(vCampos As String()) vBrowser.Tab("PRO_Grava", vCampos.Concat({"GetUN", "UN", "chkInterno", "0", "getPreco_Comp", "10", "getPreco_Func", "12",
                                                                                      "txtQtdeMin", "2", "txtQtdeMax", "20"}).ToArray())
        ' txtQtdIni "8" shows as Qtde "8" in the returned item. QtdeMin "2" comes from Grava's
        ' fixed fields.
        Dim vItem = Grava({"CodPrd", "", "txtCodPrd", "990901", "getDescricao", "T9 Shampoo", "getPreco_Vend", "25,9", "txtQtdIni", "8"}).Descendants("item_produto").Single()
        Assert.Equal("990901|25,90|8|2", String.Join("|", {"CODPRD", "Preco_Vend", "Qtde", "QtdeMin"}.Select(Function(n) vItem.Element(n).Value)))
        Dim vTela = vBrowser.Tab("PRO_MostraTela", "CodPrd", "990901").Element("StCadPro")
        ' The screen answers with the form field names. Quantities come back with two decimals:
        ' "8,00" and "20,00".
        Assert.Equal("T9 Shampoo|8,00|20,00", vTela.Element("getDescricao").Value & "|" & vTela.Element("txtQtdIni").Value & "|" & vTela.Element("txtQtdeMax").Value)

        ' a new initial quantity moves stock by the difference (EXEC GravaMovItemEstoque)
        Grava({"CodPrd", "990901", "getDescricao", "T9 Shampoo", "getPreco_Vend", "29", "txtQtdIni", "5"})
        ' After the save with initial quantity 5, stock reads 5, that is the earlier 8 moved by
        ' -3.
        vItem = vBrowser.Tab("PRO_Lista", "CodPhone", "990901").Descendants("item_produto").First()
        Assert.Equal("990901|29,00|5", vItem.Element("CODPRD").Value & "|" & vItem.Element("Preco_Vend").Value & "|" & vItem.Element("Qtde").Value)

        ' Each case holds extra fields, the field expected in objfocus and a text expected inside
        ' msgerr. Code 990902 is never created, because its first case fails. The other two cases
        ' then clash with the existing 990901 product, by description and by code.
        For Each vCaso In {({"txtCodPrd", "990902", "getDescricao", "T9 Condicionador", "txtCodEAN", "12345"}, "txtCodEAN", "EAN invalido"),
                           ({"txtCodPrd", "990902", "getDescricao", "T9 Shampoo"}, "getDescricao", "Material ja existente"),
                           ({"txtCodPrd", "990901", "getDescricao", "T9 Outro"}, "txtCodPrd", "Codigo ja existente")}
            Dim vErro = Grava({"CodPrd", ""}.Concat(vCaso.Item1).ToArray())
            ' objfocus names the form field that failed.
            Assert.Equal(vCaso.Item2, vErro.Element("objfocus").Value)
            Assert.Contains(vCaso.Item3, vErro.Element("msgerr").Value)
        Next
    End Sub

    <Fact>
    Public Sub SuppliersAreSavedShownAndListed()
        Dim vBrowser = mSite.Master()
        ' SeqReg comes back padded, so it is trimmed here and again when read from the list.
        Dim vSeqReg = Trim(vBrowser.Tab("FOR_Grava", "SeqReg", "", "txtCodCgcCpf", "11222333000181", "txtNomFor", "T9 Distribuidora", "txtEndCid", "Campinas",
                                      "txtEndUF", "SP", "txtEndCEP", "13000000", "txtContato", "Joana", "txtEmail", "j@t9.com").Descendants("SeqReg").Single().Value)
        Dim vTela = vBrowser.Tab("FOR_MostraTela", "SeqReg", vSeqReg).Element("StFornec")
        Assert.Equal("T9 Distribuidora|Campinas|13000000|Joana", String.Join("|", {"txtNomFor", "txtEndCid", "txtEndCEP", "txtContato"}.Select(Function(n) vTela.Element(n).Value)))
        ' The edit resends the CNPJ and changes only the name and state.
        vBrowser.Tab("FOR_Grava", "SeqReg", vSeqReg, "txtCodCgcCpf", "11222333000181", "txtNomFor", "T9 Cosmeticos", "txtEndUF", "RJ")
        Dim vItem = vBrowser.Tab("FOR_Lista", "View", "1", "CodPhone", "T9").Descendants("item_fornec").First()
        ' The CNPJ is sent as bare digits and listed formatted, as "11.222.333/0001-81".
        Assert.Equal(vSeqReg & "|11.222.333/0001-81|T9 Cosmeticos|RJ", Trim(vItem.Element("SeqReg").Value) & "|" & vItem.Element("CodCgcCpf").Value & "|" & vItem.Element("NomFor").Value & "|" & vItem.Element("EndUF").Value)
    End Sub

    <Fact>
    Public Sub ClientsAreSavedShownAndFiltered()
        Dim vBrowser = mSite.Master()
        ' The name is saved in lower case and listed title-cased as "Zuleica Tavares". The list
        ' shows the birthday as day/month, and a mobile number gets "(Cel)" appended.
        Dim vItem = vBrowser.Tab("CLI_Grava", "SeqReg", "", "txtNomCli", "zuleica tavares", "txtCodCgcCpf", "529.982.247-25", "txtDT_NASC", "14/02/1985", "txtTEL_CEL", "19999998888",
                                 "txtCEP", "13015-000", "txtCIDADE_txtTexto", "Campinas", "txtLOGRAD", "Rua", "txtENDERECO_txtTexto", "Barao", "txtNUMERO", "10").Descendants("item_cliente").Single()
        Dim vSeqReg = Trim(vItem.Element("SeqReg").Value)
        Assert.Equal("Zuleica Tavares|14/02|19999998888(Cel)", vItem.Element("NomCli").Value & "|" & vItem.Element("DtaNasc").Value & "|" & vItem.Element("Numtel").Value)
        ' Several StCliente elements can come back, so the last one is taken. CPF and CEP are
        ' stored without punctuation, and the full birth date is kept.
        Dim vTela = vBrowser.Tab("CLI_MostraTela", "SeqReg", vSeqReg).Descendants("StCliente").Last()
        Assert.Equal("52998224725|13015000|Barao|14/02/1985", String.Join("|", {"CodCgcCpf", "EndCEP", "EndNom", "DtaNasc"}.Select(Function(n) vTela.Element(n).Value)))

        ' the screen's filters: name words, birthday range, CEP prefix range, inclusion dates
        For Each vFiltro In {({"txtBusca_nome", "zul tav"}), ({"txtDtaAnivIni", "13/02", "txtDtaAnivFim", "14/02"}), ({"txtCEPIni", "13015", "txtCEPFim", "13015", "txtBusca_nome", "zuleica"}),
                             ({"txtDtaIncIni", "01/01/2000", "txtDtaIncFim", "31/12/2999", "txtBusca_nome", "zuleica"})}
            ' Every filter is sent together with cboProfiss "000". "zul tav" shows that partial
            ' words in either part of the name match.
            Dim vLista = vBrowser.Tab("CLI_Lista", {"cboProfiss", "000"}.Concat(vFiltro).ToArray())
            Assert.Contains(vLista.Descendants("SeqReg"), Function(x) Trim(x.Value) = vSeqReg)
        Next
        ' A birthday range of 15/02 to 28/02 excludes 14/02, so QtdeReg must be "0".
        Dim vFora = vBrowser.Tab("CLI_Lista", "cboProfiss", "000", "txtDtaAnivIni", "15/02", "txtDtaAnivFim", "28/02", "txtBusca_nome", "zuleica")
        Assert.Equal("0", vFora.Element("QtdeReg").Value)
    End Sub

    <Fact>
    Public Sub ClientsRefuseAnInvalidCpfAndAnEmptyName()
        Dim vBrowser = mSite.Master()
        ' "123.456.789-00" is refused, and so is "529.982.247-33", which keeps the accepted base
        ' but changes the last two digits. The ?. makes a missing msgerr fail the assertion
        ' instead of throwing. Fourteen digits are checked as a CNPJ, and a name of one space is
        ' refused.
        Assert.Equal("CPF invalido", vBrowser.Tab("CLI_Grava", "SeqReg", "", "txtNomCli", "Joao", "txtCodCgcCpf", "123.456.789-00").Element("msgerr").Value)
        Assert.Equal("CPF invalido", vBrowser.Tab("CLI_Grava", "SeqReg", "", "txtNomCli", "Joao", "txtCodCgcCpf", "529.982.247-33").Element("msgerr")?.Value)
        Assert.Equal("CNPJ invalido", vBrowser.Tab("CLI_Grava", "SeqReg", "", "txtNomCli", "Joao", "txtCodCgcCpf", "11222333000100").Element("msgerr").Value)
        Assert.Equal("Nome invalido", vBrowser.Tab("CLI_Grava", "SeqReg", "", "txtNomCli", " ").Element("msgerr").Value)
    End Sub
End Class
