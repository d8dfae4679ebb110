Imports System.IO
Imports System.Text.RegularExpressions

' The calls the working screens make: client data, product withdrawals and photos
' (servcomanda ?tipo=...), and the photo page _imgfoto/frmGrap.aspx.
Public Class TelaTrabalho
    Public Const Vermelho = "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP4z8DwHwAFAAH/VscvDQAAAABJRU5ErkJggg=="
    Public Const Azul = "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNgYPj/HwADAgH/OSkZvgAAAABJRU5ErkJggg=="

    Public Shared Function Svc(ByVal vBrowser As Browser, ByVal vTipo As String, ByVal vKeys As String) As String
        Return vBrowser.Get("_comanda/servcomanda.aspx?tipo=" & vTipo & "&" & vKeys)
    End Function

    Public Shared Function Tag(ByVal vXml As String, ByVal vTag As String) As String
        Return Regex.Match(vXml, "<" & vTag & ">(.*?)</" & vTag & ">").Groups(1).Value
    End Function

    Public Shared Function NovoCliente(ByVal vBrowser As Browser, ByVal vNome As String) As String
        Return Tag(Svc(vBrowser, "CLI_Grava", "txtNomCli=" & Uri.EscapeDataString(vNome)), "CodCli")
    End Function

    Public Shared Function NovaComanda(ByVal vBrowser As Browser, ByVal vCodCli As String) As String
        Return Tag(Svc(vBrowser, "DPI_GravaElradex001", "CodElradex=&cboProf=-1&txtCod=" & vCodCli & "&txtNomCli=Cliente"), "sayCodElradex")
    End Function

    ' A product as the product screen saves it (servtabela PRO_Grava).
    Public Shared Sub NovoProduto(ByVal vBrowser As Browser, ByVal vCodPrd As String, ByVal vDescricao As String)
        vBrowser.Get("_config/servtabela.aspx?tipo=PRO_Grava&CodPrd=&chkInterno=0&GetUN=UN&txtCodFam=&txtCodPrd=" & vCodPrd &
                     "&getDescricao=" & Uri.EscapeDataString(vDescricao) & "&getPreco_Comp=10&getPreco_Vend=20&getPreco_Func=12,50")
    End Sub

End Class

<Collection("Site")>
Public Class ClienteTests
    Private ReadOnly mBrowser As Browser

    Public Sub New(ByVal vSite As Site)
        mBrowser = vSite.Master()
    End Sub

    <Fact>
    Public Sub GravaClienteNovoEMostraNaTela()
        Dim vXml = TelaTrabalho.Svc(mBrowser, "CLI_Grava", "txtCod=&txtNomCli=Ana%20Souza&txtCodCgcCpf=111.444.777-35&txtDT_NASC=07/03/1990&txtTEL_CEL=11999990000")
        Dim vCod = TelaTrabalho.Tag(vXml, "CodCli")
        Assert.Matches("^01\d{6}$", vCod)

        vXml = TelaTrabalho.Svc(mBrowser, "CLI_MostraTela", "txtCod=" & vCod)
        Assert.Equal("Ana Souza", TelaTrabalho.Tag(vXml, "NomCli"))
        Assert.Equal("11144477735", TelaTrabalho.Tag(vXml, "CodCgcCpf"))
        Assert.Equal("07/03/1990", TelaTrabalho.Tag(vXml, "DtaNasc"))
        Assert.Equal("07/03", TelaTrabalho.Tag(vXml, "DtaNasc_Res"))
        Assert.Equal("11999990000", TelaTrabalho.Tag(vXml, "TEL_CEL"))
        Assert.Equal("../img/FotoBranco.png", TelaTrabalho.Tag(vXml, "FileFoto"))
    End Sub

    <Fact>
    Public Sub GravaClienteExistente()
        Dim vCod = TelaTrabalho.NovoCliente(mBrowser, "Bruno Lima")
        Dim vXml = TelaTrabalho.Svc(mBrowser, "CLI_Grava", "txtCod=" & vCod & "&txtNomCli=Bruno%20Costa&txtCodCgcCpf=11.222.333/0001-81")
        Assert.Equal(vCod, TelaTrabalho.Tag(vXml, "CodCli"))

        vXml = TelaTrabalho.Svc(mBrowser, "CLI_MostraTela", "txtCod=" & vCod)
        Assert.Equal("Bruno Costa", TelaTrabalho.Tag(vXml, "NomCli"))
        Assert.Equal("11222333000181", TelaTrabalho.Tag(vXml, "CodCgcCpf"))
    End Sub

    <Fact>
    Public Sub RecusaCpfCnpjENomeInvalidos()
        Assert.Contains("<msgerr>CPF invalido</msgerr>", TelaTrabalho.Svc(mBrowser, "CLI_Grava", "txtCod=&txtNomCli=Carla&txtCodCgcCpf=123.456.789-00"))
        Assert.Contains("<msgerr>CNPJ invalido</msgerr>", TelaTrabalho.Svc(mBrowser, "CLI_Grava", "txtCod=&txtNomCli=Carla&txtCodCgcCpf=11.222.333/0001-00"))
        Assert.Contains("<msgerr>Nome invalido</msgerr>", TelaTrabalho.Svc(mBrowser, "CLI_Grava", "txtCod=&txtNomCli=%20&txtCodCgcCpf="))
    End Sub

    <Fact>
    Public Sub ListaContaPenduradaDoCliente()
        Dim vCod = TelaTrabalho.NovoCliente(mBrowser, "Daniela Pendura")
        TelaTrabalho.NovoProduto(mBrowser, "008301", "Tonico Pendura")
        Dim vComanda = TelaTrabalho.NovaComanda(mBrowser, vCod)
        TelaTrabalho.Svc(mBrowser, "DPI_obj_txtColCodigo_change", "txtColCodigo=008301&CodElradex=" & vComanda)
        Assert.Contains("<erro>0</erro>", TelaTrabalho.Svc(mBrowser, "DPI_GravaElradex004",
            "CodElradex=" & vComanda & "&txtCod=" & vCod & "&txtVlrPendura=20&txtVlrPago=20&txtPrecoTotal=20"))

        Dim vXml = TelaTrabalho.Svc(mBrowser, "CLI_ListaPendura", "txtCod=" & vCod & "&CodElradex=")
        Assert.Equal(vComanda, TelaTrabalho.Tag(vXml, "Codigo"))
        Assert.Equal("20,00", TelaTrabalho.Tag(vXml, "Valor"))
        Assert.Equal("Daniela Pendura", TelaTrabalho.Tag(vXml, "NomCli"))
        ' the comanda being paid is left out of its own list
        Assert.DoesNotContain("<cta_cliente>", TelaTrabalho.Svc(mBrowser, "CLI_ListaPendura", "txtCod=" & vCod & "&CodElradex=" & vComanda))
    End Sub

    <Fact>
    Public Sub ListaPacotesDeClienteSemPacote()
        ' nothing in the application sells a package (HICADSRVPAC has no writer), so a client has none
        Dim vCod = TelaTrabalho.NovoCliente(mBrowser, "Elisa Pacote")
        Assert.Equal("<?xml version=""1.0"" encoding=""UTF-8""?><xmldata><erro>0</erro></xmldata>", TelaTrabalho.Svc(mBrowser, "CLI_ListaPacote", "txtCod=" & vCod))
        Assert.Equal("0", TelaTrabalho.Tag(TelaTrabalho.Svc(mBrowser, "CLI_MostraTela", "txtCod=" & vCod), "FlaTemPac"))
    End Sub

    <Fact>
    Public Sub ListaHistoricoDoCliente()
        Dim vCod = TelaTrabalho.NovoCliente(mBrowser, "Fabio Historico")
        Dim vPrimeira = TelaTrabalho.NovaComanda(mBrowser, vCod)
        Dim vSegunda = TelaTrabalho.NovaComanda(mBrowser, vCod)

        Dim vCodigos = Regex.Matches(TelaTrabalho.Svc(mBrowser, "CLI_ListaHistorico", "txtCod=" & vCod & "&CodElradex="), "<codigo>(.*?)</codigo>").Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({vSegunda, vPrimeira}, vCodigos)
        ' up to the comanda on screen only
        vCodigos = Regex.Matches(TelaTrabalho.Svc(mBrowser, "CLI_ListaHistorico", "txtCod=" & vCod & "&CodElradex=" & vPrimeira), "<codigo>(.*?)</codigo>").Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({vPrimeira}, vCodigos)
    End Sub
End Class

<Collection("Site")>
Public Class SaidaProdutoTests
    Private ReadOnly mBrowser As Browser

    Public Sub New(ByVal vSite As Site)
        mBrowser = vSite.Master()
    End Sub

    Private Function ItensDoDia() As String
        Return TelaTrabalho.Svc(mBrowser, "SAI_MostraTela", "")
    End Function

    ' The requester the screen's list offers for the master user (id 0 is "(nenhum)").
    Private Function Solicitante() As String
        Return Regex.Match(ItensDoDia(), "<item_cboSolic id=""(\d+)"">MASTER</item_cboSolic>").Groups(1).Value
    End Function

    <Fact>
    Public Sub AdicionaItensNaSaidaDoDia()
        TelaTrabalho.NovoProduto(mBrowser, "008302", "Creme Saida")
        Dim vSol = Solicitante()
        Assert.Contains("<msgerr>Solicitante inv", TelaTrabalho.Svc(mBrowser, "SAI_AdicionaItem", "Codigo=008302&CodSol=0&TipMov=S"))
        Dim vItem1 = TelaTrabalho.Svc(mBrowser, "SAI_AdicionaItem", "Codigo=008302&CodSol=" & vSol & "&TipMov=S")
        Dim vItem2 = TelaTrabalho.Svc(mBrowser, "SAI_AdicionaItem", "Codigo=008302&CodSol=" & vSol & "&TipMov=S")
        Assert.Equal("MASTER", TelaTrabalho.Tag(vItem1, "NomProf"))
        Assert.Equal("Creme Saida", TelaTrabalho.Tag(vItem1, "Descricao"))
        Assert.Equal("12,50", TelaTrabalho.Tag(vItem1, "VlrUnit"))
        Assert.Equal("1,00", TelaTrabalho.Tag(vItem1, "Qtde"))

        ' both items hang on the day's one header of the requester
        Dim vDia = ItensDoDia()
        For Each vItem In {vItem1, vItem2}
            Assert.Contains("<item_saiprod><SeqReg>" & TelaTrabalho.Tag(vItem, "SeqReg") & "</SeqReg><CodLoj>0</CodLoj><NomProf>MASTER</NomProf><CodProf>" & vSol & "</CodProf><TipMov>S</TipMov><CodMat>008302</CodMat>", vDia)
        Next
    End Sub

    <Fact>
    Public Sub AlteraEExcluiItem()
        TelaTrabalho.NovoProduto(mBrowser, "008303", "Gel Saida")
        Dim vSeq = TelaTrabalho.Tag(TelaTrabalho.Svc(mBrowser, "SAI_AdicionaItem", "Codigo=008303&CodSol=" & Solicitante() & "&TipMov=S"), "SeqReg")

        Dim vXml = TelaTrabalho.Svc(mBrowser, "SAI_Altera", "SeqReg=" & vSeq & "&Qtde=3")
        Assert.Equal("37,50", TelaTrabalho.Tag(vXml, "VlrTotal"))
        Assert.Matches("<SeqReg>" & vSeq & "</SeqReg>.*?<VlrTotal>37,50</VlrTotal><Qtde>3,00</Qtde>", ItensDoDia())

        TelaTrabalho.Svc(mBrowser, "SAI_Delete", "SeqReg=" & vSeq)
        Assert.DoesNotContain("<SeqReg>" & vSeq & "</SeqReg>", ItensDoDia())
    End Sub
End Class

<Collection("Site")>
Public Class FotoTests
    Private ReadOnly mSite As Site
    Private ReadOnly mBrowser As Browser

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
        mBrowser = vSite.Master()
    End Sub

    Private Function Salva(ByVal vCli As String, ByVal vComanda As String, ByVal vPng As String) As String
        Return mBrowser.PostText("_comanda/servcomanda.aspx?tipo=FOT_SalvaFoto&txtCod=" & vCli & "&CodElradex=" & vComanda, "data:image/png;base64," & vPng)
    End Function

    Private Function Foto(ByVal vId As String) As Byte()
        Return mBrowser.GetBytes("_imgfoto/frmGrap.aspx?ID_FOTO=" & vId)
    End Function

    <Fact>
    Public Sub SalvaFotoDaComandaEDoCliente()
        Dim vCli = TelaTrabalho.NovoCliente(mBrowser, "Gabi Foto")
        Dim vComanda = TelaTrabalho.NovaComanda(mBrowser, vCli)
        Salva(vCli, vComanda, TelaTrabalho.Vermelho)
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Vermelho), Foto("D" & vComanda))
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Vermelho), Foto("C" & vCli))

        ' the client's photo is written only while the client has none
        Salva(vCli, vComanda, TelaTrabalho.Azul)
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Azul), Foto("D" & vComanda))
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Vermelho), Foto("C" & vCli))

        ' the client, history and board replies point at the photos
        Assert.Equal("../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCli, TelaTrabalho.Tag(TelaTrabalho.Svc(mBrowser, "CLI_MostraTela", "txtCod=" & vCli), "FileFoto"))
        Assert.Equal("../_imgfoto/frmGrap.aspx?ID_FOTO=D" & vComanda, TelaTrabalho.Tag(TelaTrabalho.Svc(mBrowser, "CLI_ListaHistorico", "txtCod=" & vCli), "foto"))
        Assert.Contains("<ID>B" & vComanda & "</ID><CodStatus>3</CodStatus><vNomArq>../_imgfoto/frmGrap.aspx?ID_FOTO=D" & vComanda & "</vNomArq>", TelaTrabalho.Svc(mBrowser, "DPI_ListaComanda", ""))
    End Sub

    <Fact>
    Public Sub ExcluiFotoDaComanda()
        Dim vCli = TelaTrabalho.NovoCliente(mBrowser, "Hugo Foto")
        Dim vComanda = TelaTrabalho.NovaComanda(mBrowser, vCli)
        Salva(vCli, vComanda, TelaTrabalho.Vermelho)

        Dim vXml = mBrowser.PostText("_comanda/servcomanda.aspx?tipo=FOT_DeleteFoto&txtCod=" & vCli & "&CodElradex=" & vComanda, "")
        Assert.Equal("../_imgfoto/frmGrap.aspx?ID_FOTO=C" & vCli, TelaTrabalho.Tag(vXml, "FileFoto"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(mSite.SiteDir, "img", "FotoBranco.png")), Foto("D" & vComanda))
    End Sub

    <Fact>
    Public Sub FotoDaComandaViraPadraoDoCliente()
        Dim vCli = TelaTrabalho.NovoCliente(mBrowser, "Iris Foto")
        Dim vComanda = TelaTrabalho.NovaComanda(mBrowser, vCli)
        Dim vUrl = "_comanda/servcomanda.aspx?tipo=FOT_PadraoFoto&txtCod=" & vCli & "&CodElradex=" & vComanda
        Assert.Contains("<msgerr>Nao existe uma foto vinculada a esta comanda</msgerr>", mBrowser.PostText(vUrl, ""))

        Salva(vCli, vComanda, TelaTrabalho.Vermelho)
        Salva(vCli, vComanda, TelaTrabalho.Azul)
        Assert.Contains("<erro>0</erro>", mBrowser.PostText(vUrl, ""))
        Assert.Equal(Convert.FromBase64String(TelaTrabalho.Azul), Foto("C" & vCli))
    End Sub
End Class
