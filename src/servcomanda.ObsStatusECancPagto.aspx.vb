Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.sqlClient
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports System.Guid


Partial Public Class servcomanda
    Inherits System.Web.UI.Page

#Region " Funções Diversas "

    '#### DISPARO - Salvar Observação da Comanda ####
    Public Sub DPI_SalvaObs()
        ' Saves the observation text of one comanda in HIMVCORP, the row matched by the current
        ' salon gSalaoCorr and the CodElradex query parameter. On success the reply goes through
        ' POST_XML. On failure it goes through an alert, or through the error page when the
        ' database cannot be opened.
        Dim lDatabase As New SqlConnection
        ' signInXml is never filled in this method, so POST_XML receives an empty string on
        ' success.
        Dim signInXml = ""

        ' The connection is opened with the DB user and password kept in the session. If that
        ' fails, no SQL runs: Message and MessageAltURL are set in the session, pointing back to
        ' ../default.aspx, before POST_SubMostraErro is called.
        If gSubAbreDatabase(Session.Item("UserDB"), Session.Item("Password"), lDatabase) Then


            Dim lDataReader As SqlDataReader = Nothing
            Dim sSql As String
            Dim sCodElradex As String
            Dim ProcedStr As String
            sCodElradex = Request.QueryString("CodElradex")
            ' Doubling single quotes keeps the value inside the quoted SQL literal. A missing
            ' parameter stays Nothing, and VB concatenates Nothing as an empty string, so the
            ' WHERE then compares CODIGO with ''.
            If sCodElradex IsNot Nothing Then sCodElradex = sCodElradex.Replace("'", "''")

            '--- Alteração da Observação
            sSql = ""
            sSql += "UPDATE "
            sSql += "   HIMVCORP "
            sSql += "SET "
            ' The observation goes through gFunTrataAspa rather than the Replace used for the key.
            ' Pairing SALAO with CODIGO limits the change to the current salon's row.
            sSql += "   Obs = '" & gFunTrataAspa(Request.QueryString("txtObs")) & "' "
            sSql += "WHERE "
            sSql += "   SALAO  = '" & gSalaoCorr & "' AND "
            sSql += "   CODIGO = '" & sCodElradex & "' "
            If gSubExecutaSQL(lDatabase, sSql) Then
                Call POST_XML(signInXml)
            Else
                '--- Processa uma mensagem de erro
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                ' The early Exit Sub skips the Close further down, so the connection is closed
                ' here first.
                lDatabase.Close()
                Exit Sub
            End If

            lDatabase.Close()

        Else
            ' gsErro is read as the text of the failed open, after gSubAbreDatabase returned
            ' False.
            Session.Item("Message") = "Erro ao abrir BD: " & gsErro
            Session.Item("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()

        End If
    End Sub

    '#### DISPARO - Salvar Status da Comanda ####
    Public Sub TER_SalvaStatus()
        ' Sets AgeCliente.FlaAberto for one salon, comanda and professional to the numeric Status
        ' parameter. First it reads the current FlaAberto and refuses the change when that value
        ' is above 2, which the alert text treats as already paid.
        Dim lDatabase As New SqlConnection
        Dim signInXml = ""

        If gSubAbreDatabase(Session.Item("UserDB"), Session.Item("Password"), lDatabase) Then


            Dim lDataReader As SqlDataReader = Nothing
            Dim sSql As String
            Dim sCodElradex, nCodProf As String
            Dim sNovoStatus As String
            Dim ProcedStr As String
            sCodElradex = Request.QueryString("CodElradex")
            If sCodElradex IsNot Nothing Then sCodElradex = sCodElradex.Replace("'", "''")
            ' Status is not quote-escaped because it becomes an integer before it reaches the SQL
            ' (see the SET line below).
            sNovoStatus = Request.QueryString("Status")
            nCodProf = Request.QueryString("CodProf")
            ' CodProf is escaped like CodElradex, because both go into quoted literals in the
            ' SELECT and in the UPDATE.
            If nCodProf IsNot Nothing Then nCodProf = nCodProf.Replace("'", "''")


            '---- Verifica se a comanda já não foi paga 
            sSql = ""
            sSql += "SELECT "
            sSql += "   FlaAberto "
            sSql += "FROM "
            sSql += "   AgeCliente "
            sSql += "WHERE "
            sSql += "   Salao     = '" & gSalaoCorr & "' AND "
            sSql += "   CodElradex = '" & sCodElradex & "' AND "
            sSql += "   CodProf   = '" & nCodProf & "' "

            ' If the SELECT cannot be opened or returns no row, the paid check is skipped and the
            ' UPDATE below still runs.
            If gSubOpenDynaset(lDatabase, sSql, lDataReader) Then

                If lDataReader.Read Then
                    ' With a default of 0, a missing value passes. A stored 3 blocks the change,
                    ' while 2 (the value the payment cancellation restores) lets it through.
                    If gFunMostra(lDataReader, "FlaAberto", 0) > 2 Then
                        Call POST_SubMostraAlerta("Esta comanda não pode ser alterado pois já foi efetuado o pagamento", "")
                        ' The reader and the connection are both closed before leaving, because
                        ' the closes further down are skipped by Exit Sub.
                        Call lDataReader.Close()
                        lDatabase.Close()
                        Exit Sub
                    End If
                End If

                Call lDataReader.Close()

            End If

            '--- Alteração do Status
            sSql = ""
            sSql += "UPDATE "
            sSql += "   AgeCliente "
            sSql += "SET "
            ' Val reads the leading numeric part and CInt rounds it. For example, "3" gives 3,
            ' "abc" gives 0 and "2.6" gives 3, so any text yields a valid integer literal.
            sSql += "   FlaAberto = " & CInt(Val(sNovoStatus)) & " "
            sSql += "WHERE "
            sSql += "   Salao     = '" & gSalaoCorr & "' AND "
            sSql += "   CodElradex = '" & sCodElradex & "' AND "
            sSql += "   CodProf   = '" & nCodProf & "' "

            ' The UPDATE repeats the three-column WHERE of the check, so it touches exactly the
            ' rows that were checked.
            If gSubExecutaSQL(lDatabase, sSql) Then
                Call POST_XML(signInXml)
            Else
                '--- Processa uma mensagem de erro
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                ' The connection is closed before Exit Sub because the Close after this If is
                ' skipped.
                lDatabase.Close()
                Exit Sub
            End If

            lDatabase.Close()

        Else
            Session.Item("Message") = "Erro ao abrir BD: " & gsErro
            Session.Item("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()

        End If
    End Sub

#End Region

#Region "3-Pagamento"

    '#### DISPARO - Cancelar Pagamento da Comanda ####
    Public Sub DPI_obj_cmdCancPagto_Click()
        ' Cancels the payment of one comanda in stages. It checks the user's permission, then
        ' applies two guards that refuse when the payment is tied to another comanda. Next it
        ' reads note and card data, writes one log entry per nonzero amount, and finally sends a
        ' single SQL batch. That batch clears the payment fields, deletes payment and card rows,
        ' reopens the agenda, releases comandas linked through COD_PAG and zeroes HICaixinha.
        Dim lDatabase As New SqlConnection
        Dim signInXml = ""

        If gSubAbreDatabase(Session.Item("UserDB"), Session.Item("Password"), lDatabase) Then

            ' UserID arrives encrypted in the query string and is decrypted with gWordCrypt before
            ' being compared with the session identities.
            Dim sUsuario As String = Decrypt(Request.QueryString("UserID"), gWordCrypt)

            '--- Verifica se você tem acesso a rotina
            ' The user named must be this session's user or the one SEG_Login last authorized in it.
            If (sUsuario <> Session("gsUserID") And sUsuario <> Session("gsUserID_AUT")) OrElse SEG_PegaHabSalao(lDatabase, sUsuario, "CMDCAN") = False Then
                ' OrElse makes SEG_PegaHabSalao run only when the decrypted user matches one of
                ' the two session identities. It is asked about the CMDCAN entry for that user.
                Call POST_SubMostraAlerta("Você não tem autorização de fazer o cancelamento", "")
                lDatabase.Close()
                Exit Sub
            End If


            Dim lDataReader As SqlDataReader = Nothing
            Dim sCodElradex As String
            Dim sSql As String

            Dim nVlrPagCardDeb As Decimal
            Dim sFlaStatusNF As String
            Dim dDataNF As Date
            Dim sCodNF As String
            Dim dDataHoje As Date
            Dim sTEFNomeRede As String
            Dim sTEFNSU As String
            Dim sTEFDtaTran As String
            Dim sTEFHraTran As String

            sCodElradex = Request.QueryString("CodElradex")
            ' The escaped key is reused in every statement below, including the EXISTS subqueries
            ' and the CodDocPag match.
            If sCodElradex IsNot Nothing Then sCodElradex = sCodElradex.Replace("'", "''")


            '-- Pesquisa se o item já não foi pago

            sSql = ""
            ' First guard: a non-empty COD_PAG means this comanda was settled as part of another
            ' comanda's payment. In that case nothing is changed and the alert names the paying
            ' comanda.
            sSql += "SELECT "
            sSql += "   COD_PAG "
            sSql += "FROM "
            sSql += "   HIMVCORP "
            sSql += "WHERE "
            sSql += "   SALAO    = '" & gSalaoCorr & "' AND "
            sSql += "   CODIGO  = '" & sCodElradex & "' "

            If gSubOpenDynaset(lDatabase, sSql, lDataReader) Then
                If lDataReader.Read Then
                    If gFunMostra(lDataReader, "COD_PAG", "") <> "" Then


                        sSql = ""
                        ' sSql is reused as the buffer for the alert text. The reader is still
                        ' open here, so COD_PAG can be read again for the message.
                        sSql += "Este pagamento não pode ser cancelado" & vbCrLf
                        sSql = sSql + "pois foi pago pela  comanda Num.:[" + gFunMostra(lDataReader, "COD_PAG", "") + "]"

                        Call lDataReader.Close()
                        Call POST_SubMostraAlerta(sSql, "")
                        lDatabase.Close()
                        Exit Sub
                    End If

                End If
                Call lDataReader.Close()
            End If


            '--- Verificar Caso o Pagamento tenha sido Efetuado em Comanda Anterior
            sSql = ""
            ' Second guard: a PEND row of this comanda whose CodDocPag is set means the pending
            ' account was paid in another comanda, on DATAREC. The LEFT JOIN to HIMVCORP adds no
            ' filter; every selected column comes from HIMVPAGT.
            sSql += "SELECT "
            sSql += "   HIMVPAGT.CodDocPag, "
            sSql += "   HIMVPAGT.DATAREC AS DATA "
            sSql += "FROM "
            sSql += "   HIMVPAGT "
            sSql += "   LEFT JOIN HIMVCORP "
            sSql += "      ON HIMVCORP.SALAO  = HIMVPAGT.SALAO AND "
            sSql += "         HIMVCORP.CODIGO = HIMVPAGT.CODIGO "
            sSql += "WHERE "
            sSql += "   HIMVPAGT.SALAO  = '" & gSalaoCorr & "' AND "
            sSql += "   HIMVPAGT.CODIGO = '" & sCodElradex & "' AND "
            sSql += "   HIMVPAGT.TIPO   = 'PEND' AND "
            sSql += "   HIMVPAGT.CodDocPag IS NOT NULL "

            If gSubOpenDynaset(lDatabase, sSql, lDataReader) Then
                If lDataReader.Read Then
                    sSql = ""
                    sSql += "Este pagamento não pode ser cancelado pois o pagamento em conta " & vbCrLf
                    ' The message shows the paying comanda and the receipt date formatted as
                    ' dd/MM/yy; a null CodDocPag is impossible here because the WHERE excludes it.
                    sSql = sSql + "foi efetuado na comanda Num.:[" + gFunMostra(lDataReader, "CodDocPag", "") + "] na data de " + Format(gFunMostra(lDataReader, "DATA", ""), "dd/MM/yy") + ""

                    Call lDataReader.Close()
                    Call POST_SubMostraAlerta(sSql, "")
                    lDatabase.Close()
                    Exit Sub
                End If
                Call lDataReader.Close()
            End If


            '--- Verifica se existe Nota Fiscal Emitida
            sSql = ""
            ' Reads the header together with its note status. Because of the LEFT JOIN, a comanda
            ' without a matching HINFCORP row still returns one row, with FlaStatusNF null and
            ' read with a "" default. DATA_ATU comes from GETDATE, so it is the database server's
            ' clock, not the web server's.
            sSql += "SELECT "
            sSql += "   GETDATE() AS DATA_ATU, "
            sSql += "   HIMVCORP.DATA, "
            sSql += "   HIMVCORP.CodNF, "
            sSql += "   HIMVCORP.VlrPagCardDeb, "
            sSql += "   HIMVCORP.VlrPagCard, "
            sSql += "   HIMVCORP.TEFNomeRede, "
            sSql += "   HIMVCORP.TEFNSU, "
            sSql += "   HIMVCORP.TEFDtaTran, "
            sSql += "   HIMVCORP.TEFHraTran, "
            sSql += "   HINFCORP.FlaStatus AS FlaStatusNF "
            sSql += "FROM "
            sSql += "   HIMVCORP "
            sSql += "   LEFT JOIN HINFCORP "
            sSql += "      ON HINFCORP.SALAO  = HIMVCORP.SALAO AND "
            sSql += "         HINFCORP.CODIGO = HIMVCORP.CODIGO AND "
            sSql += "         HINFCORP.CodNF  = HIMVCORP.CodNF "
            sSql += "WHERE "
            sSql += "   HIMVCORP.SALAO  = '" & gSalaoCorr & "' AND "
            sSql += "   HIMVCORP.CODIGO = '" & sCodElradex & "' "

            If gSubOpenDynaset(lDatabase, sSql, lDataReader) Then
                If lDataReader.Read Then
                    sCodNF = gFunMostra(lDataReader, "CodNF", "")

                    ' The debit card amount is preferred, and the credit card amount is used when
                    ' debit is zero. For example, VlrPagCardDeb 0 with VlrPagCard 80.00 gives
                    ' 80.00, while VlrPagCardDeb 25.00 gives 25.00.
                    If gFunMostra(lDataReader, "VlrPagCardDeb", 0) <> 0 Then
                        nVlrPagCardDeb = gFunMostra(lDataReader, "VlrPagCardDeb", 0)
                    Else
                        nVlrPagCardDeb = gFunMostra(lDataReader, "VlrPagCard", 0)
                    End If


                    ' dDataNF takes the comanda's own DATA column, not a date from HINFCORP.
                    dDataNF = gFunMostra(lDataReader, "DATA", "")
                    dDataHoje = gFunMostra(lDataReader, "DATA_ATU", "")
                    sTEFNomeRede = gFunMostra(lDataReader, "TEFNomeRede", "")
                    sTEFNSU = gFunMostra(lDataReader, "TEFNSU", "")
                    sTEFDtaTran = gFunMostra(lDataReader, "TEFDtaTran", "")
                    sTEFHraTran = gFunMostra(lDataReader, "TEFHraTran", "")

                    sFlaStatusNF = gFunMostra(lDataReader, "FlaStatusNF", "")
                End If

                Call lDataReader.Close()

            End If


            '--- Processa Log
            Dim sValor As String
            sSql = ""
            sSql += "SELECT "
            ' Each amount prefers the Mult column and falls back to the single-payment column when
            ' it is NULL. For example, MultVlrPagCash NULL with VlrPagCash 50 gives 50, while
            ' MultVlrPagCash 30 gives 30 even if VlrPagCash is 50. VlPago falls back from
            ' MultVlrPagTotal in the same way.
            sSql += "   COALESCE(HIMVCORP.MultVlrPagPend, HIMVCORP.VlrPagPend) AS VlrPagPend, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagCash, HIMVCORP.VlrPagCash) AS VlrPagCash, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagDeposito, HIMVCORP.VlrPagDeposito) AS VlrPagDeposito, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagCheq, HIMVCORP.VlrPagCheq) AS VlrPagCheq, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagCheqTEF, HIMVCORP.VlrPagCheqTEF) AS VlrPagCheqTEF, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagDolr, HIMVCORP.VlrPagDolr) AS VlrPagDolr, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagTotal, HIMVCORP.VlPago) AS VlPago, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagCard, HIMVCORP.VlrPagCard) AS VlrPagCard, "
            sSql += "   COALESCE(HIMVCORP.MultVlrPagCardDeb,  HIMVCORP.VlrPagCardDeb) AS VlrPagCardDeb, "
            sSql += "   HIMVCORP.VLTROCO, "
            sSql += "   HIMVCORP.VLGORJETA, "
            sSql += "   HIMVCORP.Dolar, "
            sSql += "   HIMVCORP.Ch_Obs "
            sSql += "FROM "
            sSql += "   HIMVCORP "
            sSql += "WHERE "
            sSql += "   SALAO   = '" & gSalaoCorr & "' AND "
            sSql += "   CODIGO  = '" & sCodElradex & "' "

            If gSubOpenDynaset(lDatabase, sSql, lDataReader) Then
                ' sSql is emptied here so it can collect the statements returned by
                ' gFunSubGravaLog, one per logged amount, for a single execution below.
                sSql = ""
                If lDataReader.Read Then
                    If gFunMostra(lDataReader, "VlrPagPend", 0) <> 0 Then
                        ' Each entry text is "(CANC)", then a label, then the amount formatted as
                        ' #,##0.00 with the current culture's separators. For example, 1234.5
                        ' becomes "1,234.50" under an en-US culture. Val(sCodElradex) passes the
                        ' numeric value of the key alongside the text form.
                        sValor = "(CANC) Pendencia de " & Format(gFunMostra(lDataReader, "VlrPagPend", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlrPagCash", 0) <> 0 Then
                        sValor = "(CANC) Cash de " & Format(gFunMostra(lDataReader, "VlrPagCash", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlrPagDeposito", 0) <> 0 Then
                        sValor = "(CANC) Depósito de " & Format(gFunMostra(lDataReader, "VlrPagDeposito", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlrPagCheqTEF", 0) <> 0 Then
                        sValor = "(CANC) Cheque TEF de " & Format(gFunMostra(lDataReader, "VlrPagCheqTEF", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlrPagDolr", 0) <> 0 Then
                        sValor = "(CANC) Dolar de " & Format(gFunMostra(lDataReader, "VlrPagDolr", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlPago", 0) <> 0 Then
                        sValor = "(CANC) Pago de " & Format(gFunMostra(lDataReader, "VlPago", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlrPagCard", 0) <> 0 Then
                        sValor = "(CANC) Cartão de Credito de " & Format(gFunMostra(lDataReader, "VlrPagCard", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VlrPagCardDeb", 0) <> 0 Then
                        sValor = "(CANC) Cartão de Debito de " & Format(gFunMostra(lDataReader, "VlrPagCardDeb", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VLTROCO", 0) <> 0 Then
                        sValor = "(CANC) Troco de " & Format(gFunMostra(lDataReader, "VLTROCO", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    If gFunMostra(lDataReader, "VLGORJETA", 0) <> 0 Then
                        sValor = "(CANC) Gorjeta de " & Format(gFunMostra(lDataReader, "VLGORJETA", 0), "#,##0.00")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If
                    ' The cheque observation is logged as text and only when it is non-empty,
                    ' unlike the amounts, which are logged when nonzero.
                    If gFunMostra(lDataReader, "Ch_Obs", "") <> "" Then
                        sValor = "(CANC) Observacao de Cheque de " + gFunMostra(lDataReader, "Ch_Obs", "")
                        sSql += gFunSubGravaLog(Session.Item("gsUserName"), Request.UserHostAddress, "HIMVCORP", "ALT", sValor, sCodElradex, Val(sCodElradex))
                    End If

                End If

                Call lDataReader.Close()

                ' When there is no row or every amount is zero, sSql stays empty and no log batch
                ' runs. The result of gSubExecutaSQL is not checked, so the cancellation continues
                ' either way, and log rows written here stay even if the main batch later fails.
                If sSql <> "" Then
                    '--- Processa SQL, gravando o Log
                    Call gSubExecutaSQL(lDatabase, sSql)
                End If
            End If


            ' Each entry has the form "column = value ;" and ends with Chr(0). gFunInsertUpdate
            ' receives the list with mode 1, and its result is placed directly after SET.
            Dim sItens As String
            sItens = ""
            sItens += "MultVlrPagPend     = NULL ;" & Chr(0)
            sItens += "MultVlrPagCash     = NULL ;" & Chr(0)
            sItens += "MultVlrPagDeposito = NULL ;" & Chr(0)
            sItens += "MultVlrPagCheq     = NULL ;" & Chr(0)
            sItens += "MultVlrPagCheqTEF  = NULL ;" & Chr(0)
            sItens += "MultVlrPagCard     = NULL ;" & Chr(0)
            sItens += "MultVlrPagCardDeb  = NULL ;" & Chr(0)
            sItens += "MultVlrPagDolr     = NULL ;" & Chr(0)
            sItens += "MultVlrPagTotal    = NULL ;" & Chr(0)
            sItens += "MultVlrSubTotal    = NULL ;" & Chr(0)
            sItens += "VlrPagPend      = null ;" & Chr(0)
            sItens += "VlrPendente     = null ;" & Chr(0)
            sItens += "VlrPagCash      = null ;" & Chr(0)
            sItens += "VlrPagDeposito  = null ;" & Chr(0)
            sItens += "VlrPagCheq      = null ;" & Chr(0)
            sItens += "VlrPagCheqTEF   = null ;" & Chr(0)
            sItens += "VlrPagCard      = null ;" & Chr(0)
            sItens += "VlrPagCardDeb   = null ;" & Chr(0)
            sItens += "VlrPagDolr      = null ;" & Chr(0)
            sItens += "VlrPreVenda     = null ;" & Chr(0)
            sItens += "MOEDA           = null ;" & Chr(0)
            sItens += "NO_CHEQUE       = null ;" & Chr(0)
            sItens += "BANCO           = null ;" & Chr(0)
            sItens += "DT_CHEQUE       = null ;" & Chr(0)
            sItens += "Ch_Obs          = null ;" & Chr(0)
            sItens += "Ch_Nome         = null ;" & Chr(0)
            sItens += "Ch_Cheque       = null ;" & Chr(0)
            sItens += "Ch_Dinheiro     = null ;" & Chr(0)
            sItens += "DOLAR           = null ;" & Chr(0)
            sItens += "SUBTOTAL        = null ;" & Chr(0)
            sItens += "VLPAGO          = null ;" & Chr(0)
            sItens += "VLTROCO         = null ;" & Chr(0)
            sItens += "VLGORJETA       = null ;" & Chr(0)
            sItens += "HOR_SAI         = null ;" & Chr(0)
            sItens += "CodCtaDep       = null ;" & Chr(0)

            '--- Atualiza Cabeçalho
            sSql = ""
            ' The statements from here to HICaixinha are concatenated into one command without
            ' separators. SQL Server accepts consecutive statements in one batch, and each piece
            ' ends with a space so keywords do not merge.
            sSql += "UPDATE "
            sSql += "   HIMvCorp "
            sSql += "SET "
            sSql += "   " & gFunInsertUpdate(sItens, 1) & " "
            sSql += "WHERE "
            sSql += "   SALAO     = '" & gSalaoCorr & "' AND "
            sSql += "   CODIGO    = '" & sCodElradex & "' "
            sSql += ""

            '--- Exclui dos Pagamentos
            sSql += "DELETE "
            sSql += "   HIMVPAGT "
            sSql += "WHERE "
            sSql += "   SALAO  = '" & gSalaoCorr & "'AND "
            sSql += "   CODIGO = '" & sCodElradex & "' "
            sSql += ""

            '--- Exclui dos Cartões
            sSql += "DELETE "
            sSql += "   HIMVCART "
            sSql += "WHERE "
            sSql += "   SALAO  = '" & gSalaoCorr & "'AND "
            sSql += "   CODIGO = '" & sCodElradex & "' "
            sSql += "DELETE HIMVCART "
            sSql += "WHERE "
            sSql += "   SALAO  = '" & gSalaoCorr & "' AND "
            sSql += "   EXISTS (SELECT * FROM HIMVCORP Y WHERE Y.SALAO = HIMVCART.SALAO AND Y.CODIGO = HIMVCART.CODIGO AND Y.COD_PAG  = '" & sCodElradex & "') "
            sSql += ""

            '-- Zera o Auto Ativo
            sSql += "UPDATE "
            sSql += "   HIMVPAGT "
            sSql += "SET "
            sSql += "   DATAREC   = NULL,  "
            sSql += "   CodDocPag = NULL  "
            sSql += "WHERE "
            sSql += "   CodDocPag = '" & sCodElradex & "' "
            sSql += ""

            '--- Reabre a agenda
            sSql += "UPDATE "
            sSql += "   AgeCliente "
            sSql += "SET "
            sSql += "   FlaAberto = 2 "
            sSql += "WHERE "
            sSql += "   Salao     = '" & gSalaoCorr & "' AND "
            sSql += "   CodElradex = '" & sCodElradex & "' "
            sSql += "UPDATE "
            sSql += "   AgeCliente "
            sSql += "SET "
            sSql += "   FlaAberto = 2 "
            sSql += "WHERE "
            sSql += "   Salao     = '" & gSalaoCorr & "' AND "
            sSql += "   EXISTS (SELECT * FROM HIMVCORP Y WHERE Y.SALAO = AgeCliente.SALAO AND Y.CODIGO = AgeCliente.CodElradex AND Y.COD_PAG  = '" & sCodElradex & "') "
            ' Clears the payment fields of the linked comandas, including COD_PAG itself. It has
            ' to come after the other EXISTS statements that match COD_PAG against this code,
            ' because once COD_PAG is NULL those subqueries find nothing.
            sSql += "UPDATE "
            sSql += "   HIMVCORP  "
            sSql += "SET "
            sSql += "   FlaPagMult      = NULL ,"
            sSql += "   MultVlrPagPend  = NULL ,"
            sSql += "   MultVlrPagCash  = NULL ,"
            sSql += "   MultVlrPagDeposito = NULL ,"
            sSql += "   MultVlrPagCheq  = NULL ,"
            sSql += "   MultVlrPagCheqTEF  = NULL ,"
            sSql += "   MultVlrPagCard  = NULL ,"
            sSql += "   MultVlrPagCardDeb = NULL ,"
            sSql += "   MultVlrPagDolr  = NULL ,"
            sSql += "   MultVlrPagTotal = NULL ,"
            sSql += "   MultVlrSubTotal = NULL ,"
            sSql += "   VlrPagPend      = null ,"
            sSql += "   VlrPagCash      = NULL ,"
            sSql += "   VlrPagDeposito  = NULL ,"
            sSql += "   VlrPagCheq      = NULL ,"
            sSql += "   VlrPagCheqTEF      = NULL ,"
            sSql += "   VlrPagCard      = NULL ,"
            sSql += "   VlrPagCardDeb   = NULL ,"
            sSql += "   VlrPagDolr      = NULL ,"
            sSql += "   VlPago          = NULL ,"
            sSql += "   FlaChqEle       = NULL ,"
            sSql += "   CodOpeChqEle    = NULL ,"
            sSql += "   CodOpeCard      = NULL ,"
            sSql += "   CodCtaDep       = NULL ,"
            sSql += "   QtdPrest        = NULL ,"
            sSql += "   HOR_SAI         = NULL ,"
            sSql += "   MOEDA           = NULL ,"
            sSql += "   SubTotal        = NULL ,"
            sSql += "   VLTROCO         = NULL ,"
            sSql += "   VLGORJETA       = NULL ,"
            sSql += "   COD_PAG         = NULL "
            sSql += "WHERE "
            sSql += "   SALAO     = '" & gSalaoCorr & "' AND "
            sSql += "   EXISTS (SELECT * FROM HIMVCORP Y WHERE Y.SALAO = HIMVCORP.SALAO AND Y.CODIGO = HIMVCORP.CODIGO AND Y.COD_PAG  = '" & sCodElradex & "') "
            sSql += ""

            '---  Zera o caixinha

            sSql += "UPDATE "
            sSql += "   HICaixinha "
            sSql += "SET "
            sSql += "   VALOR = 0 "
            sSql += "WHERE "
            sSql += "   CODIGO = '" & sCodElradex & "' AND "
            sSql += "   SALAO  = '" & gSalaoCorr & "' "

            '--- Processa SQL, atualizando Cabeçalho e Pagamentos
            If gSubExecutaSQL(lDatabase, sSql) Then
                Call POST_XML(signInXml)
            Else
                Call POST_SubMostraAlerta("Erro:" & gsErro, "")
                lDatabase.Close()
                Exit Sub
            End If


            ' Reached only after a successful batch; the failure branch closes the connection
            ' itself before Exit Sub.
            lDatabase.Close()
        Else
            Session.Item("Message") = "Erro ao abrir BD: " & gsErro
            Session.Item("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()

        End If
    End Sub

#End Region

End Class
