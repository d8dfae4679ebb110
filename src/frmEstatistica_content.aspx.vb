' Builds one of three statistics grids (client type pairs, service families or full hours) inside
' the sprDetalhe table, either day by day for one month or month by month for one year. Page_Load
' picks the builder from the tipo query value, and each builder reads MesAno and cboProfiss from
' the query string and credentials from session, then opens a connection through modDB. It writes
' a header row, runs one grouped SQL query sorted by salon, professional, category and period, and
' walks the reader in a three-level control break. Detail cells are first created empty, with IDs
' built from a running row counter and the period, and are then filled through FindControl as
' matching rows arrive. A 32-slot array adds up per-period totals for each salon and professional
' block. All three builders share the header_print, sprDetalhe, PnlContent2, pnlErro and lblErro
' controls and read gSalaoCorr and gsErro.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class frmEstatistica_content
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs the session check first, and only a postback builds a report. Codes 1, 2 and 3 give the
    ''' client, service and hour grids per day of a month, and 101, 102 and 103 give the same grids
    ''' per month of a year, passed as vFlaMes True.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '-------------------------------------------------------------
        '   Verifica Permissao de Acesso
        If Session("gsUserID") = "" Then
            ' Session values come back as Object, and in Visual Basic a Nothing compared with an
            ' empty string counts as equal, so a missing user ID also lands here. The message and
            ' the alternate URL stay in session, and the OnLoad script moves the parent document
            ' rather than this content page.
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            ' Leaving here keeps the timer setting and any report code from running for a session
            ' without a user ID.
            Exit Sub
        End If
        '-------------------------------------------------------------

        If IsPostBack Then
            ' CInt of a missing tipo gives 0, which matches no case, so only the header-free page
            ' is returned. A non-numeric tipo makes CInt throw.
            Select Case CInt(Request.QueryString("tipo"))
                Case 1
                    Call gSumImpListaEstCli(False)

                Case 2
                    Call gSumImpListaEstSrv(False)

                Case 3
                    Call gSumImpListaEstHor(False)

                Case 101
                    Call gSumImpListaEstCli(True)

                Case 102
                    Call gSumImpListaEstSrv(True)

                Case 103
                    Call gSumImpListaEstHor(True)
            End Select
        End If
        ' The timer is on only for the first request and off on every postback, and a postback is
        ' the only time a report is built.
        Timer1.Enabled = Not IsPostBack
    End Sub

    ''' <summary>
    ''' Builds the grid whose detail rows are the combinations of a client's two type descriptions,
    ''' in blocks per salon and professional. With vFlaMes True, MesAno must hold a bare year and
    ''' the columns are the 12 months. Otherwise MesAno must be MM/yyyy and the columns are the days
    ''' of that month.
    ''' </summary>
    Public Sub gSumImpListaEstCli(ByVal vFlaMes As Boolean)

        Dim lSQL As String
        Dim lConnectA As SqlClient.SqlConnection
        Dim lSqlA As SqlClient.SqlDataReader = Nothing
        Dim lTitulo As String
        Dim lMesAno As String
        Dim lDtaRefA As Date
        Dim lDtaRefB As Date
        Dim lQtdCols As Integer
        Dim lColuna As TableCell
        Dim lCont As Integer
        Dim lDtaCorr As Date
        Dim lTotGerCols() As Integer
        Dim lSalaoCorr As String
        Dim lProficCorr As String
        Dim lDesTProf As String
        Dim lTotGerProf As Decimal

        '---------------------------------------------------------------------
        '   Monta Titulo do Relatorio
        lTitulo = ""
        ' MesAno has two shapes: a year in monthly mode and MM/yyyy in daily mode. A value that
        ' does not fit the mode in use makes DateSerial fail.
        lMesAno = Request.QueryString("MesAno")
        lQtdCols = 0

        Dim lProficCod As String
        lProficCod = Request.QueryString("cboProfiss")

        Dim lRowHead As TableRow
        lRowHead = New TableRow
        lColuna = New TableCell
        If vFlaMes = True Then
            ' Monthly mode spans the whole year: lDtaRefB is the first of January of the next
            ' year. lQtdCols 13 means 12 month columns plus one, the same offset the daily branch
            ' uses.
            lDtaRefA = DateSerial(lMesAno, 1, 1)
            lDtaRefB = DateAdd(DateInterval.Year, 1, lDtaRefA)
            lQtdCols = 13

        Else
            ' Characters 1-2 are the month and 4-7 the year, so the slash at position 3 is
            ' skipped. For a 30-day month DateDiff gives 30 and lQtdCols 31. That yields 30 day
            ' columns in the totals row and a title span of 32 (Descrição, 30 days, Total).
            lDtaRefA = DateSerial(Mid(lMesAno, 4, 4), Mid(lMesAno, 1, 2), 1)
            lDtaRefB = DateAdd(DateInterval.Month, 1, lDtaRefA)
            lQtdCols = DateDiff(DateInterval.Day, lDtaRefA, lDtaRefB) + 1
        End If

        If vFlaMes = True Then
            lTitulo = "Estatistica de Clientes (Mensal) - Ref: " & Format(lDtaRefA, "yyyy")
        Else
            lTitulo = "Estatistica de Clientes (Diario) - Ref: " & Format(lDtaRefA, "MM/yyyy")
        End If

        '   Imprime Logo e Titulo
        header_print.InnerText = lTitulo

        '---------------------------------------------------------------------
        '   Abre Banco de Dados
        lConnectA = New SqlClient.SqlConnection

        '   Verifica Abertura do Database deu Certo
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), lConnectA) Then
            ' Reached only when gSubAbreDatabase returned True for the session credentials and the
            ' new connection. The index range 0 to 31 lets a month number (1-12) or a day of the
            ' month (1-31) index the array directly, and slot 0 stays unused.
            ReDim lTotGerCols(31)

            '---------------------------------------------------------------------
            '   Carrega Variaveis de Pesquisa
            lSQL = ""

            lSalaoCorr = ""
            lProficCorr = ""
            lDesTProf = ""
            lTotGerProf = 0
            '---------------------------------------------------------------------
            '   Monta Cabecalho
            lRowHead = New TableRow
            ' As a TableHeader row it renders in the table's head section, apart from the data
            ' rows added below.
            lRowHead.TableSection = TableRowSection.TableHeader

            '   Produto
            lColuna = New TableCell
            lColuna.Attributes.Add("class", "tblDetCab tbCenter")
            ' Widths are fixed by column kind: 168 px for the label, 48 px for a month or the
            ' total, and 36 px for a day.
            lColuna.Style.Add("min-width", Trim(CStr(168)) + "px")
            lColuna.Text = "Descrição"
            lRowHead.Cells.Add(lColuna)

            '   Monta Coluna Ref Mes a Mes ou Dia a Dia
            lDtaCorr = lDtaRefA
            ' The header loop uses the same bounds and step as the detail-cell loops further down,
            ' so each header column lines up with one CD_ cell in every data row.
            If vFlaMes Then
                Do While lDtaCorr < lDtaRefB
                    lColuna = New TableCell
                    lColuna.Attributes.Add("class", "tblDetCab tbCenter")
                    lColuna.Style.Add("min-width", Trim(CStr(48)) + "px")
                    ' MMM gives the abbreviated month name in the current culture.
                    lColuna.Text = Format(lDtaCorr, "MMM")
                    lRowHead.Cells.Add(lColuna)

                    lDtaCorr = DateAdd(DateInterval.Month, 1, lDtaCorr)
                Loop
            Else
                Do While lDtaCorr < lDtaRefB
                    lColuna = New TableCell
                    lColuna.Attributes.Add("class", "tblDetCab tbCenter")
                    lColuna.Style.Add("min-width", Trim(CStr(36)) + "px")
                    ' The day number and the abbreviated weekday are stacked with a br tag. Cell
                    ' text is written out as markup, so the tag takes effect.
                    lColuna.Text = Format(lDtaCorr, "dd") & "<br>" & Format(lDtaCorr, "ddd")
                    lRowHead.Cells.Add(lColuna)

                    lDtaCorr = DateAdd(DateInterval.Day, 1, lDtaCorr)

                Loop
            End If

            '   Adiciona Linha
            lColuna = New TableCell
            lColuna.Attributes.Add("class", "tblDetCab tbCenter")
            lColuna.Style.Add("min-width", Trim(CStr(48)) + "px")
            lColuna.Text = "Total"
            lRowHead.Cells.Add(lColuna)

            ' The header row goes in before any data row, so it stays the first row even when the
            ' query returns nothing.
            sprDetalhe.Rows.Add(lRowHead)

            '   Consiste Pesquisa
            lSQL += "SELECT "
            ' The first branch counts per salon, professional, client type pair and period. The
            ' GROUP BY repeats the DtaRef expression, so each period gives one row per type pair.
            lSQL += "   HIMVITEM.SALAO AS CodSalao, "
            lSQL += "   MAX(HISALAO.SALAO) AS SALAO, "
            lSQL += "   HIMVITEM.CODFUNC AS CodProf, "
            lSQL += "   MAX(HICDFUNC.NOME) AS PROFISS, "
            lSQL += "   TabTipo1.Descricao AS DesTipo1, "
            lSQL += "   TabTipo2.Descricao AS DesTipo2, "
            If vFlaMes = True Then
                ' CONVERT with style 112 gives yyyymmdd, and char(6) keeps yyyymm, which is why
                ' the month is later taken from characters 5-6 of DtaRef.
                lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
            Else
                lSQL += "   HIMVITEM.DATA AS DtaRef, "
            End If
            lSQL += "   COUNT(DISTINCT HIMVITEM.CODIGO ) as CONTA "
            lSQL += "FROM "
            lSQL += "   HIMVITEM "
            ' The LEFT JOINs keep items that have no matching header, client or type record. Those
            ' rows group under null type descriptions.
            lSQL += "   LEFT JOIN HIMVCORP "
            lSQL += "      ON HIMVCORP.SALAO = HIMVITEM.SALAO AND "
            lSQL += "         HIMVCORP.CODIGO = HIMVITEM.CODIGO "
            lSQL += "   LEFT JOIN StCliente "
            lSQL += "      ON StCliente.CodCli = HIMVCORP.Cod_Cli "
            lSQL += "   LEFT JOIN TabExtend TabTipo1 "
            lSQL += "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
            lSQL += "   LEFT JOIN TabExtend TabTipo2 "
            lSQL += "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "
            lSQL += "   LEFT JOIN HISALAO "
            lSQL += "      ON HISALAO.CODIGO = HIMVITEM.SALAO"
            lSQL += "   LEFT JOIN HICDFUNC "
            lSQL += "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            lSQL += "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            lSQL += "WHERE "
            ' The range is half-open: from the first day of the period up to, but not including,
            ' the first day of the next. The last day is therefore fully included whatever its
            ' time part, and yyyyMMdd literals are read by SQL Server regardless of language
            ' settings.
            lSQL += "   HIMVITEM.DATA >= '" & Format(lDtaRefA, "yyyyMMdd") & "' AND "
            lSQL += "   HIMVITEM.DATA <  '" & Format(lDtaRefB, "yyyyMMdd") & "' AND "
            ' gSalaoCorr restricts both branches to one salon and is put into the text as it
            ' stands.
            lSQL += "   HIMVITEM.SALAO = '" & gSalaoCorr & "' "
            If Not lProficCod = "000" Then
                ' Single quotes in the code are doubled so the value stays inside the SQL literal.
                lSQL += "   AND HIMVITEM.CODFUNC = '" & Replace(lProficCod, "'", "''") & "' "
            End If
            lSQL += "GROUP BY "
            lSQL += "   HIMVITEM.SALAO, "
            lSQL += "   HIMVITEM.CODFUNC, "
            lSQL += "   TabTipo1.Descricao , "
            lSQL += "   TabTipo2.Descricao , "
            If vFlaMes = True Then
                lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) "
            Else
                lSQL += "   HIMVITEM.DATA "
            End If
            If lProficCod = "000" Then
                lSQL += "UNION "
                lSQL += ""
                lSQL += "SELECT "
                lSQL += "   HIMVCORP.SALAO AS CodSalao, "
                lSQL += "   MAX(HISALAO.SALAO) AS SALAO, "
                lSQL += "   '000' AS CodProf, "
                lSQL += "   'TODOS' AS PROFISS, "
                lSQL += "   TabTipo1.Descricao AS DesTipo1, "
                lSQL += "   TabTipo2.Descricao AS DesTipo2, "
                If vFlaMes = True Then
                    lSQL += "   CONVERT(char(6), HIMVCORP.DATA, 112) AS DtaRef, "
                Else
                    lSQL += "   HIMVCORP.DATA AS DtaRef, "
                End If
                lSQL += "   count(*) as CONTA "
                lSQL += "FROM "
                lSQL += "   HIMVCORP "
                lSQL += "   LEFT JOIN StCliente "
                lSQL += "      ON StCliente.CodCli = HIMVCORP.Cod_Cli "
                lSQL += "   LEFT JOIN TabExtend TabTipo1 "
                lSQL += "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
                lSQL += "   LEFT JOIN TabExtend TabTipo2 "
                lSQL += "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "
                lSQL += "   LEFT JOIN HISALAO "
                lSQL += "      ON HISALAO.CODIGO = HIMVCORP.SALAO "
                lSQL += "WHERE "
                lSQL += "   HIMVCORP.DATA >= '" & Format(lDtaRefA, "yyyyMMdd") & "' AND "
                lSQL += "   HIMVCORP.DATA <  '" & Format(lDtaRefB, "yyyyMMdd") & "' AND "
                lSQL += "   HIMVCORP.SALAO = '" & gSalaoCorr & "' "
                lSQL += "GROUP BY "
                lSQL += "   HIMVCORP.SALAO, "
                lSQL += "   TabTipo1.Descricao , "
                lSQL += "   TabTipo2.Descricao , "
                If vFlaMes = True Then
                    lSQL += "   CONVERT(char(6), HIMVCORP.DATA, 112) "
                Else
                    lSQL += "   HIMVCORP.DATA "
                End If
            End If
            ' The control-break loops rely on this order. Rows of one salon and professional come
            ' together, within them rows of one type pair come together, and inside that the
            ' periods ascend. In a UNION, SALAO here is the output column, the salon name from
            ' MAX(HISALAO.SALAO).
            lSQL += "ORDER BY "
            lSQL += "   SALAO, "
            lSQL += "   CodProf, "
            lSQL += "   DesTipo1,"
            lSQL += "   DesTipo2,"
            lSQL += "   DtaRef "

            '   Consiste Pesquisa
            If modDB.gSubOpenDynaset(lConnectA, lSQL, lSqlA) Then
                ' lSqlA is filled with a reader by gSubOpenDynaset. When that call returns False,
                ' no data rows are added, but the panel is still shown with just the header row.
                Dim lTemQuebra As Boolean
                Dim lDefinicao As String
                Dim lCol As Integer


                lCont = 0
                ' lTemQuebra means the reader has no current row. Every Read sets it, so all three
                ' loops stop once the rows run out, and an empty result leaves only the header
                ' row.
                lTemQuebra = True

                If lSqlA.Read() Then
                    lTemQuebra = False
                Else
                    lTemQuebra = True
                End If

                '   Loop Impressao
                While Not lTemQuebra
                    ' Period totals restart for each salon and professional block, so each Total
                    ' row adds only that block's counts.
                    ReDim lTotGerCols(31)

                    ' lCont goes up for every title, detail and total row, which keeps the
                    ' four-digit prefix of the CD_ IDs unique across the whole table. Past 9999
                    ' the format just grows wider, so IDs stay distinct.
                    lCont = lCont + 1

                    lRowHead = New TableRow
                    lRowHead.CssClass = "trMesTotal"

                    '   Produto
                    lColuna = New TableCell
                    lColuna.CssClass = "lblTitulo"

                    If vFlaMes = True Then
                        lColuna.Text = "Estatística: Tipo de Clientes (" & Trim(lSqlA.Item("SALAO")) & "-" & Trim(gFunMostra(lSqlA, "PROFISS", "")) & ")    " & Format(lDtaRefA, "yyyy")
                    Else
                        lColuna.Text = "Estatística: Tipo de Clientes (" & Trim(lSqlA.Item("SALAO")) & "-" & Trim(gFunMostra(lSqlA, "PROFISS", "")) & ")    " & Format(lDtaRefA, "MM/yyyy")
                    End If
                    ' Spanning lQtdCols + 1 covers the label, every period column and Total, for
                    ' example 14 in monthly mode.
                    lColuna.ColumnSpan = lQtdCols + 1
                    lRowHead.Cells.Add(lColuna)

                    sprDetalhe.Rows.Add(lRowHead)

                    If Not lTemQuebra Then
                        lTotGerProf = 0

                        '   Tipo 1
                        lSalaoCorr = lSqlA.Item("CodSalao")
                        ' The salon and professional codes of the block's first row become the
                        ' break key for everything up to the block's Total row.
                        lProficCorr = lSqlA.Item("CodProf")
                        Do While Not lTemQuebra
                            ' A new row that the inner loop has read is checked here. A change of
                            ' salon or professional ends the block, and control returns to the
                            ' outer While for the next title.
                            If lSalaoCorr <> lSqlA.Item("CodSalao") Or lProficCorr <> lSqlA.Item("CodProf") Then
                                Exit Do
                            End If

                            '-------------------------------------------------------------------------
                            '   Novo Mes
                            lCont = lCont + 1

                            ' Each distinct type pair gets one row. Its period cells are created
                            ' empty and are filled only when a matching row arrives, so periods
                            ' without data stay blank instead of showing 0.
                            lRowHead = New TableRow
                            lRowHead.CssClass = "trMesRow"

                            '   Produto
                            lColuna = New TableCell
                            lColuna.CssClass = "lblTotal01L"
                            ' Both descriptions are joined with a dash for display. A null
                            ' description appears as whatever gFunMostra returns for it.
                            lColuna.Text = gFunMostra(lSqlA, "DesTipo1", "") + " - " + gFunMostra(lSqlA, "DesTipo2", "")
                            lRowHead.Cells.Add(lColuna)

                            '   Gera Coluna Ref Mes a Mes ou Dia a Dia
                            lDtaCorr = lDtaRefA
                            If vFlaMes Then
                                Do While lDtaCorr < lDtaRefB
                                    lColuna = New TableCell
                                    lColuna.CssClass = "SayTotal01S"
                                    ' Monthly IDs end in the two-digit month, for example
                                    ' CD_0007_03 for the third month of row 7. That is the same
                                    ' text Mid(DtaRef, 5, 2) produces later.
                                    lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & Format(lDtaCorr, "MM")
                                    lRowHead.Cells.Add(lColuna)

                                    lDtaCorr = DateAdd(DateInterval.Month, 1, lDtaCorr)
                                Loop

                            Else
                                Do While lDtaCorr < lDtaRefB
                                    lColuna = New TableCell
                                    lColuna.CssClass = "SayTotal01S"
                                    ' Daily IDs end in the two-digit day, which Format(DtaRef,
                                    ' "dd") reproduces when the count is placed.
                                    lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & Format(lDtaCorr, "dd")
                                    lRowHead.Cells.Add(lColuna)

                                    lDtaCorr = DateAdd(DateInterval.Day, 1, lDtaCorr)

                                Loop
                            End If

                            '   Adiciona Linha
                            lColuna = New TableCell
                            lColuna.CssClass = "SayTotalGer01S"
                            lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & "TOT"
                            lRowHead.Cells.Add(lColuna)

                            ' The row has to be in sprDetalhe before the inner loop runs, because
                            ' FindControl reaches the cells through the page's control tree.
                            sprDetalhe.Rows.Add(lRowHead)

                            '   Inicializa Variaveis de Totalizadores
                            '   Gera Matriz para Totais
                            lDefinicao = gFunMostra(lSqlA, "DesTipo1", "") + gFunMostra(lSqlA, "DesTipo2", "")
                            ' lDefinicao, both descriptions joined with no separator, is the row's
                            ' break key, and lTotGerProf now collects this row's own total.
                            lTotGerProf = 0
                            Do While Not lTemQuebra
                                '   Total
                                If lDefinicao <> gFunMostra(lSqlA, "DesTipo1", "") + gFunMostra(lSqlA, "DesTipo2", "") _
                                        Or lSalaoCorr <> lSqlA.Item("CodSalao") Or lProficCorr <> lSqlA.Item("CodProf") Then
                                    ' A change of type pair, salon or professional closes this
                                    ' row. The row just read stays current for the enclosing
                                    ' loops.
                                    Exit Do
                                End If
                                If vFlaMes = True Then
                                    ' Take a DtaRef ending in 03. Mid returns 03, cell CD_<row>_03
                                    ' receives the count, and Val turns 03 into index 3, adding
                                    ' the count to the third month's column total.
                                    lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))
                                    lTotGerCols(Val(Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))) = lTotGerCols(Val(Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))) + gFunMostra(lSqlA, "CONTA", 0)
                                Else
                                    ' In daily mode DtaRef is a date: Format with dd selects the
                                    ' cell and Day gives the totals index. A count on day 15 goes
                                    ' to CD_<row>_15 and to lTotGerCols(15).
                                    lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & Format(gFunMostra(lSqlA, "DtaRef", ""), "dd"))
                                    lTotGerCols(Day(gFunMostra(lSqlA, "DtaRef", ""))) = lTotGerCols(Day(gFunMostra(lSqlA, "DtaRef", ""))) + gFunMostra(lSqlA, "CONTA", 0)
                                End If
                                lTotGerProf += gFunMostra(lSqlA, "CONTA", 0)

                                ' FindControl returns Nothing when no cell has that ID. The count
                                ' still reaches both totals but is not displayed.
                                If Not lColuna Is Nothing Then
                                    lColuna.Text = Trim(Format(gFunMostra(lSqlA, "CONTA", 0), "0"))
                                End If

                                '   Le Proximo
                                If lSqlA.Read() Then
                                    ' This Read is the only place the reader moves forward after
                                    ' the first row, and every break test in the three loops
                                    ' compares against the row it makes current.
                                    lTemQuebra = False
                                Else
                                    lTemQuebra = True
                                End If
                            Loop

                            '   Escreve Total Geral
                            lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & "TOT")
                            ' Filled once the row's periods are read: counts of 4, 2 and 5 give
                            ' 11.
                            If Not lColuna Is Nothing Then
                                lColuna.Text = Format(lTotGerProf, "0")
                            End If

                        Loop

                        ' lTotGerProf is reused here as the block's grand total, built from the
                        ' column totals below.
                        lTotGerProf = 0

                        ' The Total row takes a counter value too, so no later row repeats its
                        ' prefix.
                        lCont = lCont + 1

                        lRowHead = New TableRow
                        lRowHead.CssClass = "tdTotProf"

                        '   Produto
                        lColuna = New TableCell
                        If vFlaMes = True Then
                            lColuna.Text = "Total Mes"
                        Else
                            lColuna.Text = "Total Dia"
                        End If
                        lColuna.HorizontalAlign = HorizontalAlign.Left
                        lRowHead.Cells.Add(lColuna)

                        '   Gera Coluna Ref Mes a Mes ou Dia a Dia
                        For lCol = 1 To (lQtdCols - 1)
                            '   Adiciona Linha
                            lColuna = New TableCell
                            ' Column totals run from index 1 to lQtdCols - 1: 1-12 in monthly
                            ' mode, or 1 up to the month's day count in daily mode. Each is that
                            ' period's sum over every type row of the block, so two rows with 4
                            ' and 2 in period 3 give lTotGerCols(3) = 6.
                            lColuna.HorizontalAlign = HorizontalAlign.Right
                            lColuna.Text = Format(lTotGerCols(lCol), "0")
                            lRowHead.Cells.Add(lColuna)

                            lTotGerProf = lTotGerProf + lTotGerCols(lCol)
                        Next

                        '   Adiciona Linha
                        lColuna = New TableCell
                        lColuna.HorizontalAlign = HorizontalAlign.Right
                        ' This grand total equals the sum of the block's row totals, since both
                        ' add the same CONTA values.
                        lColuna.Text = Format(lTotGerProf, "0")
                        lRowHead.Cells.Add(lColuna)

                        sprDetalhe.Rows.Add(lRowHead)
                    End If

                End While

                ' The reader is closed before the connection it was opened on. The connection is
                ' closed whether or not the query opened.
                lSqlA.Close()

            End If

            '-------------------------------------------------------------------------

            lConnectA.Close()

            '   Visualiza Panel
            PnlContent2.Visible = True
        Else
            '   Apresenta Msg Erro Conexao com o Banco de Dados
            pnlErro.Visible = True
            ' The error panel, showing gsErro, replaces the report when the database could not be
            ' opened.
            lblErro.Text = gsErro
        End If

    End Sub
    ''' <summary>
    ''' Builds the same period grid, but each detail row is a service family from HICADSRV and each
    ''' count is the number of HIMVITEM rows, not distinct codes. Parameters, column layout, CD_ IDs
    ''' and the break and total logic match the client report line for line, so a change to any of
    ''' them needs the same change in all three builders.
    ''' </summary>
    Public Sub gSumImpListaEstSrv(ByVal vFlaMes As Boolean)

        Dim lSQL As String
        Dim lConnectA As SqlClient.SqlConnection
        Dim lSqlA As SqlClient.SqlDataReader = Nothing
        Dim lTitulo As String
        Dim lMesAno As String
        Dim lDtaRefA As Date
        Dim lDtaRefB As Date
        Dim lQtdCols As Integer
        Dim lColuna As TableCell
        Dim lCont As Integer
        Dim lDtaCorr As Date
        Dim lTotGerCols() As Integer
        Dim lSalaoCorr As String
        Dim lProficCorr As String
        Dim lDesTProf As String
        Dim lTotGerProf As Decimal

        '---------------------------------------------------------------------
        '   Monta Titulo do Relatorio
        lTitulo = ""
        ' As in the client report, MesAno is a bare year in monthly mode and MM/yyyy in daily
        ' mode.
        lMesAno = Request.QueryString("MesAno")
        lQtdCols = 0

        Dim lProficCod As String
        lProficCod = Request.QueryString("cboProfiss")

        Dim lRowHead As TableRow
        lRowHead = New TableRow
        lColuna = New TableCell
        If vFlaMes = True Then
            ' A full year gives 12 month columns, and lQtdCols 13 is that count plus one.
            lDtaRefA = DateSerial(lMesAno, 1, 1)
            lDtaRefB = DateAdd(DateInterval.Year, 1, lDtaRefA)
            lQtdCols = 13

        Else
            lDtaRefA = DateSerial(Mid(lMesAno, 4, 4), Mid(lMesAno, 1, 2), 1)
            lDtaRefB = DateAdd(DateInterval.Month, 1, lDtaRefA)
            ' A 31-day month gives DateDiff 31 and lQtdCols 32, so the totals row later shows 31
            ' day columns.
            lQtdCols = DateDiff(DateInterval.Day, lDtaRefA, lDtaRefB) + 1
        End If

        If vFlaMes = True Then
            lTitulo = "Estatistica de Servicos (Mensal) - Ref: " & Format(lDtaRefA, "yyyy")
        Else
            lTitulo = "Estatistica de Servicos (Diario) - Ref: " & Format(lDtaRefA, "MM/yyyy")
        End If

        '   Imprime Logo e Titulo
        header_print.InnerText = lTitulo

        '---------------------------------------------------------------------
        '   Abre Banco de Dados
        lConnectA = New SqlClient.SqlConnection

        '   Verifica Abertura do Database deu Certo
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), lConnectA) Then
            ' Slots 1 to 31 serve months and days alike, and slot 0 is never read.
            ReDim lTotGerCols(31)

            '---------------------------------------------------------------------
            '   Carrega Variaveis de Pesquisa
            lSQL = ""

            lSalaoCorr = ""
            lProficCorr = ""
            lDesTProf = ""
            lTotGerProf = 0
            '---------------------------------------------------------------------
            '   Monta Cabecalho
            lRowHead = New TableRow
            ' The header row renders in the table head section.
            lRowHead.TableSection = TableRowSection.TableHeader

            '   Produto
            lColuna = New TableCell
            lColuna.Attributes.Add("class", "tblDetCab tbCenter")
            lColuna.Style.Add("min-width", Trim(CStr(168)) + "px")
            lColuna.Text = "Descrição"
            lRowHead.Cells.Add(lColuna)

            '   Monta Coluna Ref Mes a Mes ou Dia a Dia
            lDtaCorr = lDtaRefA
            ' These columns must stay in step with the detail-cell loops so each header sits over
            ' its CD_ cell.
            If vFlaMes Then
                Do While lDtaCorr < lDtaRefB
                    lColuna = New TableCell
                    lColuna.Attributes.Add("class", "tblDetCab tbCenter")
                    lColuna.Style.Add("min-width", Trim(CStr(48)) + "px")
                    lColuna.Text = Format(lDtaCorr, "MMM")
                    lRowHead.Cells.Add(lColuna)

                    lDtaCorr = DateAdd(DateInterval.Month, 1, lDtaCorr)
                Loop
            Else
                Do While lDtaCorr < lDtaRefB
                    lColuna = New TableCell
                    lColuna.Attributes.Add("class", "tblDetCab tbCenter")
                    lColuna.Style.Add("min-width", Trim(CStr(36)) + "px")
                    ' Day number over abbreviated weekday, with the br tag taken as markup.
                    lColuna.Text = Format(lDtaCorr, "dd") & "<br>" & Format(lDtaCorr, "ddd")
                    lRowHead.Cells.Add(lColuna)

                    lDtaCorr = DateAdd(DateInterval.Day, 1, lDtaCorr)

                Loop
            End If

            '   Adiciona Linha
            lColuna = New TableCell
            lColuna.Attributes.Add("class", "tblDetCab tbCenter")
            lColuna.Style.Add("min-width", Trim(CStr(48)) + "px")
            lColuna.Text = "Total"
            lRowHead.Cells.Add(lColuna)

            sprDetalhe.Rows.Add(lRowHead)

            '   Consiste Pesquisa
            lSQL += "SELECT "
            ' Rows are grouped by salon, professional, service family and period. COUNT(*) counts
            ' every item row, so two items of one family on one day count as 2.
            lSQL += "   HIMVITEM.SALAO AS CodSalao, "
            lSQL += "   MAX(HISALAO.SALAO) AS SALAO, "
            lSQL += "   HIMVITEM.CODFUNC AS CodProf, "
            lSQL += "   MAX(HICDFUNC.NOME) AS PROFISS, "
            ' familia has no alias, so the ORDER BY and the family row key refer to it by this
            ' column name.
            lSQL += "   HICADSRV.familia, "
            If vFlaMes = True Then
                lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
            Else
                lSQL += "   HIMVITEM.DATA AS DtaRef, "
            End If
            lSQL += "   COUNT(*) as CONTA "
            lSQL += "FROM "
            lSQL += "   HIMVITEM "
            ' The LEFT JOIN keeps items whose SERV has no HICADSRV entry, and those items fall
            ' into a null family.
            lSQL += "   LEFT JOIN HICADSRV "
            lSQL += "     ON HICADSRV.CODIGO = HIMVITEM.SERV  "
            lSQL += "   LEFT JOIN HISALAO "
            lSQL += "      ON HISALAO.CODIGO = HIMVITEM.SALAO"
            lSQL += "   LEFT JOIN HICDFUNC "
            lSQL += "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            lSQL += "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            lSQL += "WHERE "
            ' Half-open range from the first day of the period up to, but not including, the next
            ' one.
            lSQL += "   HIMVITEM.DATA >= '" & Format(lDtaRefA, "yyyyMMdd") & "' AND "
            lSQL += "   HIMVITEM.DATA <  '" & Format(lDtaRefB, "yyyyMMdd") & "' AND "
            lSQL += "   HIMVITEM.SALAO = '" & gSalaoCorr & "' "
            If Not lProficCod = "000" Then
                ' Quotes in the professional code are doubled so the value stays inside the
                ' literal.
                lSQL += "   AND HIMVITEM.CODFUNC = '" & Replace(lProficCod, "'", "''") & "' "
            End If
            lSQL += "GROUP BY "
            lSQL += "   HIMVITEM.SALAO, "
            lSQL += "   HIMVITEM.CODFUNC, "
            lSQL += "   HICADSRV.familia, "
            If vFlaMes = True Then
                lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) "
            Else
                lSQL += "   HIMVITEM.DATA "
            End If
            If lProficCod = "000" Then
                lSQL += "UNION "
                lSQL += ""
                lSQL += "SELECT "
                lSQL += "   HIMVITEM.SALAO AS CodSalao, "
                lSQL += "   MAX(HISALAO.SALAO) AS SALAO, "
                lSQL += "   '000' AS CodProf, "
                lSQL += "   'TODOS' AS PROFISS, "
                lSQL += "   HICADSRV.familia, "
                If vFlaMes = True Then
                    lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
                Else
                    lSQL += "   HIMVITEM.DATA AS DtaRef, "
                End If
                lSQL += "   count(*) as CONTA "
                lSQL += "FROM "
                lSQL += "   HIMVITEM "
                lSQL += "   LEFT JOIN HICADSRV "
                lSQL += "     ON HICADSRV.CODIGO = HIMVITEM.SERV  "
                lSQL += "   LEFT JOIN HISALAO "
                lSQL += "      ON HISALAO.CODIGO = HIMVITEM.SALAO "
                lSQL += "WHERE "
                lSQL += "   HIMVITEM.DATA >= '" & Format(lDtaRefA, "yyyyMMdd") & "' AND "
                lSQL += "   HIMVITEM.DATA <  '" & Format(lDtaRefB, "yyyyMMdd") & "' AND "
                lSQL += "   HIMVITEM.SALAO = '" & gSalaoCorr & "' "
                lSQL += "GROUP BY "
                lSQL += "   HIMVITEM.SALAO, "
                lSQL += "   HICADSRV.familia, "
                If vFlaMes = True Then
                    lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) "
                Else
                    lSQL += "   HIMVITEM.DATA "
                End If
            End If
            ' The order keeps each salon and professional block together and, inside it, each
            ' family's periods together. The break loops depend on that.
            lSQL += "ORDER BY "
            lSQL += "   SALAO, "
            lSQL += "   CodProf, "
            lSQL += "   familia,"
            lSQL += "   DtaRef "

            '   Consiste Pesquisa
            If modDB.gSubOpenDynaset(lConnectA, lSQL, lSqlA) Then
                ' Reached only when gSubOpenDynaset returns True. lTemQuebra is set from each Read
                ' and ends every loop once rows run out.
                Dim lTemQuebra As Boolean
                Dim lDefinicao As String
                Dim lCol As Integer


                lCont = 0
                lTemQuebra = True

                If lSqlA.Read() Then
                    lTemQuebra = False
                Else
                    lTemQuebra = True
                End If

                '   Loop Impressao
                While Not lTemQuebra
                    ' Period totals restart with each new salon and professional block.
                    ReDim lTotGerCols(31)

                    ' Every title, detail and total row takes a new counter value, so the CD_
                    ' prefixes never repeat.
                    lCont = lCont + 1

                    lRowHead = New TableRow
                    lRowHead.CssClass = "trMesTotal"

                    '   Produto
                    lColuna = New TableCell
                    lColuna.CssClass = "lblTitulo"

                    If vFlaMes = True Then
                        lColuna.Text = "Estatística: Servicos (" & Trim(lSqlA.Item("SALAO")) & "-" & Trim(gFunMostra(lSqlA, "PROFISS", "")) & ")    " & Format(lDtaRefA, "yyyy")
                    Else
                        lColuna.Text = "Estatística: Servicos (" & Trim(lSqlA.Item("SALAO")) & "-" & Trim(gFunMostra(lSqlA, "PROFISS", "")) & ")    " & Format(lDtaRefA, "MM/yyyy")
                    End If
                    ' The span covers the label, the period columns and Total.
                    lColuna.ColumnSpan = lQtdCols + 1
                    lRowHead.Cells.Add(lColuna)

                    sprDetalhe.Rows.Add(lRowHead)

                    If Not lTemQuebra Then
                        lTotGerProf = 0

                        '   Tipo 1
                        lSalaoCorr = lSqlA.Item("CodSalao")
                        ' The first row's salon and professional codes define the block.
                        lProficCorr = lSqlA.Item("CodProf")
                        Do While Not lTemQuebra
                            If lSalaoCorr <> lSqlA.Item("CodSalao") Or lProficCorr <> lSqlA.Item("CodProf") Then
                                Exit Do
                            End If

                            '-------------------------------------------------------------------------
                            '   Novo Mes
                            lCont = lCont + 1

                            ' One row per family, with period cells left empty until a matching
                            ' row fills them.
                            lRowHead = New TableRow
                            lRowHead.CssClass = "trMesRow"

                            '   Produto
                            lColuna = New TableCell
                            lColuna.CssClass = "lblTotal01L"
                            lColuna.Text = gFunMostra(lSqlA, "Familia", "")
                            lRowHead.Cells.Add(lColuna)

                            '   Gera Coluna Ref Mes a Mes ou Dia a Dia
                            lDtaCorr = lDtaRefA
                            If vFlaMes Then
                                Do While lDtaCorr < lDtaRefB
                                    lColuna = New TableCell
                                    lColuna.CssClass = "SayTotal01S"
                                    ' Monthly cell IDs end in the two-digit month, matching
                                    ' Mid(DtaRef, 5, 2).
                                    lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & Format(lDtaCorr, "MM")
                                    lRowHead.Cells.Add(lColuna)

                                    lDtaCorr = DateAdd(DateInterval.Month, 1, lDtaCorr)
                                Loop

                            Else
                                Do While lDtaCorr < lDtaRefB
                                    lColuna = New TableCell
                                    lColuna.CssClass = "SayTotal01S"
                                    ' Daily cell IDs end in the two-digit day, matching
                                    ' Format(DtaRef, "dd").
                                    lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & Format(lDtaCorr, "dd")
                                    lRowHead.Cells.Add(lColuna)

                                    lDtaCorr = DateAdd(DateInterval.Day, 1, lDtaCorr)

                                Loop
                            End If

                            '   Adiciona Linha
                            lColuna = New TableCell
                            lColuna.CssClass = "SayTotalGer01S"
                            lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & "TOT"
                            lRowHead.Cells.Add(lColuna)

                            ' Added to the table before the fill loop so FindControl can find its
                            ' cells.
                            sprDetalhe.Rows.Add(lRowHead)

                            '   Inicializa Variaveis de Totalizadores
                            '   Gera Matriz para Totais
                            lDefinicao = gFunMostra(lSqlA, "Familia", "")
                            ' The family name alone is this row's break key.
                            lTotGerProf = 0
                            Do While Not lTemQuebra
                                '   Total
                                If lDefinicao <> gFunMostra(lSqlA, "Familia", "") _
                                        Or lSalaoCorr <> lSqlA.Item("CodSalao") Or lProficCorr <> lSqlA.Item("CodProf") Then
                                    ' A new family, salon or professional ends the row, and the
                                    ' new row stays current for the outer loops.
                                    Exit Do
                                End If
                                If vFlaMes = True Then
                                    ' A DtaRef ending in 11 fills CD_<row>_11 and adds the count
                                    ' to lTotGerCols(11).
                                    lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))
                                    lTotGerCols(Val(Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))) = lTotGerCols(Val(Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))) + gFunMostra(lSqlA, "CONTA", 0)
                                Else
                                    ' Day 7 of the month fills CD_<row>_07 and adds to
                                    ' lTotGerCols(7).
                                    lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & Format(gFunMostra(lSqlA, "DtaRef", ""), "dd"))
                                    lTotGerCols(Day(gFunMostra(lSqlA, "DtaRef", ""))) = lTotGerCols(Day(gFunMostra(lSqlA, "DtaRef", ""))) + gFunMostra(lSqlA, "CONTA", 0)
                                End If
                                ' The row total adds every count, even one whose cell was not
                                ' found.
                                lTotGerProf += gFunMostra(lSqlA, "CONTA", 0)

                                If Not lColuna Is Nothing Then
                                    lColuna.Text = Trim(Format(gFunMostra(lSqlA, "CONTA", 0), "0"))
                                End If

                                '   Le Proximo
                                If lSqlA.Read() Then
                                    ' Moving the reader forward here is what lets the break tests
                                    ' see the next group.
                                    lTemQuebra = False
                                Else
                                    lTemQuebra = True
                                End If
                            Loop

                            '   Escreve Total Geral
                            lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & "TOT")
                            ' The TOT cell receives the family's total once all its periods are
                            ' read.
                            If Not lColuna Is Nothing Then
                                lColuna.Text = Format(lTotGerProf, "0")
                            End If

                        Loop

                        ' Reused as the block grand total, summed from the column totals below.
                        lTotGerProf = 0

                        lCont = lCont + 1

                        lRowHead = New TableRow
                        lRowHead.CssClass = "tdTotProf"

                        '   Produto
                        lColuna = New TableCell
                        If vFlaMes = True Then
                            lColuna.Text = "Total Mes"
                        Else
                            lColuna.Text = "Total Dia"
                        End If
                        lColuna.HorizontalAlign = HorizontalAlign.Left
                        lRowHead.Cells.Add(lColuna)

                        '   Gera Coluna Ref Mes a Mes ou Dia a Dia
                        For lCol = 1 To (lQtdCols - 1)
                            '   Adiciona Linha
                            lColuna = New TableCell
                            ' Indexes 1 to lQtdCols - 1 cover exactly the period columns of the
                            ' header.
                            lColuna.HorizontalAlign = HorizontalAlign.Right
                            lColuna.Text = Format(lTotGerCols(lCol), "0")
                            lRowHead.Cells.Add(lColuna)

                            lTotGerProf = lTotGerProf + lTotGerCols(lCol)
                        Next

                        '   Adiciona Linha
                        lColuna = New TableCell
                        lColuna.HorizontalAlign = HorizontalAlign.Right
                        lColuna.Text = Format(lTotGerProf, "0")
                        lRowHead.Cells.Add(lColuna)

                        sprDetalhe.Rows.Add(lRowHead)
                    End If

                End While

                ' The reader is closed before the connection that follows.
                lSqlA.Close()

            End If

            '-------------------------------------------------------------------------

            lConnectA.Close()

            '   Visualiza Panel
            PnlContent2.Visible = True
        Else
            '   Apresenta Msg Erro Conexao com o Banco de Dados
            pnlErro.Visible = True
            ' Shown instead of the report when the database open reported failure.
            lblErro.Text = gsErro
        End If

    End Sub

    Public Sub gSumImpListaEstHor(ByVal vFlaMes As Boolean)
        Dim lSQL As String
        Dim lConnectA As SqlClient.SqlConnection
        Dim lSqlA As SqlClient.SqlDataReader = Nothing
        Dim lTitulo As String
        Dim lMesAno As String
        Dim lDtaRefA As Date
        Dim lDtaRefB As Date
        Dim lQtdCols As Integer
        Dim lColuna As TableCell
        Dim lCont As Integer
        Dim lDtaCorr As Date
        Dim lTotGerCols() As Integer
        Dim lSalaoCorr As String
        Dim lProficCorr As String
        Dim lDesTProf As String
        Dim lTotGerProf As Decimal

        '---------------------------------------------------------------------
        '   Monta Titulo do Relatorio
        lTitulo = ""
        ' A bare year in monthly mode, MM/yyyy in daily mode.
        lMesAno = Request.QueryString("MesAno")
        lQtdCols = 0

        Dim lProficCod As String
        lProficCod = Request.QueryString("cboProfiss")

        Dim lRowHead As TableRow
        lRowHead = New TableRow
        lColuna = New TableCell
        If vFlaMes = True Then
            ' The whole year: 12 month columns, with lQtdCols 13 as that count plus one.
            lDtaRefA = DateSerial(lMesAno, 1, 1)
            lDtaRefB = DateAdd(DateInterval.Year, 1, lDtaRefA)
            lQtdCols = 13

        Else
            ' The month comes from characters 1-2 and the year from 4-7. A 28-day month gives
            ' lQtdCols 29 and a title span of 30.
            lDtaRefA = DateSerial(Mid(lMesAno, 4, 4), Mid(lMesAno, 1, 2), 1)
            lDtaRefB = DateAdd(DateInterval.Month, 1, lDtaRefA)
            lQtdCols = DateDiff(DateInterval.Day, lDtaRefA, lDtaRefB) + 1
        End If

        If vFlaMes = True Then
            lTitulo = "Estatistica de Horarios (Mensal) - Ref: " & Format(lDtaRefA, "yyyy")
        Else
            lTitulo = "Estatistica de Horarios (Diario) - Ref: " & Format(lDtaRefA, "MM/yyyy")
        End If

        '   Imprime Logo e Titulo
        header_print.InnerText = lTitulo

        '---------------------------------------------------------------------
        '   Abre Banco de Dados
        lConnectA = New SqlClient.SqlConnection

        '   Verifica Abertura do Database deu Certo
        If modDB.gSubAbreDatabase(Session("UserDB"), Session("Password"), lConnectA) Then
            ' Months 1-12 and days 1-31 index this array directly.
            ReDim lTotGerCols(31)

            '---------------------------------------------------------------------
            '   Carrega Variaveis de Pesquisa
            lSQL = ""

            lSalaoCorr = ""
            lProficCorr = ""
            lDesTProf = ""
            lTotGerProf = 0
            '---------------------------------------------------------------------
            '   Monta Cabecalho
            lRowHead = New TableRow
            ' Rendered in the table head section.
            lRowHead.TableSection = TableRowSection.TableHeader

            '   Produto
            lColuna = New TableCell
            lColuna.Attributes.Add("class", "tblDetCab tbCenter")
            lColuna.Style.Add("min-width", Trim(CStr(168)) + "px")
            lColuna.Text = "Descrição"
            lRowHead.Cells.Add(lColuna)

            '   Monta Coluna Ref Mes a Mes ou Dia a Dia
            lDtaCorr = lDtaRefA
            ' These header loops must keep the same bounds as the detail-cell loops so the columns
            ' line up.
            If vFlaMes Then
                Do While lDtaCorr < lDtaRefB
                    lColuna = New TableCell
                    lColuna.Attributes.Add("class", "tblDetCab tbCenter")
                    lColuna.Style.Add("min-width", Trim(CStr(48)) + "px")
                    lColuna.Text = Format(lDtaCorr, "MMM")
                    lRowHead.Cells.Add(lColuna)

                    lDtaCorr = DateAdd(DateInterval.Month, 1, lDtaCorr)
                Loop
            Else
                Do While lDtaCorr < lDtaRefB
                    lColuna = New TableCell
                    lColuna.Attributes.Add("class", "tblDetCab tbCenter")
                    lColuna.Style.Add("min-width", Trim(CStr(36)) + "px")
                    lColuna.Text = Format(lDtaCorr, "dd") & "<br>" & Format(lDtaCorr, "ddd")
                    lRowHead.Cells.Add(lColuna)

                    lDtaCorr = DateAdd(DateInterval.Day, 1, lDtaCorr)

                Loop
            End If

            '   Adiciona Linha
            lColuna = New TableCell
            lColuna.Attributes.Add("class", "tblDetCab tbCenter")
            lColuna.Style.Add("min-width", Trim(CStr(48)) + "px")
            lColuna.Text = "Total"
            lRowHead.Cells.Add(lColuna)

            sprDetalhe.Rows.Add(lRowHead)

            '   Consiste Pesquisa
            lSQL += "SELECT "
            ' The first branch groups by salon, professional, hour and period.
            lSQL += "   HIMVITEM.SALAO AS CodSalao, "
            lSQL += "   MAX(HISALAO.SALAO) AS SALAO, "
            lSQL += "   HIMVITEM.CODFUNC AS CodProf, "
            lSQL += "   MAX(HICDFUNC.NOME) AS PROFISS, "
            ' HOR_CHEIA comes from the joined HIMVCORP row, so items without a match there group
            ' under a null hour.
            lSQL += "   HIMVCORP.HOR_CHEIA, "
            If vFlaMes = True Then
                lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
            Else
                lSQL += "   HIMVITEM.DATA AS DtaRef, "
            End If
            ' Each HIMVITEM code is counted once per hour and period, however many item rows share
            ' it.
            lSQL += "   COUNT(DISTINCT HIMVITEM.CODIGO ) as CONTA "
            lSQL += "FROM "
            lSQL += "   HIMVITEM "
            lSQL += "   LEFT JOIN HIMVCORP "
            lSQL += "      ON HIMVCORP.SALAO = HIMVITEM.SALAO AND "
            lSQL += "         HIMVCORP.CODIGO = HIMVITEM.CODIGO "
            lSQL += "   LEFT JOIN HISALAO "
            lSQL += "      ON HISALAO.CODIGO = HIMVITEM.SALAO"
            lSQL += "   LEFT JOIN HICDFUNC "
            lSQL += "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            lSQL += "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            lSQL += "WHERE "
            ' Half-open range: period start inclusive, next period start exclusive.
            lSQL += "   HIMVITEM.DATA >= '" & Format(lDtaRefA, "yyyyMMdd") & "' AND "
            lSQL += "   HIMVITEM.DATA <  '" & Format(lDtaRefB, "yyyyMMdd") & "' AND "
            lSQL += "   HIMVITEM.SALAO = '" & gSalaoCorr & "' "
            If Not lProficCod = "000" Then
                ' Quotes in the code are doubled so the literal stays intact.
                lSQL += "   AND HIMVITEM.CODFUNC = '" & Replace(lProficCod, "'", "''") & "' "
            End If
            lSQL += "GROUP BY "
            lSQL += "   HIMVITEM.SALAO, "
            lSQL += "   HIMVITEM.CODFUNC, "
            lSQL += "   HIMVCORP.HOR_CHEIA,"
            If vFlaMes = True Then
                lSQL += "   CONVERT(char(6), HIMVITEM.DATA, 112) "
            Else
                lSQL += "   HIMVITEM.DATA "
            End If
            If lProficCod = "000" Then
                lSQL += "UNION "
                lSQL += ""
                lSQL += "SELECT "
                lSQL += "   HIMVCORP.SALAO AS CodSalao, "
                lSQL += "   MAX(HISALAO.SALAO) AS SALAO, "
                lSQL += "   '000' AS CodProf, "
                lSQL += "   'TODOS' AS PROFISS, "
                lSQL += "   HIMVCORP.HOR_CHEIA, "
                If vFlaMes = True Then
                    lSQL += "   CONVERT(char(6), HIMVCORP.DATA, 112) AS DtaRef, "
                Else
                    lSQL += "   HIMVCORP.DATA AS DtaRef, "
                End If
                lSQL += "   count(*) as CONTA "
                lSQL += "FROM "
                lSQL += "   HIMVCORP "
                lSQL += "   LEFT JOIN HISALAO "
                lSQL += "      ON HISALAO.CODIGO = HIMVCORP.SALAO "
                lSQL += "WHERE "
                lSQL += "   HIMVCORP.DATA >= '" & Format(lDtaRefA, "yyyyMMdd") & "' AND "
                lSQL += "   HIMVCORP.DATA <  '" & Format(lDtaRefB, "yyyyMMdd") & "' AND "
                lSQL += "   HIMVCORP.SALAO = '" & gSalaoCorr & "' "
                lSQL += "GROUP BY "
                lSQL += "   HIMVCORP.SALAO, "
                lSQL += "   HIMVCORP.HOR_CHEIA,"
                If vFlaMes = True Then
                    lSQL += "   CONVERT(char(6), HIMVCORP.DATA, 112) "
                Else
                    lSQL += "   HIMVCORP.DATA "
                End If
            End If
            ' Sorting on HOR_CHEIA inside each salon and professional keeps an hour's periods
            ' together, which the row break needs.
            lSQL += "ORDER BY "
            lSQL += "   SALAO, "
            lSQL += "   CodProf, "
            lSQL += "   HOR_CHEIA,"
            lSQL += "   DtaRef "

            '   Consiste Pesquisa
            If modDB.gSubOpenDynaset(lConnectA, lSQL, lSqlA) Then
                Dim lTemQuebra As Boolean
                Dim lDefinicao As String
                Dim lCol As Integer


                lCont = 0
                lTemQuebra = True

                ' An empty result leaves lTemQuebra True, and only the header row is shown.
                If lSqlA.Read() Then
                    lTemQuebra = False
                Else
                    lTemQuebra = True
                End If

                '   Loop Impressao
                While Not lTemQuebra
                    ' Totals restart for each salon and professional block.
                    ReDim lTotGerCols(31)

                    ' The counter feeds the unique CD_ prefixes of every row.
                    lCont = lCont + 1

                    lRowHead = New TableRow
                    lRowHead.CssClass = "trMesTotal"

                    '   Produto
                    lColuna = New TableCell
                    lColuna.CssClass = "lblTitulo"

                    If vFlaMes = True Then
                        lColuna.Text = "Estatística: Horário (" & Trim(lSqlA.Item("SALAO")) & "-" & Trim(gFunMostra(lSqlA, "PROFISS", "")) & ")    " & Format(lDtaRefA, "yyyy")
                    Else
                        lColuna.Text = "Estatística: Horário (" & Trim(lSqlA.Item("SALAO")) & "-" & Trim(gFunMostra(lSqlA, "PROFISS", "")) & ")    " & Format(lDtaRefA, "MM/yyyy")
                    End If
                    ' The span covers the label, the period columns and Total.
                    lColuna.ColumnSpan = lQtdCols + 1
                    lRowHead.Cells.Add(lColuna)

                    sprDetalhe.Rows.Add(lRowHead)

                    If Not lTemQuebra Then
                        lTotGerProf = 0

                        '   Tipo 1
                        lSalaoCorr = lSqlA.Item("CodSalao")
                        ' The first row's salon and professional codes open the block.
                        lProficCorr = lSqlA.Item("CodProf")
                        Do While Not lTemQuebra
                            If lSalaoCorr <> lSqlA.Item("CodSalao") Or lProficCorr <> lSqlA.Item("CodProf") Then
                                Exit Do
                            End If

                            '-------------------------------------------------------------------------
                            '   Novo Mes
                            lCont = lCont + 1

                            lRowHead = New TableRow
                            lRowHead.CssClass = "trMesRow"

                            '   Produto
                            lColuna = New TableCell
                            lColuna.CssClass = "lblTotal01L"
                            ' The label pads the hour to two digits and adds :00, so 9 shows as
                            ' 09:00. Val reads only the leading number of the value.
                            lColuna.Text = Format(Val(gFunMostra(lSqlA, "HOR_CHEIA", "")), "00") + ":00"
                            lRowHead.Cells.Add(lColuna)

                            '   Gera Coluna Ref Mes a Mes ou Dia a Dia
                            lDtaCorr = lDtaRefA
                            If vFlaMes Then
                                Do While lDtaCorr < lDtaRefB
                                    lColuna = New TableCell
                                    lColuna.CssClass = "SayTotal01S"
                                    ' Monthly cell IDs end in the two-digit month.
                                    lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & Format(lDtaCorr, "MM")
                                    lRowHead.Cells.Add(lColuna)

                                    lDtaCorr = DateAdd(DateInterval.Month, 1, lDtaCorr)
                                Loop

                            Else
                                Do While lDtaCorr < lDtaRefB
                                    lColuna = New TableCell
                                    lColuna.CssClass = "SayTotal01S"
                                    ' Daily cell IDs end in the two-digit day.
                                    lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & Format(lDtaCorr, "dd")
                                    lRowHead.Cells.Add(lColuna)

                                    lDtaCorr = DateAdd(DateInterval.Day, 1, lDtaCorr)

                                Loop
                            End If

                            '   Adiciona Linha
                            lColuna = New TableCell
                            lColuna.CssClass = "SayTotalGer01S"
                            lColuna.ID = "CD_" & Format(lCont, "0000") & "_" & "TOT"
                            lRowHead.Cells.Add(lColuna)

                            ' In the table before the fill loop, so FindControl can reach its
                            ' cells.
                            sprDetalhe.Rows.Add(lRowHead)

                            '   Inicializa Variaveis de Totalizadores
                            '   Gera Matriz para Totais
                            lDefinicao = gFunMostra(lSqlA, "HOR_CHEIA", "")
                            ' The raw HOR_CHEIA value, not the formatted label, is the row's break
                            ' key.
                            lTotGerProf = 0
                            Do While Not lTemQuebra
                                '   Total
                                If lDefinicao <> gFunMostra(lSqlA, "HOR_CHEIA", "") _
                                        Or lSalaoCorr <> lSqlA.Item("CodSalao") Or lProficCorr <> lSqlA.Item("CodProf") Then
                                    Exit Do
                                End If
                                If vFlaMes = True Then
                                    ' A DtaRef ending in 05 fills CD_<row>_05 and adds to
                                    ' lTotGerCols(5).
                                    lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))
                                    lTotGerCols(Val(Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))) = lTotGerCols(Val(Mid(gFunMostra(lSqlA, "DtaRef", ""), 5, 2))) + gFunMostra(lSqlA, "CONTA", 0)
                                Else
                                    ' A row dated day 21 fills CD_<row>_21 and adds to
                                    ' lTotGerCols(21).
                                    lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & Format(gFunMostra(lSqlA, "DtaRef", ""), "dd"))
                                    lTotGerCols(Day(gFunMostra(lSqlA, "DtaRef", ""))) = lTotGerCols(Day(gFunMostra(lSqlA, "DtaRef", ""))) + gFunMostra(lSqlA, "CONTA", 0)
                                End If
                                lTotGerProf += gFunMostra(lSqlA, "CONTA", 0)

                                ' A missing cell leaves the count out of view while it stays in
                                ' both totals.
                                If Not lColuna Is Nothing Then
                                    lColuna.Text = Trim(Format(gFunMostra(lSqlA, "CONTA", 0), "0"))
                                End If

                                '   Le Proximo
                                If lSqlA.Read() Then
                                    ' The read that drives every break test in this report.
                                    lTemQuebra = False
                                Else
                                    lTemQuebra = True
                                End If
                            Loop

                            '   Escreve Total Geral
                            lColuna = FindControl("CD_" & Format(lCont, "0000") & "_" & "TOT")
                            ' The hour's total across all periods goes into its TOT cell.
                            If Not lColuna Is Nothing Then
                                lColuna.Text = Format(lTotGerProf, "0")
                            End If

                        Loop

                        ' Reused as the block grand total from the column sums.
                        lTotGerProf = 0

                        lCont = lCont + 1

                        lRowHead = New TableRow
                        lRowHead.CssClass = "tdTotProf"

                        '   Produto
                        lColuna = New TableCell
                        If vFlaMes = True Then
                            lColuna.Text = "Total Mes"
                        Else
                            lColuna.Text = "Total Dia"
                        End If
                        lColuna.HorizontalAlign = HorizontalAlign.Left
                        lRowHead.Cells.Add(lColuna)

                        '   Gera Coluna Ref Mes a Mes ou Dia a Dia
                        For lCol = 1 To (lQtdCols - 1)
                            '   Adiciona Linha
                            lColuna = New TableCell
                            ' Periods 1 to lQtdCols - 1 match the header's period columns.
                            lColuna.HorizontalAlign = HorizontalAlign.Right
                            lColuna.Text = Format(lTotGerCols(lCol), "0")
                            lRowHead.Cells.Add(lColuna)

                            lTotGerProf = lTotGerProf + lTotGerCols(lCol)
                        Next

                        '   Adiciona Linha
                        lColuna = New TableCell
                        lColuna.HorizontalAlign = HorizontalAlign.Right
                        lColuna.Text = Format(lTotGerProf, "0")
                        lRowHead.Cells.Add(lColuna)

                        sprDetalhe.Rows.Add(lRowHead)
                    End If

                End While

                ' The reader is closed before the connection.
                lSqlA.Close()

            End If

            '-------------------------------------------------------------------------

            lConnectA.Close()

            '   Visualiza Panel
            PnlContent2.Visible = True
        Else
            '   Apresenta Msg Erro Conexao com o Banco de Dados
            pnlErro.Visible = True
            ' The error text replaces the report when the database did not open.
            lblErro.Text = gsErro
        End If
    End Sub

End Class
