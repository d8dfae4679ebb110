Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class servcomanda
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Returns one XML response with two lists for a service group: the services in group vCodSer
    ''' and the professionals linked to that group. Each list starts with a "(selecione)" entry
    ''' whose id is 0. The price table (vCodPreco), the client (txtCod) and the team (CodEquipe)
    ''' change which services are listed, their prices and their order.
    ''' </summary>
    Sub DPI_MostraServProf()
        Dim CN As New SqlConnection()

        Dim sXML As String = ""
        Dim txtCod As String
        Dim vCodSer As String
        Dim vCodPreco As String
        Dim CodEquipe As String

        txtCod = Request.QueryString("txtCod")
        vCodSer = Request.QueryString("vCodSer")
        vCodPreco = Request.QueryString("vCodPreco")
        CodEquipe = Request.QueryString("CodEquipe")

        ' The database is opened with the credentials kept in the session. On failure, the Else
        ' branch stores a message and a return URL in the session and shows the error page instead
        ' of sending XML.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), CN) Then
            Dim RDP As SqlDataReader = Nothing
            Dim sSQL As String = ""
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   HICadSrv.Codigo, "
            sSQL = sSQL & "   HICadSrv.CodGrp, "
            sSQL = sSQL & "   HICadSrv.Resumido, "
            ' When the client has a matching HIMVITEMPRE row, its VALOR_TOT replaces the catalogue
            ' price, minimum and maximum alike, so all three come out equal. Example: catalogue
            ' PRECO 60, VlrMin 50, VlrMax 70 and a client row with VALOR_TOT 45 gives 45, 45, 45.
            sSQL = sSQL & "   COALESCE(HIMVITEMPRE.VALOR_TOT, HiCadSrv.PRECO) AS PRECO, "
            sSQL = sSQL & "   COALESCE(HIMVITEMPRE.VALOR_TOT, HiCadSrv.VlrMin) AS VlrMin, "
            sSQL = sSQL & "   COALESCE(HIMVITEMPRE.VALOR_TOT, HiCadSrv.VlrMax) AS VlrMax, "
            sSQL = sSQL & "   StPreco.FatorMult, "
            ' FlaPac is 1 only when the HIMVITEMPRE join found a row. It drives the "[PAC]" suffix
            ' in the label and the sort order below.
            sSQL = sSQL & "   CASE  "
            sSQL = sSQL & "      WHEN HIMVITEMPRE.SEQ IS NOT NULL THEN 1 "
            sSQL = sSQL & "      ELSE 0 "
            sSQL = sSQL & "   END AS FlaPac "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HICadSrv  "
            ' The join takes only the table-wide StPreco row, where both CodPrd and CodFam are
            ' null, for the chosen price table. Str(Val(...)) turns a missing or non-numeric
            ' vCodPreco into 0 instead of breaking the SQL.
            sSQL = sSQL & "   LEFT JOIN StPreco "
            sSQL = sSQL & "       ON StPreco.CodPrd is null AND "
            sSQL = sSQL & "          StPreco.CodFam is null AND "
            sSQL = sSQL & "          StPreco.SeqPre = " & Str(Val(vCodPreco)) & " "
            '
            ' --> ADD: 26/05/2014
            '
            sSQL = sSQL & "   LEFT JOIN HIMVITEMPRE "
            ' The join takes only the client's rows for this service whose CODBAI is null. Among
            ' those, only the row with the lowest SEQ is used, so a service is not listed once per
            ' matching row unless SEQ values repeat.
            sSQL = sSQL & "     ON HIMVITEMPRE.COD_CLI = '" & Replace(txtCod, "'", "''") & "' AND "
            sSQL = sSQL & "        HIMVITEMPRE.SERV    = HiCadSrv.CODIGO AND "
            sSQL = sSQL & "        ( "
            sSQL = sSQL & "           HIMVITEMPRE.CODBAI IS NULL AND "
            sSQL = sSQL & "           HIMVITEMPRE.SEQ =  "
            sSQL = sSQL & "           ( "
            sSQL = sSQL & "             SELECT "
            sSQL = sSQL & "                MIN(SEQ) AS Seq "
            sSQL = sSQL & "             FROM "
            sSQL = sSQL & "                HIMVITEMPRE A "
            sSQL = sSQL & "             WHERE "
            sSQL = sSQL & "                A.COD_CLI = '" & Replace(txtCod, "'", "''") & "' AND "
            sSQL = sSQL & "                A.SERV    = HiCadSrv.CODIGO AND "
            sSQL = sSQL & "                A.CODBAI  IS NULL "
            sSQL = sSQL & "           ) "
            sSQL = sSQL & "        ) "

            '
            ' <-- Fim: 26/05/2014
            ' 
            '
            ' --> ADD: 09/05/2014
            '
            If CodEquipe <> "" Then
                ' StOrdSrv is joined only when a team is given. The ORDER BY further down
                ' references StOrdSrv.OrderNum under the same condition, so the two If blocks must
                ' stay in step or the query will reference a table that is not in the FROM.
                sSQL = sSQL & "   LEFT JOIN StOrdSrv "
                sSQL = sSQL & "     ON StOrdSrv.Codigo = HiCadSrv.Codigo AND "
                sSQL = sSQL & "        StOrdSrv.CodGrp = HiCadSrv.CodGrp AND "
                sSQL = sSQL & "        StOrdSrv.Salao  = '" & gSalaoCorr & "' AND "
                sSQL = sSQL & "        StOrdSrv.CodFunc = '" & Replace(CodEquipe, "'", "''") & " ' "
            End If
            '
            ' <-- Fim
            '
            sSQL = sSQL & "WHERE "
            ' HICadSrv.CodGrp is compared with vCodSer, so this parameter carries a group code,
            ' not a single service code.
            sSQL = sSQL & "   HICadSrv.Codigo IS NOT NULL AND "
            sSQL = sSQL & "   HICadSrv.CodGrp = '" & Replace(vCodSer, "'", "''") & "' "
            '
            ' --> ADD: 06.06.2016 
            ' --> Filtra somente pacote se o parâmetro de pacote for Sim
            '
            If gStandAlone = 0 And CodEquipe = "" Then
                ' With gStandAlone = 0 and no team, only services flagged as packages are listed.
                ' A null Flapacote counts as 0 and is excluded.
                sSQL = sSQL & " AND COALESCE(HICadSrv.Flapacote,0) = 1 "
            End If
            '
            ' <-- Fim: 06.06.2016
            '
            sSQL = sSQL & "ORDER BY "
            '
            ' --> ADD: 26/05/2014
            '
            sSQL = sSQL & "   CASE  "
            ' Services with a client package row sort first. Within each half, the order is the
            ' team's OrderNum when a team is given, otherwise the service code.
            sSQL = sSQL & "      WHEN HIMVITEMPRE.SEQ IS NOT NULL THEN 0 "
            sSQL = sSQL & "      ELSE 1 "
            sSQL = sSQL & "   END,  "
            '
            ' <-- Fim: 26/05/2014
            '
            '
            ' --> ADD: 09/05/2014
            '
            If CodEquipe <> "" Then
                sSQL = sSQL & "   StOrdSrv.OrderNum "
            Else
                sSQL = sSQL & "   HICadSrv.Codigo "
            End If
            '
            ' <-- Fim:
            '
            sXML = sXML & "<servicos>"
            ' The placeholder with id 0 is always written, so the list is never empty even when
            ' the query fails or returns no rows.
            sXML = sXML & ("<item_serv id=""" & "0" & """>" & "(selecione)" & "</item_serv>")

            ' If the query cannot be opened, no error is reported; the response simply carries the
            ' placeholder alone.
            If gSubOpenDynaset(CN, sSQL, RDP) Then
                Do While RDP.Read
                    Dim vCodigo As String = gFunMostra(RDP, "Codigo", "")
                    sXML = sXML + "<item_serv id=""" + gFunMostra(RDP, "Codigo", "") + """>"
                    ' The label is the short name, plus the price in brackets when gParShowValor
                    ' is 1, plus "[PAC]" for client package rows. Example: "Corte" at 45 with a
                    ' package row gives "Corte[45.00][PAC]".
                    sXML = sXML & gFunRetHTML(gFunMostra(RDP, "Resumido", "") + IIf(gParShowValor = 1, "[" & Format(gFunMostra(RDP, "PRECO", 0), "0.00") & "]", "") + IIf(gFunMostra(RDP, "FlaPac", 0) = 1, "[PAC]", ""))
                    sXML = sXML & "</item_serv>"
                Loop
                RDP.Close()
            End If
            sXML = sXML & "</servicos>"
            sSQL = ""
            sSQL = ""
            ' The second query lists professionals tied through HIFUNSER to the same group code in
            ' the current salon. DISTINCT removes repeats when one professional has several
            ' HIFUNSER rows.
            sSQL = sSQL & "SELECT DISTINCT "
            sSQL = sSQL & "   HICdFunc.Abrev, "
            sSQL = sSQL & "   HICdFunc.Codigo "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIFUNSER "
            sSQL = sSQL & "   LEFT JOIN HICdFunc "
            sSQL = sSQL & "      ON HICdFunc.Salao  = HIFUNSER.Salao AND "
            sSQL = sSQL & "         HICdFunc.Codigo = HIFUNSER.Codigo "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   HIFUNSER.Salao  = '" & gSalaoCorr & "' AND "
            sSQL = sSQL & "   HIFUNSER.CodPrd = '" & Replace(vCodSer, "'", "''") & "' AND "
            ' This filter drops every row whose left join found no HICdFunc, because COALESCE
            ' turns the missing Abrev into ''. It also drops employees whose abbreviation is
            ' blank.
            sSQL = sSQL & "   RTRIM(COALESCE(HICdFunc.Abrev,'')) <> '' "
            sSQL = sSQL & "ORDER BY "
            sSQL = sSQL & "   HICdFunc.Abrev "
            sXML = sXML & ("<profissional>")
            sXML = sXML & ("<item_prof id=""" & "0" & """>" & "(selecione)" & "</item_prof>")

            If gSubOpenDynaset(CN, sSQL, RDP) Then
                Do While RDP.Read
                    sXML = sXML + "<item_prof id=""" + gFunMostra(RDP, "Codigo", "") + """>"
                    sXML = sXML & (gFunRetHTML(gFunMostra(RDP, "Abrev", "")))
                    sXML = sXML & ("</item_prof>")
                Loop
                RDP.Close()
            End If
            sXML = sXML & ("</profissional>")
            ' Both fragments, <servicos> and <profissional>, go out together in one POST_XML call.
            ' The connection is closed only after the response is built.
            POST_XML(sXML)
            CN.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub
    ''' <summary>
    ''' Returns the salon's assistants as &lt;item_assist&gt; entries. The assistant named by
    ''' CodAssist is marked as default and listed first, followed by the members of the CodEquipe
    ''' team, then everyone else.
    ''' </summary>
    Sub TER_ListaAssist()
        Dim CN As New SqlConnection()
        Dim sXML As String = ""
        Dim CodEquipe As String
        Dim CodAssist As String

        CodEquipe = Request.QueryString("CodEquipe")
        ' CodAssist arrives encrypted in the query string and is decrypted with gWordCrypt before
        ' being compared or placed in SQL. CodEquipe is used as sent.
        CodAssist = Decrypt(Request.QueryString("CodAssist"), gWordCrypt)

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), CN) Then
            Dim RDP As SqlDataReader = Nothing
            Dim sSQL As String = ""
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   HICDFUNC.CODIGO, "
            sSQL = sSQL & "   HICDFUNC.ABREV, "
            sSQL = sSQL & "   HIEQUIPE.CODIGO AS CodEquipe, "
            sSQL = sSQL & "   HIEQUIPE.ABREV  AS NomEquipe  "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HICDFUNC "
            ' HICDFUNC is joined to itself: HIEQUIPE is the employee row whose CODIGO equals this
            ' employee's CodEquipe, within the same salon.
            sSQL = sSQL & "   LEFT JOIN HICDFUNC AS HIEQUIPE "
            sSQL = sSQL & "     ON HIEQUIPE.CODIGO = HICDFUNC.CodEquipe AND "
            sSQL = sSQL & "        HIEQUIPE.SALAO  = HICDFUNC.SALAO "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   HICDFUNC.SALAO = '" & gSalaoCorr & "' AND "
            ' Because this test is on the joined row, only employees whose team row exists and
            ' itself has a CodEquipe value are returned.
            sSQL = sSQL & "   HIEQUIPE.CodEquipe IS NOT NULL "
            sSQL = sSQL & "ORDER BY "
            ' Sort keys are 1 for the default assistant, 2 for the requested team and 9 for the
            ' rest; ties are broken by team name, then by employee name.
            sSQL = sSQL & "   CASE "
            sSQL = sSQL & "      WHEN HICDFUNC.CODIGO = '" & Replace(CodAssist, "'", "''") & "' THEN 1 "
            sSQL = sSQL & "      WHEN HIEQUIPE.CODIGO = '" & Replace(CodEquipe, "'", "''") & "' THEN 2 "
            sSQL = sSQL & "      ELSE 9 "
            sSQL = sSQL & "   END, "
            sSQL = sSQL & "   HIEQUIPE.ABREV, "
            sSQL = sSQL & "   HICDFUNC.ABREV "
            sXML = sXML & "<tab_assistente>"
            If gSubOpenDynaset(CN, sSQL, RDP) Then
                Do While RDP.Read
                    sXML = sXML & "<item_assist>"
                    sXML = sXML & "<Codigo>" & gFunRetHTML(gFunMostra(RDP, "Codigo", "")) & "</Codigo>"

                    ' FlaDefault repeats the sort rule in the data itself, so the client can
                    ' preselect the assistant without relying on row position.
                    If gFunMostra(RDP, "CODIGO", "") = CodAssist Then
                        sXML = sXML & "<FlaDefault>1</FlaDefault>"
                    Else
                        sXML = sXML & "<FlaDefault>0</FlaDefault>"
                    End If

                    ' Members of the requested team show only their name. Others are prefixed with
                    ' their team in brackets, for example "[Equipe B] Ana". abrev2 always holds
                    ' the plain name.
                    If gFunMostra(RDP, "CodEquipe", "") = CodEquipe Then
                        sXML = sXML & "<abrev>" & gFunRetHTML(gFunAbrevNome(gFunMostra(RDP, "Abrev", ""))) & "</abrev>"
                    Else
                        sXML = sXML & "<abrev>" & gFunRetHTML("[" & gFunAbrevNome(gFunMostra(RDP, "NomEquipe", "")) & "] " & gFunAbrevNome(gFunMostra(RDP, "Abrev", ""))) & "</abrev>"
                    End If
                    sXML = sXML & "<abrev2>" & gFunRetHTML(gFunAbrevNome(gFunMostra(RDP, "Abrev", ""))) & "</abrev2>"
                    sXML = sXML & "</item_assist>"
                Loop
                RDP.Close()
            End If
            sXML = sXML & "</tab_assistente>"
            POST_XML(sXML)
            CN.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub
    ''' <summary>
    ''' Lists every professional of the current salon (FlagProf = 'P') with their job title, as
    ''' &lt;item_prof&gt; entries holding CODIGO, NomCar and ABREV.
    ''' </summary>
    Sub DPI_MostraProf()
        Dim CN As New SqlConnection()

        Dim sXML As String = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), CN) Then
            Dim RDP As SqlDataReader = Nothing
            Dim sSQL As String = ""
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   A.CODIGO , "
            sSQL = sSQL & "   B.NomCar, "
            sSQL = sSQL & "   A.ABREV "
            sSQL = sSQL & "FROM  "
            sSQL = sSQL & "   HiCdFunc A "
            sSQL = sSQL & "   LEFT JOIN HICDCARGO B ON B.SeqReg = A.SeqRegCar  "
            sSQL = sSQL & "WHERE  "
            sSQL = sSQL & "   A.FlagProf = 'P' AND "
            sSQL = sSQL & "   A.SALAO = '" & gSalaoCorr & "' "
            sSQL = sSQL & "ORDER BY   "
            ' Professionals with no job title, or a title without CodOrd, sort after titled ones
            ' through the 9999 fallback; then by GRUPO and code.
            sSQL = sSQL & "   COALESCE(B.CodOrd, 9999),  "
            sSQL = sSQL & "   A.GRUPO,   "
            sSQL = sSQL & "   A.CODIGO  "
            sXML = sXML & "<profissional>"
            If gSubOpenDynaset(CN, sSQL, RDP) Then
                Do While RDP.Read
                    sXML = sXML & "<item_prof>"
                    sXML = sXML + "<CODIGO>" + gFunMostra(RDP, "CODIGO", "") + "</CODIGO>"
                    sXML = sXML & "<NomCar>" & gFunRetHTML(gFunMostra(RDP, "NomCar", "")) & "</NomCar>"
                    sXML = sXML & "<ABREV>" & gFunRetHTML(gFunMostra(RDP, "ABREV", "")) & "</ABREV>"
                    sXML = sXML & "</item_prof>"
                Loop
                RDP.Close()
            End If
            sXML = sXML & "</profissional>"
            POST_XML(sXML)
            CN.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub
    ''' <summary>
    ''' Applies the price table chosen in cboTabPreco. It saves the choice on the client, then on
    ''' the comanda (CodElradex), where it also turns the table's factor into a percentage discount
    ''' on the items. Finally it returns the refreshed comanda screen and totals.
    ''' </summary>
    Sub DPI_obj_cboTabPreco_Click()
        Dim CN As New SqlConnection()
        Dim sXML As String = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), CN) Then
            Dim RDP As SqlDataReader = Nothing
            Dim sSQL As String

            Dim vCodElradex As String
            Dim vCodPreco As String
            Dim vCodCli As String
            Dim vPerDesc As Decimal = 0


            vCodCli = Request.QueryString("txtCod")
            vCodPreco = Request.QueryString("cboTabPreco")
            vCodElradex = Request.QueryString("CodElradex")


            ' The client update runs only when a client code is sent, and its result is not
            ' checked. The comanda part below runs regardless.
            If vCodCli <> "" Then
                sSQL = ""
                sSQL = sSQL & "UPDATE "
                sSQL = sSQL & "   StCliente "
                sSQL = sSQL & "SET "
                sSQL = sSQL & "   SeqPre = " & Str(Val(vCodPreco)) & " "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   CodCli = '" & Replace(vCodCli, "'", "''") & "' "

                gSubExecutaSQL(CN, sSQL)
            End If
            '
            If vCodElradex <> "" Then
                '
                sSQL = ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   StPreco.FatorMult "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   StPreco "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   StPreco.CodPrd is null AND "
                sSQL = sSQL & "   StPreco.CodFam is null AND "
                sSQL = sSQL & "   StPreco.SeqPre = " & Str(Val(vCodPreco)) & " "

                ' The discount is derived from the table-wide multiplier: FatorMult 0.9 gives (1 -
                ' 0.9) * 100 = 10 percent. When no StPreco row is found, vPerDesc stays 0.
                If gSubOpenDynaset(CN, sSQL, RDP) Then
                    If RDP.Read Then
                        vPerDesc = (1 - gFunMostra(RDP, "FatorMult", 0)) * 100
                    End If
                    RDP.Close()
                End If


                sSQL = ""
                ' The whole write is one batch. If the comanda already has a nonzero VlPago,
                ' RAISERROR with severity 16 reports the error and GOTO FIM skips both updates.
                ' That is why the label FIM is appended at the very end.
                sSQL = sSQL & "IF EXISTS ( "
                sSQL = sSQL & "             SELECT "
                sSQL = sSQL & "                * "
                sSQL = sSQL & "             FROM "
                sSQL = sSQL & "                HIMVCORP "
                sSQL = sSQL & "             WHERE "
                sSQL = sSQL & "                Codigo = '" & Replace(vCodElradex, "'", "''") & "' AND "
                sSQL = sSQL & "                Salao  = '" & gSalaoCorr & "' AND "
                sSQL = sSQL & "                COALESCE(VlPago, 0) <> 0 "
                sSQL = sSQL & "          ) "
                sSQL = sSQL & "   BEGIN "
                '29/07/2013
                sSQL = sSQL & "   RAISERROR('Erro ao gravar itens da comanda, pois ela já foi fechada', 16,1)"
                sSQL = sSQL & "   GOTO FIM "
                sSQL = sSQL & "   END "
                sSQL = sSQL & " "
                sSQL = sSQL & "UPDATE "
                sSQL = sSQL & "   HIMVCORP "
                sSQL = sSQL & "SET "
                sSQL = sSQL & "   SeqPre = " & Str(Val(vCodPreco)) & " "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   Codigo = '" & Replace(vCodElradex, "'", "''") & "' AND "
                sSQL = sSQL & "   Salao  = '" & gSalaoCorr & "' "
                sSQL = sSQL & " "
                sSQL = sSQL & "UPDATE "
                sSQL = sSQL & "   HIMVITEM "
                sSQL = sSQL & "SET "
                ' Str always writes a period as the decimal separator, so the percentage becomes a
                ' valid SQL numeric literal whatever the server culture.
                sSQL = sSQL & "   [Desc] = " & Str(vPerDesc) & ", "
                sSQL = sSQL & "   VALOR_DESC =  (" & Str(vPerDesc) & " * Valor) / 100 , "
                ' Example: Valor 50 with vPerDesc 10 gives VALOR_DESC 5 and Valor_Tot equal to 45
                ' passed through gFunArredondaSalao, using the salon rounding parameter gParArred.
                sSQL = sSQL & "   Valor_Tot = [dbo].[gFunArredondaSalao] (Valor - ((Valor * " & Str(vPerDesc) & ")/100), "
                '31/07/2013 para verificar se há problemas no arredonadamento
                sSQL = sSQL & Str(Val(gParArred)) & ") "
                '
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   SALAO   = '" & gSalaoCorr & "' AND "
                sSQL = sSQL & "   CODIGO  = '" & Replace(vCodElradex, "'", "''") & "' AND "
                ' Only items whose current discount is lower than the table's percentage are
                ' touched, so a larger discount already applied by hand is kept. With vPerDesc 0,
                ' items at 0 or more are left alone.
                sSQL = sSQL & "        [Desc]  < " & Str(vPerDesc) & " "
                '
                sSQL = sSQL & "FIM: "
                ' On failure, including the RAISERROR above, an alert with the error text is shown
                ' and the method returns without sending the screen XML.
                If gSubExecutaSQL(CN, sSQL) = False Then
                    POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                    CN.Close()
                    Exit Sub
                End If

            End If

            '
            sXML = ""
            ' The response is the concatenation of the service screen and the service and product
            ' recalculations for the comanda. It is built even when no comanda code was sent.
            sXML = sXML + DPI_MostraTelaElradex_servico(vCodElradex)
            sXML = sXML + gSubRecalcServ(vCodElradex)
            sXML = sXML + gSubRecalcProd(vCodElradex)
            '
            POST_XML(sXML)
            CN.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub
    ''' <summary>
    ''' Applies a total discount percentage (TxtDescTotal) to every item of comanda CodElradex. It
    ''' refuses paid comandas both before writing and again inside the write batch, then returns the
    ''' refreshed screen.
    ''' </summary>
    Sub DPI_obj_txtDescTotal_change()
        Dim CN As New SqlConnection()
        Dim sXML As String = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), CN) Then
            Dim RDP As SqlDataReader = Nothing
            Dim sSQL As String
            Dim vCodElradex As String = Request.QueryString("CodElradex")
            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   COD_PAG, "
            sSQL = sSQL & "   VLPAGO "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            sSQL = sSQL & "   CODIGO  = '" & Replace(vCodElradex, "'", "''") & "' "
            ' Pre-check before any write. A COD_PAG value means the comanda was settled through
            ' another comanda, and a nonzero VLPAGO means it was paid. Either case shows an alert
            ' and exits with nothing changed.
            If gSubOpenDynaset(CN, sSQL, RDP) Then
                If RDP.Read Then
                    If gFunMostra(RDP, "COD_PAG", "") <> "" Then

                        Dim vMSG As String = ""
                        vMSG = vMSG & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        vMSG = vMSG + "Esta comanda já foi paga pela comanda Num.:[" + gFunMostra(RDP, "COD_PAG", "") + "]" + Chr(13) + Chr(10)
                        vMSG = vMSG & "Favor cancelar a operação para que possa atualizar as informações"

                        ' The reader is closed before the alert on each early exit, because the
                        ' shared connection is closed right after.
                        RDP.Close()
                        POST_SubMostraAlerta(vMSG, "")
                        CN.Close()
                        Exit Sub
                    ElseIf gFunMostra(RDP, "VLPAGO", 0) <> 0 Then
                        Dim vMSG As String = ""
                        vMSG = vMSG & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        vMSG = vMSG & "Esta comanda já foi paga" & Chr(13) & Chr(10)
                        vMSG = vMSG & "Favur cancelar a operação para que possa atualizar as informações"
                        RDP.Close()
                        POST_SubMostraAlerta(vMSG, "")
                        CN.Close()
                        Exit Sub
                    End If
                End If
                RDP.Close()
            End If
            '
            Dim vCodCli As String = Request.QueryString("txtCod")
            ' The value is treated as a percentage: 20 on an item of Valor 80 gives VALOR_DESC 16
            ' and Valor_Tot equal to 64 after salon rounding.
            Dim vDesconto As Decimal = gFunVal(Request.QueryString("TxtDescTotal"))
            ' The user ID arrives encrypted. It is decrypted here, then stored on each discounted
            ' item and used in the ownership test below.
            Dim vUserID As String = Decrypt(Request.QueryString("UserID"), gWordCrypt)
            If vCodElradex <> "" Then
                sSQL = ""
                ' The in-batch guard repeats the VlPago check, so a payment recorded after the
                ' pre-check still blocks the updates through RAISERROR and GOTO FIM.
                sSQL = sSQL & "IF EXISTS ( "
                sSQL = sSQL & "             SELECT "
                sSQL = sSQL & "                * "
                sSQL = sSQL & "             FROM "
                sSQL = sSQL & "                HIMVCORP "
                sSQL = sSQL & "             WHERE "
                sSQL = sSQL & "                Codigo = '" & Replace(vCodElradex, "'", "''") & "' AND "
                sSQL = sSQL & "                Salao  = '" & gSalaoCorr & "' AND "
                sSQL = sSQL & "                COALESCE(VlPago, 0) <> 0 "
                sSQL = sSQL & "          ) "
                sSQL = sSQL & "   BEGIN "
                '29/07/2013
                sSQL = sSQL & "   RAISERROR('Erro ao gravar itens da comanda, pois ela já foi fechada', 16,1)"
                sSQL = sSQL & "   GOTO FIM "
                sSQL = sSQL & "   END "
                sSQL = sSQL & " "
                sSQL = sSQL & "UPDATE "
                sSQL = sSQL & "   HIMVCORP "
                sSQL = sSQL & "SET "
                ' The comanda header keeps the total discount in DESCITEM, while the item update
                ' below spreads the same percentage over the items.
                sSQL = sSQL & "   DESCITEM = " & Str(vDesconto) & " "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   Codigo = '" & Replace(vCodElradex, "'", "''") & "' AND "
                sSQL = sSQL & "   Salao  = '" & gSalaoCorr & "' "
                '
                ' --> FIM
                '
                sSQL = sSQL & "UPDATE "
                sSQL = sSQL & "   HIMVITEM "
                sSQL = sSQL & "SET "
                sSQL = sSQL & "   [Desc] = " & Str(vDesconto) & ", "
                sSQL = sSQL & "   VALOR_DESC =  (" & Str(vDesconto) & " * Valor) / 100 , "
                sSQL = sSQL & "   Valor_Tot  = [dbo].[gFunArredondaSalao] (Valor - ((Valor * " & Str(vDesconto) & ")/100), "
                '31/07/2013 para verificar se há problemas no arredonadamento
                sSQL = sSQL & Str(Val(gParArred)) & "), "
                ' CodUsuCxa_Des records which user set each item's discount. The WHERE clause uses
                ' it to decide who may change that discount later.
                sSQL = sSQL & "   CodUsuCxa_Des   = '" & Replace(vUserID, "'", "''") & "' "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   SALAO   = '" & gSalaoCorr & "' AND "
                sSQL = sSQL & "   CODIGO  = '" & Replace(vCodElradex, "'", "''") & "' AND "
                ' An item is updated when the new discount is larger, or when its discount was set
                ' by this same user or by nobody. Example: an item at 15 set by another user is
                ' kept when 10 is sent, but an item at 15 set by the current user drops to 10.
                sSQL = sSQL & "   ("
                sSQL = sSQL & "     ("
                sSQL = sSQL & "        [Desc]  < " & Str(vDesconto) & " "
                sSQL = sSQL & "     ) OR "
                sSQL = sSQL & "     ( "
                sSQL = sSQL & "         CodUsuCxa_Des = '" & Replace(vUserID, "'", "''") & "' OR "
                sSQL = sSQL & "         COALESCE(CodUsuCxa_Des,'')  = '' "
                sSQL = sSQL & "     ) "
                sSQL = sSQL & "   ) "
                '29/07/2013
                sSQL = sSQL & "FIM: "
                ' A failed batch, including the already-paid error, shows the error text as an
                ' alert and ends the request without returning screen XML.
                If gSubExecutaSQL(CN, sSQL) = False Then
                    POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                    CN.Close()
                    Exit Sub
                End If
                '
            End If
            '
            sXML = ""
            ' After a successful update, or when no comanda code was given, the same three
            ' fragments as in the price table handler are returned so the client can redraw the
            ' items and totals.
            sXML = sXML + DPI_MostraTelaElradex_servico(vCodElradex)
            sXML = sXML + gSubRecalcServ(vCodElradex)
            sXML = sXML + gSubRecalcProd(vCodElradex)
            '
            POST_XML(sXML)
            CN.Close()
        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
