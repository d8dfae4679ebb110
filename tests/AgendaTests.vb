Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

' The agenda screen (_comanda/frmAgenda.aspx) and the professional terminal (frmTermProf.aspx):
' the pages, and their servcomanda ?tipo= endpoints called with the query keys the code reads.
' The data is made through the service pages as the screens make it; each test works on its own
' professional and on a Saturday of its own in 2031 (the salon's Saturday hours are set by the tests).
Friend Module AgendaCalls
    ' Staff saved with the staff screen's save (servtabela USU_Grava): the abbreviation, the name and
    ' the given fields (txtCodigo for one already saved); returns the code.
    Friend Function NewStaff(ByVal vMaster As Browser, ByVal vAbrev As String, ByVal vNome As String, ByVal ParamArray vFields As String()) As String
        ' vFields must alternate name and value; they are posted after the abbreviation and name
        ' pairs. The check on nome only requires it to begin with the abbreviation, so text the
        ' save appends after it does not fail the test.
        Dim vUser = vMaster.Tab("USU_Grava", {"txtAbrev", vAbrev, "txtNome", vNome}.Concat(vFields).ToArray()).Element("user")
        Assert.StartsWith(vAbrev, vUser.Element("nome").Value) ' with [her team] when on another's team
        ' The code returned is what later calls pass as vAgenda_CodProf, CodProf or CodEquipe to
        ' address this professional.
        Return vUser.Element("codigo").Value
    End Function

    ' The agenda's professional (FLAGPROF P, two attendances an hour: 30-minute slots), working
    ' Saturdays 09:00-18:00.
    Friend ReadOnly SaturdayProf As String() = {"cboTipoProf", "P", "cboQtdAte", "2", "chkHabWeb", "1", "txtHorIni1_7", "09:00", "txtHorFim1_7", "18:00"}

    ' The company screen's save with what it shows, the salon open Saturdays 08:00-20:00 and the
    ' given settings changed.
    Friend Sub SaveCompany(ByVal vMaster As Browser, ByVal ParamArray vChanges As String())
        Dim vArgs As New Dictionary(Of String, String)
        ' Every field the company screen shows is copied by its element name, so the save resends
        ' the current settings unchanged except for what is overridden below.
        For Each vField In vMaster.Tab("EMP_MostraTela").Element("sysempresa").Elements()
            vArgs(vField.Name.LocalName) = vField.Value
        Next
        ' The Saturday hours are set before vChanges is applied, so a change naming txtHorIni7 or
        ' txtHorFim7 would still win.
        vArgs("txtHorIni7") = "08:00" : vArgs("txtHorFim7") = "20:00"
        ' vChanges must have an even length: an odd one makes vChanges(i + 1) throw. For example,
        ' ("cbogStandAlone", "0") runs once with i = 0 and sets that one key.
        For i = 0 To vChanges.Length - 1 Step 2
            vArgs(vChanges(i)) = vChanges(i + 1)
        Next
        ' The dictionary is flattened back into alternating key and value strings, and any answer
        ' other than erro 0 fails the calling test.
        Assert.Equal("0", vMaster.Tab("EMP_Grava", vArgs.SelectMany(Function(p) {p.Key, p.Value}).ToArray()).Element("erro").Value)
    End Sub

    ' Books a client (A) or a notice (S) through the agenda's save; returns the AgeCliente answered.
    Friend Function Book(ByVal vMaster As Browser, ByVal vProf As String, ByVal vData As String, ByVal vHora As String, ByVal vNome As String,
                         Optional ByVal vDuracao As String = "1", Optional ByVal vDDD As String = "", Optional ByVal vTel As String = "",
                         Optional ByVal vTipo As String = "A", Optional ByVal vObs As String = "") As XElement
        ' A SeqReg of 0 with an empty txtCodCli makes a new booking, and the test of provisional
        ' clients shows a new client code coming back. vDuracao counts slots, so "2" on the
        ' 30-minute grid takes 10:00 and 10:30.
        Return vMaster.Cmd("AGE_GravaAgeCli", "cbotipoAgenda", vTipo, "vAgenda_SeqReg", "0", "vAgenda_CodProf", vProf, "vAgenda_Data", vData,
                   "vAgenda_Hora", vHora, "txtNomCli_txtTexto", vNome, "txtCodCli", "", "txtDDD", vDDD, "txtTel", vTel,
                   "cboDuracao", vDuracao, "txtObs", vObs, "chkSemPref", "0", "chkEncaixe", "0")
    End Function

    ' Blocks a period (F) of the professional's day.
    Friend Function Block(ByVal vMaster As Browser, ByVal vProf As String, ByVal vData As String, ByVal vIni As String, ByVal vFim As String, ByVal vMotivo As String) As XElement
        ' A block sends its times as HH:mm in txtHora and txtHoraFim, unlike Book's HHmm
        ' vAgenda_Hora. Its answers come back as HHmm, with the duration counted in slots.
        Return vMaster.Cmd("AGE_GravaAgeCli", "cbotipoAgenda", "F", "vAgenda_SeqReg", "0", "vAgenda_CodProf", vProf, "vAgenda_Data", vData,
                   "txtHora", vIni, "txtHoraFim", vFim, "txtMotivo", vMotivo)
    End Function

    ' Opens a comanda on day vDia (dd/MM/yyyy) for a booking, its attendance ticked (the comanda
    ' screen's first save); returns the comanda's code.
    Friend Function OpenComanda(ByVal vMaster As Browser, ByVal vAge As XElement, ByVal vNome As String, ByVal vDia As String) As String
        ' The working day is changed first, so the comanda is opened on vDia. Callers turn the
        ' booking's yyyyMMdd into this dd/MM/yyyy form.
        vMaster.Cmd("DPI_AlteraData", "Data", vDia)
        ' An empty CodElradex asks for a new comanda. Its first attendance row is tied to the
        ' booking through SeqRegAge_1, and the new code is read from sayCodElradex.
        Return vMaster.Cmd("DPI_GravaElradex001", "CodElradex", "", "txtCod", vAge.Element("CodCli").Value, "txtNomCli", vNome, "cboProf", "-1",
                   "ChkAteProf_1", "1", "SeqRegAge_1", vAge.Element("SeqReg").Value).Element("sayCodElradex").Value
    End Function

    Friend Function Num(ByVal vText As String) As Decimal
        ' Values are trimmed and parsed with the invariant culture, so an answer such as " 2.00"
        ' gives 2.00D. That equals 2D, because Decimal equality ignores scale.
        Return Decimal.Parse(vText.Trim(), CultureInfo.InvariantCulture)
    End Function

    Friend Function Msg(ByVal vAnswer As XElement) As String
        ' Requiring erro 1 first makes a call that unexpectedly succeeded fail here, rather than
        ' on a comparison with an empty or absent message.
        Assert.Equal("1", vAnswer.Element("erro").Value)
        Return vAnswer.Element("msgerr").Value
    End Function
End Module

''' <summary>
''' Tests in the same xUnit collection are not run in parallel with each other, so this class and
''' TermProfTests never change the shared company settings at the same time.
''' </summary>
<Collection("Site")>
Public Class AgendaTests
    Private ReadOnly mSite As Site

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
    End Sub

    <Fact>
    Public Sub AgendaOpensForLoggedInUserAndSendsOthersToLogin()
        Dim vBrowser = mSite.NewBrowser()
        ' Without a session the page redirects to the login page, with the wanted page in urldest
        ' and its backslash encoded as %5c.
        Dim vLogin = vBrowser.Get("_comanda/frmAgenda.aspx")
        Assert.Equal("/default.aspx?urldest=_comanda%5cfrmAgenda.aspx", vBrowser.LastUrl.PathAndQuery)
        ' The login form is posted back to the exact redirect address, with its leading slash
        ' trimmed, so that the urldest sends the browser on to the agenda. The cmdOK.x and cmdOK.y
        ' pairs stand for a click on the image button.
        Dim vPage = vBrowser.PostBack(vBrowser.LastUrl.PathAndQuery.TrimStart("/"c), vLogin, New Dictionary(Of String, String) From {
            {"GetUsuario", "MASTER"}, {"GetSenha", "master"}, {"cmdOK.x", "1"}, {"cmdOK.y", "1"}})
        Assert.Equal("/_comanda/frmAgenda.aspx", vBrowser.LastUrl.AbsolutePath)
        Assert.Contains("<span id=""UserID"">Master</span>", vPage)
        Assert.Contains("value=""" & Now.ToString("dd/MM/yyyy") & """ name=""txtDtaAlt""", vPage)
    End Sub

    <Fact>
    Public Sub DayOpensWithProfessionalsSalonHoursAndDaysOff()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGINICIA", "Iris Campos", SaturdayProf)
        ' SaveCompany runs before the day is read, because the salon's 0800-2000 checked below
        ' comes from that save.
        SaveCompany(vMaster)
        ' The ampersand in the reason checks that the answer stays well-formed XML, since Value
        ' gives the text back unescaped.
        vMaster.Cmd("AGE_GravaHoraEsp", "vHorEsp_CodProf", vProf, "vHorEsp_Data", "20310104", "cbotipoHoraEsp", "S", "txtMotivoEsp", "Congresso & Feira")

        Dim vDia = vMaster.Cmd("AGE_Inicia", "Data", "20310104")
        Dim vItem = vDia.Element("profissional").Elements("item_prof").Single(Function(x) x.Element("Codigo").Value = vProf)
        ' The answer gives the abbreviation capitalised, while AGE_PegaNomeProf returns it as it
        ' was typed.
        Assert.Equal("Aginicia", vItem.Element("Abrev").Value)
        Assert.Equal("2", vItem.Element("QtdAte").Value.Trim())
        Dim vSalao = vDia.Element("parametro")
        Assert.Equal({"1", "0800", "2000"}, {vSalao.Element("TemExp").Value, vSalao.Element("HorIni").Value, vSalao.Element("HorFim").Value})
        Dim vHoras = vDia.Element("horas").Elements("AgeHora").Single(Function(x) x.Element("CodProf").Value = vProf)
        Assert.Equal({"0900", "1800"}, {vHoras.Element("HorIni").Value, vHoras.Element("HorFim").Value})
        Assert.Equal("Congresso & Feira", vDia.Element("folgas").Elements("AgeFolga").Single(Function(x) x.Element("CodProf").Value = vProf).Element("motivo").Value)
    End Sub

    <Fact>
    Public Sub DayListsBookingsAndBlockedPeriods()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGLISTA", "Lia Torres", SaturdayProf)
        Book(vMaster, vProf, "20310111", "1000", "Beatriz Lima", "2", "011", "987654321", vObs:="corte")
        Block(vMaster, vProf, "20310111", "14:00", "15:30", "Medico")

        Dim vItens = vMaster.Cmd("AGE_ListaAgenda", "Data", "20310111").Elements("AgeCliente").Where(Function(x) x.Element("CodProf").Value = vProf).ToList()
        ' Bookings and blocks come in one list, distinguished by Tipo, and the test expects the
        ' booking before the block.
        Assert.Equal({"A", "F"}, vItens.Select(Function(x) x.Element("Tipo").Value))
        ' NomCli holds only the first name and NomCli_comp the whole one. The phone comes back
        ' with its area code in parentheses.
        Assert.Equal({"1000", "Beatriz", "Beatriz Lima", "(011)987654321", "corte"},
                     {"Hora", "NomCli", "NomCli_comp", "NumTel", "Obs"}.Select(Function(n) vItens(0).Element(n).Value))
        Assert.Equal(2D, Num(vItens(0).Element("Duracao").Value))
        ' 14:00-15:30 in 30-minute slots
        Assert.Equal({"1400", "1530", "Medico"}, {"Hora", "HoraFim", "Obs"}.Select(Function(n) vItens(1).Element(n).Value))
        ' The block of 14:00-15:30 is 90 minutes, which is 3 slots of 30 minutes.
        Assert.Equal(3D, Num(vItens(1).Element("Duracao").Value))
    End Sub

    <Fact>
    Public Sub FreeSlotsSkipBookedOnesWithinTheProfessionalsHours()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGLIVRE", "Rita Luz", SaturdayProf)
        SaveCompany(vMaster)
        Book(vMaster, vProf, "20310118", "1000", "Caio Prado", "2")

        Dim vHoras = vMaster.Cmd("AGE_ListaHoraLivre", "Data", "20310118", "CodProf", vProf, "SeqReg", "0").Elements("item_Hora").Select(Function(x) x.Attribute("id").Value)
        ' salon 08:00-20:00, professional 09:00-18:00, 10:00 taken for two slots; then the fit-in
        Dim vEsperado = Enumerable.Range(18, 19).Select(Function(i) (i \ 2).ToString("00") & If(i Mod 2 = 0, "00", "30")).Where(Function(h) h <> "1000" AndAlso h <> "1030").ToList()
        vEsperado.Add("XXXX")
        Assert.Equal(vEsperado, vHoras)
    End Sub

    <Fact>
    Public Sub HourCheckGivesTheFitInMinuteOrTheNextFreeHour()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGHORA", "Vera Sol", SaturdayProf)
        SaveCompany(vMaster)
        ' One booking at 10:00 leaves the second of the professional's two attendances an hour, so
        ' asking for 10:00 again is expected to give a fit-in one minute later, at 1001.
        Book(vMaster, vProf, "20310125", "1000", "Davi Reis")

        Dim vEncaixe = vMaster.Cmd("AGE_HoraLivre", "Data", "20310125", "CodProf", vProf, "Hora", "1000").Element("Agenda_cli")
        Assert.Equal({"Vera Sol", "1001", "1", "1"}, {"NomProf", "Hora", "FlaEncaixe", "HorPadrao"}.Select(Function(n) vEncaixe.Element(n).Value))
        ' 10:10 is off the 30-minute grid: the next free hour is suggested
        Dim vFora = vMaster.Cmd("AGE_HoraLivre", "Data", "20310125", "CodProf", vProf, "Hora", "1010").Element("Agenda_cli")
        Assert.Equal({"0", "0", "1030"}, {"FlaEncaixe", "HorPadrao", "HorSugerida"}.Select(Function(n) vFora.Element(n).Value))
        ' special hours 08:00-09:30: the durations end at 09:30
        vMaster.Cmd("AGE_GravaHoraEsp", "vHorEsp_CodProf", vProf, "vHorEsp_Data", "20310503", "cbotipoHoraEsp", "H", "txtHoraIni1", "08:00", "txtHoraFim1", "09:30")
        Dim vDuracao = vMaster.Cmd("AGE_HoraLivre", "Data", "20310503", "CodProf", vProf, "Hora", "0800").Element("duracao").Elements().Select(Function(x) x.Value)
        Assert.Equal({"00:30", "01:00", "01:30"}, vDuracao)
    End Sub

    <Fact>
    Public Sub HourCheckAlertsWhenNoFitInIsLeftOrPastClosing()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGLIMITE", "Zeca Dias", SaturdayProf)
        SaveCompany(vMaster)
        ' Both bookings fall within the 10:00 half hour, so the test expects the professional's
        ' two attendances there to be used up.
        Book(vMaster, vProf, "20310201", "1000", "Ana Melo")
        Book(vMaster, vProf, "20310201", "1029", "Bia Melo")

        Assert.Equal("Nao existem mais encaixes disponiveis", Msg(vMaster.Cmd("AGE_HoraLivre", "Data", "20310201", "CodProf", vProf, "Hora", "1000")))
        ' 19:00 is inside the salon's 08:00-20:00 but after the professional's 18:00, and the test
        ' expects it refused.
        Assert.Equal("Horario acima do permitido", Msg(vMaster.Cmd("AGE_HoraLivre", "Data", "20310201", "CodProf", vProf, "Hora", "1900")))
    End Sub

    <Fact>
    Public Sub BookingAndBlockAreShownForEditing()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGMOSTRA", "Olga Reis", SaturdayProf)
        Dim vAge = Book(vMaster, vProf, "20310208", "1000", "Caio Mendes", "2", "011", "33334444", vObs:="barba").Element("AgeCliente")
        Dim vFolga = Block(vMaster, vProf, "20310208", "14:00", "15:00", "Banco").Element("AgeCliente")

        ' vTipo picks which kind of record SeqReg names. Times come back as HHmm, even for the
        ' block that was saved as 14:00.
        Dim vTela = vMaster.Cmd("AGE_MostraAgeCli", "SeqReg", vAge.Element("SeqReg").Value, "vTipo", "A")
        Assert.Equal({vProf, "Olga Reis", "20310208", "1000", "011", "33334444", vAge.Element("CodCli").Value, "Caio Mendes", "2", "barba"},
                     {"CodProf", "NomFunc", "Data", "Hora", "NumDDD", "NumTel", "CodCli", "NomCli", "Duracao", "Obs"}.Select(Function(n) vTela.Element(n).Value))
        vTela = vMaster.Cmd("AGE_MostraAgeCli", "SeqReg", vFolga.Element("SeqReg").Value, "vTipo", "F")
        Assert.Equal({vProf, "1400", "1500", "Banco"}, {"CodProf", "Hora", "HoraFim", "Motivo"}.Select(Function(n) vTela.Element(n).Value))
    End Sub

    <Fact>
    Public Sub BookingANewNameMakesAProvisionalClientAndEditsKeepTheRecord()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGGRAVA", "Ivo Lins", SaturdayProf)
        Dim vAge = Book(vMaster, vProf, "20310215", "1000", "Davi Rocha").Element("AgeCliente")
        Assert.Equal("A", vAge.Element("Tipo").Value)
        Dim vCodCli = vAge.Element("CodCli").Value
        ' A name with no client code is filed as a new client, whose code the test expects to be
        ' 01 followed by six digits.
        Assert.Matches("^01\d{6}$", vCodCli)
        ' the provisional client is on file under that code
        Assert.Equal("Davi Rocha", vMaster.Cmd("TER_MostraTelaElradex", "CodEquipe", vProf, "CodElradex", "", "CodCli", vCodCli).Element("Elradex").Element("NomCli").Value)

        ' Passing the booking's own SeqReg edits it in place: the test expects the same SeqReg
        ' with the new hour and the three-slot duration.
        Dim vEdit = vMaster.Cmd("AGE_GravaAgeCli", "cbotipoAgenda", "A", "vAgenda_SeqReg", vAge.Element("SeqReg").Value, "vAgenda_CodProf", vProf,
                        "vAgenda_Data", "20310215", "vAgenda_Hora", "1100", "txtNomCli_txtTexto", "Davi Rocha", "txtCodCli", vCodCli, "cboDuracao", "3").Element("AgeCliente")
        Assert.Equal({vAge.Element("SeqReg").Value, "1100", vCodCli}, {"SeqReg", "Hora", "CodCli"}.Select(Function(n) vEdit.Element(n).Value))
        Assert.Equal(3D, Num(vEdit.Element("Duracao").Value))

        Dim vAviso = Book(vMaster, vProf, "20310215", "1300", "", vTipo:="S", vObs:="ligar").Element("AgeCliente")
        ' A notice with no name is expected to show "Aviso!" as its full name.
        Assert.Equal({"S", "Aviso!", "ligar"}, {"Tipo", "NomCli_comp", "Obs"}.Select(Function(n) vAviso.Element(n).Value))
        Dim vFolga = Block(vMaster, vProf, "20310215", "15:00", "16:00", "Reuniao").Element("AgeCliente")
        Assert.Equal({"F", "1500", "1600"}, {"Tipo", "Hora", "HoraFim"}.Select(Function(n) vFolga.Element(n).Value))
        ' XXXX: the hour is chosen by the save (now's first free minute); the answer is the new booking
        Dim vAuto = Book(vMaster, vProf, "20310215", "XXXX", "Eva Rocha").Element("AgeCliente")
        Assert.Equal("Eva Rocha", vAuto.Element("NomCli_comp").Value)
        ' SeqReg values are compared as numbers, so the test relies on a later record getting a
        ' larger SeqReg.
        Assert.True(CInt(vAuto.Element("SeqReg").Value) > CInt(vAviso.Element("SeqReg").Value))
    End Sub

    <Fact>
    Public Sub BookingOrBlockOnATakenTimeIsRefused()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGCHOQUE", "Ema Cruz", SaturdayProf)
        Book(vMaster, vProf, "20310222", "1000", "Gabi Lopes")
        ' A notice on the 10:00 of an existing booking is refused with this message.
        Assert.Equal("Ja tem agendamento neste horario", Msg(Book(vMaster, vProf, "20310222", "1000", "", vTipo:="S")))
        Block(vMaster, vProf, "20310222", "14:00", "15:30", "Curso")
        ' The new block overlaps the end of the 14:00-15:30 one.
        Assert.Equal("Horario coincide com outro agendamento", Msg(Block(vMaster, vProf, "20310222", "15:00", "16:00", "Outro")))
        ' a block that encloses the existing one
        Assert.Equal("Horario coincide com outro agendamento", Msg(Block(vMaster, vProf, "20310222", "13:00", "16:00", "Outro")))
    End Sub

    <Fact>
    Public Sub BookingAndBlockAreDeleted()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGEXCLUI", "Ugo Sena", SaturdayProf)
        Dim vAge = Book(vMaster, vProf, "20310301", "1000", "Hugo Alves").Element("AgeCliente")
        Dim vFolga = Block(vMaster, vProf, "20310301", "14:00", "15:00", "Dentista").Element("AgeCliente")

        Assert.Equal("0", vMaster.Cmd("AGE_ExcluiAgeCli", "SeqReg", vAge.Element("SeqReg").Value, "vTipo", "A").Element("erro").Value)
        Assert.Equal("0", vMaster.Cmd("AGE_ExcluiAgeCli", "SeqReg", vFolga.Element("SeqReg").Value, "vTipo", "F").Element("erro").Value)
        ' After both deletions, no entry of this professional may remain on that day's list.
        Assert.DoesNotContain(vMaster.Cmd("AGE_ListaAgenda", "Data", "20310301").Elements("AgeCliente"), Function(x) x.Element("CodProf").Value = vProf)
    End Sub

    <Fact>
    Public Sub BookingWithAnOpenComandaIsNotDeleted()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGABERTA", "Rui Paz", SaturdayProf)
        Dim vAge = Book(vMaster, vProf, "20310308", "1000", "Ines Prado").Element("AgeCliente")
        ' The comanda's first save ties it to the booking, which is what blocks both the deletion
        ' and the showing for editing below.
        Dim vComanda = OpenComanda(vMaster, vAge, "Ines Prado", "08/03/2031")

        Assert.Equal("Este agendamento nao pode ser excluida pois ja foi aberto a Comanda para ele",
                     Msg(vMaster.Cmd("AGE_ExcluiAgeCli", "SeqReg", vAge.Element("SeqReg").Value, "vTipo", "A")))
        ' Unlike the deletion's message, this one ends with the comanda's code in brackets.
        Assert.Equal("Este agendamento nao pode ser alterada ou excluida pois ja foi aberto a Comanda para ele [" & vComanda & "]",
                     Msg(vMaster.Cmd("AGE_MostraAgeCli", "SeqReg", vAge.Element("SeqReg").Value, "vTipo", "A")))
    End Sub

    <Fact>
    Public Sub SpecialHoursAndDayOffAreSavedAndShown()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGESPEC", "Leo Maia", SaturdayProf)
        ' Special hours of type H take up to two periods, sent as HH:mm and shown back in the same
        ' form.
        vMaster.Cmd("AGE_GravaHoraEsp", "vHorEsp_CodProf", vProf, "vHorEsp_Data", "20310315", "cbotipoHoraEsp", "H",
            "txtHoraIni1", "07:00", "txtHoraFim1", "12:00", "txtHoraIni2", "13:00", "txtHoraFim2", "21:00")
        Dim vEsp = vMaster.Cmd("AGE_MostraHoraEsp", "CodProf", vProf, "Data", "20310315")
        Assert.Equal({"H", "07:00", "12:00", "13:00", "21:00"}, {"Tipo", "HoraIni1", "HoraFim1", "HoraIni2", "HoraFim2"}.Select(Function(n) vEsp.Element(n).Value))

        ' a day off replaces the special hours of that day
        vMaster.Cmd("AGE_GravaHoraEsp", "vHorEsp_CodProf", vProf, "vHorEsp_Data", "20310315", "cbotipoHoraEsp", "S", "txtMotivoEsp", "Ferias")
        vEsp = vMaster.Cmd("AGE_MostraHoraEsp", "CodProf", vProf, "Data", "20310315")
        Assert.Equal({"S", "Ferias"}, {"Tipo", "Motivo"}.Select(Function(n) vEsp.Element(n).Value))
        ' After the day off is saved, the special hours' fields are absent from the answer, so
        ' Element gives Nothing.
        Assert.Null(vEsp.Element("HoraIni1"))
    End Sub

    <Fact>
    Public Sub ProfessionalsNameIsGiven()
        Dim vMaster = mSite.Master()
        Dim vProf = NewStaff(vMaster, "AGNOME", "Nora Prado", SaturdayProf)
        Dim vNome = vMaster.Cmd("AGE_PegaNomeProf", "CodProf", vProf)
        Assert.Equal({"AGNOME", "Nora Prado"}, {vNome.Element("NomFuncAbr").Value, vNome.Element("NomFunc").Value})
    End Sub

    ' A client whose phone (011) 8765-xxxx the comanda's first save filed for the agenda.
    Private Function ClientWithPhone(ByVal vMaster As Browser, ByVal vAbrev As String, ByVal vData As String, ByVal vNome As String, ByVal vTel As String) As String
        ' Each call makes its own professional, named after the client, so callers only need a
        ' distinct abbreviation and date.
        Dim vProf = NewStaff(vMaster, vAbrev, vNome & " Prof", SaturdayProf)
        Dim vAge = Book(vMaster, vProf, vData, "1000", vNome, "1", "011", vTel).Element("AgeCliente")
        ' yyyyMMdd is turned into dd/MM/yyyy: "20310322" gives "22" & "/" & "03" & "/" & "2031".
        OpenComanda(vMaster, vAge, vNome, vData.Substring(6, 2) & "/" & vData.Substring(4, 2) & "/" & vData.Substring(0, 4))
        Return vAge.Element("CodCli").Value
    End Function

    <Fact>
    Public Sub ClientsAreFoundByPhoneAlsoWithoutTheMobileNine()
        Dim vMaster = mSite.Master()
        Dim vCodCli = ClientWithPhone(vMaster, "AGFONE", "20310322", "Gil Santos", "87654321")
        ' The client was filed as DDD 011 with eight digits, and is searched for with DDD 11 and a
        ' leading 9. Exactly one id:name pair is expected.
        Dim vAchados = vMaster.Cmd("AGE_obj_txtTel_LostFocus", "txtDDD", "11", "txtTel", "987654321").Element("Clientes").Elements("Item_cli")
        Assert.Equal({vCodCli & ":Gil Santos"}, vAchados.Select(Function(x) x.Attribute("id").Value & ":" & x.Value))
    End Sub

    <Fact>
    Public Sub PhoneIsUnlinkedFromTheClient()
        Dim vMaster = mSite.Master()
        Dim vCodCli = ClientWithPhone(vMaster, "AGSEMFON", "20310329", "Tais Rocha", "87650000")
        ' The link is removed using the nine-digit form of the number.
        Assert.Equal("0", vMaster.Cmd("AGE_obj_lstCliente_del", "txtDDD", "11", "txtTel", "987650000", "CodCli", vCodCli).Element("erro").Value)
        ' The search with the eight digits must then find no client at all, so this phone number
        ' must not be used by any other test.
        Assert.Empty(vMaster.Cmd("AGE_obj_txtTel_LostFocus", "txtDDD", "11", "txtTel", "87650000").Element("Clientes").Elements())
    End Sub
End Class

' Professional terminal: a professional-only user, two assistants and a service of group T7, made
' once through the staff, group and service screens' saves.
<Collection("Site")>
Public Class TermProfTests
    Private ReadOnly mSite As Site
    ''' <summary>
    ''' xUnit makes a new instance for each test, so these are Shared and filled once. mServ is
    ''' assigned last and marks the setup as complete; if a setup throws, it stays Nothing and the
    ''' next instance runs the setup again.
    ''' </summary>
    Private Shared mProf, mAss1, mAss2, mServ As String
    Private Shared ReadOnly mLock As New Object

    Public Sub New(ByVal vSite As Site)
        mSite = vSite
        ' The lock keeps two instances built at once from both running the setup.
        SyncLock mLock
            If mServ IsNot Nothing Then Return
            Dim vMaster = vSite.Master()
            ' The password lets the login tests sign in as this professional-only user.
            mProf = NewStaff(vMaster, "TPLIA", "Lia Moura", SaturdayProf.Concat({"txtSenha", "lia7"}).ToArray())
            mAss1 = NewStaff(vMaster, "TPBIA", "Bia Assis", "cboTipoProf", "A", "chkHabWeb", "0")
            mAss2 = NewStaff(vMaster, "TPCAIO", "Caio Assis", "cboTipoProf", "A", "chkHabWeb", "0")
            ' Group T7 is saved before the service, which names it in cboGrupo.
            vMaster.Tab("TAB_GravaGrupo", "SeqReg", "", "txtCodGrupo", "T7", "txtDescGrupo", "Escova", "txtOrdGrupo", "70")
            mServ = vMaster.Tab("SER_Grava", "SeqReg", "", "cboGrupo", "T7", "cboGrupo_text", "Escova", "txtEspecifica", "Escova longa",
                        "txtResumido", "Escova", "txtPreco", "50", "txtVlrMax", "80", "txtVlrMin", "40").Element("servico").Element("item_servico").Element("codigo").Value
        End SyncLock
    End Sub

    ' A booking of the professional on vData with an open comanda; returns the comanda's code and client.
    Private Function Comanda(ByVal vMaster As Browser, ByVal vData As String, ByVal vNome As String) As (Codigo As String, CodCli As String)
        ' 09:00 is the first slot of the professional's Saturday hours.
        Dim vAge = Book(vMaster, mProf, vData, "0900", vNome).Element("AgeCliente")
        Return (OpenComanda(vMaster, vAge, vNome, vData.Substring(6, 2) & "/" & vData.Substring(4, 2) & "/" & vData.Substring(0, 4)), vAge.Element("CodCli").Value)
    End Function

    ' The comanda screen's item save: the service for the professional, with assistants if given.
    Private Sub Item(ByVal vMaster As Browser, ByVal vComanda As (Codigo As String, CodCli As String), ByVal ParamArray vAssist As String())
        ' CBoxAssi is "0" without assistants and "999" with them, and each assistant is ticked by
        ' a ChkAssist_ field named with its code. The prices match the service's 50.
        Dim vArgs As New List(Of String) From {"CodElradex", vComanda.Codigo, "txtCod", vComanda.CodCli, "CBoxTipo", mServ, "CBoxProf", mProf,
            "CBoxAssi", If(vAssist.Length = 0, "0", "999"), "lblPrecoItemSemDesc", "50", "lblPrecoItem", "50", "txtDesc", "0", "UserID", ""}
        For Each vCod In vAssist
            vArgs.AddRange({"ChkAssist_" & vCod, "1"})
        Next
        Assert.Equal("0", vMaster.Cmd("DPI_GravaItem", vArgs.ToArray()).Element("erro").Value)
    End Sub

    Private Function Tela(ByVal vMaster As Browser, ByVal vComanda As String) As XElement
        ' The comanda is looked up by its code with an empty client, the reverse of the
        ' provisional-client check in AgendaTests.
        Return vMaster.Cmd("TER_MostraTelaElradex", "CodEquipe", mProf, "CodElradex", vComanda, "CodCli", "")
    End Function

    <Fact>
    Public Sub ProfessionalOnlyUserLandsOnTheTerminal()
        Dim vAnon = mSite.NewBrowser()
        vAnon.Get("_comanda/frmTermProf.aspx")
        ' As with the agenda, an anonymous request is sent to the login page with the terminal as
        ' its urldest.
        Assert.Equal("/default.aspx?urldest=_comanda%5cfrmTermProf.aspx", vAnon.LastUrl.PathAndQuery)

        Dim vBrowser = mSite.NewBrowser()
        Dim vPage = vBrowser.Login("TPLIA", "lia7")
        Assert.Equal("/_comanda/frmTermProf.aspx", vBrowser.LastUrl.AbsolutePath)
        Assert.Contains("<span id=""UserID"">Tplia</span>", vPage)
        ' The team label and the hidden gsCodEquipe both name the logged-in professional.
        Assert.Contains("<span id=""lblEquipe"">Equipe: Tplia</span>", vPage)
        Assert.Contains("id=""gsCodEquipe"" name=""gsCodEquipe"" value=""" & mProf & """", vPage)
    End Sub

    ' The licence mode read from the stored key decides whether the terminal may be used: with the
    ' salon set to use terminals (gTipInstal 0), the first login after a restart must find the
    ' terminal licensed (vStandAlone 0), not fall back to stand-alone.
    <Fact>
    Public Sub TerminalIsLicensedForTheFirstLoginAfterARestart()
        Dim vMaster = mSite.Master()
        ' The current setting is kept so that the Finally block can restore it for the other
        ' tests.
        Dim vAntes = vMaster.Tab("EMP_MostraTela").Element("sysempresa").Element("cbogStandAlone").Value
        SaveCompany(vMaster, "cbogStandAlone", "0")
        Try
            Dim vBrowser = mSite.NewBrowser()
            ' The login form is fetched before the restart and posted after it, so the post is the
            ' new application's first login.
            Dim vLogin = vBrowser.Get("default.aspx")
            Restart(vMaster)
            Dim vPage = vBrowser.PostBack("default.aspx", vLogin, New Dictionary(Of String, String) From {
                {"GetUsuario", "TPLIA"}, {"GetSenha", "lia7"}, {"cmdOK.x", "1"}, {"cmdOK.y", "1"}})
            Assert.Equal("/_comanda/frmTermProf.aspx", vBrowser.LastUrl.AbsolutePath)
            Assert.Contains("id=""vStandAlone"" name=""vStandAlone"" value=""0""", vPage)
        Finally
            ' A fresh master browser is used, because Restart waited until the old one's session
            ' was gone.
            Dim vBack = mSite.Master()
            SaveCompany(vBack, "cbogStandAlone", vAntes)
            ' The restart is repeated so that the restored setting is read again at start.
            Restart(vBack)
        End Try
    End Sub

    ' Touching web.config restarts the application (settings are read again at start); waits
    ' until the browser's session is gone.
    Private Sub Restart(ByVal vBrowser As Browser)
        File.SetLastWriteTimeUtc(Path.Combine(mSite.SiteDir, "web.config"), DateTime.UtcNow)
        Dim vUntil = DateTime.Now.AddMinutes(2)
        Do
            ' The loop polls every half second and ends when SESSION_OK no longer answers erro 0.
            ' After two minutes it stops waiting anyway, without failing.
            Threading.Thread.Sleep(500)
        Loop Until Not vBrowser.Get("_comanda/servcomanda.aspx?tipo=SESSION_OK").Contains("<erro>0</erro>") OrElse DateTime.Now > vUntil
    End Sub

    <Fact>
    Public Sub ComandaIsLoadedForTheProfessionalWithAssistantsNames()
        Dim vMaster = mSite.Master()
        Dim vComanda = Comanda(vMaster, "20310405", "Joana Lima")
        Item(vMaster, vComanda, mAss1, mAss2)

        Dim vTela = Tela(vMaster, vComanda.Codigo)
        Assert.Equal({"Joana Lima", "1"}, {vTela.Element("Elradex").Element("NomCli").Value, vTela.Element("Elradex").Element("FlaAberto").Value})
        Dim vServ = vTela.Element("Servicos").Elements("item_serv").Single()
        ' The assistants come back as "999" in CodAju, with their capitalised abbreviations joined
        ' by a comma.
        Assert.Equal({mServ, "T7", "999", "Tpbia,Tpcaio"}, {"SERV", "CODGRP", "CodAju", "ABREV"}.Select(Function(n) vServ.Element(n).Value))
    End Sub

    <Fact>
    Public Sub AttendanceStatusIsSaved()
        Dim vMaster = mSite.Master()
        Dim vComanda = Comanda(vMaster, "20310412", "Katia Ramos")
        Assert.Equal("0", vMaster.Cmd("TER_SalvaStatus", "CodElradex", vComanda.Codigo, "CodProf", mProf, "Status", "2").Element("erro").Value)
        Assert.Equal("2", Tela(vMaster, vComanda.Codigo).Element("Elradex").Element("FlaAberto").Value)
    End Sub

    <Fact>
    Public Sub AttendanceStatusOfAPaidComandaIsRefused()
        Dim vMaster = mSite.Master()
        Dim vComanda = Comanda(vMaster, "20310419", "Luana Dias")
        Item(vMaster, vComanda)
        vMaster.Cmd("TER_SalvaStatus", "CodElradex", vComanda.Codigo, "CodProf", mProf, "Status", "2")
        ' The full 50 is paid in cash or cheque. After that, the test expects FlaAberto 3 and any
        ' status change refused.
        Assert.Equal("0", vMaster.Cmd("DPI_GravaElradex004", "CodElradex", vComanda.Codigo, "txtPrecoTotal", "50", "txtPrecoSubTotal", "50",
                              "txtVlrPago", "50", "txtVlrDinCheque", "50").Element("erro").Value)

        Assert.Equal("Esta comanda nao pode ser alterado pois ja foi efetuado o pagamento",
                     Msg(vMaster.Cmd("TER_SalvaStatus", "CodElradex", vComanda.Codigo, "CodProf", mProf, "Status", "1")))
        Assert.Equal("3", Tela(vMaster, vComanda.Codigo).Element("Elradex").Element("FlaAberto").Value)
    End Sub

    <Fact>
    Public Sub ProfessionalsDaysListHoursDaysOffAndBookings()
        Dim vMaster = mSite.Master()
        SaveCompany(vMaster)
        Book(vMaster, mProf, "20310428", "0930", "Mara Lins", "3")
        vMaster.Cmd("AGE_GravaHoraEsp", "vHorEsp_CodProf", mProf, "vHorEsp_Data", "20310429", "cbotipoHoraEsp", "S", "txtMotivoEsp", "Curso")
        ' The terminal's days start from this working date, Saturday 26 April 2031.
        vMaster.Cmd("DPI_AlteraData", "Data", "26/04/2031")

        Dim vDias = vMaster.Cmd("AGE_Inicia_prof", "CodEquipe", mProf, "QtdDia", "6")
        ' QtdDia 6 gives seven headers, the start day plus six, running on into May.
        Assert.Equal({"Sab26", "Dom27", "Seg28", "Ter29", "Qua30", "Qui01", "Sex02"},
                     vDias.Element("vHeadprof").Elements().Select(Function(x) x.Element("DiaSem").Value & x.Element("Data").Value))
        Assert.Equal("2", vDias.Element("Salao").Element("vQtdAte").Value)
        Dim vHora = vDias.Element("AgeHora")
        Assert.Equal({"7", "0900", "1800"}, {"WeekDay", "HorIni", "HorFim"}.Select(Function(n) vHora.Element(n).Value))
        Assert.Equal({"20310429", "Curso"}, {vDias.Element("AgeFolga").Element("Data").Value, vDias.Element("AgeFolga").Element("motivo").Value})
        Dim vAge = vDias.Elements("AgeCliente").Single()
        ' The booking is for Monday the 28th, outside the professional's Saturday hours, and its
        ' fields are trimmed because they may come padded.
        Assert.Equal({"20310428", "0930", "Mara Lins", "2"}, {"DATA", "Hora", "NomCli_comp", "Coluna"}.Select(Function(n) vAge.Element(n).Value.Trim()))
    End Sub
End Class
