Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports garroTo.modDB
Imports garroTo.modSalao

Partial Public Class frmFecha_content
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing session entry compares equal to the empty string in Visual Basic, so an absent
        ' user id and a blank one both take this branch. The message and return address stay in
        ' session for the error page, and the early exit keeps any database work from running.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' The redirect runs as script on the parent document, so the whole framing page moves
            ' to the error page, not only this content frame.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub

        End If

        ' Data is built only on postback. The first GET returns the page shell, and the report is
        ' filled in on a later postback. Button clicks also pass through here, so the day summary
        ' is rebuilt before any BotGraf handler runs.
        If IsPostBack Then
            mSubCarregaTela()

        End If

        ' Timer1 is enabled only on the first request, so its tick triggers the loading postback.
        ' On that postback and every later one it is switched off, which stops the report from
        ' reloading again and again.
        Timer1.Enabled = Not IsPostBack

    End Sub

    ''' <summary>
    ''' Builds the day closing report for one salon and date. It produces a summary block of totals,
    ''' a detail table with one row per comanda plus a TOTAL row, a check against the product and
    ''' service totals, and credit and debit card breakdowns. A CodCxa of "000" selects every
    ''' cashier; any other value limits all queries to that CodUsuCxa.
    ''' </summary>
    Private Sub mSubCarregaTela()

        Dim _Data As String
        Dim _CodCxa As String

        ' DataFat is expected as dd/mm/yyyy with two-digit day and month, because the fixed
        ' positions used below cut it by offset.
        _Data = Request.QueryString("DataFat")
        _CodCxa = Request.QueryString("CodCxa")

        Dim _Cn As SqlConnection
        Dim _Tabela As String = ""
        ' The header shows the date as it arrived, before it is reshaped for SQL.
        _Tabela = "Resumo do dia - Salão: " & _Data

        header_print.InnerText = _Tabela

        ' Reorders dd/mm/yyyy into yyyymmdd. Characters 7 to 10 give the year, 4 and 5 the month,
        ' and 1 and 2 the day. A date written without leading zeros shifts these offsets and
        ' yields a value that matches no rows.
        _Data = Mid(_Data, 7, 4) & Mid(_Data, 4, 2) & Mid(_Data, 1, 2)
        ' Both values are spliced into SQL string literals, so each single quote is doubled to
        ' keep the literal closed where intended.
        _Data = Replace(_Data, "'", "''")
        _CodCxa = Replace(_CodCxa, "'", "''")
        ' gnParEstServ only decides whether the salon-share label and its value are displayed; the
        ' value is computed either way.
        If gnParEstServ Then
            lblDescSalao.Style.Add("display", "")
            SayVlrSalao.Style.Add("display", "")
        Else
            lblDescSalao.Style.Add("display", "none")
            SayVlrSalao.Style.Add("display", "none")
        End If

        _Cn = New SqlConnection
        ' The connection opens with the credentials kept in session. The same _Cn serves every
        ' query in this method and is closed at the end of the success branch.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), _Cn) Then

            Dim _SQL As String = ""
            Dim _Dr As SqlDataReader = Nothing
            Dim _Tr As TableRow
            Dim _Td As TableCell
            Dim _DataCorr As String

            ' Accumulators for the summary block. Each is set to zero before the first pass over
            ' the comandas.
            Dim _VlrPagDolr, _VlrPagCash, _VlrTroco, _VlrTotalCR, _VlrGorjeta, _VlrTotalDB As Decimal
            Dim _VlrTotCaixinha, _VlrTotDesc As Decimal
            Dim _VlrPagCheque, _VlrPagChequePre, _VlrPagChequeEle As Decimal
            Dim _VlrPagCartao, _VlrPagDeposito As Decimal
            Dim _VlrTotalDolar As Decimal
            Dim _VlrTotalEstac, _VlrTotalCortesia As Decimal
            Dim _moeda As String
            Dim _vlrTotalTodos, _VlrTotGeral, _VlrTotProduto, _VlrTotPreVenda, VlrTotalServico As Decimal
            _DataCorr = _Data
            _VlrPagDolr = 0
            _VlrPagCash = 0
            _VlrTroco = 0
            _VlrTotalCR = 0
            _VlrGorjeta = 0
            _VlrTotalDB = 0

            _VlrTotCaixinha = 0
            _VlrTotDesc = 0

            _VlrPagCheque = 0
            _VlrPagChequePre = 0
            _VlrPagChequeEle = 0

            _VlrPagCartao = 0
            _VlrPagDeposito = 0
            _VlrTotalDolar = 0

            _VlrTotalEstac = 0
            _VlrTotalCortesia = 0
            _vlrTotalTodos = 0
            _VlrTotGeral = 0
            _VlrTotProduto = 0
            _VlrTotPreVenda = 0
            VlrTotalServico = 0

            ' Main query: one row per comanda (HIMVCORP) of the current salon and date, with
            ' correlated subqueries for values held in item and payment tables. The same string
            ' runs twice, first for the summary totals and then for the detail table, so it must
            ' stay unchanged between the two passes.
            _SQL = ""
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "   DPIO.CODIGO, "
            _SQL = _SQL & "   DPIO.DATA, "
            ' ValorServ is the sum of this comanda's item totals; it is NULL when the comanda has
            ' no items.
            _SQL = _SQL & "   ( SELECT SUM(VALOR_TOT) FROM  HIMVITEM Y WHERE Y.SALAO  = DPIO.SALAO AND Y.CODIGO = DPIO.CODIGO ) AS ValorServ,"
            _SQL = _SQL & "   DPIO.VLPRODUTO, "
            _SQL = _SQL & "   DPIO.VLESTAC, "
            _SQL = _SQL & "   DPIO.VLTOTAL, "
            _SQL = _SQL & "   DPIO.VLRPENDENTE, "
            _SQL = _SQL & "   DPIO.VLDESC, "
            _SQL = _SQL & "   DPIO.MOEDA, "


            _SQL = _SQL & "   DPIO.VlrPagPend, "
            _SQL = _SQL & "   DPIO.VlrPendente, "
            _SQL = _SQL & "   DPIO.FlaChqEle, "

            _SQL = _SQL & "   DPIO.VlrPagCheq, "
            _SQL = _SQL & "   DPIO.VlrPagCard, "
            _SQL = _SQL & "   DPIO.VlrPagCardDeb, "
            _SQL = _SQL & "   DPIO.VlrPagDeposito, "

            _SQL = _SQL & "   DPIO.VlrPagDolr, "
            _SQL = _SQL & "   DPIO.DOLAR, "

            _SQL = _SQL & "   DPIO.VlrPagCash, "
            _SQL = _SQL & "   DPIO.VLTROCO, "
            _SQL = _SQL & "   DPIO.VLGORJETA, "
            ' VlrPagCheqPre sums cheque payments whose receive date falls after the comanda date,
            ' that is, post-dated cheques. ValorMult is preferred over VALOR when present, and a
            ' row with both NULL counts as zero.
            _SQL = _SQL & "   ( SELECT SUM(COALESCE(ValorMult, VALOR,0)) FROM  HIMVPAGT "
            _SQL = _SQL & "      WHERE "
            _SQL = _SQL & "         HIMVPAGT.SALAO  = DPIO.SALAO AND "
            _SQL = _SQL & "         HIMVPAGT.CODIGO = DPIO.CODIGO AND "
            _SQL = _SQL & "         HIMVPAGT.TIPO   = 'CHEQ' AND "
            _SQL = _SQL & "         HIMVPAGT.DATAREC > DPIO.DATA "
            _SQL = _SQL & "   ) AS VlrPagCheqPre, "
            _SQL = _SQL & "   ( "
            _SQL = _SQL & "      SELECT "
            ' TotalDescSal is worked out per item. An explicit VlrDesEstac wins. Otherwise an item
            ' with a zero or NULL total counts 0, and any other item takes its service's VlrEstac.
            ' Example: items with VlrDesEstac 5, total 0, and a service VlrEstac of 8 give 5 + 0 +
            ' 8 = 13.
            _SQL = _SQL & "         SUM((CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac " & _
                    " WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) "
            _SQL = _SQL & "      FROM  "
            _SQL = _SQL & "         HIMVITEM "
            _SQL = _SQL & "         LEFT JOIN HICADSRV "
            _SQL = _SQL & "            ON HICADSRV.CODIGO = HIMVITEM.SERV "
            _SQL = _SQL & "      WHERE "
            _SQL = _SQL & "         HIMVITEM.SALAO  = DPIO.SALAO AND "
            _SQL = _SQL & "         HIMVITEM.CODIGO = DPIO.CODIGO "
            _SQL = _SQL & "   ) AS TotalDescSal, "
            ' TotalPre sums the HIMVITEMPRE rows that match on salon, on CODBAI equal to this
            ' comanda, and on service. The extra A.CODIGO = B.CODBAI test discards items with no
            ' match, so only matched rows add up.
            _SQL = _SQL & "  ( "
            _SQL = _SQL & "   SELECT "
            _SQL = _SQL & "      SUM(B.VALOR_TOT) "
            _SQL = _SQL & "   FROM "
            _SQL = _SQL & "      HIMVITEM A "
            _SQL = _SQL & "      LEFT JOIN HIMVITEMPRE B "
            _SQL = _SQL & "         ON B.SALAO  = A.SALAO AND "
            _SQL = _SQL & "            B.CODBAI = A.CODIGO AND "
            _SQL = _SQL & "            B.Serv   = A.Serv "
            _SQL = _SQL & "   WHERE "
            _SQL = _SQL & "      A.SALAO  = DPIO.SALAO AND "
            _SQL = _SQL & "      A.CODIGO = DPIO.CODIGO AND "
            _SQL = _SQL & "      A.CODIGO = B.CODBAI "
            _SQL = _SQL & "  ) AS TotalPre  "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVCORP DPIO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   DPIO.SALAO = '" & gSalaoCorr & "' AND "
            _SQL = _SQL & "   DPIO.DATA = '" & _DataCorr & "'  "
            ' "000" means all cashiers. The same switch is repeated in every later query, so all
            ' figures cover the same set of comandas.
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND DPIO.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & "ORDER BY "
            _SQL = _SQL & "   DPIO.CODIGO "

            ' First pass: it only accumulates totals for the summary labels and draws no rows.
            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then
                Do While _Dr.Read

                    ' VlrPagPend feeds the CR figure and VlrPendente the DB figure. Both are later
                    ' subtracted from the grand total.
                    _VlrTotalCR = _VlrTotalCR + (gFunMostra(_Dr, "VlrPagPend", 0))
                    _VlrTotalDB = _VlrTotalDB + (gFunMostra(_Dr, "VlrPendente", 0))
                    _VlrGorjeta = _VlrGorjeta + (gFunMostra(_Dr, "VLGORJETA", 0))
                    _VlrTotDesc = _VlrTotDesc + (gFunMostra(_Dr, "TotalDescSal", 0))
                    _VlrTotCaixinha = _VlrTotCaixinha + (gFunMostra(_Dr, "VLDESC", 0))

                    ' A zero TotalPre would add nothing, so this test only skips a no-op addition.
                    If gFunMostra(_Dr, "TotalPre", 0) <> 0 Then
                        _VlrTotPreVenda = _VlrTotPreVenda + (gFunMostra(_Dr, "TotalPre", 0))
                    End If

                    _VlrTotalEstac = _VlrTotalEstac + (gFunMostra(_Dr, "VLESTAC", 0))
                    _VlrTotalCortesia = _VlrTotalCortesia + (gFunMostra(_Dr, "VLESTAC", 0))

                    ' FlaChqEle 0 marks a paper cheque, counted net of its post-dated part. Any
                    ' other value sends the whole cheque to the electronic bucket. Example:
                    ' VlrPagCheq 300 with VlrPagCheqPre 200 adds 100 here and 200 to the
                    ' post-dated total.
                    If gFunMostra(_Dr, "FlaChqEle", 0) = 0 Then
                        _VlrPagCheque = _VlrPagCheque + (gFunMostra(_Dr, "VlrPagCheq", 0) - gFunMostra(_Dr, "VlrPagCheqPre", 0))
                    Else
                        _VlrPagChequeEle = _VlrPagChequeEle + (gFunMostra(_Dr, "VlrPagCheq", 0))
                    End If
                    ' Debit card payments join the same bucket as electronic cheques, matching the
                    ' Cart.Deb column of the detail table.
                    _VlrPagChequeEle = _VlrPagChequeEle + (gFunMostra(_Dr, "VlrPagCardDeb", 0))

                    _VlrPagChequePre = _VlrPagChequePre + (gFunMostra(_Dr, "VlrPagCheqPre", 0))

                    _VlrPagCartao = _VlrPagCartao + (gFunMostra(_Dr, "VlrPagCard", 0))

                    _VlrPagDeposito = _VlrPagDeposito + (gFunMostra(_Dr, "VlrPagDeposito", 0))

                    _VlrPagDolr = _VlrPagDolr + (gFunMostra(_Dr, "VlrPagDolr", 0))
                    ' The dollar amount is kept twice: raw for its own label, and converted by the
                    ' row's DOLAR rate for the received total. Example: 10 dollars at a rate of
                    ' 5.00 adds 10 to _VlrPagDolr and 50 to _VlrTotalDolar.
                    _VlrTotalDolar = _VlrTotalDolar + (gFunMostra(_Dr, "VlrPagDolr", 0) * gFunMostra(_Dr, "DOLAR", 0))

                    ' Only the net of cash against change is kept per comanda. Cash 50 with change
                    ' 10 adds 40 to cash. Cash 0 with change 5 adds 5 to change. Equal values add
                    ' 0 to change.
                    If gFunMostra(_Dr, "VlrPagCash", 0) > gFunMostra(_Dr, "VLTROCO", 0) Then
                        _VlrPagCash = _VlrPagCash + (gFunMostra(_Dr, "VlrPagCash", 0) - gFunMostra(_Dr, "VLTROCO", 0))
                    Else
                        _VlrTroco = _VlrTroco + (gFunMostra(_Dr, "VLTROCO", 0) - gFunMostra(_Dr, "VlrPagCash", 0))

                    End If

                Loop

                ' The reader is closed so the same connection can run the next query.
                _Dr.Close()


            End If

            ' Nonzero pending figures are coloured, red for CR and green for DB; zero keeps the
            ' default colour.
            If _VlrTotalCR <> 0 Then
                SayTotalCaixaCR.Style.Add("color", "#FF0000")
            End If
            If _VlrTotalDB <> 0 Then
                SayTotalCaixaDB.Style.Add("color", "#009500")
            End If

            SayTotalCaixaCR.Text = Format(_VlrTotalCR, "#,##0.00")
            SayTotalCaixaDB.Text = Format(_VlrTotalDB, "#,##0.00")
            SayTotalPreVenda.Text = Format(_VlrTotPreVenda, "#,##0.00")
            SayVlrSalao.Text = Format(_VlrTotDesc, "#,##0.00")

            SayTotCheque.Text = Format(_VlrPagCheque, "#,##0.00")
            SayTotDeposito.Text = Format(_VlrPagDeposito, "#,##0.00")
            SayTotChequePre.Text = Format(_VlrPagChequePre, "#,##0.00")
            SayTotChequeEle.Text = Format(_VlrPagChequeEle, "#,##0.00")
            SayTotCartao.Text = Format(_VlrPagCartao, "#,##0.00")
            ' Net cash is cash minus change across all comandas. It can be negative when the
            ' change handed out exceeded the cash taken.
            SayTotalCR.Text = Format((_VlrPagCash - _VlrTroco), "#,##0.00")
            SayTotalDolar.Text = Format(_VlrPagDolr, "#,##0.00")
            ' The received total uses the converted dollar sum, while the dollar label above shows
            ' the unconverted amount.
            SayTotalRecebido.Text = Format((_VlrPagCheque + _VlrPagDeposito + _VlrPagChequePre + _VlrPagChequeEle + _VlrPagCartao + (_VlrPagCash - _VlrTroco) + _VlrTotalDolar), "#,##0.00")
            SayTotCaixinha.Text = Format(_VlrGorjeta, "#,##0.00")
            SayTotalEstac.Text = Format(_VlrTotalCortesia, "#,##0.00")
            SayTotalPreVenda.Text = Format(_VlrTotPreVenda, "#,##0.00")
            SayTotalCortesia.Text = Format(_VlrTotCaixinha, "#,##0.00")
            _vlrTotalTodos = _VlrTotCaixinha
            ' Grand total = all received payments + tips − CR − DB + pre-sale. Example: receipts
            ' 500, tips 20, CR 30, DB 10 and pre-sale 40 give 500 + 20 − 30 − 10 + 40 = 520. This
            ' figure is compared later with the sales total.
            _VlrTotGeral = (_VlrPagCheque + _VlrPagDeposito + _VlrPagChequePre + _VlrPagChequeEle + _
                    _VlrPagCartao + (_VlrPagCash - _VlrTroco) + _VlrTotalDolar +
                    _VlrGorjeta - _VlrTotalCR - _VlrTotalDB) + _VlrTotPreVenda
            SayTotalGeral.Text = Format(_VlrTotGeral, "#,##0.00")
            VlrTotalServico = _VlrTotGeral

            ' The detail table is cleared because this method runs on every postback and would
            ' otherwise append a second copy of all rows.
            sprDetalhe.Rows.Clear()

            ' Header row with 16 columns. Every data row and the TOTAL row also add exactly 16
            ' cells, so the column order here must match the cell order below.
            _Tr = New TableRow

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Comanda"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Serviço"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Pre-Vda"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Produto"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Estacion"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Total"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Cash"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Cheque"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Chq.Pre"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Cart.Deb"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Cart.Cre"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Depósito"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Dolar"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Pendura"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Troco"
            _Tr.Cells.Add(_Td)

            _Td = New TableCell
            _Td.Attributes.Add("class", "tblDetCab tbCenter")
            _Td.Text = "Gorjeta"
            _Tr.Cells.Add(_Td)

            sprDetalhe.Rows.Add(_Tr)

            ' Second pass over the same query. It draws one row per comanda and keeps separate
            ' column totals for the TOTAL row, independent of the summary accumulators.
            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then

                Dim _Seq As Integer
                Dim _VlrServTotal, _VlrPreVendaTotal, _VlrProdutoTotal, _VlrEstacTotal, _VlrTotalBalanco As Decimal
                Dim _VlrPagCashTotal, _VlrPagChequeTotal, _VlrPagChequeEleTotal As Decimal
                Dim _VlrPagChequePreTotal, _VlrPagCartaoTotal, _VlrPagDepositoTotal, _VlrPagDolrTotal As Decimal

                Dim _VlrPagPendTotal, _VlrTrocoTotal, _VlrGorjetaTotal As Decimal

                ' Column totals only count values actually written into cells. Rows flagged as
                ' errors therefore contribute only to the first six columns.
                _VlrServTotal = 0
                _VlrPreVendaTotal = 0
                _VlrProdutoTotal = 0
                _VlrEstacTotal = 0
                _VlrTotalBalanco = 0

                _VlrPagCashTotal = 0
                _VlrPagChequeTotal = 0
                _VlrPagChequeEleTotal = 0
                _VlrPagChequePreTotal = 0
                _VlrPagCartaoTotal = 0
                _VlrPagDepositoTotal = 0
                _VlrPagDolrTotal = 0
                _VlrTrocoTotal = 0
                _VlrPagPendTotal = 0
                _VlrGorjetaTotal = 0
                _Seq = 0


                _VlrServTotal = 0

                Do While _Dr.Read

                    ' An empty MOEDA marks the row as "Erro": it gets no stripe and its payment
                    ' columns are left blank.
                    _moeda = gFunMostra(_Dr, "MOEDA", "")

                    _Tr = New TableRow
                    _Tr.Attributes.Add("class", "tdDetTd")
                    ' _Seq advances only for valid rows, so error rows do not break the
                    ' alternating "1"/"2" striping of the others.
                    If _moeda = "" Then
                        _Tr.Attributes.Add("tipo", "Erro")
                    Else
                        If (_Seq Mod 2) = 0 Then
                            _Tr.Attributes.Add("tipo", "1")
                        Else
                            _Tr.Attributes.Add("tipo", "2")
                        End If
                        _Seq = _Seq + 1
                    End If

                    _Td = New TableCell
                    _Td.Text = gFunMostra(_Dr, "CODIGO", "")
                    _Td.Style.Add("text-align", "center")
                    _Tr.Cells.Add(_Td)

                    _Td = New TableCell
                    _Td.Text = Format(gFunMostra(_Dr, "ValorServ", 0), "#,##0.00")
                    _Td.Style.Add("text-align", "right")
                    ' ValorServ is NULL for a comanda without items, so this running sum goes
                    ' through gFunMostra like every other column read.
                    _VlrServTotal = _VlrServTotal + (gFunMostra(_Dr, "ValorServ", 0))
                    _Tr.Cells.Add(_Td)

                    _Td = New TableCell
                    _Td.Text = Format(gFunMostra(_Dr, "TotalPre", 0), "#,##0.00")
                    _Td.Style.Add("text-align", "right")
                    _Tr.Cells.Add(_Td)

                    _VlrPreVendaTotal = _VlrPreVendaTotal + (gFunMostra(_Dr, "TotalPre", 0))

                    _Td = New TableCell
                    _Td.Text = Format(gFunMostra(_Dr, "VLPRODUTO", 0), "#,##0.00")
                    _Td.Style.Add("text-align", "right")
                    _Tr.Cells.Add(_Td)
                    _VlrProdutoTotal = _VlrProdutoTotal + (gFunMostra(_Dr, "VLPRODUTO", 0))

                    _Td = New TableCell
                    _Td.Text = Format(gFunMostra(_Dr, "VLESTAC", 0), "#,##0.00")
                    _Td.Style.Add("text-align", "right")
                    _Tr.Cells.Add(_Td)
                    _VlrEstacTotal = _VlrEstacTotal + (gFunMostra(_Dr, "VLESTAC", 0))

                    _Td = New TableCell
                    ' The Total column is the comanda total less its pending amount, and the TOTAL
                    ' row sums the same difference.
                    _Td.Text = Format(gFunMostra(_Dr, "VLTOTAL", 0) - gFunMostra(_Dr, "VLRPENDENTE", 0), "#,##0.00")
                    _Td.Style.Add("text-align", "right")
                    _Tr.Cells.Add(_Td)

                    _VlrTotalBalanco = _VlrTotalBalanco + (gFunMostra(_Dr, "VLTOTAL", 0) - gFunMostra(_Dr, "VLRPENDENTE", 0))

                    ' Valid rows fill the ten payment columns. Each cell is added even when left
                    ' blank, so the row keeps 16 cells.
                    If _moeda <> "" Then
                        _Td = New TableCell

                        ' The cash cell shows only cash in excess of change. When change is equal
                        ' or larger the cell stays empty, and any excess change appears under
                        ' Troco instead.
                        If gFunMostra(_Dr, "VlrPagCash", 0) > gFunMostra(_Dr, "VLTROCO", 0) Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagCash", 0) - gFunMostra(_Dr, "VLTROCO", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagCashTotal = _VlrPagCashTotal + (gFunMostra(_Dr, "VlrPagCash", 0) - gFunMostra(_Dr, "VLTROCO", 0))
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        ' Only paper cheques (FlaChqEle 0) with a nonzero amount appear here, net
                        ' of the post-dated part, which has its own column.
                        If gFunMostra(_Dr, "VlrPagCheq", 0) <> 0 And gFunMostra(_Dr, "FlaChqEle", 0) = 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagCheq", 0) - gFunMostra(_Dr, "VlrPagCheqPre", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagChequeTotal = _VlrPagChequeTotal + (gFunMostra(_Dr, "VlrPagCheq", 0) - gFunMostra(_Dr, "VlrPagCheqPre", 0))
                        Else
                            _Td.Text = ""
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        If gFunMostra(_Dr, "VlrPagCheqPre", 0) <> 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagCheqPre", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagChequePreTotal = _VlrPagChequePreTotal + (gFunMostra(_Dr, "VlrPagCheqPre", 0))
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        ' Cart.Deb shows the debit card amount plus the cheque amount when the
                        ' cheque is electronic. Example: debit 40 with an electronic cheque of 60
                        ' shows 100; debit 40 with a paper cheque shows 40.
                        If gFunMostra(_Dr, "VlrPagCardDeb", 0) <> 0 Or (gFunMostra(_Dr, "FlaChqEle", 0) <> 0 And gFunMostra(_Dr, "VlrPagCheq", 0) <> 0) Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagCardDeb", 0) + IIf(gFunMostra(_Dr, "FlaChqEle", 0) <> 0, gFunMostra(_Dr, "VlrPagCheq", 0), 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagChequeEleTotal = _VlrPagChequeEleTotal + (gFunMostra(_Dr, "VlrPagCardDeb", 0) + IIf(gFunMostra(_Dr, "FlaChqEle", 0) <> 0, gFunMostra(_Dr, "VlrPagCheq", 0), 0))
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        If gFunMostra(_Dr, "VlrPagCard", 0) <> 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagCard", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagCartaoTotal = _VlrPagCartaoTotal + (gFunMostra(_Dr, "VlrPagCard", 0))
                        Else
                            _Td.Text = ""
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        If gFunMostra(_Dr, "VlrPagDeposito", 0) <> 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagDeposito", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagDepositoTotal = _VlrPagDepositoTotal + (gFunMostra(_Dr, "VlrPagDeposito", 0))
                        Else
                            _Td.Text = ""
                        End If
                        _Tr.Cells.Add(_Td)


                        _Td = New TableCell

                        If gFunMostra(_Dr, "VlrPagDolr", 0) <> 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagDolr", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrPagDolrTotal = _VlrPagDolrTotal + (gFunMostra(_Dr, "VlrPagDolr", 0))
                        Else
                            _Td.Text = ""
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        ' Pendura shows VlrPagPend minus VLRPENDENTE. It is also drawn when only
                        ' TotalPre is nonzero, which can print 0.00. A positive result is red and
                        ' a negative one green: 20 and 0 give 20.00 in red, and 0 and 15 give
                        ' -15.00 in green.
                        If gFunMostra(_Dr, "VlrPagPend", 0) <> 0 Or gFunMostra(_Dr, "VLRPENDENTE", 0) <> 0 Or gFunMostra(_Dr, "TotalPre", 0) <> 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VlrPagPend", 0) - gFunMostra(_Dr, "VLRPENDENTE", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            If ((gFunMostra(_Dr, "VlrPagPend", 0) - gFunMostra(_Dr, "VLRPENDENTE", 0)) > 0) Then
                                _Td.Style.Add("color", "#FF0000")
                            ElseIf ((gFunMostra(_Dr, "VlrPagPend", 0) - gFunMostra(_Dr, "VLRPENDENTE", 0)) < 0) Then
                                _Td.Style.Add("color", "#009500")
                            End If
                            _VlrPagPendTotal = _VlrPagPendTotal + (gFunMostra(_Dr, "VlrPagPend", 0) - gFunMostra(_Dr, "VLRPENDENTE", 0))
                        Else
                            _Td.Text = ""
                        End If
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell

                        ' Change is shown only when it exceeds cash, mirroring the cash cell; when
                        ' the two are equal, neither cell is filled.
                        If gFunMostra(_Dr, "VlrPagCash", 0) < gFunMostra(_Dr, "VLTROCO", 0) Then
                            _Td.Text = Format(gFunMostra(_Dr, "VLTROCO", 0) - gFunMostra(_Dr, "VlrPagCash", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrTrocoTotal = _VlrTrocoTotal + (gFunMostra(_Dr, "VLTROCO", 0) - gFunMostra(_Dr, "VlrPagCash", 0))
                        End If
                        _Tr.Cells.Add(_Td)


                        _Td = New TableCell

                        If gFunMostra(_Dr, "VLGORJETA", 0) <> 0 Then
                            _Td.Text = Format(gFunMostra(_Dr, "VLGORJETA", 0), "#,##0.00")
                            _Td.Style.Add("text-align", "right")
                            _VlrGorjetaTotal = _VlrGorjetaTotal + (gFunMostra(_Dr, "VLGORJETA", 0))
                        Else
                            _Td.Text = ""
                        End If
                        _Tr.Cells.Add(_Td)

                    Else

                        ' Error rows receive ten empty cells in place of the payment columns, so
                        ' the table stays rectangular.
                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                        _Td = New TableCell
                        _Td.Text = ""
                        _Tr.Cells.Add(_Td)

                    End If
                    sprDetalhe.Rows.Add(_Tr)

                Loop

                _Dr.Close()

                ' The TOTAL row is tagged "Total" and lists the sums kept during this pass, in
                ' header order.
                _Tr = New TableRow
                _Tr.Attributes.Add("class", "tdDetTd")
                _Tr.Attributes.Add("tipo", "Total")

                _Td = New TableCell
                _Td.Text = "TOTAL"
                _Td.Style.Add("text-align", "center")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrServTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPreVendaTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrProdutoTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrEstacTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrTotalBalanco, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagCashTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagChequeTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagChequePreTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagChequeEleTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagCartaoTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagDepositoTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagDolrTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrPagPendTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrTrocoTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)

                _Td = New TableCell
                _Td.Style.Add("text-align", "right")
                _Td.Text = Format(_VlrGorjetaTotal, "#,##0.00")
                _Tr.Cells.Add(_Td)


                sprDetalhe.Rows.Add(_Tr)

            End If


            '******************************************************************************************
            ' Total de Perda

            _SQL = ""
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "( "
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "   SUM("
            _SQL = _SQL & "      ( A.VALOR_TOT * "
            _SQL = _SQL & "        (CASE WHEN COALESCE(A.QtdPre, 0) = 0 THEN 1 ELSE A.QtdPre END)"
            _SQL = _SQL & "      ) - A.VALOR_TOT "
            _SQL = _SQL & "   ) "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVITEM A "
            _SQL = _SQL & "   LEFT JOIN HIMVCORP G ON G.SALAO = A.SALAO AND G.CODIGO = A.CODIGO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   A.DATA='" & _DataCorr & "' AND "
            _SQL = _SQL & "   A.SALAO='" & gSalaoCorr & "' "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND G.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & ") - ( "
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "   SUM(B.VALOR_TOT) "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVITEM A "
            _SQL = _SQL & "   LEFT JOIN HIMVITEMPRE B "
            _SQL = _SQL & "      ON B.SALAO  = A.SALAO AND "
            _SQL = _SQL & "         B.CODBAI = A.CODIGO AND "
            _SQL = _SQL & "         B.Serv   = A.Serv "
            _SQL = _SQL & "   LEFT JOIN HIMVCORP G ON G.SALAO = A.SALAO AND G.CODIGO = A.CODIGO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   A.DATA   ='" & _DataCorr & "' AND "
            _SQL = _SQL & "   A.SALAO  ='" & gSalaoCorr & "' AND "
            _SQL = _SQL & "   B.CODIGO <> B.CODBAI "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND G.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & ") AS TOTAL "

            ' Total de Produto
            _SQL = ""
            ' Product total for the day, filtered the same way as the main query. It is added to
            ' the sales total, which already holds the parking sum from the first pass.
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "   Sum(HIMVCORP.VlProduto) as TOTAL "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVCORP "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   HIMVCORP.DATA='" & _DataCorr & "' AND "
            _SQL = _SQL & "   HIMVCORP.SALAO='" & gSalaoCorr & "' "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND HIMVCORP.CodUsuCxa  = '" & _CodCxa & "' "
            End If

            ' The same reader variable is reused; the previous reader was closed at the end of the
            ' detail pass.
            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then
                If _Dr.Read Then
                    _VlrTotProduto = gFunMostra(_Dr, "TOTAL", 0)
                    _VlrTotalEstac = _VlrTotalEstac + (gFunMostra(_Dr, "TOTAL", 0))
                End If

                _Dr.Close()

            End If
            SayTotalProduto.Text = Format(_VlrTotProduto, "#,##0.00")

            _SQL = ""
            _SQL = _SQL & "SELECT "
            ' Service total sums every item of the day. The LEFT JOIN to HIMVCORP only supplies
            ' CodUsuCxa for the cashier filter.
            _SQL = _SQL & "   Sum(VALOR_TOT) as TOTAL "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVITEM "
            _SQL = _SQL & "   LEFT JOIN HIMVCORP G ON G.SALAO = HIMVITEM.SALAO AND G.CODIGO = HIMVITEM.CODIGO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   HIMVITEM.DATA='" & _DataCorr & "' AND "
            _SQL = _SQL & "   HIMVITEM.SALAO='" & gSalaoCorr & "' "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND G.CodUsuCxa  = '" & _CodCxa & "' "
            End If

            ' The label is cleared first, so a failed query shows a blank instead of a value from
            ' an earlier render.
            SayTotalServico.Text = ""
            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then
                If _Dr.Read Then
                    SayTotalServico.Text = Format(gFunMostra(_Dr, "TOTAL", 0), "#,##0.00")
                    _VlrTotalEstac = _VlrTotalEstac + (gFunMostra(_Dr, "TOTAL", 0))
                End If

                _Dr.Close()

            End If
            _Dr.Close()

            ' Sales total = VLESTAC summed in the first pass + product total + service total.
            SayTotalVenda.Text = Format(_VlrTotalEstac, "#,##0.00")

            ' When received money and sales differ, the page shows the gap and raises an alert.
            ' The script goes through ScriptManager because the page refreshes inside
            ' UpdatePanel1, and the new Guid key keeps each registration distinct. Example: a
            ' grand total of 520 against sales of 500 shows 20.00.
            If (_VlrTotGeral <> _VlrTotalEstac) Then
                ScriptManager.RegisterStartupScript(UpdatePanel1, GetType(UpdatePanel), Guid.NewGuid().ToString(), "alert('Atenção! os valores não estão batendo, verifique se todas as Comandas estão fechados');", True)

                SayDiferenca.Visible = True
                lblDiferenca.Visible = True
                SayDiferenca.Text = Format(_VlrTotGeral - _VlrTotalEstac, "#,##0.00")
            Else
                SayDiferenca.Visible = False
                lblDiferenca.Visible = False
                SayDiferenca.Text = 0
            End If

            ' Ticket Cartão de Credito
            _SQL = ""
            ' Credit card breakdown: card rows with FlaTipo NULL or 0, grouped by card name from
            ' TabCartao and by instalment count.
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "   HIMVCART.FlaTipo , "
            _SQL = _SQL & "   TabCartao.DesCart, "
            _SQL = _SQL & "   HIMVCART.QtdPrest , "
            _SQL = _SQL & "   SUM(HIMVCART.VlrPagCard) AS TOTAL "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVCART "
            _SQL = _SQL & "   LEFT JOIN TabCartao  ON TabCartao.CodCart = HIMVCART.CodOpeCard "
            _SQL = _SQL & "   LEFT JOIN HIMVCORP G ON G.SALAO = HIMVCART.SALAO AND G.CODIGO = HIMVCART.CODIGO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   HIMVCART.DATA  = '" & _DataCorr & "' AND "
            _SQL = _SQL & "   HIMVCART.SALAO = '" & gSalaoCorr & "' AND "
            _SQL = _SQL & "   COALESCE(HIMVCART.FlaTipo,0) = 0 "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND G.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & "GROUP BY  "
            _SQL = _SQL & "   HIMVCART.FlaTipo , "
            _SQL = _SQL & "   HIMVCART.QtdPrest, "
            _SQL = _SQL & "   TabCartao.DesCart "
            _SQL = _SQL & "ORDER BY "
            _SQL = _SQL & "   DesCart , "
            _SQL = _SQL & "   HIMVCART.QtdPrest "
            _VlrTotGeral = 0

            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then

                Dim _DivBorda, _DivTitulo, _DivLinhas, _Div01, _Div02 As HtmlGenericControl

                ' The bordered title block is added as soon as the query opens, even if no card
                ' rows follow.
                _DivBorda = New HtmlGenericControl("div")
                _DivBorda.Style.Add("border-style", "double none double none")
                _DivBorda.Style.Add("border-width", "1px")
                _DivBorda.Style.Add("border-color", "#333333")
                _DivBorda.Style.Add("height", "20px")

                _DivTitulo = New HtmlGenericControl("div")
                _DivTitulo.Attributes.Add("class", "DivCol lblTotalC")
                _DivTitulo.Style.Add("width", "280px")
                _DivTitulo.Style.Add("font-weight", "bold")
                _DivTitulo.InnerText = "Resumo Cartão Crédito"

                _DivBorda.Controls.Add(_DivTitulo)

                sprCartao.Controls.Add(_DivBorda)
                Do While _Dr.Read

                    _DivLinhas = New HtmlGenericControl("div")
                    _DivLinhas.Style.Add("height", "20px")

                    _Div01 = New HtmlGenericControl("div")
                    _Div01.Attributes.Add("class", "DivCol lblTotal01")
                    _Div01.Style.Add("width", "194px")
                    ' Instalment sales get the count appended: a card with QtdPrest 3 shows its
                    ' name followed by " 3X", while single payments show the name alone.
                    If gFunMostra(_Dr, "QtdPrest", 0) > 1 Then
                        _Div01.InnerText = gFunMostra(_Dr, "DesCart", "") + " " + Trim(gFunMostra(_Dr, "QtdPrest", 0)) + "X"
                    Else
                        _Div01.InnerText = gFunMostra(_Dr, "DesCart", "")
                    End If

                    _DivLinhas.Controls.Add(_Div01)

                    _Div02 = New HtmlGenericControl("div")
                    _Div02.Attributes.Add("class", "DivCol SayTotal01")
                    _Div02.Style.Add("width", "80px")
                    _Div02.InnerText = Format(gFunMostra(_Dr, "Total", 0), "#,##0.00")

                    _DivLinhas.Controls.Add(_Div02)

                    sprCartao.Controls.Add(_DivLinhas)

                Loop

                _Dr.Close()

            End If

            ' Ticket Cartão de Débito
            _SQL = ""
            ' Debit card breakdown: rows with FlaTipo 1, named from TabCartEle. The alias
            ' TabCartao lets the same column names be read, and no instalment suffix is added
            ' here.
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "   HIMVCART.FlaTipo , "
            _SQL = _SQL & "   TabCartao.DesCart, "
            _SQL = _SQL & "   HIMVCART.QtdPrest , "
            _SQL = _SQL & "   SUM(HIMVCART.VlrPagCard) AS TOTAL "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVCART "
            _SQL = _SQL & "   LEFT JOIN TabCartEle AS TabCartao ON TabCartao.CodCart = HIMVCART.CodOpeCard  "
            _SQL = _SQL & "   LEFT JOIN HIMVCORP G ON G.SALAO = HIMVCART.SALAO AND G.CODIGO = HIMVCART.CODIGO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   HIMVCART.DATA  = '" & _DataCorr & "' AND "
            _SQL = _SQL & "   HIMVCART.SALAO = '" & gSalaoCorr & "' AND "
            _SQL = _SQL & "   COALESCE(HIMVCART.FlaTipo,0) = 1 "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND G.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & "GROUP BY  "
            _SQL = _SQL & "   HIMVCART.FlaTipo , "
            _SQL = _SQL & "   HIMVCART.QtdPrest, "
            _SQL = _SQL & "   TabCartao.DesCart "
            _SQL = _SQL & "ORDER BY "
            _SQL = _SQL & "   HIMVCART.FlaTipo , "
            _SQL = _SQL & "   HIMVCART.QtdPrest, "
            _SQL = _SQL & "   DesCart     "

            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then

                Dim _DivDeb, _DivTituloDeb, _DivLinhasDeb As HtmlGenericControl
                Dim _Div01Deb, _Div02Deb As HtmlGenericControl

                _DivDeb = New HtmlGenericControl("div")
                _DivDeb.Style.Add("border-style", "double none double none")
                _DivDeb.Style.Add("border-width", "1px")
                _DivDeb.Style.Add("border-color", "#333333")
                _DivDeb.Style.Add("height", "20px")

                _DivTituloDeb = New HtmlGenericControl("div")
                _DivTituloDeb.Attributes.Add("class", "DivCol lblTotalC")
                _DivTituloDeb.Style.Add("width", "280px")
                _DivTituloDeb.Style.Add("font-weight", "bold")
                _DivTituloDeb.InnerText = "Resumo Cartão Débito"

                _DivDeb.Controls.Add(_DivTituloDeb)

                sprCartao.Controls.Add(_DivDeb)

                Do While _Dr.Read

                    _DivLinhasDeb = New HtmlGenericControl("div")
                    _DivLinhasDeb.Style.Add("height", "20px")

                    _Div01Deb = New HtmlGenericControl("div")
                    _Div01Deb.Attributes.Add("class", "DivCol lblTotal01")
                    _Div01Deb.Style.Add("width", "194px")
                    _Div01Deb.InnerText = gFunMostra(_Dr, "DesCart", "")

                    _DivLinhasDeb.Controls.Add(_Div01Deb)

                    _Div02Deb = New HtmlGenericControl("div")
                    _Div02Deb.Attributes.Add("class", "DivCol SayTotal01")
                    _Div02Deb.Style.Add("width", "80px")
                    _Div02Deb.InnerText = Format(gFunMostra(_Dr, "Total", 0), "#,##0.00")

                    _DivLinhasDeb.Controls.Add(_Div02Deb)

                    sprCartao.Controls.Add(_DivLinhasDeb)

                Loop

                _Dr.Close()

            End If

            ' The content panel is shown only after a successful connection; on failure the error
            ' panel is shown instead.
            PnlContent2.Visible = True

            _Cn.Close()

        Else

            pnlErro.Visible = True
            ' gsErro comes from an imported module and is read right after the failed open.
            lblErro.Text = gsErro

        End If

    End Sub

    ''' <summary>
    ''' Counts the day's comandas grouped by the two client-type descriptions and adds a total row.
    ''' It reads the same query string parameters and applies the same cashier filter as the report.
    ''' </summary>
    Protected Sub BotGraf1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BotGraf1.Click

        Dim _DataIni As String
        Dim _CodCxa As String

        _DataIni = Request.QueryString("DataFat")
        _CodCxa = Request.QueryString("CodCxa")
        _DataIni = Mid(_DataIni, 7, 4) & Mid(_DataIni, 4, 2) & Mid(_DataIni, 1, 2)
        _DataIni = Replace(_DataIni, "'", "''")
        _CodCxa = Replace(_CodCxa, "'", "''")

        ' The heading row lives in sprEstat_head and the data in sprEstat. Both are cleared on
        ' each click, so only the last chosen breakdown is displayed.
        sprEstat_head.Rows.Clear()
        sprEstat.Rows.Clear()

        Dim _Tr As HtmlTableRow
        Dim _Td As HtmlTableCell
        _Tr = New HtmlTableRow
        _Td = New HtmlTableCell
        _Td.Attributes.Add("class", "tblDetCab")
        _Td.Attributes.Add("width", "166")
        _Td.InnerText = "Tipo"
        _Tr.Cells.Add(_Td)

        _Td = New HtmlTableCell
        _Td.Attributes.Add("class", "tblDetCab")
        _Td.Attributes.Add("width", "78")
        _Td.InnerText = "Qtde"
        _Tr.Cells.Add(_Td)
        sprEstat_head.Rows.Add(_Tr)

        Dim _Cn As SqlConnection

        _Cn = New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), _Cn) Then

            Dim _SQL As String = ""
            Dim _Dr As SqlDataReader = Nothing
            Dim _Conta As Decimal

            _SQL = ""
            _SQL = _SQL & "SELECT "
            ' Each client-type code is resolved through TabExtend rows whose NomCampo names the
            ' field, so one table serves both lookups. Clients with no match get NULL descriptions
            ' and form their own group.
            _SQL = _SQL & "   TabTipo1.Descricao AS DesTipo1, "
            _SQL = _SQL & "   TabTipo2.Descricao AS DesTipo2, "
            _SQL = _SQL & "   HIMVCORP.DATA, "
            _SQL = _SQL & "   count(*) as CONTA "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "   HIMVCORP "
            _SQL = _SQL & "   LEFT JOIN StCliente "
            _SQL = _SQL & "      ON StCliente.CodCli = HIMVCORP.Cod_Cli "
            _SQL = _SQL & "   LEFT JOIN TabExtend TabTipo1 "
            _SQL = _SQL & "      ON TabTipo1.SeqReg = StCliente.FlaTipo1 AND "
            _SQL = _SQL & "         TabTipo1.NomCampo = 'FlaTipo1' "
            _SQL = _SQL & "   LEFT JOIN TabExtend TabTipo2 "
            _SQL = _SQL & "      ON TabTipo2.SeqReg = StCliente.FlaTipo2 AND "
            _SQL = _SQL & "         TabTipo2.NomCampo = 'FlaTipo2' "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "   HIMVCORP.DATA      = '" & _DataIni & "' AND "
            _SQL = _SQL & "   HIMVCORP.SALAO = '" & gSalaoCorr & "' "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND HIMVCORP.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & "GROUP BY "
            _SQL = _SQL & "   TabTipo1.Descricao , "
            _SQL = _SQL & "   TabTipo2.Descricao , "
            ' DATA is fixed by the WHERE clause, so grouping by it does not split the counts
            ' further.
            _SQL = _SQL & "   HIMVCORP.DATA "
            _SQL = _SQL & "ORDER BY "
            _SQL = _SQL & "   TabTipo1.Descricao , "
            _SQL = _SQL & "   TabTipo2.Descricao , "
            _SQL = _SQL & "   HIMVCORP.DATA "

            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then
                _Conta = 0
                Do While _Dr.Read

                    _Tr = New HtmlTableRow
                    _Tr.Attributes.Add("class", "tdDetTd")
                    _Tr.Attributes.Add("Tipo", "2")
                    _Td = New HtmlTableCell
                    _Td.Attributes.Add("width", "166")
                    ' The label joins the two type descriptions with a hyphen.
                    _Td.InnerText = gFunMostra(_Dr, "DesTipo1", "") + "-" + gFunMostra(_Dr, "DesTipo2", "")
                    _Tr.Cells.Add(_Td)

                    _Td = New HtmlTableCell
                    _Td.Attributes.Add("width", "78")
                    _Td.Style.Add("text-align", "right")
                    _Td.InnerText = Format(gFunMostra(_Dr, "CONTA", 0), "0")
                    _Tr.Cells.Add(_Td)
                    sprEstat.Rows.Add(_Tr)

                    ' The running total adds the grouped counts, giving the number of comandas
                    ' that pass the filter.
                    _Conta = gFunMostra(_Dr, "CONTA", 0) + _Conta

                Loop
                _Tr = New HtmlTableRow
                _Tr.Attributes.Add("class", "tdDetTd")
                _Tr.Attributes.Add("Tipo", "2")
                _Td = New HtmlTableCell
                _Td.Attributes.Add("width", "166")
                _Td.InnerText = "Total"
                _Tr.Cells.Add(_Td)

                _Td = New HtmlTableCell
                _Td.Attributes.Add("width", "78")
                _Td.Style.Add("text-align", "right")
                _Td.InnerText = Format(_Conta, "0")
                _Tr.Cells.Add(_Td)
                sprEstat.Rows.Add(_Tr)

                _Dr.Close()

            End If

            _Cn.Close()


        End If


    End Sub

    ''' <summary>
    ''' Same pattern as the client-type breakdown, but groups the day's comandas by PERIODO.
    ''' </summary>
    Protected Sub BotGraf2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BotGraf2.Click

        Dim _DataIni As String
        Dim _CodCxa As String

        _DataIni = Request.QueryString("DataFat")
        _CodCxa = Request.QueryString("CodCxa")
        _DataIni = Mid(_DataIni, 7, 4) & Mid(_DataIni, 4, 2) & Mid(_DataIni, 1, 2)
        _DataIni = Replace(_DataIni, "'", "''")
        _CodCxa = Replace(_CodCxa, "'", "''")

        sprEstat_head.Rows.Clear()
        sprEstat.Rows.Clear()

        Dim _Tr As HtmlTableRow
        Dim _Td As HtmlTableCell
        _Tr = New HtmlTableRow
        _Td = New HtmlTableCell
        _Td.Attributes.Add("class", "tblDetCab")
        _Td.Attributes.Add("width", "166")
        _Td.InnerText = "Período"
        _Tr.Cells.Add(_Td)

        _Td = New HtmlTableCell
        _Td.Attributes.Add("class", "tblDetCab")
        _Td.Attributes.Add("width", "78")
        _Td.InnerText = "Qtde"
        _Tr.Cells.Add(_Td)
        sprEstat_head.Rows.Add(_Tr)

        Dim _Cn As SqlConnection

        _Cn = New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), _Cn) Then

            Dim _SQL As String = ""
            Dim _Dr As SqlDataReader = Nothing
            Dim _Conta As Decimal

            _SQL = ""
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "     PERIODO, "
            _SQL = _SQL & "     count(*) AS CONTA "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "     HIMVCORP "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "     DATA = '" & _DataIni & "' AND "
            _SQL = _SQL & "     SALAO = '" & gSalaoCorr & "' "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND HIMVCORP.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & "GROUP BY "
            _SQL = _SQL & "     PERIODO "
            _SQL = _SQL & "ORDER BY "
            _SQL = _SQL & "     PERIODO "

            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then
                _Conta = 0
                Do While _Dr.Read

                    _Tr = New HtmlTableRow
                    _Tr.Attributes.Add("class", "tdDetTd")
                    _Tr.Attributes.Add("Tipo", "2")
                    _Td = New HtmlTableCell
                    _Td.Attributes.Add("width", "166")
                    _Td.InnerText = gFunMostra(_Dr, "PERIODO", "")
                    _Tr.Cells.Add(_Td)

                    _Td = New HtmlTableCell
                    _Td.Attributes.Add("width", "78")
                    _Td.Style.Add("text-align", "right")
                    _Td.InnerText = Format(gFunMostra(_Dr, "CONTA", 0), "0")
                    _Tr.Cells.Add(_Td)
                    sprEstat.Rows.Add(_Tr)

                    _Conta = gFunMostra(_Dr, "CONTA", 0) + _Conta

                Loop
                _Tr = New HtmlTableRow
                _Tr.Attributes.Add("class", "tdDetTd")
                _Tr.Attributes.Add("Tipo", "2")
                _Td = New HtmlTableCell
                _Td.Attributes.Add("width", "166")
                _Td.InnerText = "Total"
                _Tr.Cells.Add(_Td)

                _Td = New HtmlTableCell
                _Td.Attributes.Add("width", "78")
                _Td.Style.Add("text-align", "right")
                _Td.InnerText = Format(_Conta, "0")
                _Tr.Cells.Add(_Td)
                sprEstat.Rows.Add(_Tr)

                _Dr.Close()

            End If

            _Cn.Close()


        End If


    End Sub

    ''' <summary>
    ''' Same pattern again, grouping item rows by service family, so the total counts items rather
    ''' than comandas.
    ''' </summary>
    Protected Sub BotGraf3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BotGraf3.Click

        Dim _DataIni As String
        Dim _CodCxa As String

        _DataIni = Request.QueryString("DataFat")
        _CodCxa = Request.QueryString("CodCxa")
        _DataIni = Mid(_DataIni, 7, 4) & Mid(_DataIni, 4, 2) & Mid(_DataIni, 1, 2)
        _DataIni = Replace(_DataIni, "'", "''")
        _CodCxa = Replace(_CodCxa, "'", "''")

        sprEstat_head.Rows.Clear()
        sprEstat.Rows.Clear()

        Dim _Tr As HtmlTableRow
        Dim _Td As HtmlTableCell
        _Tr = New HtmlTableRow
        _Td = New HtmlTableCell
        _Td.Attributes.Add("class", "tblDetCab")
        _Td.Attributes.Add("width", "166")
        _Td.InnerText = "Serviço"
        _Tr.Cells.Add(_Td)

        _Td = New HtmlTableCell
        _Td.Attributes.Add("class", "tblDetCab")
        _Td.Attributes.Add("width", "78")
        _Td.InnerText = "Qtde"
        _Tr.Cells.Add(_Td)
        sprEstat_head.Rows.Add(_Tr)

        Dim _Cn As SqlConnection

        _Cn = New SqlConnection
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), _Cn) Then

            Dim _SQL As String = ""
            Dim _Dr As SqlDataReader = Nothing
            Dim _Conta As Decimal

            _SQL = ""
            _SQL = _SQL & "SELECT "
            _SQL = _SQL & "     HICADSRV.familia, "
            _SQL = _SQL & "     count(*) AS CONTA "
            _SQL = _SQL & "FROM "
            _SQL = _SQL & "     HIMVITEM "
            _SQL = _SQL & "     LEFT JOIN HICADSRV "
            _SQL = _SQL & "       ON HICADSRV.CODIGO = HIMVITEM.SERV "
            ' The join to HIMVCORP only supplies CodUsuCxa for the cashier filter. Items whose
            ' service has no HICADSRV row share a NULL family and form one group.
            _SQL = _SQL & "     LEFT JOIN HIMVCORP G ON G.SALAO = HIMVITEM.SALAO AND G.CODIGO = HIMVITEM.CODIGO "
            _SQL = _SQL & "WHERE "
            _SQL = _SQL & "     HIMVITEM.DATA = '" & _DataIni & "' AND "
            _SQL = _SQL & "     HIMVITEM.SALAO = '" & gSalaoCorr & "' "
            If _CodCxa <> "000" Then
                _SQL = _SQL & "   AND G.CodUsuCxa  = '" & _CodCxa & "' "
            End If
            _SQL = _SQL & "GROUP BY "
            _SQL = _SQL & "     HICADSRV.FAMILIA "
            _SQL = _SQL & "ORDER BY "
            _SQL = _SQL & "     HICADSRV.FAMILIA "

            If gSubOpenDynaset(_Cn, _SQL, _Dr) Then
                _Conta = 0
                Do While _Dr.Read

                    _Tr = New HtmlTableRow
                    _Tr.Attributes.Add("class", "tdDetTd")
                    _Tr.Attributes.Add("Tipo", "2")
                    _Td = New HtmlTableCell
                    _Td.Attributes.Add("width", "166")
                    _Td.InnerText = gFunMostra(_Dr, "familia", "")
                    _Tr.Cells.Add(_Td)

                    _Td = New HtmlTableCell
                    _Td.Attributes.Add("width", "78")
                    _Td.Style.Add("text-align", "right")
                    _Td.InnerText = Format(gFunMostra(_Dr, "CONTA", 0), "0")
                    _Tr.Cells.Add(_Td)
                    sprEstat.Rows.Add(_Tr)

                    _Conta = gFunMostra(_Dr, "CONTA", 0) + _Conta

                Loop
                _Tr = New HtmlTableRow
                _Tr.Attributes.Add("class", "tdDetTd")
                _Tr.Attributes.Add("Tipo", "2")
                _Td = New HtmlTableCell
                _Td.Attributes.Add("width", "166")
                _Td.InnerText = "Total"
                _Tr.Cells.Add(_Td)

                _Td = New HtmlTableCell
                _Td.Attributes.Add("width", "78")
                _Td.Style.Add("text-align", "right")
                _Td.InnerText = Format(_Conta, "0")
                _Tr.Cells.Add(_Td)
                sprEstat.Rows.Add(_Tr)

                _Dr.Close()

            End If

            _Cn.Close()


        End If


    End Sub

End Class
