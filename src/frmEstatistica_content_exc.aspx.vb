' Builds a statistics report of counts for one salon and adds it to the sprDetalhe table. The
' "tipo" query value picks one of three reports: counts per client type pair, per service family
' or per full hour. Each report runs per day of one month or per month of one year. Page_Load
' passes the chosen builder a flag for the yearly or daily view, and each builder reads the period
' and professional code from the query string, opens a connection with the credentials kept in
' Session, writes a header row, runs one grouped and sorted SQL query and walks its rows with
' three nested loops. For every salon/professional block it emits a title row, one row per
' category whose cells are found again by generated IDs and filled as matching rows arrive, and a
' totals row taken from a per-period accumulator. The three builders share the same layout and
' control flow and differ only in the category column, how it is counted, its label and the title
' text.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Partial Class frmEstatistica_content_exc
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Maps the tipo query value to a report and a period: 1, 2 and 3 give the per-day view of one
    ''' month for client types, service families and hours, and 101, 102 and 103 give the same three
    ''' reports per month of one year. Any other value matches no branch, so no rows are added to
    ''' the table.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim cBotaoEcolhido As Integer

        ' The query string text is converted to Integer on assignment, so the text "101" compares
        ' equal to 101 in the tests below.
        cBotaoEcolhido = Request.QueryString("tipo")
        If cBotaoEcolhido = 1 Then
            gSumImpListaEstCli(False)
        ElseIf cBotaoEcolhido = 2 Then
            gSumImpListaEstSrv(False)
        ElseIf cBotaoEcolhido = 3 Then
            gSumImpListaEstHor(False)
        ElseIf cBotaoEcolhido = 101 Then
            gSumImpListaEstCli(True)
        ElseIf cBotaoEcolhido = 102 Then
            gSumImpListaEstSrv(True)
        ElseIf cBotaoEcolhido = 103 Then
            gSumImpListaEstHor(True)
        End If
    End Sub
    ''' <summary>
    ''' Builds the client-type report. When vFlaMes is True the columns are the twelve months of the
    ''' year in MesAno; otherwise they are the days of the month in MesAno. Each detail row is a
    ''' pair of client type descriptions, and each cell holds the count for that day or month.
    ''' </summary>
    Sub gSumImpListaEstCli(ByVal vFlaMes As Boolean)
        Dim cHTick As TableCell
        Dim cAcessoFoto As String = ""
        Dim cCN As SqlConnection
        Dim cDTFim As Date
        Dim cDTIni As Date
        Dim cMesAno As String
        Dim cNumCel As Integer = 0
        Dim cTolDia() As Integer
        Dim cCodProf As String

        Dim NewRowEmpresa As New TableRow

        ' In the yearly view MesAno must be a year on its own; in the daily view characters 1-2
        ' are read as the month and characters 4-7 as the year. A cboProfiss of "000" selects all
        ' professionals plus a combined block.
        cMesAno = Request.QueryString("MesAno")
        cCodProf = Request.QueryString("cboProfiss")

        cHTick = New TableCell

        ' Yearly, "2024" gives 1 Jan 2024 to 1 Jan 2025 and cNumCel 13, twelve month columns plus
        ' one. Daily, "03/2024" gives 1 Mar to 1 Apr 2024, a DateDiff of 31 days and so cNumCel
        ' 32; February 2024 gives 29 days and cNumCel 30. The end date is exclusive both in the
        ' header loop and in the SQL filter.
        If vFlaMes Then
            cDTIni = DateSerial(CInt(cMesAno), 1, 1)
            cDTFim = DateAdd(DateInterval.Year, 1, cDTIni)
            cNumCel = 13
        Else
            cDTIni = DateSerial(CInt(Mid(cMesAno, 4, 4)), CInt(Mid(cMesAno, 1, 2)), 1)
            cDTFim = DateAdd(DateInterval.Month, 1, cDTIni)
            cNumCel = CInt(DateDiff(DateInterval.Day, cDTIni, cDTFim)) + 1
        End If

        ' gSubAbreDatabase receives the user and password held in Session; when it returns False
        ' the method ends without rendering anything, not even the header row.
        cCN = New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cCN) Then

            Dim cDR As SqlDataReader
            Dim cDTAux As Date
            Dim cSQLMain As String
            Dim cAcumEnviado As String
            Dim cCodProfAtu As String
            Dim cCodSalaoAtu As String
            Dim cValTotal As Decimal
            Dim cValTotal1 As Decimal
            Dim cAcumEnviado1 As String
            cSQLMain = ""

            cDR = Nothing

            ' cTolDia is indexed by day of month (1-31) in the daily view or month number (1-12)
            ' in the yearly view; ReDim with upper bound 31 gives slots 0 to 31, all zero, and
            ' slot 0 is never used. It is ReDim'd again at the start of every block so totals
            ' never carry from one professional to the next.
            ReDim cTolDia(31)
            cCodProfAtu = ""
            cCodSalaoAtu = ""
            cAcumEnviado1 = ""
            cValTotal1 = 0

            NewRowEmpresa = New TableRow
            ' Marking this row as TableHeader places it in the table head. It carries one
            ' description column, one column per period and a Total column, the same width that
            ' later title rows span.
            NewRowEmpresa.TableSection = TableRowSection.TableHeader

            cHTick = New TableCell
            Call mSubClass(cHTick, "tblDetCab tbCenter")
            ' Trim applied to a number converts it to the text "168", so the style value becomes
            ' "168px"; the month and day columns use 48px and 36px the same way.
            cHTick.Style.Add("min-width", Trim(168) & "px")
            cHTick.Text = "Descrição"
            NewRowEmpresa.Cells.Add(cHTick)


            cDTAux = cDTIni
            ' Month columns show the abbreviated month name; day columns show the two-digit day
            ' above the abbreviated weekday, split by a <br> tag in the cell text. Both loops step
            ' until the exclusive end date, giving 12 or the month's day count of columns.
            If vFlaMes Then
                Do While cDTAux < cDTFim
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "tblDetCab tbCenter")
                    cHTick.Style.Add("min-width", Trim(48) & "px")
                    cHTick.Text = Format(cDTAux, "MMM")
                    NewRowEmpresa.Cells.Add(cHTick)
                    cDTAux = DateAdd(DateInterval.Month, 1, cDTAux)
                Loop
            Else
                Do While cDTAux < cDTFim
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "tblDetCab tbCenter")
                    cHTick.Style.Add("min-width", Trim(36) & "px")
                    cHTick.Text = Format(cDTAux, "dd") & "<br>" & Format(cDTAux, "ddd")
                    NewRowEmpresa.Cells.Add(cHTick)
                    cDTAux = DateAdd(DateInterval.Day, 1, cDTAux)
                Loop
            End If
            cHTick = New TableCell
            Call mSubClass(cHTick, "tblDetCab tbCenter")
            cHTick.Style.Add("min-width", Trim(48) & "px")
            cHTick.Text = "Total"
            NewRowEmpresa.Cells.Add(cHTick)
            sprDetalhe.Rows.Add(NewRowEmpresa)

            ' First part of the query: HIMVITEM items of the period for the current salon in
            ' gSalaoCorr, grouped by salon, professional, the two client type descriptions and
            ' either the date or its yyyyMM month. CONTA counts distinct item codes per group. The
            ' client type descriptions come through HIMVCORP to StCliente and then two joins of
            ' TabExtend on the client's FlaTipo1 and FlaTipo2.
            cSQLMain = cSQLMain + "SELECT "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO AS CodSalao, "
            cSQLMain = cSQLMain + "   MAX(HISALAO.SALAO) AS SALAO, "
            cSQLMain = cSQLMain + "   HIMVITEM.CODFUNC AS CodProf, "
            cSQLMain = cSQLMain + "   MAX(HICDFUNC.NOME) AS PROFISS, "
            cSQLMain = cSQLMain + "   TabTipo1.Descricao AS DesTipo1, "
            cSQLMain = cSQLMain + "   TabTipo2.Descricao AS DesTipo2, "
            If vFlaMes Then
                ' Style 112 yields yyyyMMdd and char(6) keeps only yyyyMM, so 15 Mar 2024 becomes
                ' "202403"; every date of a month lands in one group and the month can be read
                ' later from characters 5-6.
                cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
            Else
                cSQLMain = cSQLMain + "   HIMVITEM.DATA AS DtaRef, "
            End If
            cSQLMain = cSQLMain + "   COUNT(DISTINCT HIMVITEM.CODIGO ) as CONTA "

            cSQLMain = cSQLMain + "FROM "
            cSQLMain = cSQLMain + "   HIMVITEM "
            ' All joins are LEFT JOINs, so items whose HIMVCORP, client or type rows are missing
            ' still count; their DesTipo1 and DesTipo2 come back NULL and form a category of their
            ' own.
            cSQLMain = cSQLMain + "   LEFT JOIN HIMVCORP "
            cSQLMain = cSQLMain + "      ON HIMVCORP.SALAO = HIMVITEM.SALAO AND "
            cSQLMain = cSQLMain + "         HIMVCORP.CODIGO = HIMVITEM.CODIGO "
            cSQLMain = cSQLMain + "   LEFT JOIN StCliente "
            cSQLMain = cSQLMain + "      ON StCliente.CodCli = HIMVCORP.Cod_Cli "
            cSQLMain = cSQLMain + "   LEFT JOIN TabExtend TabTipo1 "
            cSQLMain = cSQLMain + "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
            cSQLMain = cSQLMain + "   LEFT JOIN TabExtend TabTipo2 "
            cSQLMain = cSQLMain + "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "
            cSQLMain = cSQLMain + "   LEFT JOIN HISALAO "
            cSQLMain = cSQLMain + "      ON HISALAO.CODIGO = HIMVITEM.SALAO"

            cSQLMain = cSQLMain + "   LEFT JOIN HICDFUNC "
            cSQLMain = cSQLMain + "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            cSQLMain = cSQLMain + "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "

            cSQLMain = cSQLMain + "WHERE "
            ' Dates are written as unseparated yyyyMMdd literals, a form SQL Server reads the same
            ' under any language setting. The range is half-open: the start day is included and
            ' the day after the period is not.
            cSQLMain = cSQLMain + "   HIMVITEM.DATA >= '" & Format(cDTIni, "yyyyMMdd") & "' AND "
            cSQLMain = cSQLMain + "   HIMVITEM.DATA <  '" & Format(cDTFim, "yyyyMMdd") & "' AND "
            ' Single quotes inside the salon and professional codes are doubled so each value
            ' stays inside its SQL string literal.
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "
            ' With a specific professional only that professional's items are counted, and the
            ' combined '000' block below is not added.
            If cCodProf <> "000" Then
                cSQLMain = cSQLMain + "   AND HIMVITEM.CODFUNC = '" & Replace(cCodProf, "'", "''") & "' "
            End If
            cSQLMain = cSQLMain + "GROUP BY "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO, "
            cSQLMain = cSQLMain + "   HIMVITEM.CODFUNC, "
            cSQLMain = cSQLMain + "   TabTipo1.Descricao , "
            cSQLMain = cSQLMain + "   TabTipo2.Descricao , "
            If vFlaMes Then
                cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) "
            Else
                cSQLMain = cSQLMain + "   HIMVITEM.DATA "
            End If

            If cCodProf = "000" Then
                cSQLMain = cSQLMain + "UNION "
                cSQLMain = cSQLMain + ""
                cSQLMain = cSQLMain + "SELECT "
                cSQLMain = cSQLMain + "   HIMVCORP.SALAO AS CodSalao, "
                cSQLMain = cSQLMain + "   MAX(HISALAO.SALAO) AS SALAO, "
                cSQLMain = cSQLMain + "   '000' AS CodProf, "
                cSQLMain = cSQLMain + "   'TODOS' AS PROFISS, "
                cSQLMain = cSQLMain + "   TabTipo1.Descricao AS DesTipo1, "
                cSQLMain = cSQLMain + "   TabTipo2.Descricao AS DesTipo2, "
                If vFlaMes Then
                    cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVCORP.DATA, 112) AS DtaRef, "
                Else
                    cSQLMain = cSQLMain + "   HIMVCORP.DATA AS DtaRef, "
                End If
                cSQLMain = cSQLMain + "   count(*) as CONTA "

                cSQLMain = cSQLMain + "FROM "
                cSQLMain = cSQLMain + "   HIMVCORP "

                cSQLMain = cSQLMain + "   LEFT JOIN StCliente "
                cSQLMain = cSQLMain + "      ON StCliente.CodCli = HIMVCORP.Cod_Cli "
                cSQLMain = cSQLMain + "   LEFT JOIN TabExtend TabTipo1 "
                cSQLMain = cSQLMain + "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 "
                cSQLMain = cSQLMain + "   LEFT JOIN TabExtend TabTipo2 "
                cSQLMain = cSQLMain + "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 "

                cSQLMain = cSQLMain + "   LEFT JOIN HISALAO "
                cSQLMain = cSQLMain + "      ON HISALAO.CODIGO = HIMVCORP.SALAO "

                cSQLMain = cSQLMain + "WHERE "
                cSQLMain = cSQLMain + "   HIMVCORP.DATA >= '" & Format(cDTIni, "yyyyMMdd") & "' AND "
                cSQLMain = cSQLMain + "   HIMVCORP.DATA <  '" & Format(cDTFim, "yyyyMMdd") & "' AND "
                cSQLMain = cSQLMain + "   HIMVCORP.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "
                cSQLMain = cSQLMain + "GROUP BY "
                cSQLMain = cSQLMain + "   HIMVCORP.SALAO, "
                cSQLMain = cSQLMain + "   TabTipo1.Descricao , "
                cSQLMain = cSQLMain + "   TabTipo2.Descricao , "
                If vFlaMes Then
                    cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVCORP.DATA, 112) "
                Else
                    cSQLMain = cSQLMain + "   HIMVCORP.DATA "
                End If
            End If

            ' The reading loops below depend on this order: rows of one salon and professional
            ' must be contiguous, and inside them rows of one category must be contiguous, or a
            ' block or a category row would be split and rendered twice. Sorting by the salon name
            ' alias is enough because the WHERE clause keeps a single salon code.
            cSQLMain = cSQLMain + "ORDER BY "
            cSQLMain = cSQLMain + "   SALAO, "
            cSQLMain = cSQLMain + "   CodProf, "
            cSQLMain = cSQLMain + "   DesTipo1,"
            cSQLMain = cSQLMain + "   DesTipo2,"
            cSQLMain = cSQLMain + "   DtaRef "
            ' The Finally block closes the reader when one was obtained and always closes the
            ' connection, also when a conversion or lookup inside the loops throws. When
            ' gSubOpenDynaset reports success, cDR is the reader the loops walk.
            Try

            ' Carrega valores 
            If gSubOpenDynaset(cCN, cSQLMain, cDR) Then
                Dim cboolBof As Boolean
                Dim cTickMes As Integer = 0

                ' cboolBof turns True once the reader has no more rows. This first Read primes the
                ' current row; after it, the only Read is at the end of the innermost loop, so
                ' whenever an outer loop tests a row it is one not yet placed.
                cboolBof = True
                If cDR.Read() Then
                    cboolBof = False
                Else
                    cboolBof = True
                End If

                ' Each pass renders one salon/professional block: a title row, the category rows
                ' and a totals row. cTickMes rises for every row created, so each category row's
                ' cell IDs get a distinct four-digit prefix; for example the second row's cell for
                ' March or for day 3 is CD_0002_03.
                Do While Not cboolBof
                    ReDim cTolDia(31)
                    cTickMes += 1
                    NewRowEmpresa = New TableRow
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "trMesTotal lblTitulo")
                    ' Each title row starts a new printed page; the service and hour reports do
                    ' not set this style.
                    cHTick.Style.Add("page-break-before", "always")

                    If vFlaMes Then
                        ' The title names the salon and the professional read from the first row
                        ' of the block, then the year in the yearly view or month/year in the
                        ' daily view.
                        cHTick.Text = "Estatística: Tipo de Clientes (" & Trim(cDR("SALAO")) & "-" & Trim(gFunMostra(cDR, "PROFISS", "")) & ")    " & Format(cDTIni, "yyyy")
                    Else
                        cHTick.Text = "Estatística: Tipo de Clientes (" & Trim(cDR("SALAO")) & "-" & Trim(gFunMostra(cDR, "PROFISS", "")) & ")    " & Format(cDTIni, "MM/yyyy")
                    End If
                    ' Spans every column of the header: for March cNumCel is 32, plus one gives
                    ' 33, that is the description, 31 days and Total; yearly 13 plus one gives 14.
                    cHTick.ColumnSpan = cNumCel + 1
                    NewRowEmpresa.Cells.Add(cHTick)
                    sprDetalhe.Rows.Add(NewRowEmpresa)

                    '' Totaliza as quantidades de de cada especie/grupo
                    If Not cboolBof Then
                        cValTotal = 0
                        ' The salon and professional codes of the block's first row become the
                        ' block key; the loop below ends the block as soon as a row carries a
                        ' different pair.
                        cAcumEnviado = cDR("CodSalao")
                        cCodProfAtu = cDR("CodProf")
                        ' One pass per category row. It exits when the reader is exhausted or the
                        ' block key changes, leaving that row current so the next pass of the
                        ' outer loop starts a new block with it.
                        Do While Not cboolBof
                            If cAcumEnviado <> cDR("CodSalao") Or cCodProfAtu <> cDR("CodProf") Then
                                Exit Do
                            End If
                            cTickMes += 1
                            ' The category row is created first with empty cells whose IDs encode
                            ' the row number and the month (MM) or day (dd), plus one _TOT cell;
                            ' the inner loop then fills only the cells that have data, so periods
                            ' without rows stay blank instead of showing 0.
                            NewRowEmpresa = New TableRow
                            cHTick = New TableCell
                            Call mSubClass(cHTick, "trMesRow lblTotal01L")
                            ' The visible label joins both descriptions with " - ", while the
                            ' grouping key built below concatenates them with no separator.
                            cHTick.Text = gFunMostra(cDR, "DesTipo1", "") + " - " + gFunMostra(cDR, "DesTipo2", "")
                            NewRowEmpresa.Cells.Add(cHTick)
                            cDTAux = cDTIni
                            Do While cDTAux < cDTFim
                                cHTick = New TableCell
                                Call mSubClass(cHTick, "trMesRow SayTotal01S")
                                If vFlaMes Then
                                    cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_" & Format(cDTAux, "MM")
                                    cDTAux = DateAdd(DateInterval.Month, 1, cDTAux)
                                Else
                                    cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_" & Format(cDTAux, "dd")
                                    cDTAux = DateAdd(DateInterval.Day, 1, cDTAux)
                                End If
                                NewRowEmpresa.Cells.Add(cHTick)
                            Loop
                            cHTick = New TableCell
                            Call mSubClass(cHTick, "trMesRow SayTotalGer01S")
                            cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_TOT"
                            NewRowEmpresa.Cells.Add(cHTick)
                            sprDetalhe.Rows.Add(NewRowEmpresa)

                            ' The category key plus the salon and professional codes decide when
                            ' the inner loop stops; a change in any of them closes this row.
                            cAcumEnviado1 = gFunMostra(cDR, "DesTipo1", "") + gFunMostra(cDR, "DesTipo2", "")
                            cValTotal1 = 0
                            Do While Not cboolBof
                                If cAcumEnviado1 <> (gFunMostra(cDR, "DesTipo1", "") + gFunMostra(cDR, "DesTipo2", "")) Or cAcumEnviado <> cDR("CodSalao") Or cCodProfAtu <> cDR("CodProf") Then
                                    Exit Do
                                End If
                                ' In the yearly view DtaRef is yyyyMM, so characters 5-6 give the
                                ' month: "202403" finds cell CD_nnnn_03 and adds CONTA to
                                ' cTolDia(3).
                                If vFlaMes Then
                                    cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_" + Mid(gFunMostra(cDR, "DtaRef", ""), 5, 2))
                                    cTolDia(CInt(Val(Mid(gFunMostra(cDR, "DtaRef", ""), 5, 2)))) += gFunMostra(cDR, "CONTA", 0)
                                Else
                                    ' In the daily view DtaRef is a date: its day formatted as dd
                                    ' must give the same two-digit text as the IDs built from
                                    ' cDTAux, e.g. "05", and Day gives the slot, so 15 Mar adds
                                    ' CONTA to cTolDia(15).
                                    cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_" & Format(gFunMostra(cDR, "DtaRef", ""), "dd"))
                                    cTolDia(Day(gFunMostra(cDR, "DtaRef", ""))) += gFunMostra(cDR, "CONTA", 0)
                                End If
                                ' cValTotal1 sums this category across all periods for its _TOT
                                ' cell, while cTolDia sums every category of the block per period
                                ' for the totals row.
                                cValTotal1 += gFunMostra(cDR, "CONTA", 0)
                                ' FindControl returns Nothing when no control with that ID is
                                ' found; the cell text is then left unset, though the count has
                                ' already gone into both totals.
                                If cHTick IsNot Nothing Then
                                    cHTick.Text = Trim(Format(gFunMostra(cDR, "CONTA", 0), "0"))
                                End If

                                ' This is the only place the reader advances; both enclosing loops
                                ' rely on their exit tests seeing the new row before anything is
                                ' created from it.
                                If cDR.Read() Then
                                    cboolBof = False
                                Else
                                    cboolBof = True
                                End If
                            Loop
                            ' After the last row of the category, its sum across periods is
                            ' written into the row's _TOT cell.
                            cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_TOT")
                            If cHTick IsNot Nothing Then
                                cHTick.Text = Format(cValTotal1, "0")
                            End If
                        Loop
                        ' Totals row of the block: one cell per period taken from cTolDia and a
                        ' final cell with their sum, which adds up the same counts as the category
                        ' _TOT cells. cTickMes is advanced here too, though these cells get no
                        ' IDs.
                        cValTotal = 0
                        cTickMes += 1
                        NewRowEmpresa = New TableRow
                        cHTick = New TableCell
                        Call mSubClass(cHTick, "tdTotProf")
                        If vFlaMes Then
                            cHTick.Text = "Total Mes"
                        Else
                            cHTick.Text = "Total Dia"
                        End If
                        cHTick.HorizontalAlign = HorizontalAlign.Left
                        NewRowEmpresa.Cells.Add(cHTick)
                        ' cNumCel - 1 is the number of period columns: 12 in the yearly view and
                        ' the month's day count in the daily view, 31 for March or 29 for February
                        ' 2024, so the row lines up with the header.
                        For cAux2 As Integer = 1 To cNumCel - 1
                            cHTick = New TableCell
                            cHTick.HorizontalAlign = HorizontalAlign.Right
                            cHTick.Text = Format(cTolDia(cAux2), "0")
                            NewRowEmpresa.Cells.Add(cHTick)
                            cValTotal = cValTotal + cTolDia(cAux2)
                        Next
                        cHTick = New TableCell
                        cHTick.HorizontalAlign = HorizontalAlign.Right
                        cHTick.Text = Format(cValTotal, "0")
                        NewRowEmpresa.Cells.Add(cHTick)
                        sprDetalhe.Rows.Add(NewRowEmpresa)
                    End If
                Loop
                cDR.Close()
            End If
            Finally
                If cDR IsNot Nothing Then cDR.Close()
                cCN.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds the service report with the same period handling, layout and reading loops as
    ''' gSumImpListaEstCli. The category is the service family from HICADSRV, joined by the item's
    ''' service code, and each cell counts item rows with COUNT(*) instead of distinct item codes.
    ''' </summary>
    Sub gSumImpListaEstSrv(ByVal vFlaMes As Boolean)
        Dim cHTick As TableCell
        Dim cAcessoFoto As String = ""
        Dim cCN As SqlConnection
        Dim cDTFim As Date
        Dim cDTIni As Date
        Dim cMesAno As String
        Dim cNumCel As Integer = 0
        Dim cTolDia() As Integer
        Dim cCodProf As String

        Dim NewRowEmpresa As New TableRow

        cMesAno = Request.QueryString("MesAno")
        cCodProf = Request.QueryString("cboProfiss")

        cHTick = New TableCell

        If vFlaMes Then
            ' A MesAno that CInt cannot convert raises an exception here, before the connection is
            ' created, so the page renders no table rows.
            cDTIni = DateSerial(CInt(cMesAno), 1, 1)
            cDTFim = DateAdd(DateInterval.Year, 1, cDTIni)
            cNumCel = 13
        Else
            cDTIni = DateSerial(CInt(Mid(cMesAno, 4, 4)), CInt(Mid(cMesAno, 1, 2)), 1)
            cDTFim = DateAdd(DateInterval.Month, 1, cDTIni)
            cNumCel = CInt(DateDiff(DateInterval.Day, cDTIni, cDTFim)) + 1
        End If

        cCN = New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cCN) Then

            Dim cDR As SqlDataReader
            Dim cDTAux As Date
            Dim cSQLMain As String
            Dim cAcumEnviado As String
            Dim cCodProfAtu As String
            Dim cCodSalaoAtu As String
            Dim cValTotal As Decimal
            Dim cValTotal1 As Decimal
            Dim cAcumEnviado1 As String
            cSQLMain = ""

            cDR = Nothing

            ReDim cTolDia(31)
            cCodProfAtu = ""
            cCodSalaoAtu = ""
            cAcumEnviado1 = ""
            cValTotal1 = 0

            NewRowEmpresa = New TableRow
            NewRowEmpresa.TableSection = TableRowSection.TableHeader

            cHTick = New TableCell
            Call mSubClass(cHTick, "tblDetCab tbCenter")
            cHTick.Style.Add("min-width", Trim(168) & "px")
            cHTick.Text = "Descrição"
            NewRowEmpresa.Cells.Add(cHTick)


            cDTAux = cDTIni
            If vFlaMes Then
                Do While cDTAux < cDTFim
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "tblDetCab tbCenter")
                    cHTick.Style.Add("min-width", Trim(48) & "px")
                    cHTick.Text = Format(cDTAux, "MMM")
                    NewRowEmpresa.Cells.Add(cHTick)
                    cDTAux = DateAdd(DateInterval.Month, 1, cDTAux)
                Loop
            Else
                Do While cDTAux < cDTFim
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "tblDetCab tbCenter")
                    cHTick.Style.Add("min-width", Trim(36) & "px")
                    cHTick.Text = Format(cDTAux, "dd") & "<br>" & Format(cDTAux, "ddd")
                    NewRowEmpresa.Cells.Add(cHTick)
                    cDTAux = DateAdd(DateInterval.Day, 1, cDTAux)
                Loop
            End If
            cHTick = New TableCell
            Call mSubClass(cHTick, "tblDetCab tbCenter")
            cHTick.Style.Add("min-width", Trim(48) & "px")
            cHTick.Text = "Total"
            NewRowEmpresa.Cells.Add(cHTick)
            sprDetalhe.Rows.Add(NewRowEmpresa)

            ' Groups the salon's items by professional, service family and day or yyyyMM month.
            ' Items whose service has no HICADSRV row get a NULL family and form a category of
            ' their own.
            cSQLMain = cSQLMain + "SELECT "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO AS CodSalao, "
            cSQLMain = cSQLMain + "   MAX(HISALAO.SALAO) AS SALAO, "
            cSQLMain = cSQLMain + "   HIMVITEM.CODFUNC AS CodProf, "
            cSQLMain = cSQLMain + "   MAX(HICDFUNC.NOME) AS PROFISS, "
            cSQLMain = cSQLMain + "   HICADSRV.familia, "
            If vFlaMes Then
                cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
            Else
                cSQLMain = cSQLMain + "   HIMVITEM.DATA AS DtaRef, "
            End If
            cSQLMain = cSQLMain + "   COUNT(*) as CONTA "

            cSQLMain = cSQLMain + "FROM "
            cSQLMain = cSQLMain + "   HIMVITEM "
            cSQLMain = cSQLMain + "   LEFT JOIN HICADSRV "
            cSQLMain = cSQLMain + "     ON HICADSRV.CODIGO = HIMVITEM.SERV  "
            cSQLMain = cSQLMain + "   LEFT JOIN HISALAO "
            cSQLMain = cSQLMain + "      ON HISALAO.CODIGO = HIMVITEM.SALAO"
            cSQLMain = cSQLMain + "   LEFT JOIN HICDFUNC "
            cSQLMain = cSQLMain + "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            cSQLMain = cSQLMain + "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "

            cSQLMain = cSQLMain + "WHERE "
            cSQLMain = cSQLMain + "   HIMVITEM.DATA >= '" & Format(cDTIni, "yyyyMMdd") & "' AND "
            cSQLMain = cSQLMain + "   HIMVITEM.DATA <  '" & Format(cDTFim, "yyyyMMdd") & "' AND "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "
            If cCodProf <> "000" Then
                cSQLMain = cSQLMain + "   AND HIMVITEM.CODFUNC = '" & Replace(cCodProf, "'", "''") & "' "
            End If
            cSQLMain = cSQLMain + "GROUP BY "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO, "
            cSQLMain = cSQLMain + "   HIMVITEM.CODFUNC, "
            cSQLMain = cSQLMain + "   HICADSRV.familia, "
            If vFlaMes Then
                cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) "
            Else
                cSQLMain = cSQLMain + "   HIMVITEM.DATA "
            End If

            If cCodProf = "000" Then
                cSQLMain = cSQLMain + "UNION "
                cSQLMain = cSQLMain + ""
                cSQLMain = cSQLMain + "SELECT "
                cSQLMain = cSQLMain + "   HIMVITEM.SALAO AS CodSalao, "
                cSQLMain = cSQLMain + "   MAX(HISALAO.SALAO) AS SALAO, "
                cSQLMain = cSQLMain + "   '000' AS CodProf, "
                cSQLMain = cSQLMain + "   'TODOS' AS PROFISS, "
                cSQLMain = cSQLMain + "   HICADSRV.familia, "
                If vFlaMes Then
                    cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
                Else
                    cSQLMain = cSQLMain + "   HIMVITEM.DATA AS DtaRef, "
                End If
                cSQLMain = cSQLMain + "   count(*) as CONTA "

                cSQLMain = cSQLMain + "FROM "
                cSQLMain = cSQLMain + "   HIMVITEM "

                cSQLMain = cSQLMain + "   LEFT JOIN HICADSRV "
                cSQLMain = cSQLMain + "     ON HICADSRV.CODIGO = HIMVITEM.SERV  "

                cSQLMain = cSQLMain + "   LEFT JOIN HISALAO "
                cSQLMain = cSQLMain + "      ON HISALAO.CODIGO = HIMVITEM.SALAO "

                cSQLMain = cSQLMain + "WHERE "
                cSQLMain = cSQLMain + "   HIMVITEM.DATA >= '" & Format(cDTIni, "yyyyMMdd") & "' AND "
                cSQLMain = cSQLMain + "   HIMVITEM.DATA <  '" & Format(cDTFim, "yyyyMMdd") & "' AND "
                cSQLMain = cSQLMain + "   HIMVITEM.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "
                cSQLMain = cSQLMain + "GROUP BY "
                cSQLMain = cSQLMain + "   HIMVITEM.SALAO, "
                cSQLMain = cSQLMain + "   HICADSRV.familia, "
                If vFlaMes Then
                    cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) "
                Else
                    cSQLMain = cSQLMain + "   HIMVITEM.DATA "
                End If
            End If

            ' Ordering by family and then DtaRef keeps each family's rows contiguous inside a
            ' professional, which the category loop needs to build one row per family.
            cSQLMain = cSQLMain + "ORDER BY "
            cSQLMain = cSQLMain + "   SALAO, "
            cSQLMain = cSQLMain + "   CodProf, "
            cSQLMain = cSQLMain + "   familia,"
            cSQLMain = cSQLMain + "   DtaRef "
            Try

            ' Carrega valores 
            If gSubOpenDynaset(cCN, cSQLMain, cDR) Then
                Dim cboolBof As Boolean
                Dim cTickMes As Integer = 0

                cboolBof = True
                If cDR.Read() Then
                    cboolBof = False
                Else
                    cboolBof = True
                End If

                Do While Not cboolBof
                    ReDim cTolDia(31)
                    cTickMes += 1
                    NewRowEmpresa = New TableRow
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "trMesTotal lblTitulo")

                    If vFlaMes Then
                        cHTick.Text = "Estatística: Servicos (" & Trim(cDR("SALAO")) & "-" & Trim(gFunMostra(cDR, "PROFISS", "")) & ")    " & Format(cDTIni, "yyyy")
                    Else
                        cHTick.Text = "Estatística: Servicos (" & Trim(cDR("SALAO")) & "-" & Trim(gFunMostra(cDR, "PROFISS", "")) & ")    " & Format(cDTIni, "MM/yyyy")
                    End If
                    cHTick.ColumnSpan = cNumCel + 1
                    NewRowEmpresa.Cells.Add(cHTick)
                    sprDetalhe.Rows.Add(NewRowEmpresa)

                    '' Totaliza as quantidades de de cada especie/grupo
                    If Not cboolBof Then
                        cValTotal = 0
                        cAcumEnviado = cDR("CodSalao")
                        cCodProfAtu = cDR("CodProf")
                        Do While Not cboolBof
                            If cAcumEnviado <> cDR("CodSalao") Or cCodProfAtu <> cDR("CodProf") Then
                                Exit Do
                            End If
                            cTickMes += 1
                            NewRowEmpresa = New TableRow
                            cHTick = New TableCell
                            Call mSubClass(cHTick, "trMesRow lblTotal01L")
                            ' The row label is the family text; the same value read from each
                            ' following row is the key that closes the category loop below.
                            cHTick.Text = gFunMostra(cDR, "Familia", "")
                            NewRowEmpresa.Cells.Add(cHTick)
                            cDTAux = cDTIni
                            Do While cDTAux < cDTFim
                                cHTick = New TableCell
                                Call mSubClass(cHTick, "trMesRow SayTotal01S")
                                If vFlaMes Then
                                    cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_" & Format(cDTAux, "MM")
                                    cDTAux = DateAdd(DateInterval.Month, 1, cDTAux)
                                Else
                                    cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_" & Format(cDTAux, "dd")
                                    cDTAux = DateAdd(DateInterval.Day, 1, cDTAux)
                                End If
                                NewRowEmpresa.Cells.Add(cHTick)
                            Loop
                            cHTick = New TableCell
                            Call mSubClass(cHTick, "trMesRow SayTotalGer01S")
                            cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_TOT"
                            NewRowEmpresa.Cells.Add(cHTick)
                            sprDetalhe.Rows.Add(NewRowEmpresa)

                            '' Totaliza as quantidades de serviços 
                            cAcumEnviado1 = gFunMostra(cDR, "Familia", "")
                            cValTotal1 = 0
                            Do While Not cboolBof
                                If cAcumEnviado1 <> gFunMostra(cDR, "Familia", "") Or cAcumEnviado <> cDR("CodSalao") Or cCodProfAtu <> cDR("CodProf") Then
                                    Exit Do
                                End If
                                If vFlaMes Then
                                    cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_" + Mid(gFunMostra(cDR, "DtaRef", ""), 5, 2))
                                    cTolDia(CInt(Val(Mid(gFunMostra(cDR, "DtaRef", ""), 5, 2)))) += gFunMostra(cDR, "CONTA", 0)
                                Else
                                    ' The daily cell ID is built from the row's date with the same
                                    ' "dd" format used when the empty cells were created, so the
                                    ' lookup and the creation must keep matching formats.
                                    cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_" & Format(gFunMostra(cDR, "DtaRef", ""), "dd"))
                                    cTolDia(Day(gFunMostra(cDR, "DtaRef", ""))) += gFunMostra(cDR, "CONTA", 0)
                                End If
                                cValTotal1 += gFunMostra(cDR, "CONTA", 0)
                                If cHTick IsNot Nothing Then
                                    cHTick.Text = Trim(Format(gFunMostra(cDR, "CONTA", 0), "0"))
                                End If

                                If cDR.Read() Then
                                    cboolBof = False
                                Else
                                    cboolBof = True
                                End If
                            Loop
                            cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_TOT")
                            If cHTick IsNot Nothing Then
                                cHTick.Text = Format(cValTotal1, "0")
                            End If
                        Loop
                        cValTotal = 0
                        cTickMes += 1
                        NewRowEmpresa = New TableRow
                        cHTick = New TableCell
                        Call mSubClass(cHTick, "tdTotProf")
                        If vFlaMes Then
                            cHTick.Text = "Total Mes"
                        Else
                            cHTick.Text = "Total Dia"
                        End If
                        cHTick.HorizontalAlign = HorizontalAlign.Left
                        NewRowEmpresa.Cells.Add(cHTick)
                        ' The totals row follows the header width: in the yearly view cNumCel 13
                        ' gives 12 period cells plus the grand total cell.
                        For cAux2 As Integer = 1 To cNumCel - 1
                            cHTick = New TableCell
                            cHTick.HorizontalAlign = HorizontalAlign.Right
                            cHTick.Text = Format(cTolDia(cAux2), "0")
                            NewRowEmpresa.Cells.Add(cHTick)
                            cValTotal = cValTotal + cTolDia(cAux2)
                        Next
                        cHTick = New TableCell
                        cHTick.HorizontalAlign = HorizontalAlign.Right
                        cHTick.Text = Format(cValTotal, "0")
                        NewRowEmpresa.Cells.Add(cHTick)
                        sprDetalhe.Rows.Add(NewRowEmpresa)
                    End If
                Loop
                cDR.Close()
            End If
            Finally
                If cDR IsNot Nothing Then cDR.Close()
                cCN.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds the hour report, whose categories are HIMVCORP.HOR_CHEIA values, using the same
    ''' period handling and reading loops as the other two reports. The per-professional part counts
    ''' distinct item codes through the HIMVCORP join, and the '000' part counts HIMVCORP records
    ''' directly.
    ''' </summary>
    Sub gSumImpListaEstHor(ByVal vFlaMes As Boolean)
        Dim cHTick As TableCell
        Dim cAcessoFoto As String = ""
        Dim cCN As SqlConnection
        Dim cDTFim As Date
        Dim cDTIni As Date
        Dim cMesAno As String
        Dim cNumCel As Integer = 0
        Dim cTolDia() As Integer
        Dim cCodProf As String

        Dim NewRowEmpresa As New TableRow

        cMesAno = Request.QueryString("MesAno")
        cCodProf = Request.QueryString("cboProfiss")

        cHTick = New TableCell

        If vFlaMes Then
            cDTIni = DateSerial(CInt(cMesAno), 1, 1)
            cDTFim = DateAdd(DateInterval.Year, 1, cDTIni)
            cNumCel = 13
        Else
            cDTIni = DateSerial(CInt(Mid(cMesAno, 4, 4)), CInt(Mid(cMesAno, 1, 2)), 1)
            cDTFim = DateAdd(DateInterval.Month, 1, cDTIni)
            cNumCel = CInt(DateDiff(DateInterval.Day, cDTIni, cDTFim)) + 1
        End If

        cCN = New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cCN) Then

            Dim cDR As SqlDataReader
            Dim cDTAux As Date
            Dim cSQLMain As String
            Dim cAcumEnviado As String
            Dim cCodProfAtu As String
            Dim cCodSalaoAtu As String
            Dim cValTotal As Decimal
            Dim cValTotal1 As Decimal
            Dim cAcumEnviado1 As String
            cSQLMain = ""

            cDR = Nothing

            ReDim cTolDia(31)
            cCodProfAtu = ""
            cCodSalaoAtu = ""
            cAcumEnviado1 = ""
            cValTotal1 = 0

            NewRowEmpresa = New TableRow
            NewRowEmpresa.TableSection = TableRowSection.TableHeader

            cHTick = New TableCell
            Call mSubClass(cHTick, "tblDetCab tbCenter")
            cHTick.Style.Add("min-width", Trim(168) & "px")
            cHTick.Text = "Descrição"
            NewRowEmpresa.Cells.Add(cHTick)


            cDTAux = cDTIni
            If vFlaMes Then
                Do While cDTAux < cDTFim
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "tblDetCab tbCenter")
                    cHTick.Style.Add("min-width", Trim(48) & "px")
                    cHTick.Text = Format(cDTAux, "MMM")
                    NewRowEmpresa.Cells.Add(cHTick)
                    cDTAux = DateAdd(DateInterval.Month, 1, cDTAux)
                Loop
            Else
                Do While cDTAux < cDTFim
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "tblDetCab tbCenter")
                    cHTick.Style.Add("min-width", Trim(36) & "px")
                    cHTick.Text = Format(cDTAux, "dd") & "<br>" & Format(cDTAux, "ddd")
                    NewRowEmpresa.Cells.Add(cHTick)
                    cDTAux = DateAdd(DateInterval.Day, 1, cDTAux)
                Loop
            End If
            cHTick = New TableCell
            Call mSubClass(cHTick, "tblDetCab tbCenter")
            cHTick.Style.Add("min-width", Trim(48) & "px")
            cHTick.Text = "Total"
            NewRowEmpresa.Cells.Add(cHTick)
            sprDetalhe.Rows.Add(NewRowEmpresa)

            cSQLMain = cSQLMain + "SELECT "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO AS CodSalao, "
            cSQLMain = cSQLMain + "   MAX(HISALAO.SALAO) AS SALAO, "
            cSQLMain = cSQLMain + "   HIMVITEM.CODFUNC AS CodProf, "
            cSQLMain = cSQLMain + "   MAX(HICDFUNC.NOME) AS PROFISS, "
            ' HOR_CHEIA is reached from each item through HIMVCORP on salon and code; items
            ' without a matching HIMVCORP row fall under a NULL hour.
            cSQLMain = cSQLMain + "   HIMVCORP.HOR_CHEIA, "
            If vFlaMes Then
                cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) AS DtaRef, "
            Else
                cSQLMain = cSQLMain + "   HIMVITEM.DATA AS DtaRef, "
            End If
            cSQLMain = cSQLMain + "   COUNT(DISTINCT HIMVITEM.CODIGO ) as CONTA "

            cSQLMain = cSQLMain + "FROM "
            cSQLMain = cSQLMain + "   HIMVITEM "
            cSQLMain = cSQLMain + "   LEFT JOIN HIMVCORP "
            cSQLMain = cSQLMain + "      ON HIMVCORP.SALAO = HIMVITEM.SALAO AND "
            cSQLMain = cSQLMain + "         HIMVCORP.CODIGO = HIMVITEM.CODIGO "
            cSQLMain = cSQLMain + "   LEFT JOIN HISALAO "
            cSQLMain = cSQLMain + "      ON HISALAO.CODIGO = HIMVITEM.SALAO"

            cSQLMain = cSQLMain + "   LEFT JOIN HICDFUNC "
            cSQLMain = cSQLMain + "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND "
            cSQLMain = cSQLMain + "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "

            cSQLMain = cSQLMain + "WHERE "
            cSQLMain = cSQLMain + "   HIMVITEM.DATA >= '" & Format(cDTIni, "yyyyMMdd") & "' AND "
            cSQLMain = cSQLMain + "   HIMVITEM.DATA <  '" & Format(cDTFim, "yyyyMMdd") & "' AND "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "
            If cCodProf <> "000" Then
                cSQLMain = cSQLMain + "   AND HIMVITEM.CODFUNC = '" & Replace(cCodProf, "'", "''") & "' "
            End If
            cSQLMain = cSQLMain + "GROUP BY "
            cSQLMain = cSQLMain + "   HIMVITEM.SALAO, "
            cSQLMain = cSQLMain + "   HIMVITEM.CODFUNC, "
            cSQLMain = cSQLMain + "   HIMVCORP.HOR_CHEIA,"
            If vFlaMes Then
                cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVITEM.DATA, 112) "
            Else
                cSQLMain = cSQLMain + "   HIMVITEM.DATA "
            End If

            If cCodProf = "000" Then
                cSQLMain = cSQLMain + "UNION "
                cSQLMain = cSQLMain + ""
                cSQLMain = cSQLMain + "SELECT "
                cSQLMain = cSQLMain + "   HIMVCORP.SALAO AS CodSalao, "
                cSQLMain = cSQLMain + "   MAX(HISALAO.SALAO) AS SALAO, "
                cSQLMain = cSQLMain + "   '000' AS CodProf, "
                cSQLMain = cSQLMain + "   'TODOS' AS PROFISS, "
                cSQLMain = cSQLMain + "   HIMVCORP.HOR_CHEIA, "
                If vFlaMes Then
                    cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVCORP.DATA, 112) AS DtaRef, "
                Else
                    cSQLMain = cSQLMain + "   HIMVCORP.DATA AS DtaRef, "
                End If
                cSQLMain = cSQLMain + "   count(*) as CONTA "

                cSQLMain = cSQLMain + "FROM "
                cSQLMain = cSQLMain + "   HIMVCORP "

                cSQLMain = cSQLMain + "   LEFT JOIN HISALAO "
                cSQLMain = cSQLMain + "      ON HISALAO.CODIGO = HIMVCORP.SALAO "

                cSQLMain = cSQLMain + "WHERE "
                cSQLMain = cSQLMain + "   HIMVCORP.DATA >= '" & Format(cDTIni, "yyyyMMdd") & "' AND "
                cSQLMain = cSQLMain + "   HIMVCORP.DATA <  '" & Format(cDTFim, "yyyyMMdd") & "' AND "
                cSQLMain = cSQLMain + "   HIMVCORP.SALAO = '" & Replace(gSalaoCorr, "'", "''") & "' "
                cSQLMain = cSQLMain + "GROUP BY "
                cSQLMain = cSQLMain + "   HIMVCORP.SALAO, "
                cSQLMain = cSQLMain + "   HIMVCORP.HOR_CHEIA,"
                If vFlaMes Then
                    cSQLMain = cSQLMain + "   CONVERT(char(6), HIMVCORP.DATA, 112) "
                Else
                    cSQLMain = cSQLMain + "   HIMVCORP.DATA "
                End If
            End If

            cSQLMain = cSQLMain + "ORDER BY "
            cSQLMain = cSQLMain + "   SALAO, "
            cSQLMain = cSQLMain + "   CodProf, "
            ' Sorting by HOR_CHEIA keeps each hour's rows contiguous for the category loop; the
            ' order of the hours follows the column's own type.
            cSQLMain = cSQLMain + "   HOR_CHEIA,"
            cSQLMain = cSQLMain + "   DtaRef "
            Try

            ' Carrega valores 
            If gSubOpenDynaset(cCN, cSQLMain, cDR) Then
                Dim cboolBof As Boolean
                Dim cTickMes As Integer = 0

                cboolBof = True
                If cDR.Read() Then
                    cboolBof = False
                Else
                    cboolBof = True
                End If

                Do While Not cboolBof
                    ReDim cTolDia(31)
                    cTickMes += 1
                    NewRowEmpresa = New TableRow
                    cHTick = New TableCell
                    Call mSubClass(cHTick, "trMesTotal lblTitulo")

                    If vFlaMes Then
                        ' The title uses the hour report's caption; like the service report, it
                        ' sets no page break.
                        cHTick.Text = "Estatística: Horário (" & Trim(cDR("SALAO")) & "-" & Trim(gFunMostra(cDR, "PROFISS", "")) & ")    " & Format(cDTIni, "yyyy")
                    Else
                        cHTick.Text = "Estatística: Horário (" & Trim(cDR("SALAO")) & "-" & Trim(gFunMostra(cDR, "PROFISS", "")) & ")    " & Format(cDTIni, "MM/yyyy")
                    End If
                    cHTick.ColumnSpan = cNumCel + 1
                    NewRowEmpresa.Cells.Add(cHTick)
                    sprDetalhe.Rows.Add(NewRowEmpresa)

                    '' Totaliza as quantidades de de cada especie/grupo
                    If Not cboolBof Then
                        cValTotal = 0
                        cAcumEnviado = cDR("CodSalao")
                        cCodProfAtu = cDR("CodProf")
                        Do While Not cboolBof
                            If cAcumEnviado <> cDR("CodSalao") Or cCodProfAtu <> cDR("CodProf") Then
                                Exit Do
                            End If
                            cTickMes += 1
                            NewRowEmpresa = New TableRow
                            cHTick = New TableCell
                            Call mSubClass(cHTick, "trMesRow lblTotal01L")
                            ' The hour value is turned into a number and shown with two digits, so
                            ' 9 becomes "09:00"; text that Val cannot read shows as "00:00".
                            cHTick.Text = Format(Val(gFunMostra(cDR, "HOR_CHEIA", "")), "00") & ":00"
                            NewRowEmpresa.Cells.Add(cHTick)
                            cDTAux = cDTIni
                            Do While cDTAux < cDTFim
                                cHTick = New TableCell
                                Call mSubClass(cHTick, "trMesRow SayTotal01S")
                                If vFlaMes Then
                                    cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_" & Format(cDTAux, "MM")
                                    cDTAux = DateAdd(DateInterval.Month, 1, cDTAux)
                                Else
                                    cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_" & Format(cDTAux, "dd")
                                    cDTAux = DateAdd(DateInterval.Day, 1, cDTAux)
                                End If
                                NewRowEmpresa.Cells.Add(cHTick)
                            Loop
                            cHTick = New TableCell
                            Call mSubClass(cHTick, "trMesRow SayTotalGer01S")
                            cHTick.ID = "CD_" & Format(cTickMes, "0000") & "_TOT"
                            NewRowEmpresa.Cells.Add(cHTick)
                            sprDetalhe.Rows.Add(NewRowEmpresa)

                            cAcumEnviado1 = gFunMostra(cDR, "HOR_CHEIA", "")
                            cValTotal1 = 0
                            Do While Not cboolBof
                                ' The break test compares the raw HOR_CHEIA text, not the
                                ' formatted label, so values that format alike but differ as text
                                ' still give separate rows.
                                If cAcumEnviado1 <> gFunMostra(cDR, "HOR_CHEIA", "") Or cAcumEnviado <> cDR("CodSalao") Or cCodProfAtu <> cDR("CodProf") Then
                                    Exit Do
                                End If
                                If vFlaMes Then
                                    cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_" + Mid(gFunMostra(cDR, "DtaRef", ""), 5, 2))
                                    cTolDia(CInt(Val(Mid(gFunMostra(cDR, "DtaRef", ""), 5, 2)))) += gFunMostra(cDR, "CONTA", 0)
                                Else
                                    cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_" & Format(gFunMostra(cDR, "DtaRef", ""), "dd"))
                                    cTolDia(Day(gFunMostra(cDR, "DtaRef", ""))) += gFunMostra(cDR, "CONTA", 0)
                                End If
                                cValTotal1 += gFunMostra(cDR, "CONTA", 0)
                                If cHTick IsNot Nothing Then
                                    cHTick.Text = Trim(Format(gFunMostra(cDR, "CONTA", 0), "0"))
                                End If

                                If cDR.Read() Then
                                    cboolBof = False
                                Else
                                    cboolBof = True
                                End If
                            Loop
                            ' After the hour's last row, its total across all periods goes into
                            ' the row's _TOT cell.
                            cHTick = FindControl("CD_" & Format(cTickMes, "0000") & "_TOT")
                            If cHTick IsNot Nothing Then
                                cHTick.Text = Format(cValTotal1, "0")
                            End If
                        Loop
                        cValTotal = 0
                        cTickMes += 1
                        NewRowEmpresa = New TableRow
                        cHTick = New TableCell
                        Call mSubClass(cHTick, "tdTotProf")
                        If vFlaMes Then
                            cHTick.Text = "Total Mes"
                        Else
                            cHTick.Text = "Total Dia"
                        End If
                        cHTick.HorizontalAlign = HorizontalAlign.Left
                        NewRowEmpresa.Cells.Add(cHTick)
                        ' The totals row is filled only from cTolDia; the _TOT cells of the
                        ' category rows are not read back.
                        For cAux2 As Integer = 1 To cNumCel - 1
                            cHTick = New TableCell
                            cHTick.HorizontalAlign = HorizontalAlign.Right
                            cHTick.Text = Format(cTolDia(cAux2), "0")
                            NewRowEmpresa.Cells.Add(cHTick)
                            cValTotal = cValTotal + cTolDia(cAux2)
                        Next
                        cHTick = New TableCell
                        cHTick.HorizontalAlign = HorizontalAlign.Right
                        cHTick.Text = Format(cValTotal, "0")
                        NewRowEmpresa.Cells.Add(cHTick)
                        sprDetalhe.Rows.Add(NewRowEmpresa)
                    End If
                Loop
                cDR.Close()
            End If
            Finally
                If cDR IsNot Nothing Then cDR.Close()
                cCN.Close()
            End Try
        End If

    End Sub


End Class
