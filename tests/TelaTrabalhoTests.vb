Imports System.IO
Imports System.Xml.Linq

' The calls the working screens make: client data, product withdrawals and photos
' (servcomanda ?tipo=...), and the photo page _imgfoto/frmGrap.aspx.
Public Class TelaTrabalho
    ''' <summary>
    ''' Base64 PNG payloads that the photo tests post, then compare with the served photos as
    ''' decoded bytes; the two strings differ, so a test can tell which one was kept.
    ''' </summary>
    Public Const Vermelho = "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP4z8DwHwAFAAH/VscvDQAAAABJRU5ErkJggg=="
    Public Const Azul = "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNgYPj/HwADAgH/OSkZvgAAAABJRU5ErkJggg=="

    ' A product as the product screen saves it (servtabela PRO_Grava).
    Public Shared Sub NovoProduto(ByVal vBrowser As Browser, ByVal vCodPrd As String, ByVal vDescricao As String)
        ' Tab turns the pairs into query parameters, and an empty CodPrd saves a new product;
        ' decimals use a comma, so 12,50 is the getPreco_Func price that withdrawal items later
        ' show as VlrUnit.
        vBrowser.Tab("PRO_Grava", "CodPrd", "", "chkInterno", "0", "GetUN", "UN", "txtCodFam", "", "txtCodPrd", vCodPrd,
                     "getDescricao", vDescricao, "getPreco_Comp", "10", "getPreco_Vend", "20", "getPreco_Func", "12,50")
    End Sub

End Class

''' <summary>
''' The classes in the Site collection share one running site and database, and xUnit runs them one
''' at a time; rows stay between tests, so each test uses its own product codes and client names.
''' </summary>
<Collection("Site")>
Public Class ClienteTests
    Private ReadOnly mCx As Caixa

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh Caixa over the shared
    ''' Site.
    ''' </summary>
    Public Sub New(ByVal vSite As Site)
        mCx = New Caixa(vSite)
    End Sub

    <Fact>
    Public Sub GravaClienteNovoEMostraNaTela()
        ' An empty txtCod saves a new client, and CodCli in the answer is its code.
        Dim vCod = mCx.Cmd("CLI_Grava", "txtCod", "", "txtNomCli", "Ana Souza", "txtCodCgcCpf", "111.444.777-35", "txtDT_NASC", "07/03/1990",
                           "txtTEL_CEL", "11999990000").Element("CodCli").Value
        Assert.Matches("^01\d{6}$", vCod)

        Dim vCli = mCx.Cmd("CLI_MostraTela", "txtCod", vCod).Element("StCliente")
        Assert.Equal("Ana Souza", vCli.Element("NomCli").Value)
        ' The CPF is stored as digits only, with dots and dash dropped.
        Assert.Equal("11144477735", vCli.Element("CodCgcCpf").Value)
        Assert.Equal("07/03/1990", vCli.Element("DtaNasc").Value)
        Assert.Equal("07/03", vCli.Element("DtaNasc_Res").Value)
        Assert.Equal("11999990000", vCli.Element("TEL_CEL").Value)
        ' With no photo saved yet, the blank image stands in.
        Assert.Equal("../img/FotoBranco.png", vCli.Element("FileFoto").Value)
    End Sub

    <Fact>
    Public Sub GravaClienteExistente()
        Dim vCod = mCx.NovoCliente("Bruno Lima")
        ' Passing the existing code updates that client and returns the same code; a CNPJ is
        ' stripped to digits too, so 11.222.333/0001-81 becomes 11222333000181.
        Assert.Equal(vCod, mCx.Cmd("CLI_Grava", "txtCod", vCod, "txtNomCli", "Bruno Costa", "txtCodCgcCpf", "11.222.333/0001-81").Element("CodCli").Value)

        Dim vCli = mCx.Cmd("CLI_MostraTela", "txtCod", vCod).Element("StCliente")
        Assert.Equal("Bruno Costa", vCli.Element("NomCli").Value)
        Assert.Equal("11222333000181", vCli.Element("CodCgcCpf").Value)
    End Sub

    <Fact>
    Public Sub RecusaCpfCnpjENomeInvalidos()
        ' A rejected number answers with msgerr instead of CodCli.
        Assert.Equal("CPF invalido", mCx.Cmd("CLI_Grava", "txtCod", "", "txtNomCli", "Carla", "txtCodCgcCpf", "123.456.789-00").Element("msgerr").Value)
        ' This CNPJ differs from the accepted 11.222.333/0001-81 only in its last two digits, so
        ' those digits alone get it refused.
        Assert.Equal("CNPJ invalido", mCx.Cmd("CLI_Grava", "txtCod", "", "txtNomCli", "Carla", "txtCodCgcCpf", "11.222.333/0001-00").Element("msgerr").Value)
        ' A name of a single space is refused.
        Assert.Equal("Nome invalido", mCx.Cmd("CLI_Grava", "txtCod", "", "txtNomCli", " ", "txtCodCgcCpf", "").Element("msgerr").Value)
    End Sub

    <Fact>
    Public Sub ListaContaPenduradaDoCliente()
        Dim vCod = mCx.NovoCliente("Daniela Pendura")
        TelaTrabalho.NovoProduto(mCx.Browser, "008301", "Tonico Pendura")
        Dim vComanda = mCx.NovaComanda(vCod, "Cliente")
        ' Typing product code 008301 into the comanda adds that product to it; the answer is not
        ' checked.
        mCx.Cmd("DPI_obj_txtColCodigo_change", "txtColCodigo", "008301", "CodElradex", vComanda)
        ' erro 0 means the write went through; the 20 posted as txtVlrPendura is what the client's
        ' list then reports.
        Assert.Equal("0", mCx.Cmd("DPI_GravaElradex004", "CodElradex", vComanda, "txtCod", vCod, "txtVlrPendura", "20", "txtVlrPago", "20", "txtPrecoTotal", "20").Element("erro").Value)

        Dim vConta = mCx.Cmd("CLI_ListaPendura", "txtCod", vCod, "CodElradex", "").Element("cta_cliente")
        ' Fields are compared in order, and the value comes back with a comma and two decimals.
        Assert.Equal({vComanda, "20,00", "Daniela Pendura"}, {"Codigo", "Valor", "NomCli"}.Select(Function(n) vConta.Element(n).Value))
        ' the comanda being paid is left out of its own list
        Assert.Empty(mCx.Cmd("CLI_ListaPendura", "txtCod", vCod, "CodElradex", vComanda).Elements("cta_cliente"))
    End Sub

    <Fact>
    Public Sub ListaHistoricoDoCliente()
        Dim vCod = mCx.NovoCliente("Fabio Historico")
        Dim vPrimeira = mCx.NovaComanda(vCod, "Cliente")
        Dim vSegunda = mCx.NovaComanda(vCod, "Cliente")

        ' With an empty CodElradex both comandas are listed, newest first.
        Assert.Equal({vSegunda, vPrimeira}, mCx.Cmd("CLI_ListaHistorico", "txtCod", vCod, "CodElradex", "").Descendants("codigo").Select(Function(x) x.Value))
        ' up to the comanda on screen only
        Assert.Equal({vPrimeira}, mCx.Cmd("CLI_ListaHistorico", "txtCod", vCod, "CodElradex", vPrimeira).Descendants("codigo").Select(Function(x) x.Value))
    End Sub
End Class

<Collection("Site")>
Public Class SaidaProdutoTests
    Private ReadOnly mBrowser As Browser

    Public Sub New(ByVal vSite As Site)
        mBrowser = vSite.Master()
    End Sub

    ''' <summary>
    ''' The day's withdrawal screen, holding its items and the requester list.
    ''' </summary>
    Private Function ItensDoDia() As XElement
        Return mBrowser.Cmd("SAI_MostraTela")
    End Function

    ' The requester the screen's list offers for the master user (id 0 is "(nenhum)").
    Private Function Solicitante() As String
        ' First throws if the list has no MASTER entry.
        Return ItensDoDia().Descendants("item_cboSolic").First(Function(x) x.Value = "MASTER").Attribute("id").Value
    End Function

    <Fact>
    Public Sub AdicionaItensNaSaidaDoDia()
        TelaTrabalho.NovoProduto(mBrowser, "008302", "Creme Saida")
        Dim vSol = Solicitante()
        ' Requester 0 is refused; only the start of the message is compared.
        Assert.StartsWith("Solicitante inv", mBrowser.Cmd("SAI_AdicionaItem", "Codigo", "008302", "CodSol", "0", "TipMov", "S").Element("msgerr").Value)
        Dim vItem1 = mBrowser.Cmd("SAI_AdicionaItem", "Codigo", "008302", "CodSol", vSol, "TipMov", "S").Element("item_saiprod")
        ' Adding the same product a second time gives a second item with its own SeqReg.
        Dim vItem2 = mBrowser.Cmd("SAI_AdicionaItem", "Codigo", "008302", "CodSol", vSol, "TipMov", "S").Element("item_saiprod")
        ' VlrUnit is the product's getPreco_Func of 12,50, not the sale price of 20, and a new
        ' item has quantity 1,00.
        Assert.Equal({"MASTER", "Creme Saida", "12,50", "1,00"}, {"NomProf", "Descricao", "VlrUnit", "Qtde"}.Select(Function(n) vItem1.Element(n).Value))

        ' both items hang on the day's one header of the requester
        Dim vDia = ItensDoDia().ToString(SaveOptions.DisableFormatting)
        ' Unformatted XML makes the expected string exact, element order included, so any change
        ' to an item's leading fields breaks the match.
        For Each vItem In {vItem1, vItem2}
            Assert.Contains("<item_saiprod><SeqReg>" & vItem.Element("SeqReg").Value & "</SeqReg><CodLoj>0</CodLoj><NomProf>MASTER</NomProf><CodProf>" & vSol & "</CodProf><TipMov>S</TipMov><CodMat>008302</CodMat>", vDia)
        Next
    End Sub

    <Fact>
    Public Sub AlteraEExcluiItem()
        TelaTrabalho.NovoProduto(mBrowser, "008303", "Gel Saida")
        Dim vSeq = mBrowser.Cmd("SAI_AdicionaItem", "Codigo", "008303", "CodSol", Solicitante(), "TipMov", "S").Element("item_saiprod").Element("SeqReg").Value

        ' A quantity of 3 at 12,50 each gives 37,50.
        Assert.Equal("37,50", mBrowser.Cmd("SAI_Altera", "SeqReg", vSeq, "Qtde", "3").Element("item_saiprod").Element("VlrTotal").Value)
        Dim vLinha = ItensDoDia().Descendants("item_saiprod").Single(Function(x) x.Element("SeqReg").Value = vSeq)
        Assert.Equal({"37,50", "3,00"}, {vLinha.Element("VlrTotal").Value, vLinha.Element("Qtde").Value})

        mBrowser.Cmd("SAI_Delete", "SeqReg", vSeq)
        ' After SAI_Delete the sequence number is gone from the day's list.
        Assert.DoesNotContain(ItensDoDia().Descendants("SeqReg"), Function(x) x.Value = vSeq)
    End Sub
End Class

<Collection("Site")>
Public Class FotoTests
    Private ReadOnly mSite As Site
    Private ReadOnly mCx As Caixa

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
        mCx = New Caixa(vSite)
    End Sub

    ''' <summary>
    ''' Client and comanda go in the query string, and the body is a PNG data URL sent as plain
    ''' text.
    ''' </summary>
    Private Function Salva(ByVal vCli As String, ByVal vComanda As String, ByVal vPng As String) As String
        Return mCx.Browser.PostText("_comanda/servcomanda.aspx?tipo=FOT_SalvaFoto&txtCod=" & vCli & "&CodElradex=" & vComanda, "data:image/png;base64," & vPng)
    End Function

    ''' <summary>
    ''' ID_FOTO starts with D for a comanda's photo and C for a client's, as these tests use it.
    ''' </summary>
    Private Function Foto(ByVal vId As String) As Byte()
        Return mCx.Browser.GetBytes("_imgfoto/frmGrap.aspx?ID_FOTO=" & vId)
    End Function

    <Fact>
    Public Sub SalvaFotoDaComandaEDoCliente()
        Dim vCli = mCx.NovoCliente("Gabi Foto")
        Dim vComanda = mCx.NovaComanda(vCli, "Cliente")
        ' The first save, for a client with no photo, writes both the comanda's photo and the
        ' client's.
        Salva(vCli, vComanda, TelaTrabalho.Vermelho)
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Vermelho), Foto("D" & vComanda))
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Vermelho), Foto("C" & vCli))

        ' the client's photo is written only while the client has none
        Salva(vCli, vComanda, TelaTrabalho.Azul)
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Azul), Foto("D" & vComanda))
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Vermelho), Foto("C" & vCli))

        ' the client, history and board replies point at the photos
        Assert.Equal("../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCli, mCx.Cmd("CLI_MostraTela", "txtCod", vCli).Element("StCliente").Element("FileFoto").Value)
        Assert.Equal("../_imgfoto/frmGrap.aspx?ID_FOTO=D" & vComanda, mCx.Cmd("CLI_ListaHistorico", "txtCod", vCli).Element("his_cliente").Element("foto").Value)
        ' The board lists the comanda under the ID B plus its code, and the fields are compared as
        ' one unbroken string.
        Assert.Contains("<ID>B" & vComanda & "</ID><CodStatus>3</CodStatus><vNomArq>../_imgfoto/frmGrap.aspx?ID_FOTO=D" & vComanda & "</vNomArq>",
                        mCx.Cmd("DPI_ListaComanda").ToString(SaveOptions.DisableFormatting))
    End Sub

    <Fact>
    Public Sub ExcluiFotoDaComanda()
        Dim vCli = mCx.NovoCliente("Hugo Foto")
        Dim vComanda = mCx.NovaComanda(vCli, "Cliente")
        Salva(vCli, vComanda, TelaTrabalho.Vermelho)

        ' Deleting the comanda's photo answers with the client's photo link, which is still set.
        Dim vXml = XElement.Parse(mCx.Browser.PostText("_comanda/servcomanda.aspx?tipo=FOT_DeleteFoto&txtCod=" & vCli & "&CodElradex=" & vComanda, ""))
        Assert.Equal("../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCli, vXml.Element("FileFoto").Value)
        ' The comanda's photo then serves the site's blank image file.
        Assert.Equal(File.ReadAllBytes(Path.Combine(mSite.SiteDir, "img", "FotoBranco.png")), Foto("D" & vComanda))
    End Sub

    <Fact>
    Public Sub FotoDaComandaViraPadraoDoCliente()
        Dim vCli = mCx.NovoCliente("Iris Foto")
        Dim vComanda = mCx.NovaComanda(vCli, "Cliente")
        Dim vUrl = "_comanda/servcomanda.aspx?tipo=FOT_PadraoFoto&txtCod=" & vCli & "&CodElradex=" & vComanda
        ' Asking before any photo is saved answers with an error.
        Assert.Contains("<msgerr>Nao existe uma foto vinculada a esta comanda</msgerr>", mCx.Browser.PostText(vUrl, ""))

        Salva(vCli, vComanda, TelaTrabalho.Vermelho)
        ' After two saves the client still has the first image, as the earlier test shows, while
        ' the comanda has the second.
        Salva(vCli, vComanda, TelaTrabalho.Azul)
        Assert.Contains("<erro>0</erro>", mCx.Browser.PostText(vUrl, ""))
        ' FOT_PadraoFoto copies the comanda's current photo, the second one, to the client.
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Azul), Foto("C" & vCli))
    End Sub
End Class
