Imports System.Net
Imports System.Text.RegularExpressions
#Disable Warning BC40000 ' System.Data.SqlClient: the client types are defined by the salon's DBA
Imports System.Data.SqlClient
Imports System.Xml.Linq

' The type-ahead combos: the settings a rendered MagCombo carries, sent back to
' _config/magcomboService.aspx as the client script sends them.
<Collection("Site")>
Public Class MagComboTests
    Private ReadOnly mSite As Site

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    ' The arguments of the control's InitMagCombo call (QtdReg, Connection, SQL, CampoTexto, ...).
    Private Shared Function Settings(ByVal vPage As String, ByVal vId As String) As String()
        ' The page is HTML-decoded first because the arguments are rendered with &#39; quotes; the
        ' lazy group stops at the first ");" after the id, and the id goes into the pattern as it
        ' stands, so it must hold no regex metacharacters. Splitting on commas needs arguments
        ' without commas; each piece loses spaces and single quotes, e.g. " 'Nome'" becomes
        ' "Nome".
        Dim vCall = Regex.Match(WebUtility.HtmlDecode(vPage), "InitMagCombo\('" & vId & "',(.*?)\);").Groups(1).Value
        Return vCall.Split(","c).Select(Function(s) s.Trim().Trim("'"c)).ToArray()
    End Function

    Private Shared Function Ask(ByVal vBrowser As Browser, ByVal vTipo As String, ByVal vArgs As String(), ByVal vExtra As String, Optional ByVal vCondicao As String = "") As XDocument
        ' Maps the positional settings onto the query: 0 QtdReg, 1 Connection, 2 SQL, 3
        ' CampoTexto, 4 CampoCodigo, 9 CampoTexto1. Settings 5 to 8 are not sent, and UltTexto and
        ' SQLAlt always go empty. Nothing is URL-encoded here, so vExtra must arrive encoded (the
        ' tests write spaces as +).
        Dim vQuery = "tipo=" & vTipo & "&QtdReg=" & vArgs(0) & "&Connection=" & vArgs(1) & "&SQL=" & vArgs(2) &
            "&CampoTexto=" & vArgs(3) & "&CampoCodigo=" & vArgs(4) & "&UltTexto=&Condicao=" & vCondicao & "&SQLAlt=&CampoTexto1=" & vArgs(9) & vExtra
        ' The answer must be well-formed XML; XDocument.Parse throws otherwise and the test fails
        ' there.
        Return XDocument.Parse(vBrowser.Get("_config/magcomboService.aspx?" & vQuery))
    End Function

    Private Shared Function Itens(ByVal vXml As XDocument) As String()
        ' Each item becomes "texto=codigo", the same shape NewClient returns, so expected lists
        ' compare directly; an item without either child throws.
        Return vXml.Descendants("item").Select(Function(i) i.Element("texto").Value & "=" & i.Element("codigo").Value).ToArray()
    End Function

    Private Shared Function NewClient(ByVal vBrowser As Browser, ByVal vName As String) As String
        ' Saves the client through CLI_Grava and takes the first CodCli of the answer.
        Return vName & "=" & vBrowser.Tab("CLI_Grava", "txtNomCli", vName).Descendants("CodCli").First().Value
    End Function

    <Fact>
    Public Sub ComboPagesRenderTheirCombosAndLoadTheScript()
        Dim vBrowser = mSite.Master()
        ' Each tuple pairs a page with its space-separated control ids. The
        ' ctl00_ContentPlaceHolder1_ prefix is optional in the pattern, so an id matches whether
        ' or not it is rendered inside the content placeholder.
        For Each vCase In {("_comanda/frmAbreElradex.aspx", "txtESTADO txtCIDADE txtBAIRRO txtENDERECO cboTipo1 cboTipo2 txtColDesc_saiPro txtNome txtNomePend txtColDesc"),
                           ("_comanda/frmAgenda.aspx", "txtNomCli"),
                           ("_config/frmConCliente.aspx", "txtESTADO txtCIDADE txtBAIRRO txtENDERECO")}
            Dim vPage = vBrowser.Get(vCase.Item1)
            Assert.Contains("magcombo_pnlPesquisa", vPage)
            For Each vId In vCase.Item2.Split(" "c)
                Assert.Matches("InitMagCombo\(&#39;(ctl00_ContentPlaceHolder1_)?" & vId & "&#39;,", vPage)
            Next
        Next
    End Sub

    <Fact>
    Public Sub TypedTextListsClientsFromThereInOrderKeysStepAndStarSearchesInside()
        Dim vBrowser = mSite.Master()
        ' Three names start with Qzmc and Paula's holds it in the middle. The plain search lists
        ' names starting with the text, case-insensitively and in name order (Ana, Bia, Cris).
        ' KEY=DOWN from Ana's name gives the next one, Bia, and KEY=UP from Bia gives Ana. A
        ' leading * matches every word anywhere: Paula, Ana and Cris hold both lirio and qzmc,
        ' while Bia Rosa has no Lirio.
        Dim vCris = NewClient(vBrowser, "Qzmc Cris Lirio"), vAna = NewClient(vBrowser, "Qzmc Ana Lirio")
        Dim vBia = NewClient(vBrowser, "Qzmc Bia Rosa"), vPaula = NewClient(vBrowser, "Paula Qzmc Lirio")
        Dim vArgs = Settings(vBrowser.Get("_comanda/frmAbreElradex.aspx"), "txtNome")

        Dim vXml = Ask(vBrowser, "MAGCOMBO", vArgs, "&Texto=qzmc&KEY=")
        Assert.Equal("0", vXml.Root.Element("erro").Value)
        Assert.Equal({vAna, vBia, vCris}, Itens(vXml).Take(3))
        Assert.Equal({vBia}, Itens(Ask(vBrowser, "MAGCOMBO", vArgs, "&Texto=Qzmc+Ana+Lirio&KEY=DOWN")))
        Assert.Equal({vAna}, Itens(Ask(vBrowser, "MAGCOMBO", vArgs, "&Texto=Qzmc+Bia+Rosa&KEY=UP")))
        Assert.Equal({vPaula, vAna, vCris}, Itens(Ask(vBrowser, "MAGCOMBO", vArgs, "&Texto=*lirio+qzmc&KEY=")))
    End Sub

    <Fact>
    Public Sub ClientTypeComboListsOnlyItsTypeAndItsConditionTravelsEncrypted()
        Using vDb = mSite.OpenDatabase()
            ' Two client-type labels; only the FlaTipo1 one may come back from the cboTipo1 combo.
            Call New SqlCommand("INSERT INTO TabExtend (NomCampo, Descricao) VALUES ('FlaTipo1', 'Qzmt Um') INSERT INTO TabExtend (NomCampo, Descricao) VALUES ('FlaTipo2', 'Qzmt Dois')", vDb).ExecuteNonQuery()
        End Using
        Dim vBrowser = mSite.Master()
        Dim vPage = vBrowser.Get("_comanda/frmAbreElradex.aspx")
        ' The condition is read from the hidden field and sent back unchanged. The next assert
        ' shows that the decoded page never holds FlaTipo1, yet the service still filters by it.
        Dim vCondicao = Regex.Match(vPage, "id=""cboTipo1_txtCondicao""[^>]*value=""([^""]*)""").Groups(1).Value
        Assert.DoesNotContain("FlaTipo1", WebUtility.HtmlDecode(vPage))
        Dim vXml = Ask(vBrowser, "MAGCOMBO", Settings(vPage, "cboTipo1"), "&Texto=Qzmt&KEY=", vCondicao)
        Assert.Equal({"Qzmt Um"}, vXml.Descendants("texto").Select(Function(x) x.Value))
    End Sub

    <Fact>
    Public Sub AbrevAbbreviatesStreetTypesFromTheCepDatabase()
        Dim vBrowser = mSite.Master()
        ' This page renders the field with the content-placeholder prefix, and Settings matches
        ' the id right after the quote, so the full id is needed.
        Dim vArgs = Settings(vBrowser.Get("_config/frmConCliente.aspx"), "ctl00_ContentPlaceHolder1_txtENDERECO")

        ' tipo=ABREV runs no search; it answers with the text shortened, e.g. ALAMEDA DAS ROSAS DO
        ' SUL becomes Al das Rosas do Sul, with the connectors in lower case.
        Dim vXml = Ask(vBrowser, "ABREV", vArgs, "&Texto=ALAMEDA+DAS+ROSAS+DO+SUL")
        Assert.Equal("Al das Rosas do Sul", vXml.Root.Element("abrev").Value)
    End Sub
End Class
