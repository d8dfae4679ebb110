Imports System.Data.SqlClient

Partial Public Class servcomanda
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Receives the payment of one comanda, named by the request key CodElradex, optionally
    ''' together with the additional comandas ticked as ChkDemAdi_ keys. It first validates the
    ''' posted amounts in memory, then re-checks the stored state inside one SQL batch. After that
    ''' it writes header, card, payment, tip and appointment rows in several batches that share one
    ''' transaction opened on the connection. Any failure shows an alert, rolls back while a
    ''' transaction is open, closes the connection and leaves.
    ''' </summary>
    Sub DPI_GravaElradex004()

        Dim bd As New SqlConnection
        Dim sRetorno_XML As String = ""

        'Abre Conexao 
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), bd) = True Then

            'Verifica se tem permissao
            If SEG_PegaHabSalao(bd, Session("gsUserID"), "CMDREC") = False Then
                ' Without the CMDREC permission for the session user, nothing is read or written.
                ' Like every early exit below, this one closes the connection before leaving the
                ' method.
                POST_SubMostraAlerta("Você não tem autorização de fazer o recebimento", "")
                bd.Close()
                Exit Sub
            End If

            ' One reader variable serves all three lookups below. Each path closes it before the
            ' next gSubOpenDynaset call, because a SqlConnection without multiple active result
            ' sets allows only one open reader at a time.
            Dim Reader As SqlClient.SqlDataReader = Nothing
            Dim CodElradex As String
            ' i and ContParc are reused as counters in many unrelated loops. ContParc serves the
            ' tip-key scan, the debit quantity, the cheque slots and the credit installments, so
            ' its value never carries meaning from one section to the next.
            Dim i As Int64, ContParc As Int64
            ' sSQLLog collects audit SQL, which is written only when the stored header was already
            ' closed. bFlaFechado comes from the stored header and bFlaMulti from the ticked
            ' ChkDemAdi_ keys. Both are set once and steer most of the later branching.
            Dim sHistorico_Log As String, sSQLLog As String, bFlaFechado As Boolean, bFlaMulti As Boolean
            Dim QtdParc As Int64
            ' VlrRateio, VlUltParc and vl are used only to split a credit card amount into
            ' installments, in the credit section near the end.
            Dim VlrRateio As Decimal, VlUltParc As Decimal, vl As Decimal
            Dim sSql As String

            ' The comanda code comes from the query string with each single quote doubled, because
            ' it is pasted directly into string literals in every SQL statement below. Wherever a
            ' numeric CodMov or log key is needed, Val(CodElradex) is used instead.
            CodElradex = Replace(Request.QueryString("CodElradex"), "'", "''")

            'Confere se a comanda não está paga
            sSql = ""
            ' This first lookup runs outside any transaction. It rejects a comanda that already
            ' shows a payer (COD_PAG) or a paid value. If no header row is found, both checks are
            ' skipped and processing continues.
            sSql = sSql & "SELECT "
            sSql = sSql & "   COD_PAG, "
            sSql = sSql & "   VLPAGO "
            sSql = sSql & "FROM "
            sSql = sSql & "   HIMVCORP "
            sSql = sSql & "WHERE "
            sSql = sSql & "   SALAO    = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   CODIGO  = '" & CodElradex & "' "

            If gSubOpenDynaset(bd, sSql, Reader) Then
                If Reader.Read Then
                    ' A non-empty COD_PAG means another comanda already took this one as an
                    ' additional comanda, and the message names that payer. The payer check comes
                    ' first, so a comanda with both a payer and a paid value gets this message.
                    If gFunMostra(Reader, "COD_PAG", "") <> "" Then
                        Dim smsg As String
                        smsg = ""
                        smsg = smsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        smsg = smsg + "Esta comanda já foi paga pela comanda Num.:[" + gFunMostra(Reader, "COD_PAG", "") + "]" + Chr(13) + Chr(10)
                        smsg = smsg & "Favor cancelar a operação para que possa atualizar as informações"
                        Reader.Close()
                        POST_SubMostraAlerta(smsg, "")
                        bd.Close()
                        Exit Sub
                    ElseIf gFunMostra(Reader, "VLPAGO", 0) <> 0 Then
                        Dim smsg As String
                        smsg = ""
                        smsg = smsg & "Erro na rotina de gravação" & Chr(13) & Chr(10)
                        smsg = smsg & "Esta comanda já foi paga" & Chr(13) & Chr(10)
                        smsg = smsg & "Favor cancelar a operação para que possa atualizar as informações"
                        Reader.Close()
                        POST_SubMostraAlerta(smsg, "")
                        bd.Close()
                        Exit Sub
                    End If
                End If
                ' Reached when no row was found or neither condition held; the reader must be
                ' closed here before the next query reuses it.
                Reader.Close()
            End If


            'Pedura
            sSQLLog = ""
            ' Both flags start false and are only ever raised further down, never lowered.
            bFlaFechado = False
            bFlaMulti = False

            ' When gnParFechaPend is off, one payment may not both settle pending amounts
            ' (txtTotalPend) and leave a new pending amount (txtVlrPendura). For example, 30
            ' pending with 20 of new pendura is refused, while either one alone passes.
            If Not gnParFechaPend Then
                If gFunVal(Request.QueryString("txtTotalPend")) > 0 And gFunVal(Request.QueryString("txtVlrPendura")) > 0 Then
                    POST_SubMostraAlerta("Não se pode pagar uma conta pendente com outra pendencia", "")
                    bd.Close()
                    Exit Sub
                End If
            End If

            'Se for POS, sempre vai cair aqui verifica se existe algum serviço em aberto
            If gStandAlone = 0 Then
                ' Early check for open appointments. FlaAberto <= 1 counts the values 0 and 1,
                ' while rows whose FlaAberto is NULL do not satisfy the comparison. A variant of
                ' this rule is repeated inside the write batch so it is enforced again at write
                ' time.
                sSql = ""
                sSql = sSql & "SELECT "
                sSql = sSql & "   count(*) AS QTD "
                sSql = sSql & "FROM "
                sSql = sSql & "   AgeCliente "
                sSql = sSql & "WHERE "
                sSql = sSql & "   Salao      = '" & gSalaoCorr & "'  AND "
                sSql = sSql & "   CodElradex  = '" & CodElradex & "'  AND "
                sSql = sSql & "   FlaAberto <= 1  "

                If gSubOpenDynaset(bd, sSql, Reader) Then
                    If Reader.Read Then
                        If gFunMostra(Reader, "QTD", 0) > 0 Then
                            Reader.Close()
                            POST_SubMostraAlerta("Esta comanda não pode ser fechada pois há serviços em aberto, verifique", "")
                            bd.Close()
                            Exit Sub
                        End If
                    End If
                    Reader.Close()
                End If
            End If


            'Valida o pagamento
            If (gFunVal(Request.QueryString("txtVlrPago")) < gFunVal(Request.QueryString("txtPrecoTotal"))) Then
                ' The amount paid must cover the price total. Equal values pass: 100 paid on a 100
                ' total is accepted, and 99.99 is not.
                POST_SubMostraAlerta("Valor do pagamento inválido", "")
                bd.Close()
                Exit Sub
            End If

            'Verifica o Troco
            If (gFunVal(Request.QueryString("txtVlrTroco")) > 500 Or gFunVal(Request.QueryString("txtVlrTroco")) < 0) Then
                ' Change must lie between 0 and 500 inclusive. 500 passes, while 500.01 and any
                ' negative value are refused.
                POST_SubMostraAlerta("Valor do troco inválido", "txtVlrTroco")
                bd.Close()
                Exit Sub
            End If

            ' What remains after change must at least cover the card amounts, so change can only
            ' come from non-card money. Example: 150 paid, 20 change, 100 credit and 40 debit
            ' gives 130 < 140, which is refused. With 10 change, 140 is not less than 140, and it
            ' passes.
            If (gFunVal(Request.QueryString("txtVlrPago")) - gFunVal(Request.QueryString("txtVlrTroco"))) < (gFunVal(Request.QueryString("txtVlrCartaoDeb")) + gFunVal(Request.QueryString("txtVlrCartao"))) Then
                POST_SubMostraAlerta("Não se pode ter troco com cartão de crédito", "txtVlrTroco")
                bd.Close()
                Exit Sub
            End If

            If (gFunVal(Request.QueryString("txtCaixinha")) < 0) Then
                ' A negative tip total is refused. The alert points at the change field, not the
                ' tip field.
                POST_SubMostraAlerta("Valor do Troco inválido, verifique o troco.", "txtVlrTroco")
                bd.Close()
                Exit Sub
            End If

            'Conferir se a soma das caixinhas está correta para os profissionais. A soma total das caixinhas dadas com as gorjetas
            Dim VlrSomaCaixinha As New Decimal
            ' Adds up every query key that starts with the 13-character prefix VLR_CAIXINHA_. The
            ' per-professional tips must equal txtCaixinha exactly: 10 + 5 against a total of 15
            ' passes, and against 20 it is refused. With no tip keys the sum is 0, so txtCaixinha
            ' must also be 0.
            VlrSomaCaixinha = 0

            For ContParc = 0 To Request.QueryString.Count - 1
                If Mid(Request.QueryString.Keys(ContParc), 1, 13) = "VLR_CAIXINHA_" Then
                    VlrSomaCaixinha += gFunVal(Request.QueryString(Request.QueryString.Keys(ContParc)))
                End If
            Next

            If VlrSomaCaixinha <> gFunVal(Request.QueryString("txtCaixinha")) Then
                POST_SubMostraAlerta("A soma das gorjetas distribuido pelos profissionais está diferente do total da gorjeta indicada.", "txtCaixinha")
                bd.Close()
                Exit Sub
            End If


            ' A deposit amount needs a deposit account, and the value "0" in cboCtaDep0 means none
            ' was chosen. Only slot 0 of the account combo is read anywhere in this method.
            If gFunVal(Request.QueryString("txtVlrDeposito")) > 0 Then
                If Request.QueryString("cboCtaDep0") = "0" Then
                    POST_SubMostraAlerta("Falta a conta depósito!", "txtVlrDeposito")
                    bd.Close()
                    Exit Sub
                End If
            End If

            'Validando as operadoras de débito
            Dim iCartao As New Int64
            ' The form has four debit slots, 0 to 3, keyed by VlrPagCartaoDeb and cboOperVista
            ' followed by the slot number; Trim turns the counter into its digit text. A slot with
            ' a positive amount needs an operator other than "0", and the slot amounts must add up
            ' to txtVlrCartaoDeb.
            Dim GetTotCartao As New Decimal
            GetTotCartao = 0
            For iCartao = 0 To 3
                If (gFunVal(Request.QueryString("VlrPagCartaoDeb" & Trim(iCartao))) > 0) Then
                    If Request.QueryString("cboOperVista" & Trim(iCartao)) = "0" Then
                        POST_SubMostraAlerta("Falta Operadora de pagamento com cartão de débito!", "txtVlrCartaoDeb")
                        bd.Close()
                        Exit Sub
                    End If
                End If
                ' Every slot amount is added, positive or not, so a negative slot lowers the sum
                ' compared below.
                GetTotCartao += gFunVal(Request.QueryString("VlrPagCartaoDeb" & Trim(iCartao)))
            Next

            If GetTotCartao <> gFunVal(Request.QueryString("txtVlrCartaoDeb")) Then
                POST_SubMostraAlerta("A Soma do recebimento de cartão está divergente com o total!", "txtVlrCartaoDeb")
                bd.Close()
                Exit Sub
            End If


            'Validando as operadoras de crédito
            GetTotCartao = 0
            ' Applies the same four-slot rule to credit cards, using VlrPagCartao and cboOperadora
            ' and comparing against txtVlrCartao. GetTotCartao was reset just above so the debit
            ' sum does not carry over.
            For iCartao = 0 To 3
                If (gFunVal(Request.QueryString("VlrPagCartao" & Trim(iCartao))) > 0) Then
                    If Request.QueryString("cboOperadora" & Trim(iCartao)) = "0" Then
                        POST_SubMostraAlerta("Falta Operadora de pagamento com cartão de crédito!", "VlrPagCartao")
                        bd.Close()
                        Exit Sub
                    End If
                End If
                GetTotCartao += gFunVal(Request.QueryString("VlrPagCartao" & Trim(iCartao)))
            Next

            If GetTotCartao <> gFunVal(Request.QueryString("txtVlrCartao")) Then
                POST_SubMostraAlerta("A Soma do recebimento de cartão está divergente com o total!", "txtVlrCartao")
                bd.Close()
                Exit Sub
            End If

            'Verifica se vai fechar Multi Comanda
            sSql = ""
            ' Reads the stored FlaFechado before the header update further down sets it to 1. Only
            ' a stored value of 1 turns on the audit-log block, and a missing row leaves
            ' bFlaFechado false.
            sSql = sSql & "SELECT "
            sSql = sSql & "   FlaFechado "
            sSql = sSql & "FROM "
            sSql = sSql & "   HIMVCORP "
            sSql = sSql & "WHERE "
            sSql = sSql & "   SALAO    = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   CODIGO   = '" & CodElradex & "' "

            If gSubOpenDynaset(bd, sSql, Reader) Then
                If Reader.Read Then
                    If gFunMostra(Reader, "FlaFechado", 0) = 1 Then
                        bFlaFechado = True
                    End If
                End If
                Reader.Close()
            End If

            ' bFlaMulti becomes true when any key starting with the 10-character prefix ChkDemAdi_
            ' carries the value 1. The flag then selects the Mult* header columns, the ValorMult
            ' payment column and the RateiaPagto call.
            For i = 0 To Request.QueryString.Count - 1
                If Mid(Request.QueryString.Keys(i), 1, 10) = "ChkDemAdi_" Then
                    If Request.QueryString(Request.QueryString.Keys(i)) = 1 Then
                        bFlaMulti = True
                    End If
                End If
            Next


            'Verifica se pode fechar as comandas adicionais
            sSql = ""
            ' From here to the FIM label, a single SQL batch is built. @TotalAPAgar and the FIM
            ' label exist only inside that batch, so these statements must stay in one string and
            ' run in one call. Each failing check raises an error at severity 16 and jumps to FIM,
            ' skipping everything after it, including the header update.
            sSql = sSql & "DECLARE "
            sSql = sSql & "   @TotalAPAgar MONEY "

            With Request
                Dim GetCod As String
                For i = 0 To .QueryString.Count - 1
                    If Mid(.QueryString.Keys(i), 1, 10) = "ChkDemAdi_" Then
                        If .QueryString(.QueryString.Keys(i)) = 1 Then
                            ' The characters after the 10-character prefix are the additional
                            ' comanda code: key ChkDemAdi_1234 gives 1234. It is quoted the same
                            ' way as CodElradex.
                            GetCod = Replace(Mid(.QueryString.Keys(i), 11), "'", "''")
                            ' For each ticked additional comanda, the batch refuses it if it
                            ' already has a paid value, a pending value or its own parking value.
                            ' COALESCE makes a NULL column count as 0, and a comanda with no
                            ' header row yields NULL from the subquery, which does not trigger
                            ' these checks.
                            sSql = sSql & "IF (SELECT COALESCE(VLPAGO, 0) " & _
                                            "FROM HIMVCORP " & _
                                            "WHERE SALAO = '" & gSalaoCorr & "' AND " & _
                                                    "CODIGO    = '" & GetCod & "' " & _
                                                ") <> 0 "
                            sSql = sSql & "   BEGIN "
                            sSql = sSql & "   RAISERROR('Operação cancelada pois a comanda adicional [" & GetCod & "] já foi fechada', 16,1)"
                            sSql = sSql & "   GOTO FIM "
                            sSql = sSql & "   END "

                            sSql = sSql & "IF (SELECT COALESCE(VlrPendente, 0) " & _
                                            "FROM HIMVCORP " & _
                                            "WHERE SALAO = '" & gSalaoCorr & "' AND " & _
                                                    "CODIGO = '" & GetCod & "' " & _
                                                ") <> 0 "
                            sSql = sSql & "   BEGIN "
                            sSql = sSql & "   RAISERROR('Operação cancelada pois a comanda adicional [" & GetCod & "] tem conta em aberto', 16,1)"
                            sSql = sSql & "   GOTO FIM "
                            sSql = sSql & "   END "

                            'Para não perder o valor do estacionamento que é zoado
                            sSql = sSql & "IF (SELECT COALESCE(VLEstac, 0) " & _
                                            "FROM HIMVCORP " & _
                                            "WHERE SALAO = '" & gSalaoCorr & "' AND " & _
                                                    "CODIGO = '" & GetCod & "' " & _
                                                ") <> 0 "
                            sSql = sSql & "   BEGIN "
                            ' Parking is accepted only on the paying comanda. The parking posted
                            ' for it is added to the expected total further down.
                            sSql = sSql & "   RAISERROR('O valor do estacionamento só deverá ser informado na comanda pagadora [" & GetCod & "]', 16,1)"
                            sSql = sSql & "   GOTO FIM "
                            sSql = sSql & "   END "

                            ' Rebuilds the additional comanda's total from its HIMVITEM lines plus
                            ' unposted stock sales in StMovItemDpi (TipMov VEND, SeqEmp 1, store
                            ' gCtaCtbEstoque, CodMov equal to the numeric code), and requires it
                            ' to match the stored VLTOTAL. Example: items 80 plus stock 20 must
                            ' equal a VLTOTAL of 100; otherwise the user is told to save that
                            ' comanda again.
                            sSql = sSql & "SELECT @TotalAPAgar = COALESCE(SUM(B.VALOR_TOT),0) "
                            sSql = sSql & "FROM HIMVCORP A LEFT JOIN HIMVITEM B ON B.Salao  = A.SALAO AND B.Codigo = A.CODIGO  "
                            sSql = sSql & "WHERE A.SALAO  = '" & gSalaoCorr & "' AND A.CODIGO  = '" & GetCod & "' "

                            'Os valores do complemento de estoque não tem ainda lançado porque não foram pagos
                            sSql = sSql & "SELECT @TotalAPAgar = @TotalAPAgar + COALESCE(SUM(A.VlrTotal),0) "
                            sSql = sSql & "FROM StMovItemDpi A "
                            ' Str(Val(GetCod)) turns the code into a number, so a code of 00123
                            ' matches CodMov 123. Str also adds a leading space for positive
                            ' numbers, which SQL ignores.
                            sSql = sSql & "WHERE A.TipMov  = 'VEND' AND A.SeqEmp  = 1  AND A.CodLoj  = " & Trim(gCtaCtbEstoque) & " AND A.CodMov  = " & Str(Val(GetCod)) & " "

                            'Compara para ver se está tudo totalizado
                            sSql = sSql & "IF (SELECT COALESCE(A.VLTOTAL, 0) FROM HIMVCORP A WHERE A.SALAO = '" & gSalaoCorr & "' AND A.CODIGO = '" & GetCod & "' ) <> @TotalAPAgar "
                            sSql = sSql & "   BEGIN "
                            sSql = sSql & "   RAISERROR('Operação cancelada pois a comanda [" & GetCod & "] está sem totalização, entre na comanda e click no botão salvar', 16,1)"
                            sSql = sSql & "   GOTO FIM "
                            sSql = sSql & "   END "
                        End If
                    End If

                Next i

                'Forçando a apontar as comandas adicionais para a pagadora
                For i = 0 To .QueryString.Count - 1
                    ' The COD_PAG links are appended only after every per-comanda check, so a
                    ' refused comanda stops the batch before any link is written. From this
                    ' statement on, the rows whose COD_PAG equals this comanda are its additional
                    ' comandas, and every later total, payment insert and appointment update finds
                    ' them that way.
                    If Mid(.QueryString.Keys(i), 1, 10) = "ChkDemAdi_" Then
                        If .QueryString(.QueryString.Keys(i)) = 1 Then
                            GetCod = Replace(Mid(.QueryString.Keys(i), 11), "'", "''")
                            sSql = sSql & "UPDATE HIMVCORP SET COD_PAG = '" & CodElradex & "' WHERE SALAO   = '" & gSalaoCorr & "' AND CODIGO  = '" & GetCod & "' "
                        End If
                    End If
                Next i

            End With
            ' Resets the accumulator after the per-comanda checks so the payment total below
            ' starts from zero.
            sSql = sSql & "SELECT @TotalAPAgar = 0 "

            'Se for POS, sempre vai cair aqui. Verifica se existe algum serviço em aberto
            If gStandAlone = 0 Then
                ' In-batch repeat of the open-appointment check, but using COALESCE(FlaAberto, 0)
                ' < 2. A NULL FlaAberto therefore counts as open here, unlike the earlier lookup
                ' that used <= 1.
                sSql = sSql & "IF ("
                sSql = sSql & "   SELECT "
                sSql = sSql & "      COUNT(*) "
                sSql = sSql & "   FROM "
                sSql = sSql & "      AgeCliente "
                sSql = sSql & "   WHERE "
                sSql = sSql & "      AgeCliente.Salao     = '" & gSalaoCorr & "'  AND "
                sSql = sSql & "      AgeCliente.CodElradex = '" & CodElradex & "'  AND "
                sSql = sSql & "      COALESCE(AgeCliente.FlaAberto, 0) < 2 "
                sSql = sSql & "    ) > 0 "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   RAISERROR('Esta Comanda não pode ser fechado pois ainda está aberto no terminal do profissional. Verifique.', 16,1)"
                sSql = sSql & "   GOTO FIM "
                sSql = sSql & "   END "
                sSql = sSql & " "
            End If

            'Não fecha mais porque nao tem pagamento            
            If Val(Request.QueryString("mFlaPagOutDem")) = 0 Then
                ' When mFlaPagOutDem is zero or absent, a comanda that is itself linked to another
                ' payer cannot be paid here. A non-zero mFlaPagOutDem skips this check.
                sSql = sSql & "IF ("
                sSql = sSql & "   SELECT "
                sSql = sSql & "      COALESCE(COD_PAG, '') "
                sSql = sSql & "   FROM "
                sSql = sSql & "      HIMVCORP "
                sSql = sSql & "   WHERE "
                sSql = sSql & "      SALAO     = '" & gSalaoCorr & "' AND "
                sSql = sSql & "      CODIGO    = '" & CodElradex & "' "
                sSql = sSql & "    ) <> '' "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   RAISERROR('Operação cancelada pois esta comanda vai ser paga por outra comanda', 16,1)"
                sSql = sSql & "   GOTO FIM "
                sSql = sSql & "   END "
            End If

            'Se não tiver troco, gorjeta, nem deposito, retornar ao modo original
            If gFunVal(Request.QueryString("txtVlrPago")) - gFunVal(Request.QueryString("txtVlrTroco")) - gFunVal(Request.QueryString("txtCaixinha")) <> 0 Then

                'Se for POS, sempre vai cair aqui. Verifica se existe algum serviço em aberto
                If gStandAlone = 0 Then
                    ' Third open-appointment check, using the same FlaAberto <= 1 rule as the
                    ' first lookup. It is emitted only on this path.
                    sSql = sSql & "IF ("
                    sSql = sSql & "   SELECT "
                    sSql = sSql & "      count(*) "
                    sSql = sSql & "   FROM "
                    sSql = sSql & "      AgeCliente "
                    sSql = sSql & "   WHERE "
                    sSql = sSql & "      Salao      = '" & gSalaoCorr & "'  AND "
                    sSql = sSql & "      CodElradex  = '" & CodElradex & "'  AND "
                    sSql = sSql & "      FlaAberto <= 1  "
                    sSql = sSql & "    ) > 0 "
                    sSql = sSql & "   BEGIN "
                    sSql = sSql & "   RAISERROR('Esta comanda não pode ser fechado pois há serviços em aberto, verifique ', 16,1)"
                    sSql = sSql & "   GOTO FIM "
                    sSql = sSql & "   END "
                End If

                ' This whole block runs only when paid minus change minus tip is non-zero; a net
                ' amount of zero skips the total comparison entirely. @TotalAPAgar starts from
                ' this comanda's item totals minus its prepaid items, matched in HIMVITEMPRE by
                ' salon, CODBAI and SERV.
                sSql = sSql & "SELECT "
                sSql = sSql & "   @TotalAPAgar = COALESCE(SUM(HIMVITEM.VALOR_TOT),0) - COALESCE(SUM(HIMVITEMPRE.VALOR_TOT),0) "
                sSql = sSql & "FROM "
                sSql = sSql & "   HIMVCORP "
                sSql = sSql & "   LEFT JOIN HIMVITEM "
                sSql = sSql & "      ON HIMVITEM.Salao  = HIMVCORP.SALAO AND "
                sSql = sSql & "         HIMVITEM.Codigo = HIMVCORP.CODIGO  "
                sSql = sSql & "   LEFT JOIN HIMVITEMPRE "
                sSql = sSql & "     ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND "
                sSql = sSql & "        HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND "
                sSql = sSql & "        HIMVITEMPRE.SERV   = HIMVITEM.SERV "
                sSql = sSql & "WHERE "
                sSql = sSql & "   HIMVCORP.SALAO  = '" & gSalaoCorr & "' AND "
                sSql = sSql & "   HIMVCORP.CODIGO  = '" & CodElradex & "' "
                sSql = sSql & " "

                'Somando os tras que estão com Devedor preenchido
                sSql = sSql & "SELECT "
                ' Adds items minus prepaid items for every comanda linked through COD_PAG. The
                ' links set earlier in this same batch are already visible here, so the newly
                ' ticked comandas count.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + COALESCE(SUM(HIMVITEM.VALOR_TOT),0) - COALESCE(SUM(HIMVITEMPRE.VALOR_TOT),0) "
                sSql = sSql & "FROM "
                sSql = sSql & "   HIMVCORP "
                sSql = sSql & "   LEFT JOIN HIMVITEM "
                sSql = sSql & "      ON HIMVITEM.Salao  = HIMVCORP.SALAO AND "
                sSql = sSql & "         HIMVITEM.Codigo = HIMVCORP.CODIGO  "
                sSql = sSql & "   LEFT JOIN HIMVITEMPRE "
                sSql = sSql & "     ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND "
                sSql = sSql & "        HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND "
                sSql = sSql & "        HIMVITEMPRE.SERV   = HIMVITEM.SERV "
                sSql = sSql & "WHERE "
                sSql = sSql & "   HIMVCORP.SALAO  = '" & gSalaoCorr & "' AND "
                sSql = sSql & "   HIMVCORP.COD_PAG  = '" & CodElradex & "' "

                sSql = sSql & "SELECT "
                ' Subtracts the posted prepaid amount. Str writes decimals with a dot and no
                ' grouping, which is how posted amounts become numeric SQL literals throughout
                ' this method.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar - " & Str(gFunVal(Request.QueryString("txtVlrPrePago"))) & "  "
                sSql = sSql & " "
                sSql = sSql & "SELECT "
                ' Adds unposted stock sales whose CodMov equals this comanda's numeric code.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + COALESCE(SUM(VlrTotal),0) "
                sSql = sSql & "FROM "
                sSql = sSql & "   StMovItemDpi "
                sSql = sSql & "WHERE "
                sSql = sSql & "   TipMov  = 'VEND'  AND "
                sSql = sSql & "   SeqEmp  = 1  AND "
                sSql = sSql & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
                sSql = sSql & "   CodMov  = " & Str(Val(CodElradex)) & " "


                'Os valores do complemento de estoque não tem ainda lançado porque não foram pagos
                sSql = sSql & "SELECT "
                ' Adds the same kind of stock sales for each linked comanda. The CONVERT(INT,
                ' Y.CODIGO) match requires the codes of linked comandas to convert to integers.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + COALESCE(SUM(VlrTotal),0)  "
                sSql = sSql & "FROM "
                sSql = sSql & "   StMovItemDpi "
                sSql = sSql & "WHERE "
                sSql = sSql & "   TipMov  = 'VEND'  AND "
                sSql = sSql & "   SeqEmp  = 1  AND "
                sSql = sSql & "   CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
                sSql = sSql & "   EXISTS ( SELECT "
                sSql = sSql & "               * "
                sSql = sSql & "            FROM HIMVCORP Y "
                sSql = sSql & "            WHERE "
                sSql = sSql & "               Y.SALAO = '" & gSalaoCorr & "' AND "
                sSql = sSql & "               Y.COD_PAG = '" & CodElradex & "' AND "
                sSql = sSql & "               StMovItemDpi.CodMov  = CONVERT(INT, Y.CODIGO) ) "

                'Acrescentando o valor do estacionamento que foi cobrado na pagadora
                sSql = sSql & "SELECT "
                ' Adds the parking posted on the payer, then any VLEstac still stored on linked
                ' comandas.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + " & Str(gFunVal(Request.QueryString("txtTotalEstac"))) & "  "

                sSql = sSql & " "

                'Acrescentando os valores relativos ao estacionamento que estão nas comandas adicionais
                sSql = sSql & "SELECT "
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + COALESCE(SUM(VLEstac), 0)  "
                sSql = sSql & "FROM "
                sSql = sSql & "   HIMVCORP "
                sSql = sSql & "WHERE "
                sSql = sSql & "   SALAO    = '" & gSalaoCorr & "' AND "
                sSql = sSql & "   COD_PAG  = '" & CodElradex & "' "

                sSql = sSql & ""
                'Pedidos de produtos que também vão ser cobrados junto
                sSql = sSql & "SELECT "
                ' Product pre-sales charged together with this payment are added as posted.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + " & Str(gFunVal(Request.QueryString("txtTotalPreVda"))) & "  "

                'Pendura do Itens não pagos ainda
                sSql = sSql & "SELECT "
                ' Pending amounts posted for this payment and VlrPendente still stored on linked
                ' comandas both count toward the amount due.
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + " & Str(gFunVal(Request.QueryString("txtTotalPend"))) & "  "

                sSql = sSql & " "
                sSql = sSql & "SELECT "
                sSql = sSql & "   @TotalAPAgar = @TotalAPAgar + COALESCE(SUM(VlrPendente), 0)  "
                sSql = sSql & "FROM "
                sSql = sSql & "   HIMVCORP "
                sSql = sSql & "WHERE "
                sSql = sSql & "   SALAO    = '" & gSalaoCorr & "' AND "
                sSql = sSql & "   COD_PAG  = '" & CodElradex & "' "

                ' The accumulated total must equal paid minus change minus tip exactly. Example:
                ' items 120, linked items 80, nothing prepaid, no stock, parking 10 gives 210.
                ' Paying 250 with 30 change and 10 tip gives 250 − 30 − 10 = 210, which passes; a
                ' tip of 15 gives 205 and aborts.
                sSql = sSql & "IF @TotalAPAgar <> " & Str(gFunVal(Request.QueryString("txtVlrPago")) - gFunVal(Request.QueryString("txtVlrTroco")) - gFunVal(Request.QueryString("txtCaixinha"))) & " "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   RAISERROR('Operação cancelada pois o pagamento nao está igual ao total lancado' , 16,1)"
                sSql = sSql & "   GOTO FIM "
                sSql = sSql & "   END "

            End If

            ' Audit lines are written only when the stored header already had FlaFechado = 1. One
            ' entry is produced per non-zero payment kind, with the amount formatted with
            ' thousands grouping and two decimals.
            If bFlaFechado = True Then 'Se tiver marcado pra fechar todos

                If gFunVal(Request.QueryString("txtVlrPendura")) <> 0 Then
                    sHistorico_Log = "(INC) Pedura " & Format(gFunVal(Request.QueryString("txtVlrPendura")), "#,##0.00")
                    ' gFunSubGravaLog returns SQL text rather than writing directly. The pieces
                    ' are concatenated and run together after the last kind.
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrDinCheque")) <> 0 Then
                    sHistorico_Log = "(INC) Cash " & Format(gFunVal(Request.QueryString("txtVlrDinCheque")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrCheque")) <> 0 Then
                    sHistorico_Log = "(INC) Cheque " & Format(gFunVal(Request.QueryString("txtVlrCheque")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrDolar")) <> 0 Then
                    sHistorico_Log = "(INC) Dolar " & Format(gFunVal(Request.QueryString("txtVlrDolar")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrCartao")) <> 0 Then
                    sHistorico_Log = "(INC) Cartão de Credito " & Format(gFunVal(Request.QueryString("txtVlrCartao")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrCartaoDeb")) <> 0 Then
                    sHistorico_Log = "(INC) Cartão de Debito " & Format(gFunVal(Request.QueryString("txtVlrCartaoDeb")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrDeposito")) <> 0 Then
                    sHistorico_Log = "(INC) Depósito " & Format(gFunVal(Request.QueryString("txtVlrDeposito")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtVlrTroco")) <> 0 Then
                    sHistorico_Log = "(INC) Troco " & Format(gFunVal(Request.QueryString("txtVlrTroco")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                If gFunVal(Request.QueryString("txtCaixinha")) <> 0 Then
                    sHistorico_Log = "(INC) Gorjeta de " & Format(gFunVal(Request.QueryString("txtCaixinha")), "#,##0.00")
                    sSQLLog &= gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sHistorico_Log, CodElradex, Val(CodElradex))
                End If
                ' This batch runs before BEGIN TRANSACTION is issued, so a later rollback in this
                ' method does not remove these log rows.
                If sSQLLog <> "" Then
                    gSubExecutaSQL(bd, sSQLLog)
                End If
            End If

            'Atualiza a tabela do Cabecalho
            Dim sCampo_Alterado As String

            ' sCampo_Alterado holds "field = value ;" entries separated by Chr(0). It is passed to
            ' gFunInsertUpdate with 1 when it follows SET and with 0 when it follows INSERT INTO.
            ' The same variable is rebuilt for every table written below.
            sCampo_Alterado = ""


            ' The closing time is the web server's current hour and minute in 24-hour form.
            sCampo_Alterado = sCampo_Alterado & "HOR_SAI            = '" & Format(Now, "HH:mm") & "' ;" & Chr(0)
            sCampo_Alterado = sCampo_Alterado & "MOEDA              = 'X' ;" & Chr(0) & " "
            sCampo_Alterado = sCampo_Alterado & "FlaFechado         = 1 ;" & Chr(0)     '0-Sem Definir 1-Totalmente Recebido 2-Parcelado

            ' With additional comandas, the amounts go to the Mult* columns and the same totals
            ' are passed to RateiaPagto below. Without them, the Mult* columns are cleared to NULL
            ' and the plain VlrPag* columns and VlPago receive the amounts.
            If bFlaMulti = True Then
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagPend     =  " & Str(gFunVal(Request.QueryString("txtVlrPendura"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCash     =  " & Str(gFunVal(Request.QueryString("txtVlrDinCheque"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagDeposito  =  " & Str(gFunVal(Request.QueryString("txtVlrDeposito"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCheq     =  " & Str(gFunVal(Request.QueryString("txtVlrCheque"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagDolr     =  " & Str(gFunVal(Request.QueryString("txtVlrDolar"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagTotal    =  " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrSubTotal    =  " & Str(gFunVal(Request.QueryString("txtPrecoTotal"))) & "  ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCard     =  " & Str(gFunVal(Request.QueryString("txtVlrCartao"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCardDeb  =  " & Str(gFunVal(Request.QueryString("txtVlrCartaoDeb"))) & " ;" & Chr(0) & " "
            Else
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagPend     =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCash     =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagDeposito =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCheq     =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCardDeb  =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagDolr     =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagTotal    =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrSubTotal    =  NULL ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "MultVlrPagCard     =  NULL ;" & Chr(0) & " "

                ' VlPago is written only in this single-comanda branch.
                sCampo_Alterado = sCampo_Alterado & "VlrPagPend      = " & Str(gFunVal(Request.QueryString("txtVlrPendura"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlrPagCash      = " & Str(gFunVal(Request.QueryString("txtVlrDinCheque"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlrPagDeposito  = " & Str(gFunVal(Request.QueryString("txtVlrDeposito"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlrPagCheq      = " & Str(gFunVal(Request.QueryString("txtVlrCheque"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlrPagDolr      = " & Str(gFunVal(Request.QueryString("txtVlrDolar"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlPago          =  " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlrPagCard      = " & Str(gFunVal(Request.QueryString("txtVlrCartao"))) & " ;" & Chr(0) & " "
                sCampo_Alterado = sCampo_Alterado & "VlrPagCardDeb   = " & Str(gFunVal(Request.QueryString("txtVlrCartaoDeb"))) & " ;" & Chr(0) & " "
            End If

            ' The deposit account is stored only with a positive deposit amount; otherwise it is
            ' cleared to NULL.
            If gFunVal(Request.QueryString("txtVlrDeposito")) > 0 Then
                sCampo_Alterado = sCampo_Alterado & "CodCtaDep       =  " & Str(Request.QueryString("cboCtaDep0")) & " ;" & Chr(0) & " "
            Else
                sCampo_Alterado = sCampo_Alterado & "CodCtaDep       =  NULL ;" & Chr(0) & " "
            End If

            ' Example: a subtotal of 180 with 20 prepaid stores SUBTOTAL 200.
            sCampo_Alterado = sCampo_Alterado & "SUBTOTAL           =  " & Str(gFunVal(Request.QueryString("txtPrecoSubTotal")) + gFunVal(Request.QueryString("txtVlrPrePago"))) & " ;" & Chr(0) & " "       'Acrescentado o Txt Presente no Total
            sCampo_Alterado = sCampo_Alterado & "VLTROCO            =  " & Str(gFunVal(Request.QueryString("txtVlrTroco"))) & " ;" & Chr(0) & " "
            sCampo_Alterado = sCampo_Alterado & "VLGORJETA          =  " & Str(gFunVal(Request.QueryString("txtCaixinha"))) & " ;" & Chr(0) & " "
            sCampo_Alterado = sCampo_Alterado & "Dolar              =  " & Str(gFunVal(Request.QueryString("txtCotacao"))) & " ;" & Chr(0) & " "
            ' The cashier's ID and name come from the session and pass through gFunTrataAspa
            ' before being quoted. The same pair is stamped on every row this method writes.
            sCampo_Alterado = sCampo_Alterado & "CodUsuCxa          = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
            sCampo_Alterado = sCampo_Alterado & "NomUsuCxa          = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
            sCampo_Alterado = sCampo_Alterado & "DtaCxa             = GETDATE() ;" & Chr(0)

            'Rateando o pagamento
            If bFlaMulti = True Then
                ' RateiaPagto receives the debit operator of slot 0, the credit operator and
                ' installment count of slot 0, and the deposit account of slot 0. Operators and
                ' counts of slots 1 to 3 are not passed. Each flag or code is NULL when its
                ' matching total is zero.
                sSql = sSql & ""
                sSql = sSql & "EXEC RateiaPagto "
                If gFunVal(Request.QueryString("txtVlrCartaoDeb")) <> 0 Then
                    sSql = sSql & "   @FlaCartao      = 1, "
                    sSql = sSql & "   @CodOpeChqEle   = " & Str(Val(Request.QueryString("cboOperVista0"))) & " , "
                Else
                    sSql = sSql & "   @FlaCartao      = NULL, "
                    sSql = sSql & "   @CodOpeChqEle   = NULL, "
                End If
                If gFunVal(Request.QueryString("txtVlrCartao")) <> 0 Then
                    sSql = sSql & "   @CodOpeCard     = " & Str(Val(Request.QueryString("cboOperadora0"))) & ", "
                    sSql = sSql & "   @QtdPrest       = " & Str(Val(Request.QueryString("cboParcela0"))) & ", "
                Else
                    sSql = sSql & "   @CodOpeCard     = NULL, "
                    sSql = sSql & "   @QtdPrest       = NULL, "
                End If
                If gFunVal(Request.QueryString("txtVlrDeposito")) <> 0 Then
                    sSql = sSql & "   @CodCtaDep      = " & Str(Val(Request.QueryString("cboCtaDep0"))) & ", "
                Else
                    sSql = sSql & "   @CodCtaDep      = NULL, "
                End If

                ' The payer's salon and code plus the posted totals per payment kind complete the
                ' call. It runs inside the batch, after all checks have passed.
                sSql = sSql & "       @CodSalOrig      = '" & gSalaoCorr & "' , "
                sSql = sSql & "       @CodDemOrig      = '" & CodElradex & "' , "
                sSql = sSql & "       @VlrTotCheque    =  " & Str(gFunVal(Request.QueryString("txtVlrCheque"))) & " , "
                sSql = sSql & "       @VlrTotCash      =  " & Str(gFunVal(Request.QueryString("txtVlrDinCheque"))) & " , "
                sSql = sSql & "       @VlrTotCard      =  " & Str(gFunVal(Request.QueryString("txtVlrCartao"))) & " , "
                sSql = sSql & "       @VlrTotCardDeb   =  " & Str(gFunVal(Request.QueryString("txtVlrCartaoDeb"))) & ", "
                sSql = sSql & "       @VlrTotDeposito   =  " & Str(gFunVal(Request.QueryString("txtVlrDeposito"))) & ", "
                sSql = sSql & "       @VlrTotPend      =  " & Str(gFunVal(Request.QueryString("txtVlrPendura"))) & " "

            End If

            ' Each ticked ChkCtaCli_ key names, after its 10-character prefix, a comanda whose
            ' first pending row (TIPO PEND, PARC 1) is marked as received. The row gets the
            ' session date and this comanda as paying document, with the cashier recorded.
            For i = 0 To Request.QueryString.Count - 1
                If Mid(Request.QueryString.Keys(i), 1, 10) = "ChkCtaCli_" Then
                    If Request.QueryString(Request.QueryString.Keys(i)) = 1 Then
                        sSql = sSql & "UPDATE "
                        sSql = sSql & "   HIMVPAGT "
                        sSql = sSql & "SET "
                        sSql = sSql + "   DATAREC       = '" + Session("gDataSel") + "' , "
                        sSql = sSql & "   CodDocPag     = '" & CodElradex & "' ,  "
                        sSql = sSql & "   CodUsuCxa_Bai = '" & gFunTrataAspa(Session("gsUserID")) & "' , "
                        sSql = sSql & "   NomUsuCxa_Bai = '" & gFunTrataAspa(Session("gsUserName")) & "' , "
                        sSql = sSql & "   DtaBai        = GETDATE() "
                        sSql = sSql & "WHERE "
                        sSql = sSql & "   SALAO   = '" & gSalaoCorr & "'    AND "
                        sSql = sSql & "   CODIGO  = '" & Replace(Mid(Request.QueryString.Keys(i), 11), "'", "''") & "' AND "
                        sSql = sSql & "   TIPO    = 'PEND' AND "
                        sSql = sSql & "   PARC    = 1 "

                    End If
                End If
            Next

            ' gravando o total do cabecalho
            sSql = sSql & ""
            ' The header update is the last statement before FIM, so it is skipped whenever a
            ' check raised an error. It writes the sCampo_Alterado list built above.
            sSql = sSql & "UPDATE "
            sSql = sSql & "   HIMVCORP "
            sSql = sSql & "SET "
            sSql = sSql & "   " & gFunInsertUpdate(sCampo_Alterado, 1) & " "
            sSql = sSql & "WHERE "
            sSql = sSql & "   SALAO     = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   CODIGO    = '" & CodElradex & "' "
            sSql = sSql & " "
            ' FIM is the target of every GOTO in the batch, so the label must stay at the very end
            ' of the string.
            sSql = sSql & "FIM: "
            ' BEGIN TRANSACTION is sent as its own call and stays open on the connection. The main
            ' batch and every later batch therefore run inside it until the COMMIT at the end.
            ' Each failure path guards its rollback with IF @@TRANCOUNT > 0 so it is attempted
            ' only while a transaction is still open.
            gSubExecutaSQL(bd, "BEGIN TRANSACTION")
            If gSubExecutaSQL(bd, sSql) = False Then
                POST_SubMostraAlerta("GRAVANDO CAMPOS PAGAMENTO:" & gsErro, "")
                gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                bd.Close()
                Exit Sub
            End If

            'Rateando o pagamento
            'Cartoes de debito
            For i = 0 To 3
                ' Debit card rows in HIMVCART have one row per slot, with FlaTipo 1 and CodSeq
                ' equal to the slot number. A slot whose operator is 0 has its row deleted, so
                ' clearing a slot on a repeated save removes the old row. Otherwise the row is
                ' updated if it exists, or inserted. QtdPrest is always 1 for debit.
                ContParc = 1
                sSql = ""
                If Val(Request.QueryString("cboOperVista" & Trim(i))) = 0 Then
                    sSql = sSql & "DELETE HIMVCART WHERE SALAO = '" & gSalaoCorr & "' AND CODIGO = '" & CodElradex & "' AND FlaTipo =  1  AND CodSeq = " & Str(i) & " "
                Else
                    ' The UPDATE text is taken before the key and creation fields are appended. An
                    ' update therefore changes only data and alteration fields, while an insert
                    ' carries keys, alteration fields and creation fields together.
                    sCampo_Alterado = ""
                    sCampo_Alterado = sCampo_Alterado + "DATA           = '" + Session("gDataSel") + "' ;" + Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodOpeCard     = " & Str(Request.QueryString("cboOperVista" & Trim(i))) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "QtdPrest       = " & Str(ContParc) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "VlrPagCard     = " & Str(gFunVal(Request.QueryString("VlrPagCartaoDeb" & Trim(i)))) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "DtaAlt         = GETDATE() ;" & Chr(0)

                    ' The IF EXISTS / ELSE pair lets one call either update or insert. Its ELSE
                    ' branch is completed only after the extra fields are appended.
                    sSql = sSql & "IF EXISTS  (SELECT * FROM HIMVCART WHERE SALAO = '" & gSalaoCorr & "' AND CODIGO  = '" & CodElradex & "' AND FlaTipo =  1  AND CodSeq  =  " & Str(i) & " ) "
                    sSql = sSql & "   UPDATE HIMVCART SET " & gFunInsertUpdate(sCampo_Alterado, 1) & " "
                    sSql = sSql & "   WHERE SALAO      = '" & gSalaoCorr & "' AND CODIGO = '" & CodElradex & "' AND FlaTipo =  1  AND CodSeq =  " & Str(i) & " "
                    sSql = sSql & "ELSE "

                    sCampo_Alterado = sCampo_Alterado & "SALAO          = '" & gSalaoCorr & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CODIGO         = '" & CodElradex & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "FlaTipo        = 1 ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodSeq         = " & Str(i) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                    sSql = sSql & "   INSERT INTO HIMVCART " & gFunInsertUpdate(sCampo_Alterado, 0) & " "
                End If

                ' Each slot runs as its own call. A failure in a later slot rolls back the earlier
                ' slots through the open transaction.
                If gSubExecutaSQL(bd, sSql) = False Then
                    POST_SubMostraAlerta("GRAVANDO CARTÃO DE DÉBITO:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            Next
            'Cartoes de Credito
            For i = 0 To 3
                ' Credit slots use FlaTipo 0, and an empty or zero installment count is stored as
                ' 1. Otherwise the upsert and delete rules match the debit loop.
                QtdParc = Val(Request.QueryString("cboParcela" & Trim(i)))
                If QtdParc = 0 Then
                    QtdParc = 1
                End If

                sSql = ""
                If Val(Request.QueryString("cboOperadora" & Trim(i))) = 0 Then
                    sSql = sSql & "DELETE HIMVCART WHERE SALAO = '" & gSalaoCorr & "' AND CODIGO = '" & CodElradex & "' AND FlaTipo =  0  AND CodSeq = " & Str(i) & " "
                Else
                    sCampo_Alterado = ""
                    sCampo_Alterado = sCampo_Alterado + "DATA           = '" + Session("gDataSel") + "' ;" + Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodOpeCard     = " & Str(Request.QueryString("cboOperadora" & Trim(i))) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "QtdPrest       = " & Str(QtdParc) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "VlrPagCard     = " & Str(gFunVal(Request.QueryString("VlrPagCartao" & Trim(i)))) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "DtaAlt         = GETDATE() ;" & Chr(0)

                    sSql = sSql & "IF EXISTS  (SELECT * FROM HIMVCART WHERE SALAO = '" & gSalaoCorr & "' AND CODIGO  = '" & CodElradex & "' AND FlaTipo =  0  AND CodSeq  =  " & Str(i) & " ) "
                    sSql = sSql & "   UPDATE HIMVCART SET " & gFunInsertUpdate(sCampo_Alterado, 1) & " "
                    sSql = sSql & "   WHERE SALAO      = '" & gSalaoCorr & "' AND CODIGO = '" & CodElradex & "' AND FlaTipo =  0  AND CodSeq =  " & Str(i) & " "
                    sSql = sSql & "ELSE "

                    sCampo_Alterado = sCampo_Alterado & "SALAO          = '" & gSalaoCorr & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CODIGO         = '" & CodElradex & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "FlaTipo        = 0 ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodSeq         = " & Str(i) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                    sSql = sSql & "   INSERT INTO HIMVCART " & gFunInsertUpdate(sCampo_Alterado, 0) & " "
                End If

                If gSubExecutaSQL(bd, sSql) = False Then
                    POST_SubMostraAlerta("GRAVANDO CARTÃO DE CRÉDITO:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            Next

            ' All payment rows of this comanda and of every comanda linked to it are deleted
            ' before being recreated below, so a repeated save replaces rather than duplicates
            ' them.
            sSql = ""
            sSql = sSql & "DELETE HIMVPAGT "
            sSql = sSql & "WHERE "
            sSql = sSql & "   SALAO  = '" & gSalaoCorr & "' AND CODIGO = '" & CodElradex & "' "
            sSql = sSql & "DELETE HIMVPAGT "
            sSql = sSql & "WHERE "
            sSql = sSql & "   SALAO  = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   EXISTS (SELECT * FROM HIMVCORP Y WHERE Y.SALAO = HIMVPAGT.SALAO AND Y.CODIGO = HIMVPAGT.CODIGO AND Y.COD_PAG  = '" & CodElradex & "') "
            If gSubExecutaSQL(bd, sSql) = False Then
                POST_SubMostraAlerta("EXCLUINDO REGISTRO DE PAG:" & gsErro, "")
                gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                bd.Close()
                Exit Sub
            End If

            'FIM DA ROTINA QUE JÁ DISCRIMINA VALORES NO SALAO ESTACIONAMENTO

            ' gravando o total     Em dinheiro
            If gFunVal(Request.QueryString("txtVlrDinCheque")) <> 0 Then
                ' Cash row: TIPO CASH, PARC 1, received on the session date. With additional
                ' comandas the amount goes to ValorMult instead of VALOR.
                sCampo_Alterado = ""
                sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "TIPO = 'CASH' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "PARC = 1 ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATAREC = '" + Session("gDataSel") + "' ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(gFunVal(Request.QueryString("txtVlrDinCheque"))) + " ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                sSql = ""
                sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "
                ' When linked comandas exist, each one gets its own CASH row with VALOR 0 and
                ' COD_PAG pointing to this comanda. RateiaPagtoParc is then called with this kind,
                ' the installment, the amount and the total paid. The same pattern repeats for
                ' every payment kind below.
                sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   INSERT INTO HIMVPAGT "
                sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                sSql = sSql & "      DATA, DATAREC, VALOR, COD_PAG, "
                sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd )"
                sSql = sSql & "   SELECT  "
                sSql = sSql & "      '" & gSalaoCorr & "', CODIGO, 'CASH', 1 , "
                sSql = sSql + "      '" + Session("gDataSel") + "', '" + Session("gDataSel") + "', 0, '" + CodElradex + "', "
                sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                sSql = sSql & "   FROM  HIMVCORP "
                sSql = sSql & "   WHERE "
                sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' "
                'Aqui faz o rateio posterior
                sSql = sSql & "   EXEC RateiaPagtoParc"
                sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                sSql = sSql & "      @Tipo           = 'CASH', "
                sSql = sSql & "      @Parc           = 1 ,"
                sSql = sSql & "      @VlrPago        = " & Str(gFunVal(Request.QueryString("txtVlrDinCheque"))) & " ,"
                sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                sSql = sSql & "   END  "

                If gSubExecutaSQL(bd, sSql) = False Then
                    POST_SubMostraAlerta("PAG CASH:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            End If

            'cheques
            If gFunVal(Request.QueryString("txtVlrCheque")) <> 0 Then
                sSql = ""
                'Para rateio não permite parcelamento de cheque
                ' rateio significa explodir o total do pagamento em cada uma das comandas que foram pagas
                For ContParc = 0 To Val(Request.QueryString("cboParChq"))
                    If gFunVal(Request.QueryString("txtVlrParChq" & Trim(ContParc))) <> 0 Then
                        Dim GetDtRec As String
                        GetDtRec = Request.QueryString("txtData" & Trim(ContParc))
                        ' The posted date is reordered by position: characters 7–10, then 4–5,
                        ' then 1–2. This turns dd/mm/yyyy text into yyyymmdd.
                        GetDtRec = Mid(GetDtRec, 7, 4) & Mid(GetDtRec, 4, 2) & Mid(GetDtRec, 1, 2)
                        sCampo_Alterado = ""
                        sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "TIPO = 'CHEQ' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "PARC = " & Str(ContParc) & " ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "DATAREC = '" & Replace(GetDtRec, "'", "''") & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "BANCO = '" & gFunTrataAspa(Request.QueryString("GetBanco" & Trim(ContParc))) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CHEQUE = '" & gFunTrataAspa(Request.QueryString("GetNO_CHEQUE" & Trim(ContParc))) & "' ;" & Chr(0)
                        ' Bank and cheque number are stored only on the payer's row. The linked
                        ' rows below carry neither and use the session date as DATAREC.
                        sCampo_Alterado = sCampo_Alterado + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(gFunVal(Request.QueryString("txtVlrParChq" & Trim(ContParc)))) + " ;" + Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                        sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "
                        sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                        sSql = sSql & "   BEGIN "
                        sSql = sSql & "   INSERT INTO HIMVPAGT "
                        sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                        sSql = sSql & "      DATA, DATAREC, VALOR, COD_PAG, "
                        sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd)"
                        sSql = sSql & "   SELECT  "
                        sSql = sSql & "      '" & gSalaoCorr & "', CODIGO, 'CHEQ', " & Str(ContParc) & ", "
                        sSql = sSql + "      '" + Session("gDataSel") + "', '" + Session("gDataSel") + "', 0, '" + CodElradex + "', "
                        sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                        sSql = sSql & "   FROM  "
                        sSql = sSql & "      HIMVCORP "
                        sSql = sSql & "   WHERE "
                        sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' "
                        'Aqui faz o rateio posterior
                        sSql = sSql & "   EXEC RateiaPagtoParc"
                        sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                        sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                        sSql = sSql & "      @Tipo           = 'CHEQ', "
                        sSql = sSql & "      @Parc           = " & Str(ContParc) & " ,"
                        sSql = sSql & "      @VlrPago        = " & Str(gFunVal(Request.QueryString("txtVlrParChq" & Trim(ContParc)))) & " ,"
                        sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                        sSql = sSql & "   END  "
                    End If
                Next

                ' When every cheque slot was zero, nothing is sent.
                If sSql <> "" Then
                    If gSubExecutaSQL(bd, sSql) = False Then
                        POST_SubMostraAlerta("PAG CHEQUE:" & gsErro, "")
                        gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                        bd.Close()
                        Exit Sub
                    End If
                End If
            End If

            'Deposito
            If gFunVal(Request.QueryString("txtVlrDeposito")) <> 0 Then
                ' Deposit row: TIPO DEP, PARC 1, received on the session date, using the same
                ' linked-row and RateiaPagtoParc pattern.
                sCampo_Alterado = ""
                sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "TIPO = 'DEP' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "PARC = 1 ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATAREC = '" + Session("gDataSel") + "' ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(gFunVal(Request.QueryString("txtVlrDeposito"))) + " ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                sSql = ""
                sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "

                sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   INSERT INTO HIMVPAGT "
                sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                sSql = sSql & "      Data, DATAREC, VALOR, COD_PAG, "
                sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd) "
                sSql = sSql & "   SELECT  "
                sSql = sSql & "      '" & gSalaoCorr & "', CODIGO,'DEP' ,1 , "
                sSql = sSql + "      '" + Session("gDataSel") + "', '" + Session("gDataSel") + "' , 0, '" + CodElradex + "', "
                sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                sSql = sSql & "   FROM  "
                sSql = sSql & "      HIMVCORP "
                sSql = sSql & "   WHERE "
                sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND "
                sSql = sSql & "      COD_PAG  = '" & CodElradex & "' "
                'Aqui faz o rateio posterior
                sSql = sSql & "   EXEC RateiaPagtoParc"
                sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                sSql = sSql & "      @Tipo           = 'DEP', "
                sSql = sSql & "      @Parc           = 1 ,"
                sSql = sSql & "      @VlrPago        = " & Str(gFunVal(Request.QueryString("txtVlrDeposito"))) & " ,"
                sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                sSql = sSql & "   END  "

                If gSubExecutaSQL(bd, sSql) = False Then
                    POST_SubMostraAlerta("PAG DEP:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            End If


            'Debito
            For i = 0 To 3
                ' Each debit slot with a non-zero amount gets a CDEB row whose PARC is slot × 100
                ' + 1. Slots 0 to 3 therefore give 1, 101, 201 and 301, which never collide, and
                ' CodCart keeps the slot's operator.
                If gFunVal(Request.QueryString("VlrPagCartaoDeb" & Trim(i))) <> 0 Then

                    sCampo_Alterado = ""
                    sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "TIPO = 'CDEB' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "PARC = " & Str((i * 100) + 1) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                    sCampo_Alterado = sCampo_Alterado + "DATAREC = '" + Session("gDataSel") + "' ;" + Chr(0)
                    sCampo_Alterado = sCampo_Alterado + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(gFunVal(Request.QueryString("VlrPagCartaoDeb" & Trim(i)))) + " ;" + Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodCart        = " & Str(Request.QueryString("cboOperVista" & Trim(i))) & " ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                    sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                    sSql = ""
                    sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "

                    sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                    sSql = sSql & "   BEGIN "
                    sSql = sSql & "   INSERT INTO HIMVPAGT "
                    sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                    sSql = sSql & "      DATA, DATAREC, CodCart, "
                    sSql = sSql & "      VALOR, COD_PAG, "
                    sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd) "
                    sSql = sSql & "   SELECT  "
                    sSql = sSql & "      '" & gSalaoCorr & "', CODIGO , 'CDEB' , " & Str((i * 100) + 1) & " , "
                    sSql = sSql + "      '" + Session("gDataSel") + "', '" + Session("gDataSel") + "', " + Str(Request.QueryString("cboOperVista" & Trim(i))) + ", "
                    sSql = sSql & "      0, '" & CodElradex & "', "
                    sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                    sSql = sSql & "   FROM  "
                    sSql = sSql & "      HIMVCORP "
                    sSql = sSql & "   WHERE "
                    sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND "
                    sSql = sSql & "      COD_PAG  = '" & CodElradex & "' "
                    'Aqui faz o rateio posterior
                    sSql = sSql & "   EXEC RateiaPagtoParc"
                    sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                    sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                    sSql = sSql & "      @Tipo           = 'CDEB', "
                    ' The RateiaPagtoParc call for debit passes @Parc = 1 for every slot, while
                    ' the stored rows use the offset PARC.
                    sSql = sSql & "      @Parc           = 1 ,"
                    sSql = sSql & "      @VlrPago        = " & Str(gFunVal(Request.QueryString("VlrPagCartaoDeb" & Trim(i)))) & " ,"
                    sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                    sSql = sSql & "   END  "

                    If gSubExecutaSQL(bd, sSql) = False Then
                        POST_SubMostraAlerta("PAG CDEB:" & gsErro, "")
                        gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                        bd.Close()
                        Exit Sub
                    End If

                End If

            Next

            'Credito
            For i = 0 To 3
                If gFunVal(Request.QueryString("VlrPagCartao" & Trim(i))) <> 0 Then

                    ' Each credit slot splits its amount into installments. VlrRateio is truncated
                    ' to cents and the last installment takes the remainder. Example: 100 in 3
                    ' gives 100/3×100 = 3333.33, Fix gives 3333, and /100 gives 33.33.
                    ' Installments 1 and 2 are 33.33, VlUltParc reaches 66.66, and installment 3
                    ' is 100 − 66.66 = 33.34.
                    QtdParc = Val(Request.QueryString("cboParcela" & Trim(i)))
                    sSql = ""
                    If QtdParc = 0 Then
                        QtdParc = 1
                    End If
                    VlrRateio = Fix(gFunVal(Request.QueryString("VlrPagCartao" & Trim(i))) / QtdParc * 100) / 100
                    VlUltParc = 0
                    For ContParc = 1 To QtdParc
                        sCampo_Alterado = ""
                        sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "TIPO = 'CCRE' ;" & Chr(0)
                        ' PARC is slot × 100 + installment, so slot 2, installment 3 gives 203.
                        ' DATAREC is the session date plus 30 days per installment: 30, 60 and 90
                        ' days for three installments.
                        sCampo_Alterado = sCampo_Alterado & "PARC = " & Str((i * 100) + ContParc) & " ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                        sCampo_Alterado = sCampo_Alterado + "DATAREC = dateadd(day, " + Str(30 * ContParc) + " , '" + Session("gDataSel") + "') ;" + Chr(0)
                        If ContParc = QtdParc Then
                            vl = gFunVal(Request.QueryString("VlrPagCartao" & Trim(i))) - VlUltParc
                            sCampo_Alterado = sCampo_Alterado + "   " + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(vl) + " ;" + Chr(0)
                        Else
                            vl = VlrRateio
                            sCampo_Alterado = sCampo_Alterado + "   " + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(vl) + " ;" + Chr(0)
                            VlUltParc = VlUltParc + VlrRateio
                        End If
                        sCampo_Alterado = sCampo_Alterado & "CodCart        = " & Str(Val(Request.QueryString("cboOperadora" & Trim(i)))) & " ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                        sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "

                        sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                        sSql = sSql & "   BEGIN "
                        sSql = sSql & "   INSERT INTO HIMVPAGT "
                        sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                        sSql = sSql & "      DATA, DATAREC, CodCart, "
                        sSql = sSql & "      VALOR, COD_PAG, "
                        sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd) "
                        sSql = sSql & "   SELECT  "
                        sSql = sSql & "      '" & gSalaoCorr & "', CODIGO, 'CCRE', " & Str((i * 100) + ContParc) & ", "
                        sSql = sSql + "      '" + Session("gDataSel") + "', dateadd(day, " + Str(30 * ContParc) + " , '" + Session("gDataSel") + "'), " + Str(Request.QueryString("cboOperadora" & Trim(i))) + ", "
                        sSql = sSql & "      0, '" & CodElradex & "', "
                        sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                        sSql = sSql & "   FROM  "
                        sSql = sSql & "      HIMVCORP "
                        sSql = sSql & "   WHERE "
                        sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND "
                        sSql = sSql & "      COD_PAG  = '" & CodElradex & "' "
                        'Aqui faz o rateio posterior
                        sSql = sSql & "   EXEC RateiaPagtoParc"
                        sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                        sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                        sSql = sSql & "      @Tipo           = 'CCRE', "
                        ' @Parc here is the bare installment number, without the slot offset used
                        ' in PARC.
                        sSql = sSql & "      @Parc           = " & Str(ContParc) & " ,"
                        If ContParc = QtdParc Then
                            ' The last installment repeats the remainder computation so the amount
                            ' passed matches the stored row.
                            sSql = sSql & "  @VlrPago     = " & Str(gFunVal(Request.QueryString("VlrPagCartao" & Trim(i))) - VlUltParc) & " , "
                        Else
                            sSql = sSql & "  @VlrPago     = " & Str(VlrRateio) & " , "
                        End If
                        sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                        sSql = sSql & "   END  "
                    Next
                    ' All installments of one slot form one batch, and each slot is sent
                    ' separately.
                    If sSql <> "" Then
                        If gSubExecutaSQL(bd, sSql) = False Then
                            POST_SubMostraAlerta("PAG CCRE:" & gsErro, "")
                            gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                            bd.Close()
                            Exit Sub
                        End If
                    End If
                End If
            Next

            'Dolar
            If (gFunVal(Request.QueryString("txtVlrDolar"))) <> 0 Then
                sCampo_Alterado = ""
                sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "TIPO = 'DOLA' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "PARC = 1 ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATAREC = '" + Session("gDataSel") + "' ;" + Chr(0)
                ' The dollar row stores the converted amount, dollars times txtCotacao. For
                ' example, 10 × 5.20 gives 52.00. The header Dolar column received the same quote
                ' earlier.
                sCampo_Alterado = sCampo_Alterado + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(gFunVal(Request.QueryString("txtVlrDolar")) * gFunVal(Request.QueryString("txtCotacao"))) + " ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                sSql = ""
                sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "

                sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   INSERT INTO HIMVPAGT "
                sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                sSql = sSql & "      DATA, DATAREC, VALOR, COD_PAG, "
                sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd) "
                sSql = sSql & "   SELECT  "
                sSql = sSql & "      '" & gSalaoCorr & "', CODIGO, 'DOLA', 1, "
                sSql = sSql + "      '" + Session("gDataSel") + "', '" + Session("gDataSel") + "', 0, '" + CodElradex + "', "
                sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                sSql = sSql & "   FROM  "
                sSql = sSql & "      HIMVCORP "
                sSql = sSql & "   WHERE "
                sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND "
                sSql = sSql & "      COD_PAG  = '" & CodElradex & "' "
                'Aqui faz o rateio posterior
                sSql = sSql & "   EXEC RateiaPagtoParc"
                sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                sSql = sSql & "      @Tipo           = 'DOLA', "
                sSql = sSql & "      @Parc           = 1 ,"
                sSql = sSql & "      @VlrPago        = " & Str(gFunVal(Request.QueryString("txtVlrDolar")) * gFunVal(Request.QueryString("txtCotacao"))) & " , "
                sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                sSql = sSql & "   END  "

                If gSubExecutaSQL(bd, sSql) = False Then
                    POST_SubMostraAlerta("PAG DOLAR:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            End If


            'Pedura
            If gFunVal(Request.QueryString("txtVlrPendura")) <> 0 Then

                ' Pendura row: TIPO PEND, PARC 1, with no DATAREC. The client is txtCod_cliPend
                ' when filled, otherwise txtCod, and the linked rows get the same client.
                sCampo_Alterado = ""
                sCampo_Alterado = sCampo_Alterado & "SALAO = '" & gSalaoCorr & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "CODIGO = '" & CodElradex & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "TIPO = 'PEND' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "PARC = 1 ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado + "DATA = '" + Session("gDataSel") + "' ;" + Chr(0)
                sCampo_Alterado = sCampo_Alterado + IIf(bFlaMulti = True, "ValorMult", "VALOR") + " = " + Str(gFunVal(Request.QueryString("txtVlrPendura"))) + " ;" + Chr(0)
                If Trim(Request.QueryString("txtCod_cliPend")) = "" Then
                    sCampo_Alterado = sCampo_Alterado & "CodCli = '" & Replace(Trim(Request.QueryString("txtCod")), "'", "''") & "' ;" & Chr(0)
                Else
                    sCampo_Alterado = sCampo_Alterado & "CodCli = '" & Replace(Trim(Request.QueryString("txtCod_cliPend")), "'", "''") & "' ;" & Chr(0)
                End If

                sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                sSql = ""
                sSql = sSql & "INSERT INTO HIMVPAGT " & gFunInsertUpdate(sCampo_Alterado, 0) & " "

                sSql = sSql & "IF EXISTS (SELECT * FROM HIMVCORP WHERE SALAO = '" & gSalaoCorr & "' AND COD_PAG  = '" & CodElradex & "' ) "
                sSql = sSql & "   BEGIN "
                sSql = sSql & "   INSERT INTO HIMVPAGT "
                sSql = sSql & "    ( SALAO, CODIGO, TIPO, PARC, "
                sSql = sSql & "      DATA, VALOR, COD_PAG, "
                sSql = sSql & "      CodCli, "
                sSql = sSql & "      CodUsuCxa_Add, NomUsuCxa_Add, DtaAdd) "
                sSql = sSql & "   SELECT  "
                sSql = sSql & "      '" & gSalaoCorr & "', CODIGO, 'PEND', 1, "
                sSql = sSql + "      '" + Session("gDataSel") + "', 0, '" + CodElradex + "', "
                If Trim(Request.QueryString("txtCod_cliPend")) = "" Then
                    sSql = sSql & "   '" & Replace(Trim(Request.QueryString("txtCod")), "'", "''") & "', "
                Else
                    sSql = sSql & "   '" & Replace(Trim(Request.QueryString("txtCod_cliPend")), "'", "''") & "', "
                End If

                sSql = sSql & "      '" & gFunTrataAspa(Session("gsUserID")) & "', '" & gFunTrataAspa(Session("gsUserName")) & "' , GETDATE() "
                sSql = sSql & "   FROM  "
                sSql = sSql & "      HIMVCORP "
                sSql = sSql & "   WHERE "
                sSql = sSql & "      SALAO = '" & gSalaoCorr & "' AND "
                sSql = sSql & "      COD_PAG  = '" & CodElradex & "' "
                'Aqui faz o rateio posterior
                sSql = sSql & "   EXEC RateiaPagtoParc"
                sSql = sSql & "      @CodDemOrig     = '" & CodElradex & "', "
                sSql = sSql & "      @CodSalOrig     = '" & gSalaoCorr & "' , "
                sSql = sSql & "      @Tipo           = 'PEND', "
                sSql = sSql & "      @Parc           = 1 ,"
                sSql = sSql & "      @VlrPago        = " & Str(gFunVal(Request.QueryString("txtVlrPendura"))) & " , "
                sSql = sSql & "      @VlrTotPago     = " & Str(gFunVal(Request.QueryString("txtVlrPago"))) & " "
                sSql = sSql & "   END  "

                If gSubExecutaSQL(bd, sSql) = False Then
                    POST_SubMostraAlerta("PAG C.CLIENTE:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            End If

            Dim sSQL_Gorjeta As String
            Dim sCodFunc As String

            ' Tips per professional go to HICaixinha, one row per comanda and CODFUNC. All tip
            ' statements are gathered and run in one call after the loop.
            sSQL_Gorjeta = ""
            'Rateando a gorjeta pelas comandas
            With Request
                For i = 0 To .QueryString.Count - 1
                    If Mid(.QueryString.Keys(i), 1, 13) = "VLR_CAIXINHA_" Then
                        Dim VLR_CAIXINHA As Decimal
                        VLR_CAIXINHA = gFunVal(.QueryString(.QueryString.Keys(i)))
                        ' The professional code is the key after the 13-character prefix, minus
                        ' its first three characters: key VLR_CAIXINHA_xyz42 gives 42.
                        sCodFunc = Mid(.QueryString.Keys(i), 14)
                        sCodFunc = Replace(Mid(sCodFunc, 4), "'", "''")
                        sCampo_Alterado = ""
                        sCampo_Alterado = sCampo_Alterado & "CODIGO         = '" & CodElradex & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "SALAO          = '" & gSalaoCorr & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CODFUNC        = '" & sCodFunc & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "VALOR          = " & Str(VLR_CAIXINHA) & " ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "FlaImp         = '0' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "DtaAlt         = GETDATE() ;" & Chr(0)

                        ' The conditional UPDATE is emitted for every tip key, zero ones included,
                        ' so an existing row is brought to the posted value. Only a non-zero tip
                        ' goes on to the insert.
                        sSQL_Gorjeta &= "IF EXISTS (SELECT * FROM HICaixinha "
                        sSQL_Gorjeta &= "           WHERE CODIGO = '" & CodElradex & "' AND SALAO  = '" & gSalaoCorr & "' AND CODFUNC = '" & sCodFunc & "' ) "
                        sSQL_Gorjeta &= "    UPDATE HICaixinha "
                        sSQL_Gorjeta &= "    SET " & gFunInsertUpdate(sCampo_Alterado, 1) & " "
                        sSQL_Gorjeta &= "    WHERE CODIGO = '" & CodElradex & "' AND SALAO  = '" & gSalaoCorr & "' AND CODFUNC = '" & sCodFunc & "' "

                        If VLR_CAIXINHA = 0 Then
                            Continue For
                        End If

                        ' Creation fields are appended only for the insert, after the UPDATE text
                        ' has already been taken.
                        sCampo_Alterado = sCampo_Alterado & "CodUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserID")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "NomUsuCxa_Add  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
                        sCampo_Alterado = sCampo_Alterado & "DtaAdd         = GETDATE() ;" & Chr(0)

                        sSQL_Gorjeta &= "IF NOT EXISTS (SELECT * FROM HICaixinha "
                        sSQL_Gorjeta &= "               WHERE "
                        sSQL_Gorjeta &= "                  CODIGO = '" & CodElradex & "' AND "
                        sSQL_Gorjeta &= "                  SALAO  = '" & gSalaoCorr & "' AND "
                        sSQL_Gorjeta &= "                  CODFUNC = '" & sCodFunc & "' ) "
                        sSQL_Gorjeta &= "   INSERT INTO HICaixinha "
                        sSQL_Gorjeta &= "      " & gFunInsertUpdate(sCampo_Alterado, 0) & " "

                    End If
                Next i
            End With
            If sSQL_Gorjeta <> "" Then
                If gSubExecutaSQL(bd, sSQL_Gorjeta) = False Then
                    POST_SubMostraAlerta("Gorjeta:" & gsErro, "")
                    gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                    bd.Close()
                    Exit Sub
                End If
            End If


            'Fechando os atendimentos da comanda e das comandas adicionais
            sSql = ""
            ' Appointments of this comanda and of every comanda linked to it are set to FlaAberto
            ' = 3, with FlaExporta cleared. Linked comandas are found through the COD_PAG links
            ' written in the main batch.
            sSql = sSql & "UPDATE "
            sSql = sSql & "   AgeCliente "
            sSql = sSql & "SET "
            sSql = sSql & "   FlaExporta = NULL ,  "
            sSql = sSql & "   FlaAberto = 3, "
            sSql = sSql & "   CodUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserID")) & "',"
            sSql = sSql & "   NomUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserName")) & "',"
            sSql = sSql & "   DtaAlt         = GETDATE() "
            sSql = sSql & "WHERE "
            sSql = sSql & "   Salao     = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   CodElradex = '" & CodElradex & "' "
            sSql = sSql & " "
            sSql = sSql & "UPDATE  "
            sSql = sSql & "  AgeCliente "
            sSql = sSql & "SET  "
            sSql = sSql & "   FlaExporta = NULL ,  "
            sSql = sSql & "   FlaAberto = 3, "
            sSql = sSql & "   CodUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserID")) & "',"
            sSql = sSql & "   NomUsuCxa_Alt  = '" & gFunTrataAspa(Session("gsUserName")) & "',"
            sSql = sSql & "   DtaAlt         = GETDATE() "
            sSql = sSql & "WHERE  "
            sSql = sSql & "   Salao     = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   EXISTS (SELECT * FROM HIMVCORP Y WHERE Y.SALAO = '" & gSalaoCorr & "' AND Y.COD_PAG = '" & CodElradex & "' AND Y.CODIGO = AgeCliente.CodElradex) "

            If gSubExecutaSQL(bd, sSql) = False Then
                POST_SubMostraAlerta("Gorjeta:" & gsErro, "")
                gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                bd.Close()
                Exit Sub
            End If

            ' Only this COMMIT makes every write since BEGIN TRANSACTION permanent. A failing
            ' commit also goes through the guarded rollback.
            If gSubExecutaSQL(bd, "COMMIT TRANSACTION") = False Then
                POST_SubMostraAlerta("GRAVANDO CAMPOS PAGAMENTO:" & gsErro, "")
                gSubExecutaSQL(bd, "IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
                bd.Close()
                Exit Sub
            End If

            ' Success reply; the connection is closed only after it is sent.
            POST_XML(sRetorno_XML)
            bd.Close()

        Else
            ' When the database cannot be opened, the message and a return URL are put in the
            ' session for POST_SubMostraErro to present. Nothing else runs.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If


    End Sub

End Class
