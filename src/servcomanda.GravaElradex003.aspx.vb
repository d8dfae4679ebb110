Imports System.Data.SqlClient
Imports System.Web
Imports System.Xml.XPath


Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Saves the totals of one comanda, identified by the CodElradex query-string value, into
    ''' HIMVCORP for the salon in gSalaoCorr. It first refuses a comanda that is already paid. It
    ''' then sums what other comandas hand over to this one through COD_PAG, and writes an audit
    ''' entry for each changed field of a closed comanda. It finishes with a single UPDATE, and all
    ''' input values come from the request query string.
    ''' </summary>
    Sub DPI_GravaElradex003()
        Dim mybd As New SqlClient.SqlConnection
        Dim sMensagemErro   As String
        Dim sSql            As String

        Dim iCodComanda As String

        ' One reader variable serves all four SELECTs, and each block closes it before the next
        ' gSubOpenDynaset call. This way a new query never starts on mybd while the previous
        ' reader is still open.
        Dim oRsComanda As SqlClient.SqlDataReader = Nothing
        Dim dVlTotal As Decimal
        Dim dVlProduto As Decimal
        Dim dVlEstac As Decimal
        Dim dVlServico As Decimal

        ' These hold this comanda's values plus those of the comandas it pays for, and they feed
        ' the Mult* columns. dVlTotalAtual holds products only, as its assignment shows.
        Dim dVlTotalAtual As Decimal
        Dim dVlEstacAtual As Decimal
        Dim dVlServicoAtual As Decimal
        Dim dVlPendenteAtual As Decimal
        Dim dTotalPagamentoMult As Decimal

        ' These hold the values typed for this comanda alone. dTotalParaPagamento is their sum and
        ' becomes VLTOTAL.
        Dim dTotalParaPagamento As Decimal
        Dim dVlProdutoPagamento As Decimal
        Dim dVlEstacPagamento As Decimal
        Dim dVlPendentePagamento   As Decimal
        Dim dVlServicoPagamento    As Decimal
        Dim aSql As String
        Dim sMensagemLogTotal As String

        ' This is True when comandas attached to this one through COD_PAG add up to a nonzero
        ' amount. It decides whether the Mult* columns are filled or set to NULL.
        Dim bPagamentoMult As Boolean

        sMensagemErro = ""
        ' gSubAbreDatabase opens mybd with the session credentials. Each exit below, early or
        ' normal, closes mybd before leaving.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), mybd) Then

            ' The code is kept as a string, and each place it enters SQL doubles its single
            ' quotes. Val(iCodComanda) gives the numeric form handed to the log helper.
            iCodComanda = Request.QueryString("CodElradex")
            'Valida para ver se a comanda não foi finalizada
            sSql = ""
            sSql = sSql + "SELECT "
            sSql = sSql + "   COD_PAG, "
            sSql = sSql + "   VLPAGO "
            sSql = sSql + "FROM "
            sSql = sSql + "   HIMVCORP "
            sSql = sSql + "WHERE "
            sSql = sSql + "   SALAO    = '" + gSalaoCorr + "' AND "
            sSql = sSql + "   CODIGO  = '" + Replace(iCodComanda, "'", "''") + "' "
            ' If no row matches, both checks are skipped and saving goes on. The final UPDATE then
            ' matches no row.
            If gSubOpenDynaset(mybd, sSql, oRsComanda) Then
                If oRsComanda.Read Then
                    ' A non-empty COD_PAG means another comanda already paid this one, so saving
                    ' stops. The reader and the connection are closed here because Exit Sub skips
                    ' the closing code further down.
                    If gFunMostra(oRsComanda, "COD_PAG", "") <> "" Then
                        sMensagemErro = ""
                        sMensagemErro = sMensagemErro + "Erro na rotina de gravação" + vbCrLf
                        sMensagemErro = sMensagemErro + "Esta comanda já foi paga pela comanda Num.:[" + gFunMostra(oRsComanda, "COD_PAG", "") + "]" + vbCr + vbLf
                        sMensagemErro = sMensagemErro + "Favor cancelar a operação para que possa atualizar as informações"
                        oRsComanda.Close()
                        POST_SubMostraAlerta(sMensagemErro, "")
                        mybd.Close()
                        Exit Sub
                    End If

                    ' A nonzero VLPAGO also marks the comanda as paid, with the same early exit as
                    ' above.
                    If gFunMostra(oRsComanda, "VLPAGO", 0) <> 0 Then
                        sMensagemErro = ""
                        sMensagemErro = sMensagemErro + "Erro na rotina de gravação" + vbCrLf
                        sMensagemErro = sMensagemErro + "Esta comanda já foi paga" + vbCrLf
                        sMensagemErro = sMensagemErro + "Favur cancelar a operação para que possa atualizar as informações"
                        oRsComanda.Close()
                        POST_SubMostraAlerta(sMensagemErro, "")
                        mybd.Close()
                        Exit Sub
                    End If
                End If
                oRsComanda.Close()
            End If

            ' gFunVal turns each query-string text into a Decimal. These four parts are this
            ' comanda's own amounts.
            dVlProdutoPagamento         = gFunVal(Request.QueryString("txtTotalProd"))
            dVlEstacPagamento           = gFunVal(Request.QueryString("txtTotalEstac"))
            dVlServicoPagamento         = gFunVal(Request.QueryString("txtTotalServ"))
            dVlPendentePagamento        = gFunVal(Request.QueryString("txtTotalPend"))

            ' Example: products 50, parking 10, services 40 and pending 5 give 105, the value
            ' written to VLTOTAL. The sum is taken before the pending value may be zeroed below,
            ' so pending always counts in VLTOTAL.
            dTotalParaPagamento         = dVlProdutoPagamento + dVlEstacPagamento + dVlServicoPagamento + dVlPendentePagamento

            ' The linked sums start at zero, so a query that fails or finds nothing adds nothing
            ' to the combined totals.
            dVlTotal = 0
            dVlProduto = 0
            dVlEstac = 0
            dVlServico = 0

            'Carrega o total das Comandas pagas por essa comanda
            sSql = ""
            ' SUM runs over every comanda whose COD_PAG equals this code, that is, the comandas
            ' this one pays for.
            sSql = sSql + "SELECT "
            sSql = sSql + "   SUM(HIMVCORP.VLEstac) AS VLEstac, "
            sSql = sSql + "   SUM(HIMVCORP.VlProduto) AS VlProduto "
            sSql = sSql + "FROM "
            sSql = sSql + "   HIMVCORP "
            sSql = sSql + "WHERE "
            sSql = sSql + "   SALAO    = '" + gSalaoCorr + "' AND "
            sSql = sSql + "   COD_PAG  = '" + Replace(iCodComanda, "'", "''") + "' "
            If gSubOpenDynaset(mybd, sSql, oRsComanda) Then
                If oRsComanda.Read Then
                    dVlEstac            = dVlEstac + gFunMostra(oRsComanda, "VLEstac", 0)
                    dVlProduto          = dVlProduto + gFunMostra(oRsComanda, "VlProduto", 0)
                    ' dVlTotal gathers products plus parking of the linked comandas, and the next
                    ' query adds their services. It is used only to set bPagamentoMult.
                    dVlTotal            = dVlTotal + gFunMostra(oRsComanda, "VlProduto", 0) + gFunMostra(oRsComanda, "VLEstac", 0)
                End If
                oRsComanda.Close()
            End If

            'Carrega o total dos serviços das Comandas pagas por essa comanda
            sSql = ""
            ' Services come from HIMVITEM, joined on salon and comanda code. The LEFT JOIN keeps
            ' comandas that have no items, and SUM ignores their NULL VALOR_TOT.
            sSql = sSql + "SELECT "
            sSql = sSql + "   SUM(HIMVITEM.VALOR_TOT) VlServico "
            sSql = sSql + "FROM "
            sSql = sSql + "   HIMVCORP "
            sSql = sSql + "   LEFT JOIN HIMVITEM "
            sSql = sSql + "   ON HIMVITEM.Salao  = HIMVCORP.SALAO AND "
            sSql = sSql + "      HIMVITEM.Codigo = HIMVCORP.CODIGO  "
            sSql = sSql + "WHERE "
            sSql = sSql + "   HIMVCORP.SALAO    = '" + gSalaoCorr + "' AND "
            sSql = sSql + "   HIMVCORP.COD_PAG  = '" + Replace(iCodComanda, "'", "''") + "' "
            If gSubOpenDynaset(mybd, sSql, oRsComanda) Then
                If oRsComanda.Read Then
                    dVlServico          = dVlServico + gFunMostra(oRsComanda, "VlServico", 0)
                    dVlTotal            = dVlTotal + gFunMostra(oRsComanda, "VlServico", 0)
                End If
                oRsComanda.Close()
            End If

            'Verifica se foi mudada a flag para pagamento de mult 
            If dVlTotal <> 0 Then
                ' Any nonzero combined amount switches to multiple payment, a negative one
                ' included.
                bPagamentoMult = True
            Else
                bPagamentoMult = False
            End If

            ' Each own value gets its linked counterpart added. Example: own products 50 plus
            ' linked products 30 give 80. Own parking 10 plus linked 0 gives 10. Pending has no
            ' linked part, so its current value is only this comanda's.
            dVlTotalAtual = dVlProdutoPagamento + dVlProduto
            dVlEstacAtual = dVlEstacPagamento + dVlEstac
            dVlServicoAtual = dVlServicoPagamento + dVlServico
            dVlPendenteAtual = dVlPendentePagamento

            ' Continuing the example with services of 40 own plus 20 linked (60) and pending 5: 80
            ' + 10 + 60 + 5 = 155, which is stored in MultVlTotal.
            dTotalPagamentoMult = dVlTotalAtual + dVlEstacAtual + dVlServicoAtual + dVlPendenteAtual

            ' When txtVlrPago is 0, the pending value to be stored becomes 0. VLTOTAL's sum and
            ' dVlPendenteAtual were taken before this, so both still include the typed pending
            ' amount. Only VlrPendente and its log comparison see the zero.
            If gFunVal(Request.QueryString("txtVlrPago")) = 0 Then
                dVlPendentePagamento = 0
            End If

            ' Each gFunSubGravaLog call returns text that is appended here. The whole string is
            ' then run as SQL in one gSubExecutaSQL call after all comparisons.
            sMensagemLogTotal = ""
            'Carrega o valor Atual da tabela de comanda
            sSql = ""
            ' The stored values are read so that each one can be compared with the value the
            ' UPDATE is about to write.
            sSql = sSql + "SELECT "
            sSql = sSql + "   HIMVCORP.FlaFechado, "
            sSql = sSql + "   HIMVCORP.DESCITEM, "
            sSql = sSql + "   HIMVCORP.VLProduto, "
            sSql = sSql + "   HIMVCORP.VlrPendente, "
            sSql = sSql + "   HIMVCORP.VLEstac, "
            sSql = sSql + "   HIMVCORP.VlrPreVenda, "
            sSql = sSql + "   HIMVCORP.ESTAC, "
            sSql = sSql + "   HIMVCORP.VLTOTAL, "
            sSql = sSql + "   HIMVCORP.VlrPagPreVenda, "
            sSql = sSql + "   HIMVCORP.FlaPagMult, "
            sSql = sSql + "   HIMVCORP.MultVlTotal, "
            sSql = sSql + "   HIMVCORP.MultVlProduto, "
            sSql = sSql + "   HIMVCORP.MultVlEstac, "
            sSql = sSql + "   HIMVCORP.MultVlServ, "
            sSql = sSql + "   HIMVCORP.MultVlPend "
            sSql = sSql + "FROM "
            sSql = sSql + "   HIMVCORP "
            sSql = sSql + "WHERE "
            sSql = sSql + "   SALAO   = '" + gSalaoCorr + "' AND "
            sSql = sSql + "   CODIGO  = '" + Replace(iCodComanda, "'", "''") + "' "
            If gSubOpenDynaset(mybd, sSql, oRsComanda) Then
                If oRsComanda.Read Then
                    ' Log entries are built only when FlaFechado is 1. A comanda that is not
                    ' closed is updated without any entries.
                    If gFunMostra(oRsComanda, "FlaFechado", 0) = 1 Then
                        ' Each comparison below works the same way. The stored value is checked
                        ' against the value the UPDATE will write, and each difference adds one
                        ' entry in the form old to new, formatted with two decimals.
                        If gFunMostra(oRsComanda, "DESCITEM", 0) <> gFunVal(Request.QueryString("TxtDescTotal")) Then
                            aSql = "Desconto de " + Format(gFunMostra(oRsComanda, "DESCITEM", 0), "#,##0.00") + " para " + Format(gFunVal(Request.QueryString("TxtDescTotal")), "#,##0.00")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        If gFunMostra(oRsComanda, "VLProduto", 0) <> dVlProdutoPagamento Then
                            aSql = "Venda de Produtos de " + Format(gFunMostra(oRsComanda, "VLProduto", 0), "#,##0.00") + " para " + Format(dVlProdutoPagamento, "#,##0.00")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        ' The comparison uses the pending value after the possible zeroing, so it
                        ' matches what VlrPendente will hold.
                        If gFunMostra(oRsComanda, "VlrPendente", 0) <> dVlPendentePagamento Then
                            aSql = "Valor Pendura de " + Format(gFunMostra(oRsComanda, "VlrPendente", 0), "#,##0.00") + " para " + Format(dVlPendentePagamento, "#,##0.00")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        If gFunMostra(oRsComanda, "VLEstac", 0) <> dVlEstacPagamento Then
                            aSql = "Valor Estacionamento de " + Format(gFunMostra(oRsComanda, "VLEstac", 0), "#,##0.00") + " para " + Format(dVlEstacPagamento, "#,##0.00")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        ' The parking choice is compared as text, unlike the other fields.
                        If gFunMostra(oRsComanda, "ESTAC", "") <> Request.QueryString("cboESTAC") Then
                            aSql = "Estacionamento de " + gFunMostra(oRsComanda, "ESTAC", "") + " para " + Request.QueryString("cboESTAC")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        ' The stored total is checked against the sum of the four typed parts.
                        If gFunMostra(oRsComanda, "VLTOTAL", 0) <> dTotalParaPagamento Then
                            aSql = "Valor Total de " + Format(gFunMostra(oRsComanda, "VLTOTAL", 0), "#,##0.00") + " para " + Format(dTotalParaPagamento, "#,##0.00")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        If gFunMostra(oRsComanda, "VlrPagPreVenda", 0) <> gFunVal(Request.QueryString("txtVlrPrePago")) Then
                            aSql = "Pre venda de " + Format(gFunMostra(oRsComanda, "VlrPagPreVenda", 0), "#,##0.00") + " para " + Format(gFunVal(Request.QueryString("txtVlrPrePago")), "#,##0.00")
                            sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                        End If

                        ' In multiple-payment mode, the switch is logged when FlaPagMult was 0.
                        ' Each Mult* column is then compared with its new combined value.
                        If bPagamentoMult Then
                            If gFunMostra(oRsComanda, "FlaPagMult", 0) = 0 Then
                                aSql = "Mudado para pagamento de varias comandas "
                                sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                            End If
                            If gFunMostra(oRsComanda, "MultVlTotal", 0) <> dTotalPagamentoMult Then
                                aSql = "(MULT) Valor Total de " + Format(gFunMostra(oRsComanda, "MultVlTotal", 0), "#,##0.00") + " para " + Format(dTotalPagamentoMult, "#,##0.00")
                                sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                            End If
                            If gFunMostra(oRsComanda, "MultVlProduto", 0) <> dVlTotalAtual Then
                                aSql = "(MULT) Venda Produtos de " + Format(gFunMostra(oRsComanda, "MultVlProduto", 0), "#,##0.00") + " para " + Format(dVlTotalAtual, "#,##0.00")
                                sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                            End If
                            If gFunMostra(oRsComanda, "MultVlEstac", 0) <> dVlEstacAtual Then
                                aSql = "(MULT) Estacionamento de " + Format(gFunMostra(oRsComanda, "MultVlEstac", 0), "#,##0.00") + " para " + Format(dVlEstacAtual, "#,##0.00")
                                sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                            End If
                            If gFunMostra(oRsComanda, "MultVlServ", 0) <> dVlServicoAtual Then
                                aSql = "(MULT) Venda Servicos de " + Format(gFunMostra(oRsComanda, "MultVlServ", 0), "#,##0.00") + " para " + Format(dVlServicoAtual, "#,##0.00")
                                sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                            End If
                            If gFunMostra(oRsComanda, "MultVlPend", 0) <> dVlPendenteAtual Then
                                aSql = "(MULT) Pendentes de " + Format(gFunMostra(oRsComanda, "MultVlPend", 0), "#,##0.00") + " para " + Format(dVlPendenteAtual, "#,##0.00")
                                sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                            End If

                        Else

                            ' When leaving multiple-payment mode, entries are written only if
                            ' FlaPagMult was 1. Each nonzero Mult* column is logged as changing to
                            ' 0, while the UPDATE stores NULL.
                            If gFunMostra(oRsComanda, "FlaPagMult", 0) = 1 Then
                                If gFunMostra(oRsComanda, "MultVlTotal", 0) <> 0 Then
                                    aSql = "(MULT) Valor Total de " + Format(gFunMostra(oRsComanda, "MultVlTotal", 0), "#,##0.00") + " para " + Format(0, "#,##0.00")
                                    sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                                End If
                                If gFunMostra(oRsComanda, "MultVlProduto", 0) <> 0 Then
                                    aSql = "(MULT) Venda Produtos de " + Format(gFunMostra(oRsComanda, "MultVlProduto", 0), "#,##0.00") + " para " + Format(0, "#,##0.00")
                                    sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                                End If
                                If gFunMostra(oRsComanda, "MultVlEstac", 0) <> 0 Then
                                    aSql = "(MULT) Estacionamento de " + Format(gFunMostra(oRsComanda, "MultVlEstac", 0), "#,##0.00") + " para " + Format(0, "#,##0.00")
                                    sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                                End If
                                If gFunMostra(oRsComanda, "MultVlServ", 0) <> 0 Then
                                    aSql = "(MULT) Venda Servicos de " + Format(gFunMostra(oRsComanda, "MultVlServ", 0), "#,##0.00") + " para " + Format(0, "#,##0.00")
                                    sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                                End If
                                If gFunMostra(oRsComanda, "MultVlPend", 0) <> 0 Then
                                    aSql = "(MULT) Pendentes de " + Format(gFunMostra(oRsComanda, "MultVlPend", 0), "#,##0.00") + " para " + Format(0, "#,##0.00")
                                    sMensagemLogTotal = sMensagemLogTotal + gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", aSql, iCodComanda, Val(iCodComanda))
                                End If
                            End If
                        End If

                    End If
                End If
                ' The reader is closed before the log SQL runs on the same connection. The log is
                ' written before the UPDATE, so its entries remain even if the UPDATE then fails.
                oRsComanda.Close()
                If sMensagemLogTotal <> "" Then
                    gSubExecutaSQL(mybd, sMensagemLogTotal)
                End If
            End If
            'Atualiza o valor Total
            sSql = ""
            ' The SET list is built as column = value entries, each ended by " ;" and vbNullChar,
            ' and is handed as a whole to gFunInsertUpdate. Str is used for the numbers because it
            ' always writes a period as the decimal separator, whatever the current culture, and
            ' SQL literals need that.
            sSql = sSql + "DESCITEM       =  " + Str(gFunVal(Request.QueryString("TxtDescTotal"))) + " ;" + vbNullChar
            sSql = sSql + "VLProduto      =  " + Str(dVlProdutoPagamento) + " ;" + vbNullChar
            sSql = sSql + "VlrPendente    =  " + Str(dVlPendentePagamento) + " ;" + vbNullChar
            sSql = sSql + "VLEstac        =  " + Str(dVlEstacPagamento) + " ;" + vbNullChar
            ' This is the only text value in the list, so its single quotes are doubled.
            sSql = sSql + "ESTAC          = '" + Replace(Request.QueryString("cboESTAC"), "'", "''") + "' ;" + vbNullChar
            sSql = sSql + "VLTOTAL        =  " + Str(dTotalParaPagamento) + " ;" + vbNullChar
            sSql = sSql + "VlrPreVenda    =  " + Str(gFunVal(Request.QueryString("txtTotalPreVda"))) + " ;" + vbNullChar
            sSql = sSql + "VlrPagPreVenda =  " + Str(gFunVal(Request.QueryString("txtVlrPrePago"))) + " ;" + vbNullChar + " "
            If bPagamentoMult Then
                ' The paying comanda is itself not paid by another one, so its own COD_PAG is set
                ' to NULL.
                sSql = sSql + "COD_PAG         =  NULL ;" + vbNullChar + " "

                sSql = sSql + "FlaPagMult      =  1 ;" + vbNullChar + " "
                sSql = sSql + "MultVlTotal     =  " + Str(dTotalPagamentoMult) + " ;" + vbNullChar + " "
                sSql = sSql + "MultVlProduto   =  " + Str(dVlTotalAtual) + " ;" + vbNullChar + " "
                sSql = sSql + "MultVlEstac     =  " + Str(dVlEstacAtual) + " ;" + vbNullChar + " "
                sSql = sSql + "MultVlServ      =  " + Str(dVlServicoAtual) + " ;" + vbNullChar + " "
                sSql = sSql + "MultVlPend      =  " + Str(dVlPendenteAtual) + " ;" + vbNullChar + " "
            Else
                ' Without linked comandas, FlaPagMult and every Mult* column are set to NULL.
                sSql = sSql + "FlaPagMult      =  NULL ;" + vbNullChar + " "
                sSql = sSql + "MultVlTotal     =  NULL ;" + vbNullChar + " "
                sSql = sSql + "MultVlProduto   =  NULL ;" + vbNullChar + " "
                sSql = sSql + "MultVlEstac     =  NULL ;" + vbNullChar + " "
                sSql = sSql + "MultVlServ      =  NULL ;" + vbNullChar + " "
                sSql = sSql + "MultVlPend      =  NULL ;" + vbNullChar + " "

            End If
            aSql = ""
            aSql = aSql + "UPDATE "
            aSql = aSql + "   HIMVCORP "
            aSql = aSql + "SET "
            ' gFunInsertUpdate(sSql, 1) turns the separated list into the text placed after SET.
            aSql = aSql + "   " + gFunInsertUpdate(sSql, 1) + " "
            aSql = aSql + "WHERE "
            aSql = aSql + "   SALAO     = '" + gSalaoCorr + "' AND "
            aSql = aSql + "   CODIGO    = '" + Replace(iCodComanda, "'", "''") + "' "
            aSql = aSql + " "
            aSql = aSql + "FIM: "
            ' On success POST_XML receives sMensagemErro, which is still empty here because every
            ' path that fills it exits earlier.
            If gSubExecutaSQL(mybd, aSql) Then
                POST_XML(sMensagemErro)
            Else
                POST_SubMostraAlerta("GRAVANDO COMANDA:" + gsErro, "")
            End If
            mybd.Close()
        Else
            ' When the connection cannot be opened, no query runs. The message and return URL are
            ' left in Session for POST_SubMostraErro.
            Session("Message") = "Erro ao abrir BD: " + gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
