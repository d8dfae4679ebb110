Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.HttpUtility

Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Text.InstalledFontCollection


Partial Public Class servcomanda
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Removes one service (CodServ) from comanda CodElradex. A paid comanda is refused up front.
    ''' The rest runs as one SQL batch: it refuses consumed packages and, when gStandAlone is 0,
    ''' closed or paid appointments, then deletes the item together with its dependent rows. On
    ''' success it posts the XML returned by gSubRecalcServ for the comanda.
    ''' </summary>
    Sub DPI_ExcluiItem()
        Dim cnCRM As New SqlConnection
        Dim strXML As String
        Dim rsCRM As SqlDataReader
        Dim SQL As String
        Dim CodElradex As String
        Dim CodServ As String

        strXML = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnCRM) Then
            rsCRM = Nothing
            ' Quotes are doubled once here, and these two values are then placed into every
            ' statement below.
            CodElradex = Replace(Request.QueryString("CodElradex"), "'", "''")
            CodServ = Replace(Request.QueryString("CodServ"), "'", "''")

            SQL = ""
            SQL = SQL & "SELECT "
            SQL = SQL & "   COD_PAG, "
            SQL = SQL & "   VLPAGO "
            SQL = SQL & "FROM "
            SQL = SQL & "   HIMVCORP "
            SQL = SQL & "WHERE "
            SQL = SQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            SQL = SQL & "   CODIGO  = '" & CodElradex & "' "

            If gSubOpenDynaset(cnCRM, SQL, rsCRM) Then
                If rsCRM.Read Then
                    ' A comanda settled by another one (COD_PAG set) or with any amount paid
                    ' (VLPAGO non-zero) cannot lose items. The reader and connection are closed
                    ' first because Exit Sub skips the later closes. A comanda with no HIMVCORP
                    ' row passes both checks.
                    If gFunMostra(rsCRM, "COD_PAG", "") <> "" Then
                        Dim mMsgRet As String = ""
                        mMsgRet = mMsgRet & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        mMsgRet = mMsgRet + "Esta comanda já foi paga pela comanda Num.:[" + gFunMostra(rsCRM, "COD_PAG", "") + "]" + Chr(13) + Chr(10)
                        mMsgRet = mMsgRet & "Favor cancelar a operação para que possa atualizar as informações"

                        rsCRM.Close()
                        POST_SubMostraAlerta(mMsgRet, "")
                        cnCRM.Close()
                        Exit Sub
                    End If
                    If gFunMostra(rsCRM, "VLPAGO", 0) <> 0 Then
                        Dim mMsgRet As String = ""
                        mMsgRet = mMsgRet & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        mMsgRet = mMsgRet & "Esta comanda já foi paga" + Chr(13) + Chr(10)
                        mMsgRet = mMsgRet & "Favur cancelar a operação para que possa atualizar as informações"

                        rsCRM.Close()
                        POST_SubMostraAlerta(mMsgRet, "")
                        cnCRM.Close()
                        Exit Sub

                    End If

                End If
                rsCRM.Close()
            End If


            SQL = ""
            ' If CodServ is a package and any of its items already has a CODBAI, the batch raises
            ' an error and jumps to FIM, so none of the deletes run. RAISERROR with severity 16 is
            ' returned to the client as an error.
            SQL = SQL & "IF EXISTS "
            SQL = SQL & "   ( "
            SQL = SQL & "   SELECT "
            SQL = SQL & "      * "
            SQL = SQL & "   FROM "
            SQL = SQL & "      HIMVITEMPRE "
            SQL = SQL & "   WHERE "
            SQL = SQL & "      SALAO    = '" & gSalaoCorr & "' AND "
            SQL = SQL & "      CODIGO   = '" & CodElradex & "' AND "
            SQL = SQL & "      COD_PAC  = '" & CodServ & "' AND "
            SQL = SQL & "      CODBAI   IS NOT NULL  "
            SQL = SQL & "   ) "
            SQL = SQL & "   BEGIN "
            SQL = SQL & "   RAISERROR('Este pacote não pode ser removido. Já foi consumido serviços dele', 16,1)"
            SQL = SQL & "   GOTO FIM "
            SQL = SQL & "   END "

            If gStandAlone = 0 Then
                ' @CodFun holds the professional recorded on the item. If that professional has an
                ' appointment on this comanda, FlaAberto 2 means closed, which must be unlocked
                ' with the padlock button first. The second check reads the appointment of the
                ' professional sent in CBoxProf and refuses when FlaAberto is above 2, meaning
                ' paid. With no appointment for @CodFun, both checks are skipped.
                SQL = SQL & "DECLARE @CodFun char(4) "
                SQL = SQL & "SELECT @CodFun = CodFunc FROM  HIMVITEM WHERE SALAO    = '" & gSalaoCorr & "' AND CODIGO   = '" & CodElradex & "' AND SERV     ='" & CodServ & "' "
                SQL = SQL & "IF EXISTS ("
                    SQL = SQL & "   SELECT "
                    SQL = SQL & "      *  "
                    SQL = SQL & "   FROM "
                    SQL = SQL & "      AgeCliente "
                    SQL = SQL & "   WHERE "
                    SQL = SQL & "      Salao     = '" & gSalaoCorr & "' AND "
                    SQL = SQL & "      CodElradex = '" & CodElradex & "' AND "
                    SQL = SQL & "      CodProf   = @CodFun) "
                    SQL = SQL & "   BEGIN "
                        SQL = SQL & "   IF ("
                        SQL = SQL & "      SELECT "
                        SQL = SQL & "         FlaAberto  "
                        SQL = SQL & "      FROM "
                        SQL = SQL & "         AgeCliente "
                        SQL = SQL & "      WHERE "
                        SQL = SQL & "         Salao     = '" & gSalaoCorr & "' AND "
                        SQL = SQL & "         CodElradex = '" & CodElradex & "' AND "
                        SQL = SQL & "         CodProf   = @CodFun) = 2 "
                        SQL = SQL & "      BEGIN "
                            SQL = SQL & "      RAISERROR('Esta comanda não pode ser alterada pois está marcads como fechada, para voce alterar, click no botão [CADEADO] para habilitar a comanda para a alteração', 16,1)"
                            SQL = SQL & "      GOTO FIM "
                            SQL = SQL & "      END "
                        SQL = SQL & "   IF ("
                        SQL = SQL & "      SELECT "
                        SQL = SQL & "         FlaAberto  "
                        SQL = SQL & "      FROM "
                        SQL = SQL & "         AgeCliente "
                        SQL = SQL & "      WHERE "
                        SQL = SQL & "         Salao     = '" & gSalaoCorr & "' AND "
                        SQL = SQL & "         CodElradex = '" & CodElradex & "' AND "
                        SQL = SQL & "         CodProf   = '" & Replace(Request.QueryString("CBoxProf"), "'", "''") & "') > 2 "
                        SQL = SQL & "      BEGIN "
                            SQL = SQL & "      RAISERROR('Esta comanda não pode ser alterado pois já foi efetuado o pagamento', 16,1)"
                            SQL = SQL & "      GOTO FIM "
                            SQL = SQL & "      END "
                SQL = SQL & "   END "
            End If


            ' Dependent rows go first. The batch deletes the item's commissions, then the package
            ' items created under it, then releases package items whose CodBai points to this
            ' comanda for this service by clearing CodBai and DtaBai. Only after that is the item
            ' row deleted. FIM sits after the last statement, so an error jump skips all four.
            SQL = SQL & "DELETE "
            SQL = SQL & "   HIMVCOMISS "
            SQL = SQL & "WHERE "
            SQL = SQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            SQL = SQL & "   CODIGO   = '" & CodElradex & "' AND "
            SQL = SQL & "   SERV     = '" & CodServ & "' "

            SQL = SQL & "DELETE "
            SQL = SQL & "   HIMVITEMPRE "
            SQL = SQL & "WHERE "
            SQL = SQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            SQL = SQL & "   CODIGO   = '" & CodElradex & "' AND "
            SQL = SQL & "   COD_PAC  = '" & CodServ & "' "

            SQL = SQL & "UPDATE "
            SQL = SQL & "   HIMVITEMPRE "
            SQL = SQL & "SET "
            SQL = SQL & "   CodBai = NULL , "
            SQL = SQL & "   DtaBai = NULL "
            SQL = SQL & "WHERE "
            SQL = SQL & "   Salao  = '" & gSalaoCorr & "' AND "
            SQL = SQL & "   CodBai = '" & CodElradex & "' AND "
            SQL = SQL & "   Serv   = '" & CodServ & "' "

            SQL = SQL & "DELETE "
            SQL = SQL & "   HIMVITEM "
            SQL = SQL & "WHERE "
            SQL = SQL & "   SALAO    = '" & gSalaoCorr & "' AND "
            SQL = SQL & "   CODIGO   = '" & CodElradex & "' AND "
            SQL = SQL & "   SERV     ='" & CodServ & "' "
            SQL = SQL & "FIM: "

            If gSubExecutaSQL(cnCRM, SQL) Then
                ' Success posts the recalculated service data. Failure posts an alert and closes
                ' the connection before leaving, since Exit Sub skips the close after the If.
                strXML = strXML & gSubRecalcServ(CodElradex)
                POST_XML(strXML)
            Else
                POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                cnCRM.Close()
                Exit Sub
            End If
            cnCRM.Close()
        Else
            'Erro ao abrir BD
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Builds an &lt;Agenda&gt; fragment of appointment rows (time, professional, status) followed
    ''' by &lt;pnlPagto_enable&gt;. For a new comanda it takes the client's appointments on the
    ''' selected date that have no comanda; otherwise it takes those tied to mCodElradex, ordered by
    ''' time. The payment flag follows the same rules as DPI_MostraTelaElradex_atend, with FlaAberto
    ''' below 2 counting as open.
    ''' </summary>
    Function gSubPreencheMarcado(ByVal mCodElradex As String, ByVal mCodCli As String, ByVal vNovo As Boolean) As String
        Dim cnCRM As New SqlConnection
        Dim SQL As String

        Dim mDesTexto As String = ""
        Dim rsCRM As SqlDataReader

        Dim pnlPagto_enable As Integer
        Dim FlaAbertoNOK As Boolean

        mDesTexto = ""
        ' Stays 1 when the database or the query fails; the <Agenda> tags and this element are
        ' written in every case.
        pnlPagto_enable = 1

        mDesTexto = mDesTexto & "<Agenda>"

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnCRM) Then
            rsCRM = Nothing

            If vNovo Then
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   AgeCliente.SeqReg, "
                SQL = SQL & "   AgeCliente.HORA, "
                SQL = SQL & "   HICDFUNC.ABREV AS NomProf , "
                SQL = SQL & "   AgeCliente.FlaAberto "
                SQL = SQL & "FROM "
                SQL = SQL & "   AgeCliente "
                SQL = SQL & "   LEFT JOIN HICDFUNC "
                SQL = SQL & "     ON HICDFUNC.SALAO  = AgeCliente.SALAO AND "
                SQL = SQL & "        HICDFUNC.CODIGO = AgeCliente.CodProf "
                SQL = SQL & "WHERE "
                SQL = SQL & "   AgeCliente.Salao     = '" & gSalaoCorr & "'  AND "
                SQL = SQL + "   AgeCliente.Data   = '" + Session("gDataSel") + "'  AND "
                SQL = SQL & "   AgeCliente.CodCli = '" & mCodCli & "' AND "
                SQL = SQL & "   AgeCliente.CodElradex IS NULL "
            Else
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   AgeCliente.SeqReg, "
                SQL = SQL & "   AgeCliente.HORA, "
                SQL = SQL & "   HICDFUNC.ABREV AS NomProf , "
                SQL = SQL & "   AgeCliente.FlaAberto "
                SQL = SQL & "FROM "
                SQL = SQL & "   AgeCliente "
                SQL = SQL & "   LEFT JOIN HICDFUNC "
                SQL = SQL & "     ON HICDFUNC.SALAO  = AgeCliente.SALAO AND "
                SQL = SQL & "        HICDFUNC.CODIGO = AgeCliente.CodProf "
                SQL = SQL & "WHERE "
                SQL = SQL & "   AgeCliente.Salao     = '" & gSalaoCorr & "'  AND "
                SQL = SQL & "   AgeCliente.CodElradex = '" & mCodElradex & "'  "
                SQL = SQL & "ORDER BY "
                SQL = SQL & "   AgeCliente.HORA "
            End If

            FlaAbertoNOK = False

            If gSubOpenDynaset(cnCRM, SQL, rsCRM) Then
                While rsCRM.Read

                    mDesTexto = mDesTexto & "<sprMarcado>"
                    mDesTexto = mDesTexto & "<SeqReg>" & Trim(gFunMostra(rsCRM, "SeqReg", 0)) & "</SeqReg>"
                    ' HORA is four digits shown as HH:MM, so '1415' gives '14:15'.
                    mDesTexto = mDesTexto & "<Hora>" & Mid(gFunMostra(rsCRM, "Hora", ""), 1, 2) & ":" & Mid(gFunMostra(rsCRM, "Hora", ""), 3, 2) & "</Hora>"
                    mDesTexto = mDesTexto & "<NOMPROF>" & HtmlEncode(gFunAbrevNome(gFunMostra(rsCRM, "NomProf", ""))) & "</NOMPROF>"
                    ' FlaAberto 2 or more marks the row OK. Anything lower counts as still open
                    ' and blocks payment when gStandAlone is 0.
                    If gFunMostra(rsCRM, "FlaAberto", 0) >= 2 Then
                        mDesTexto = mDesTexto & "<STATUS>OK</STATUS>"
                    Else
                        mDesTexto = mDesTexto & "<STATUS></STATUS>"
                        FlaAbertoNOK = True
                    End If
                    mDesTexto = mDesTexto & "</sprMarcado>"
                End While

                If gStandAlone = 0 Then
                    If vNovo Then
                        pnlPagto_enable = 0
                    Else
                        If FlaAbertoNOK Then
                            pnlPagto_enable = 0
                        Else
                            If SEG_PegaHabSalao(cnCRM, Session("gsUserID"), "CMDREC") Then
                                pnlPagto_enable = 1
                            Else
                                pnlPagto_enable = 0
                            End If
                        End If
                    End If
                Else
                    If SEG_PegaHabSalao(cnCRM, Session("gsUserID"), "CMDREC") Then
                        pnlPagto_enable = 1
                    Else
                        pnlPagto_enable = 0
                    End If
                End If

                rsCRM.Close()
            End If
            cnCRM.Close()

        End If

        mDesTexto = mDesTexto & "</Agenda>"
        mDesTexto = mDesTexto & "<pnlPagto_enable>" & Trim(pnlPagto_enable) & "</pnlPagto_enable>"

        gSubPreencheMarcado = mDesTexto
        Exit Function

    End Function

    ''' <summary>
    ''' Lists client tab entries (HIMVPAGT rows with Tipo 'PEND') as &lt;cta_cliente&gt; items. With
    ''' mFlaFecha 0 it shows the client's unpaid tabs (no CodDocPag) from comandas other than the
    ''' current one. Otherwise it shows the tabs already settled by the current comanda, whoever the
    ''' client is.
    ''' </summary>
    Public Sub CLI_ListaPendura()

        Dim cnCRM As New SqlConnection
        Dim mStrXML As String
        Dim nRows As Integer
        Dim rsCRM As SqlDataReader
        Dim SQL As String
        Dim mCodCli As String
        Dim CodAtend As String
        Dim mFlaFecha As Integer


        mStrXML = ""
        nRows = 1
        mStrXML = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnCRM) Then
            rsCRM = Nothing
            mCodCli = Replace(Request.QueryString("txtCod"), "'", "''")
            CodAtend = Replace(Request.QueryString("CodElradex"), "'", "''")
            ' Val makes a missing or non-numeric mFlaFecha 0, which selects the list of open tabs.
            mFlaFecha = Val(Request.QueryString("mFlaFecha"))

            ' Excluding CodAtend keeps the comanda being edited from offering its own tab for
            ' payment.
            If mFlaFecha = 0 Then
                SQL = ""
                SQL = SQL & "SELECT  "
                SQL = SQL & "   A.CODIGO ,"
                SQL = SQL & "   A.DATA ,"
                SQL = SQL & "   A.VALOR, "
                SQL = SQL & "   C.NomCli "
                SQL = SQL & "FROM  "
                SQL = SQL & "   HIMVPAGT A "
                SQL = SQL & "   LEFT JOIN HIMVCORP B "
                SQL = SQL & "      ON B.SALAO = A.SALAO AND "
                SQL = SQL & "         B.CODIGO = A.CODIGO "
                SQL = SQL & "   LEFT JOIN StCliente C "
                SQL = SQL & "      ON C.CodCli = B.COD_CLI "
                SQL = SQL & "WHERE "
                SQL = SQL & "   A.Tipo     = 'PEND'            AND "
                SQL = SQL & "   A.CodCli   = '" & mCodCli & "' AND "
                SQL = SQL & "   A.CodDocPag IS NULL            AND "
                SQL = SQL & "   A.CODIGO   <> '" & CodAtend & "' "

            Else
                SQL = ""
                SQL = SQL & ""
                SQL = SQL & "SELECT  "
                SQL = SQL & "   A.CODIGO ,"
                SQL = SQL & "   A.DATA ,"
                SQL = SQL & "   A.VALOR, "
                SQL = SQL & "   C.NomCli "
                SQL = SQL & "FROM  "
                SQL = SQL & "   HIMVPAGT A "
                SQL = SQL & "   LEFT JOIN HIMVCORP B "
                SQL = SQL & "      ON B.SALAO = A.SALAO AND "
                SQL = SQL & "         B.CODIGO = A.CODIGO "
                SQL = SQL & "   LEFT JOIN StCliente C "
                SQL = SQL & "      ON C.CodCli = B.COD_CLI "
                SQL = SQL & "WHERE "
                SQL = SQL & "   A.Tipo      = 'PEND'            AND "
                SQL = SQL & "   A.CodDocPag = '" & CodAtend & "' "

            End If

            ' The name comes from the client of the comanda that created the tab, reached through
            ' HIMVCORP, so a tab without a matching comanda or client row has an empty name.
            If gSubOpenDynaset(cnCRM, SQL, rsCRM) Then
                While rsCRM.Read
                    mStrXML = mStrXML & "<cta_cliente>"

                    mStrXML = mStrXML + "<Codigo>" + gFunMostra(rsCRM, "Codigo", "") + "</Codigo>"
                    ' Dates are written as dd/MM/yyyy and values with two decimals.
                    mStrXML = mStrXML & "<Data>" & gFunRetHTML(Format(gFunMostra(rsCRM, "Data", ""), "dd/MM/yyyy")) & "</Data>"
                    mStrXML = mStrXML & "<Valor>" & Format(gFunMostra(rsCRM, "Valor", ""), "0.00") & "</Valor>"
                    mStrXML = mStrXML & "<NomCli>" & gFunRetHTML(gFunAbrevNome(gFunMostra(rsCRM, "NomCli", ""))) & "</NomCli>"
                    mStrXML = mStrXML & "</cta_cliente>"
                End While
                rsCRM.Close()
            End If

            POST_XML(mStrXML)
            cnCRM.Close()

        Else
            'Erro ao abrir BD
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    Sub DPI_ListaCaixinha()
        Dim cnCRM As New SqlConnection
        Dim strXML As String
        Dim rsCRM As SqlDataReader
        Dim SQL As String
        strXML = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnCRM) Then
            rsCRM = Nothing
            SQL = ""
            SQL = SQL & "SELECT "
            SQL = SQL & "  '000' AS COD_EQUIPE, "
            SQL = SQL & "  '000' AS COD_PROF, "
            SQL = SQL & "  'T' AS TIPO, "
            SQL = SQL & "   0 AS FlaOrdem, "
            SQL = SQL & "   'TODOS' AS ABREV "
            SQL = SQL & "UNION "
            SQL = SQL & "SELECT "
            SQL = SQL & "   CODIGO AS COD_EQUIPE , "
            SQL = SQL & "   CODIGO AS COD_PROF, "
            SQL = SQL & "   'P' AS TIPO, "
            SQL = SQL & "   0 AS FlaOrdem, "
            SQL = SQL & "   ABREV "
            SQL = SQL & "FROM "
            SQL = SQL & "   HICDFUNC "
            SQL = SQL & "WHERE "
            SQL = SQL & "   FLAGPROF = 'P' AND COALESCE(ABREV,'') <> '' "
            ' gCxaAjud 2 or more adds assistants ('A') whose CodEquipe is a professional; 3 or
            ' more also adds staff outside any professional's team ('O') under team 999. Sorting
            ' by COD_EQUIPE and then FlaOrdem places each assistant (FlaOrdem 1) right after its
            ' professional. For example, professional 012 is followed by the assistants of team
            ' 012.
            If gCxaAjud >= 2 Then
                SQL = SQL & "UNION "
                SQL = SQL & "SELECT "
                SQL = SQL & "   CodEquipe AS COD_EQUIPE , "
                SQL = SQL & "   CODIGO AS COD_PROF, "
                SQL = SQL & "   'A' AS TIPO,  "
                SQL = SQL & "   1 AS FlaOrdem, "
                SQL = SQL & "   ABREV "
                SQL = SQL & "FROM  "
                SQL = SQL & "   HICDFUNC "
                SQL = SQL & "WHERE "
                SQL = SQL & "   COALESCE(FLAGPROF,'') <> 'P' AND COALESCE(ABREV,'') <> '' AND "
                SQL = SQL & "   EXISTS (SELECT * FROM HICDFUNC Y WHERE Y.CODIGO = HICDFUNC.CodEquipe AND Y.FLAGPROF = 'P') "
                If gCxaAjud >= 3 Then
                    SQL = SQL & "UNION "
                    SQL = SQL & "SELECT "
                    SQL = SQL & "   '999' AS COD_EQUIPE, "
                    SQL = SQL & "   CODIGO AS COD_PROF, "
                    SQL = SQL & "   'O' AS TIPO, "
                    SQL = SQL & "   0 AS FlaOrdem, "
                    SQL = SQL & "   ABREV "
                    SQL = SQL & "FROM HICDFUNC "
                    SQL = SQL & "WHERE "
                    SQL = SQL & "   COALESCE(FLAGPROF,'') <> 'P' AND "
                    SQL = SQL & "   NOT EXISTS (SELECT * FROM HICDFUNC Y WHERE Y.CODIGO = HICDFUNC.CodEquipe AND Y.FLAGPROF = 'P') AND "
                    SQL = SQL & "   COALESCE(ABREV,'') <> '' "
                End If
            End If
            SQL = SQL & "ORDER BY "
            SQL = SQL & "   COD_EQUIPE, "
            SQL = SQL & "   FlaOrdem, "
            SQL = SQL & "   COD_PROF "

            If gSubOpenDynaset(cnCRM, SQL, rsCRM) Then
                While rsCRM.Read
                    strXML = strXML & "<lista_caixinha>"
                    strXML = strXML + "<COD_EQUIPE>" + gFunMostra(rsCRM, "COD_EQUIPE", "") + "</COD_EQUIPE>"
                    strXML = strXML + "<COD_PROF>" + gFunMostra(rsCRM, "COD_PROF", "") + "</COD_PROF>"
                    strXML = strXML + "<TIPO>" + gFunMostra(rsCRM, "TIPO", "") + "</TIPO>"
                    strXML = strXML & "<ABREV>" & gFunAbrevNome(gFunMostra(rsCRM, "ABREV", "")) & "</ABREV>"
                    strXML = strXML & "</lista_caixinha>"
                End While
                rsCRM.Close()
            End If

            POST_XML(strXML)
            cnCRM.Close()
        Else
            'Erro ao abrir BD
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

    ''' <summary>
    ''' Splits the tip amount txtCaixinha among the people who worked on comanda CodElradex or on
    ''' comandas it paid. It posts one &lt;rat_caixinha&gt; per person, keyed VLR_CAIXINHA_ plus
    ''' team and professional code, the same codes DPI_ListaCaixinha produces. With no comanda, or
    ''' with gCxaAjud 3, the whole amount goes to the single 000/000 row.
    ''' </summary>
    Sub DPI_PreencheCaixinha()
        Dim cnCRM As New SqlConnection
        Dim strXML As String
        Dim rsCRM As SqlDataReader
        Dim SQL As String
        Dim vl_caixinha As Decimal
        Dim vl_individual As Decimal
        Dim CodElradex As String
        Dim Ocorrencia As Integer
        Dim Qt_Cons As Integer
        Dim Acumulado As Decimal

        Dim vl_rateio As Decimal

        strXML = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnCRM) Then
            rsCRM = Nothing
            SQL = ""
            CodElradex = Replace(Request.QueryString("CodElradex"), "'", "''")
            vl_caixinha = gFunVal(Request.QueryString("txtCaixinha"))
            Qt_Cons = 1


            If CodElradex = "" Or gCxaAjud = 3 Then
                Qt_Cons = 1
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   '000' AS COD_EQUIPE , "
                SQL = SQL & "   '000' AS COD_PROF "
            ElseIf gCxaAjud = 1 Or gCxaAjud = 2 Then

                ' Qt_Cons becomes the number of staff with a non-empty abbreviation who have an
                ' item on this comanda or on one it paid. gCxaAjud 1 counts only the staff
                ' recorded on the items; 2 also counts assistants whose team professional is
                ' recorded there. A count of zero leaves Qt_Cons at 1, so the division below never
                ' divides by zero.
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   COUNT(*) AS Qtde "
                SQL = SQL & "FROM "
                SQL = SQL & "   HICDFUNC "
                SQL = SQL & "WHERE "
                SQL = SQL & "   HICDFUNC.SALAO = '" & gSalaoCorr & "' AND "
                SQL = SQL & "   COALESCE(ABREV,'') <> '' AND "
                SQL = SQL & "   EXISTS ( "
                SQL = SQL & "      SELECT "
                SQL = SQL & "         * "
                SQL = SQL & "      FROM "
                SQL = SQL & "         HIMVCORP A "
                SQL = SQL & "         LEFT JOIN HIMVITEM B "
                SQL = SQL & "            ON B.SALAO = A.SALAO AND B.CODIGO = A.CODIGO "
                SQL = SQL & "      WHERE "
                SQL = SQL & "         A.SALAO   = '" & gSalaoCorr & "' AND "
                SQL = SQL & "         (A.CODIGO  = '" & CodElradex & "' OR A.COD_PAG = '" & CodElradex & "') AND "
                If gCxaAjud = 1 Then
                    SQL = SQL & "         B.CODFUNC = HICDFUNC.CODIGO "
                Else
                    SQL = SQL & "         (B.CODFUNC = HICDFUNC.CodEquipe OR B.CODFUNC = HICDFUNC.CODIGO) "
                End If
                SQL = SQL & "      ) "
                If gSubOpenDynaset(cnCRM, SQL, rsCRM) Then
                    If rsCRM.Read Then
                        If gFunMostra(rsCRM, "Qtde", 0) > 0 Then
                            Qt_Cons = gFunMostra(rsCRM, "Qtde", 0)
                        End If
                    End If
                    rsCRM.Close()
                End If

                ' Selects the same set as the count above, so the number of rows matches Qt_Cons.
                ' Professionals use their own code as team code and the others use their
                ' CodEquipe, matching the COD_EQUIPE built in DPI_ListaCaixinha.
                SQL = ""
                SQL = SQL & "SELECT "
                SQL = SQL & "   CASE "
                SQL = SQL & "      WHEN COALESCE(FLAGPROF,'') = 'P'THEN CODIGO "
                SQL = SQL & "      ELSE CodEquipe "
                SQL = SQL & "   END  AS COD_EQUIPE , "
                SQL = SQL & "   CODIGO AS COD_PROF "
                SQL = SQL & "FROM "
                SQL = SQL & "   HICDFUNC "
                SQL = SQL & "WHERE "
                SQL = SQL & "   HICDFUNC.SALAO = '" & gSalaoCorr & "' AND "
                SQL = SQL & "   COALESCE(ABREV,'') <> '' AND "
                SQL = SQL & "   EXISTS ( "
                SQL = SQL & "      SELECT "
                SQL = SQL & "         * "
                SQL = SQL & "      FROM "
                SQL = SQL & "         HIMVCORP A "
                SQL = SQL & "         LEFT JOIN HIMVITEM B "
                SQL = SQL & "            ON B.SALAO = A.SALAO AND B.CODIGO = A.CODIGO "
                SQL = SQL & "      WHERE "
                SQL = SQL & "         A.SALAO   = '" & gSalaoCorr & "' AND "
                SQL = SQL & "         (A.CODIGO  = '" & CodElradex & "' OR A.COD_PAG = '" & CodElradex & "') AND "
                If gCxaAjud = 1 Then
                    SQL = SQL & "         B.CODFUNC = HICDFUNC.CODIGO "
                Else
                    SQL = SQL & "         (B.CODFUNC = HICDFUNC.CodEquipe OR B.CODFUNC = HICDFUNC.CODIGO) "
                End If
                SQL = SQL & "      ) "

            End If


            ' Math.Round rounds to even by default, so a midpoint such as 0.125 becomes 0.12.
            vl_individual = System.Math.Round(vl_caixinha / Qt_Cons, 2)

            Acumulado = 0
            vl_rateio = 0
            ' Rows are counted from 1, so the row numbered Qt_Cons is treated as the last share.
            Ocorrencia = 1


            If gSubOpenDynaset(cnCRM, SQL, rsCRM) Then
                While rsCRM.Read
                    ' Every row except the last gets the rounded share, and the last gets what is
                    ' left, so the shares add up to the tip. For example, 10.00 split among 3
                    ' gives 3.33, 3.33 and 10.00 - 6.66 = 3.34.
                    If Ocorrencia = Qt_Cons Then
                        vl_rateio = vl_caixinha - Acumulado
                    Else
                        vl_rateio = vl_individual
                        Acumulado += vl_rateio
                    End If
                    strXML = strXML & "<rat_caixinha>"
                    ' The key joins team and professional codes, so professional 012 on team 012
                    ' gives VLR_CAIXINHA_012012, and the single-row case gives
                    ' VLR_CAIXINHA_000000.
                    strXML = strXML + "<CODIGO>" + "VLR_CAIXINHA_" + gFunMostra(rsCRM, "COD_EQUIPE", "") + gFunMostra(rsCRM, "COD_PROF", "") + "</CODIGO>"
                    strXML = strXML & "<VALOR>" & Format((vl_rateio), "0.00") & "</VALOR>"
                    strXML = strXML & "</rat_caixinha>"
                    Ocorrencia += 1

                End While
                rsCRM.Close()
            End If

            POST_XML(strXML)
            cnCRM.Close()
        Else
            'Erro ao abrir BD
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
