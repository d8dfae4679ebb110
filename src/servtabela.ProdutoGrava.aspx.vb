Imports System.Data.SqlClient
Imports System.Web

Partial Public Class servtabela
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Saves one product submitted as query-string fields. It validates the input, audits field
    ''' changes when editing, and inserts or updates stCadPro. It then creates or updates the
    ''' product's StTabQtde row, posts any change in initial stock through GravaMovItemEstoque, and
    ''' replies with an XML list describing the saved product. Each failed validation or failed
    ''' statement shows an alert or error and leaves the method at once.
    ''' </summary>
    Sub PRO_Grava()
        ' SQL is reused for every query in turn. SQLAdicional collects the "column = value"
        ' entries for the insert or update. sSQL accumulates the audit-log statements so they can
        ' be run as one batch.
        Dim SQL, SQLAdicional, sSQL As String
        Dim sLaDescI, sLaCodigo, sLaDescE, sLaDescN As String
        Dim sLaCodInt, sLaCodFami, sLaCodPrd As String
        Dim sLaPreCustoC, sLaPreCustoU, sLaPreVenda, sLaUM As String
        ' sCodPrd holds the CodPrd query-string value. Empty means a new product; a value means an
        ' edit of that product. On the insert path it is later replaced by the generated code.
        Dim sCodPrd, sLaCodEan, sLaCodEanUN, sFlaInt As String
        ' The XML reply is built by concatenation and sent only after every write has succeeded.
        Dim sXmlRetorno As String = ""
        Dim oDbConn As New SqlClient.SqlConnection
        ' Starts as Nothing so the Finally block can tell whether a reader was ever opened.
        Dim oDb As SqlClient.SqlDataReader = Nothing
        ' nCodEmp is fixed at 1 below. It is used as SeqEmp in StTabQtde, StMovItem and the XML
        ' subqueries.
        Dim nCodEmp As Integer
        ' Holds the current sum of 'SINI' movement quantities, compared with the requested initial
        ' quantity.
        Dim nTipo As Decimal
        Dim sLaQtdeMin As String
        Dim sLaQtdeMax As String
        Dim sLaQtdIni As String
        Dim lFlaDirCli As Boolean
        ' Quantity decimals and tax percentages stay as raw strings. The percentages go through
        ' gFunVal only when compared or written.
        Dim nParQtdDec As String
        Dim nPerICMS As String
        Dim nPerIPI As String
        'inicialização das variaveis
        sCodPrd = Request.QueryString("CodPrd")
        ' Set to True whenever an audited field differs from the stored row. It decides whether
        ' DtaEdt and UserID are written.
        lFlaDirCli = False
        ' There is no Catch: exceptions propagate to the caller, but the Finally block still runs
        ' on every Exit Sub and on errors.
        Try

        ' Credentials come from the session. On failure the error message and a return URL are
        ' stored in the session before the error page is shown.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), oDbConn) = False Then
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
            Exit Sub
        End If
        ' Iniciação de variaveis
        nCodEmp = 1

        ' Every input is read from the query string. A missing key yields Nothing, which Trim and
        ' the "" comparisons below treat as an empty string.
        sLaDescN = Request.QueryString("getDescricao")
        sLaCodEan = Request.QueryString("txtCodEAN")
        sLaCodEanUN = Request.QueryString("txtCodEANUN")
        sLaCodInt = Request.QueryString("txtCodInterno")
        sLaCodFami = Request.QueryString("txtCodFam")
        sLaUM = Request.QueryString("GetUN")
        sFlaInt = Request.QueryString("chkInterno")
        sLaCodigo = Request.QueryString("getCod_Prd")
        sLaDescE = Request.QueryString("getDescr_Det")
        nParQtdDec = Request.QueryString("txtQtdDec")
        nPerICMS = Request.QueryString("txtPerICMS")
        nPerIPI = Request.QueryString("txtPerIPI")
        sLaPreCustoC = Request.QueryString("getPreco_Comp")
        sLaPreVenda = Request.QueryString("getPreco_Vend")
        sLaPreCustoU = Request.QueryString("getPreco_Func")
        sLaCodPrd = Request.QueryString("txtCodPrd")
        sLaQtdeMin = Request.QueryString("txtQtdeMin")
        sLaQtdeMax = Request.QueryString("txtQtdeMax")
        sLaQtdIni = Request.QueryString("txtQtdIni")

        'avalia os dados das variaveis com os parametros de entrada 
        'antes de setar a transacao

        'se a descrição não estiver vazio -> atribui o campo para variável
        If Trim(sLaDescN) = "" Then
            ' The description is the only text field whose emptiness is checked before the EAN
            ' codes.
            POST_SubMostraAlerta("Descrição invalido", "getDescricao")
            oDbConn.Close()
            Exit Sub
        End If

        ' An empty EAN is accepted. A non-empty one must trim to 8, 12, 13 or 14 characters:
        ' "7891234567895" (13) passes, while an 11-character code is rejected.
        If Trim(sLaCodEan) <> "" AndAlso Not Len(Trim(sLaCodEan)) = 8 And Not Len(Trim(sLaCodEan)) = 12 And Not Len(Trim(sLaCodEan)) = 13 And Not Len(Trim(sLaCodEan)) = 14 Then
            POST_SubMostraAlerta("Código EAN invalido, deve ter 8,12,13 ou 14 caracteres", "txtCodEAN")
            oDbConn.Close()
            Exit Sub
        End If

        ' The unit EAN follows the same length rule, and its alert points to its own field.
        If Trim(sLaCodEanUN) <> "" AndAlso Not Len(Trim(sLaCodEanUN)) = 8 And Not Len(Trim(sLaCodEanUN)) = 12 And Not Len(Trim(sLaCodEanUN)) = 13 And Not Len(Trim(sLaCodEanUN)) = 14 Then
            POST_SubMostraAlerta("Código EAN invalido, deve ter 8,12,13 ou 14 caracteres", "txtCodEANUN")
            oDbConn.Close()
            Exit Sub
        End If

        'se o codigo do produto estiver vazio(novo produto)
        'realiza a consulta para ver se já não existe
        If sCodPrd = "" Then
            'Monta o SQL para pesquisar se já existe o Produto
            SQL = "SELECT Count(*) as CodPrdmax FROM StCadPro WHERE Descricao = '" & gFunTrataAspa(sLaDescN) & "'  "

            'realiza a abertura e a validação na consulta do comando SQL
            If gSubOpenDynaset(oDbConn, SQL, oDb) = True Then
                'verifica se foi retornando o resultado 
                If oDb.Read Then
                    'se o resultado for maior que 0 (quantidade de dados localizados no SQL)
                    'mostra o alerta
                    If gFunMostra(oDb, "CodPrdmax", 0) > 0 Then
                        ' Only new products are checked: an exact-match count of Descricao greater
                        ' than zero blocks the insert. Edits skip this check, so they may keep
                        ' their own description.
                        POST_SubMostraAlerta("Material já existente", "getDescricao")
                        oDb.Close()
                        oDbConn.Close()
                        Exit Sub
                    End If
                End If
                'fecha a consulta oDb
                oDb.Close()
            End If
        End If

        'se a comparação da variavel estiver vazio Or
        'for igual a 0 -> Mostra mensagem de alerta
        'se não estiver -> carrega o conteudo para a variavel
        If gParCodMatInt Then
            ' Applies only when gParCodMatInt is on, which makes the internal code mandatory. Trim
            ' removes the outer spaces first, so " AB1 " passes but "AB 1" is rejected for its
            ' inner space.
            If InStr(Trim(sLaCodInt), " ") > 0 Then
                POST_SubMostraAlerta("Código interno não pode ter espaços em branco", "txtCodInterno")
                oDbConn.Close()
                Exit Sub

            ElseIf Trim(sLaCodInt) = "" Then
                ' With an empty internal code there is nothing to look up, so the method stops
                ' before the duplicate query.
                POST_SubMostraAlerta("Código invalido", "txtCodInterno")
                oDbConn.Close()
                Exit Sub
            End If

            'realiza a consulta para ver se o codigo já não existe
            'em outro produto (novo produto ou alteração)
            If Trim(sLaCodInt) <> "" Then
                'Monta o SQL para pesquisar se já existe o Produto
                SQL = "SELECT Count(*) as CodPrdmax FROM StCadPro WHERE (CodInt = '" & gFunTrataAspa(Trim(sLaCodInt)) & "' OR CodPrd = '" & gFunTrataAspa(Trim(sLaCodInt)) & "') AND CodPrd <> '" & gFunTrataAspa(sCodPrd) & "' "

                'realiza a abertura e a validação na consulta do comando SQL
                If gSubOpenDynaset(oDbConn, SQL, oDb) = True Then
                    'verifica se foi retornando o resultado 
                    If oDb.Read Then
                        'se o resultado for maior que 0 (quantidade de dados localizados no SQL)
                        'mostra o alerta
                        If gFunMostra(oDb, "CodPrdmax", 0) > 0 Then
                            ' The query above counts other products whose CodInt or CodPrd equals
                            ' the internal code, excluding the current CodPrd. Example: when
                            ' editing '0105' with internal code 'X1' while product '0200' has
                            ' CodInt 'X1', the count is 1 and the save stops.
                            POST_SubMostraAlerta("Código já existente", "txtCodInterno")
                            oDb.Close()
                            oDbConn.Close()
                            Exit Sub
                        End If
                    End If
                    'fecha a consulta oDb
                    oDb.Close()
                End If
            End If

        End If

        If Trim(sLaUM) = "" Then
            ' The unit of measure is required for both new and edited products.
            POST_SubMostraAlerta("Unidade invalida", "GetUN")
            oDbConn.Close()
            Exit Sub
        End If

        ' Edit path: the stored row is loaded so that each submitted field can be compared and any
        ' difference written to the audit log.
        If sCodPrd <> "" Then

            ' Cleared here so that only the log statements from this comparison are executed
            ' below.
            sSQL = ""

            SQL = ""
            SQL = SQL & "SELECT stCadpro.Codprd,  "
            ' CodInt and NovoCodigo are selected only when internal codes are enabled, matching
            ' the CodInt read guarded by the same flag.
            If gParCodMatInt Then
                SQL = SQL & "       stCadpro.CodInt, "
                SQL = SQL & "       stCadpro.NovoCodigo, "
            End If
            SQL = SQL & "       stCadpro.DT_INC, "
            SQL = SQL & "       stCadpro.CodREF, "
            SQL = SQL & "       stCadpro.Descricao, "
            SQL = SQL & "       stCadpro.Descr_Det, "
            SQL = SQL & "       stCadpro.Descr_Det2, "
            SQL = SQL & "       stCadpro.Descr_Det3, "
            SQL = SQL & "       stCadpro.Descr_Det4, "
            SQL = SQL & "       stCadpro.UN, "
            SQL = SQL & "       stCadpro.Preco_Comp, "
            SQL = SQL & "       stCadpro.DtPreco_Comp, "
            SQL = SQL & "       stCadpro.Preco_Vend, "
            SQL = SQL & "       stCadpro.DtPreco_Vend, "
            SQL = SQL & "       stCadpro.Preco_CompUS, "
            SQL = SQL & "       stCadpro.DtPreco_CompUS, "
            SQL = SQL & "       stCadpro.Preco_Func, "
            SQL = SQL & "       stCadpro.PesoUnit, "
            SQL = SQL & "       stCadpro.DimAlt, "
            SQL = SQL & "       stCadpro.DimLar, "
            SQL = SQL & "       stCadpro.DimQtde, "
            SQL = SQL & "       stCadpro.Local, "
            SQL = SQL & "       stCadpro.MargNeg, "
            SQL = SQL & "       stCadpro.FlaInt, "
            SQL = SQL & "       stCadpro.FlaIpiEnt, "
            SQL = SQL & "       stCadpro.FlaIpiSai, "
            SQL = SQL & "       stCadpro.FlaIcmEnt, "
            SQL = SQL & "       stCadpro.FlaIcmSai, "
            SQL = SQL & "       stCadpro.FlaServ, "
            SQL = SQL & "       stCadpro.SitTrib, "
            SQL = SQL & "       stCadpro.ClasFis, "
            SQL = SQL & "       stCadpro.CodEAN, "
            SQL = SQL & "       stCadpro.CodEANun, "
            SQL = SQL & "       SysClasFiscal.CodClasExt, "
            SQL = SQL & "       stCadpro.AliIpi, "
            SQL = SQL & "       stCadpro.AliIcms, "
            SQL = SQL & "       stCadpro.Param01, "
            SQL = SQL & "       stCadpro.Param02, "
            SQL = SQL & "       stCadpro.Param03, "
            SQL = SQL & "       stCadpro.Param04, "
            SQL = SQL & "       stCadpro.Param05, "
            SQL = SQL & "       stCadpro.Param06, "
            SQL = SQL & "       stCadpro.Param07, "
            SQL = SQL & "       stCadpro.Param08, "
            SQL = SQL & "       stCadpro.Param09, "
            SQL = SQL & "       stCadpro.Param10, "
            SQL = SQL & "       stCadpro.QtdDec, "
            SQL = SQL & "       stCadpro.FlaNaoMov, "
            SQL = SQL & "       stFornec.CodFor, "
            SQL = SQL & "       stFornec.NomFor, "
            SQL = SQL & "       stFornec.SeqReg, "
            SQL = SQL & "       stCadpro.SeqHis, "
            SQL = SQL & "       stCadpro.SeqBdg, "
            SQL = SQL & "       SysBudget.CodBudget,  "
            SQL = SQL & "       SysBudget.DesBudget, "
            SQL = SQL & "       SysHistorico.CodHis,  "
            SQL = SQL & "       SysHistorico.DesHis, "
            SQL = SQL & "       stCadpro.SeqHisCpa, "
            SQL = SQL & "       stCadpro.SeqBdgCpa, "
            SQL = SQL & "       SysBudgetCpa.CodBudget AS CodBudgetCpa,  "
            SQL = SQL & "       SysBudgetCpa.DesBudget AS DesBudgetCpa,  "
            SQL = SQL & "       SysHistoricoCpa.CodHis as CodHisCpa,  "
            SQL = SQL & "       SysHistoricoCpa.DesHis as DesHisCpa, "
            SQL = SQL & "       stFamilia.CodFam, "
            SQL = SQL & "       stFamilia.Descricao as NomFam, "
            SQL = SQL & "       stClasse.CodClasse, "
            SQL = SQL & "       stClasse.Descricao as NomClasse, "
            SQL = SQL & "       FlaCompLock "
            SQL = SQL & "FROM "
            SQL = SQL & "   stCadpro  "
            ' The joins are LEFT, so a product without a supplier, family, class, history, budget
            ' or fiscal class is still returned, with null columns for the missing side.
            SQL = SQL & "   LEFT JOIN stFornec "
            SQL = SQL & "     ON stFornec.SeqReg = stCadpro.SeqFor  "
            SQL = SQL & "   LEFT JOIN stFamilia "
            SQL = SQL & "     ON stFamilia.CodFam = stCadpro.CodFam  "
            SQL = SQL & "   LEFT JOIN stClasse "
            SQL = SQL & "     ON stClasse.CodClasse = stCadpro.CodClasse "
            SQL = SQL & "   LEFT JOIN SysHistorico "
            SQL = SQL & "     ON SysHistorico.SeqReg = stCadpro.SeqHis "
            SQL = SQL & "   LEFT JOIN SysHistorico SysHistoricoCpa "
            SQL = SQL & "     ON SysHistoricoCpa.SeqReg = stCadpro.SeqHisCpa "
            SQL = SQL & "   LEFT JOIN SysBudget "
            SQL = SQL & "     ON SysBudget.SeqReg = stCadpro.SeqBdg "
            SQL = SQL & "   LEFT JOIN SysBudget SysBudgetCpa "
            SQL = SQL & "     ON SysBudgetCpa.SeqReg = stCadpro.SeqBdgCpa "
            SQL = SQL & "   LEFT JOIN SysClasFiscal "
            SQL = SQL & "     ON SysClasFiscal.CodClas = stCadpro.ClasFis "
            SQL = SQL & "WHERE "
            SQL = SQL & "   stCadpro.CodPrd = '" & gFunTrataAspa(sCodPrd) & "' "

            ' Each comparison below builds a text of the form "<field> de <old> para <new>" and
            ' appends the statement returned by gFunSubGravaLog to sSQL, tagged with the table,
            ' "ALT", the user, the host address and the product code.
            If gSubOpenDynaset(oDbConn, SQL, oDb) = True Then
                If oDb.Read Then
                    If gParCodMatInt Then
                        'se o codigo for diferente mostra o log
                        If sLaCodInt <> gFunMostra(oDb, "CodInt", "") Then
                            ' A changed internal code is logged only when the feature is on,
                            ' because CodInt is not selected otherwise.
                            sLaDescI = "Código Interno de " + gFunMostra(oDb, "CodInt", "") + " para " + sLaCodInt
                            sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                            lFlaDirCli = True
                        End If
                    End If

                    'se a familia for diferente mostra no log
                    If sLaCodFami <> gFunMostra(oDb, "CodFam", "") Then
                        ' The old family is shown as its code plus name from the stFamilia join.
                        ' The new family shows only the code, since its name is not looked up.
                        sLaDescI = "Familia de (" + gFunMostra(oDb, "CodFam", "") + ") - " + gFunMostra(oDb, "NomFam", "") + " para (" + sLaCodFami + ") - "
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'Se o flainterno for diferente mostra no log
                    If Val(sFlaInt) <> gFunMostra(oDb, "FlaInt", 0) Then
                        ' Val turns the submitted flag into a number, so "1" is compared
                        ' numerically with the stored FlaInt.
                        sLaDescI = "Uso Interno de " & Trim(gFunMostra(oDb, "FlaInt", 0)) & " para " & Trim(sFlaInt)
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    ' getCod_Prd is compared with CodREF: on this form it carries the reference
                    ' code, not the product key.
                    If sLaCodigo <> gFunMostra(oDb, "CodREF", "") Then
                        sLaDescI = "Código de referencia de " + gFunMostra(oDb, "CodREF", "") + " para " + sLaCodigo
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    If sLaCodEan <> gFunMostra(oDb, "CodEAN", "") Then
                        sLaDescI = "Código EAN de " + gFunMostra(oDb, "CodEAN", "") + " para " + sLaCodEan
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    If sLaCodEanUN <> gFunMostra(oDb, "CodEANun", "") Then
                        sLaDescI = "Código EAN (unitario) de " + gFunMostra(oDb, "CodEANun", "") + " para " + sLaCodEanUN
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se a descricao for diferente monta o log
                    If sLaDescN <> gFunMostra(oDb, "Descricao", "") Then
                        sLaDescI = "Descrição de " + gFunMostra(oDb, "Descricao", "") + " para " + sLaDescN
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    ' The detailed description is compared with the four stored columns joined
                    ' together, because the text is saved split across them in 512-character
                    ' slices.
                    If sLaDescE <> gFunMostra(oDb, "Descr_Det", "") + gFunMostra(oDb, "Descr_Det2", "") + gFunMostra(oDb, "Descr_Det3", "") + gFunMostra(oDb, "Descr_Det4", "") Then
                        sLaDescI = "Descrição Detalhada de " + gFunMostra(oDb, "Descr_Det", "") + gFunMostra(oDb, "Descr_Det2", "") + gFunMostra(oDb, "Descr_Det3", "") + gFunMostra(oDb, "Descr_Det4", "") + " para " + sLaDescE
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se a UM for diferente mostra no log
                    If sLaUM <> gFunMostra(oDb, "UN", "") Then
                        sLaDescI = "Unidade de " + gFunMostra(oDb, "UN", "") + " para " + sLaUM
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se o icms for diferente monta o log
                    If gFunMostra(oDb, "AliIcms", 0) <> gFunVal(nPerICMS) Then
                        ' The tax rates are compared unrounded but logged with two decimals, so 18
                        ' and 18.001 create a log entry reading "18.00 para 18.00".
                        sLaDescI = "Aliquota ICMS de " & Format(gFunMostra(oDb, "AliIcms", 0), "0.00") & " para " & Format(gFunVal(nPerICMS), "0.00")
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se o ipi for diferente monta o log
                    If gFunMostra(oDb, "AliIpi", 0) <> gFunVal(nPerIPI) Then
                        sLaDescI = "Aliquota IPI de " & Format(gFunMostra(oDb, "AliIpi", 0), "0.00") & " para " & Format(gFunVal(nPerIPI), "0.00")
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se o Preço Custo Compra for diferente monta o log
                    If Math.Round(gFunVal(sLaPreCustoC), 2) <> Math.Round(gFunMostra(oDb, "Preco_Comp", 0), 2) Then
                        ' Prices are rounded to two decimals before comparing, so 10.004 against a
                        ' stored 10.00 produces no log entry. The update further down compares
                        ' unrounded values.
                        sLaDescI = "Preço de Compra de " & Format(gFunMostra(oDb, "Preco_Comp", 0), "#,##0.00") & " para " & Format(gFunVal(sLaPreCustoC), "#,##0.00")
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se o Preço de venda for diferente monta o log
                    If Math.Round(gFunVal(sLaPreVenda), 2) <> Math.Round(gFunMostra(oDb, "Preco_Vend", 0), 2) Then
                        ' The old sale price is rounded before formatting, so the log shows what
                        ' the comparison used.
                        sLaDescI = "Preço de Venda de " & Format(Math.Round(gFunMostra(oDb, "Preco_Vend", 0), 2), "#,##0.00") & " para " & Format(gFunVal(sLaPreVenda), "#,##0.00")
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If

                    'se o Preco de custo para funcionarios for diferente monta o log
                    If Math.Round(gFunVal(sLaPreCustoU), 2) <> Math.Round(gFunMostra(oDb, "Preco_Func", 0), 2) Then
                        ' The same two-decimal rule applies to the employee price.
                        sLaDescI = "Preço funcionario de " & Format(Math.Round(gFunMostra(oDb, "Preco_Func", 0), 2), "#,##0.00") & " para " & Format(gFunVal(sLaPreCustoU), "#,##0.00")
                        sSQL = sSQL & gFunSubGravaLog(Session("gsUserName"), Request.UserHostAddress, "StCadPro", "ALT", sLaDescI, sCodPrd, 0)
                        lFlaDirCli = True
                    End If
                End If

                ' Closed before any other statement runs on the same connection.
                oDb.Close()
            End If

            ' All log statements run as one batch before the product is written, so they are kept
            ' even if the INSERT or UPDATE later fails.
            If sSQL <> "" Then
                gSubExecutaSQL(oDbConn, sSQL)
            End If

        End If
        ' Each entry is "column = value ;" followed by Chr(0). The list is passed to
        ' gFunInsertUpdate with 0 to build the INSERT column and value list, or with 1 to build
        ' the SET clause.
        SQLAdicional = ""
        ' These columns are written on both paths, so an edit always rewrites the code,
        ' description, family and unit, even when nothing changed.
        SQLAdicional = SQLAdicional & "CodInt = '" & gFunTrataAspa(sLaCodInt) & "' ;" & Chr(0)
        SQLAdicional = SQLAdicional & "CodRef     = '" & gFunTrataAspa(sLaCodigo) & "' ;" & Chr(0)
        SQLAdicional = SQLAdicional & "Descricao  = '" & gFunTrataAspa(sLaDescN) & "' ;" & Chr(0)
        SQLAdicional = SQLAdicional & "CodFam     = '" & gFunTrataAspa(sLaCodFami) & "' ;" & Chr(0)
        ' The detailed description is split into 512-character slices: characters 1-512, 513-1024,
        ' 1025-1536 and 1537-2048. For a 600-character text, Descr_Det gets 512, Descr_Det2 gets
        ' 88, and the last two are empty; anything after character 2048 is not saved.
        SQLAdicional = SQLAdicional & "Descr_Det  = '" & gFunTrataAspa(Mid(sLaDescE, 1, 512)) & "' ;" & Chr(0) & "  "
        SQLAdicional = SQLAdicional & "Descr_Det2 = '" & gFunTrataAspa(Mid(sLaDescE, 513, 512)) & "' ;" & Chr(0) & "  "
        SQLAdicional = SQLAdicional & "Descr_Det3 = '" & gFunTrataAspa(Mid(sLaDescE, 1025, 512)) & "' ;" & Chr(0) & "  "
        SQLAdicional = SQLAdicional & "Descr_Det4 = '" & gFunTrataAspa(Mid(sLaDescE, 1537, 512)) & "' ;" & Chr(0) & "  "
        SQLAdicional = SQLAdicional & "UN         = '" & gFunTrataAspa(sLaUM) & "' ;" & Chr(0)
        ' An empty percentage is stored as null, not zero. Otherwise Str formats the number with a
        ' period as decimal separator regardless of culture.
        If nPerICMS = "" Then
            SQLAdicional = SQLAdicional & "AliICMS        = null ;" & Chr(0)
        Else
            SQLAdicional = SQLAdicional & "AliICMS        = " & Str(gFunVal(nPerICMS)) & " ;" & Chr(0)
        End If
        If nPerIPI = "" Then
            SQLAdicional = SQLAdicional & "AliIpi         = null ;" & Chr(0)
        Else
            SQLAdicional = SQLAdicional & "AliIpi         = " & Str(gFunVal(nPerIPI)) & "  ;" & Chr(0)
        End If
        ' FlaInt is always written, taken from the checkbox value.
        SQLAdicional = SQLAdicional & "FlaInt             = " & Str(sFlaInt) & " ;" & Chr(0)
        'grava o ultimo usuario a editar
        If lFlaDirCli = True Then
            ' Editor date and user are written only when an audited field changed, which can
            ' happen only on the edit path.
            SQLAdicional = SQLAdicional & "DtaEdt         = getdate() ;" & Chr(0) & "  "
            SQLAdicional = SQLAdicional + "UserID         = '" + gFunTrataAspa(Session("gsUserName")) + "' ;" + Chr(0) + "  "
        End If

        ' New product: insert date and creating user are recorded, then the product code is
        ' chosen.
        If sCodPrd = "" Then
            ' sLaCodigo held the reference code, already placed in CodRef above; it is reused here
            ' for the new product code.
            sLaCodigo = ""
            SQLAdicional = SQLAdicional & "DT_INC         = getdate() ;" & Chr(0)
            SQLAdicional = SQLAdicional + "UserIDAdd          = '" + gFunTrataAspa(Session("gsUserName")) + "' ;" + Chr(0) + "  "

            ' Automatic numbering takes the current maximum code and increments it. With
            ' gParCodMatCodFam on, the maximum is taken only within the chosen family.
            If gParCodigoMaterialAuto Then
                If gParCodMatCodFam Then

                    ' MAX over a family with no products returns one row with a null value, so
                    ' Read still succeeds.
                    SQL = "SELECT max(CODPRD) as CodPrdmax FROM StCadPro WHERE CODFAM = '" & gFunTrataAspa(sLaCodFami) & "'"

                    'realiza a consulta
                    If gSubOpenDynaset(oDbConn, SQL, oDb) Then

                        'verifica se retorno dados
                        If oDb.Read Then

                            If gParDigVerCodMaterial Then

                                ' Passed as the fallback, a zero-filled string as long as
                                ' gParCodigoMaterialFormato makes an empty family start from zero.
                                sLaCodigo = gFunMostra(oDb, "CodPrdmax", New String("0"c, Len(gParCodigoMaterialFormato)))
                                ' Worked case with a two-character family code, a seven-character
                                ' format and family "01": max "0100127" loses the family to give
                                ' "00127", loses the check digit to give "0012", becomes 13 padded
                                ' to 7-1-2=4 as "0013", gets "01" in front, then gets the digit
                                ' from gFunDigVerMod10.
                                sLaCodigo = Mid(sLaCodigo, Len(gParCodigoFamilia) + 1)
                                sLaCodigo = Mid(sLaCodigo, 1, Len(sLaCodigo) - 1)
                                sLaCodigo = Format(Val(sLaCodigo) + 1, New String("0"c, Len(gParCodigoMaterialFormato) - 1 - Len(gParCodigoFamilia)))
                                sLaCodigo = sLaCodFami & sLaCodigo
                                sLaCodigo = sLaCodigo & gFunDigVerMod10(sLaCodigo)

                            Else

                                ' Without a check digit only the family prefix is removed. The
                                ' increment is padded to the format length minus the family
                                ' length: "0100127" becomes "0100128".
                                sLaCodigo = gFunMostra(oDb, "CodPrdmax", New String("0"c, Len(gParCodigoMaterialFormato)))
                                sLaCodigo = Mid(sLaCodigo, Len(gParCodigoFamilia) + 1)
                                sLaCodigo = Format(Val(sLaCodigo) + 1, New String("0"c, Len(gParCodigoMaterialFormato) - Len(gParCodigoFamilia)))
                                sLaCodigo = sLaCodFami & sLaCodigo

                            End If

                        End If

                        'Fecha o objeto
                        oDb.Close()

                    Else
                        ' If the MAX query fails the method stops before anything is inserted;
                        ' only the log batch of an edit could have run.
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        oDbConn.Close()
                        Exit Sub
                    End If

                Else

                    ' Without family numbering the maximum is taken over the whole table.
                    SQL = "SELECT max(CODPRD) as CodPrdmax FROM StCadPro"

                    'realiza a consulta
                    If gSubOpenDynaset(oDbConn, SQL, oDb) Then

                        'verifica se retorno dados
                        If oDb.Read Then

                            If gParDigVerCodMaterial Then

                                ' Example with a six-character format: max "001237" drops the
                                ' digit to "00123", increments to "00124" (padded to 5), then gets
                                ' the gFunDigVerMod10 digit appended.
                                sLaCodigo = gFunMostra(oDb, "CodPrdmax", New String("0"c, Len(gParCodigoMaterialFormato)))
                                sLaCodigo = Mid(sLaCodigo, 1, Len(sLaCodigo) - 1)
                                sLaCodigo = Format(Val(sLaCodigo) + 1, New String("0"c, Len(gParCodigoMaterialFormato) - 1))
                                sLaCodigo = sLaCodigo & gFunDigVerMod10(sLaCodigo)

                            Else

                                ' Example with a six-character format and no check digit: "000123"
                                ' becomes "000124".
                                sLaCodigo = gFunMostra(oDb, "CodPrdmax", New String("0"c, Len(gParCodigoMaterialFormato)))
                                sLaCodigo = Format(Val(sLaCodigo) + 1, New String("0"c, Len(gParCodigoMaterialFormato)))

                            End If

                        End If

                        'Fecha o objeto
                        oDb.Close()

                    Else
                        ' On failure, the error text from the shared gsErro is shown and nothing
                        ' is inserted.
                        POST_SubMostraAlerta("Erro:" & gsErro, "")
                        oDbConn.Close()
                        Exit Sub
                    End If
                End If

            Else

                'Com parametro - Codigo do material = o codigo do produto
                If gParCodMatCodFam Then

                    'com o digito verificador
                    If gParDigVerCodMaterial Then

                        ' Manual numbering: the code is the family code followed by the number
                        ' typed in txtCodPrd, plus a check digit when required.
                        sLaCodigo = sLaCodFami & sLaCodPrd
                        sLaCodigo = sLaCodigo & gFunDigVerMod10(sLaCodigo)

                    Else

                        ' No check digit: family code followed by the typed number, for example
                        ' "01" and "0013" giving "010013".
                        sLaCodigo = sLaCodFami & sLaCodPrd

                    End If

                Else

                    'com o digito verificador
                    If gParDigVerCodMaterial Then

                        ' Without family prefix, the typed number alone gets the check digit
                        ' appended.
                        sLaCodigo = sLaCodPrd
                        sLaCodigo = sLaCodigo & gFunDigVerMod10(sLaCodigo)

                    Else

                        ' The typed number is used exactly as entered.
                        sLaCodigo = sLaCodPrd

                    End If

                End If

                ' Only manual codes are checked for an existing CodPrd; generated codes rely on
                ' being one past the current maximum.
                SQL = "SELECT Count(*) as CodPrdmax FROM StCadPro WHERE CodPrd = '" & gFunTrataAspa(Trim(sLaCodigo)) & "' "

                'realiza a abertura e a validação na consulta do comando SQL
                If gSubOpenDynaset(oDbConn, SQL, oDb) Then
                    'verifica se foi retornando o resultado 
                    If oDb.Read Then
                        'se o resultado for maior que 0 mostra o alerta
                        If gFunMostra(oDb, "CodPrdmax", 0) > 0 Then
                            ' The alert points back to the typed-number field.
                            POST_SubMostraAlerta("Código já existente", "txtCodPrd")
                            oDb.Close()
                            oDbConn.Close()
                            Exit Sub
                        End If
                    End If
                    'fecha a consulta oDb
                    oDb.Close()
                End If

            End If

            'Formata o codigo com o . da familia e o - do digito verificador
            If gParCodMatCodFam Then

                ' The code is rebuilt for display in sLaCodPrd, with a period after the family and
                ' a hyphen before the check digit.
                If gParDigVerCodMaterial Then

                    ' Example with a two-character family code: "0100135" becomes "01.0013-5".
                    sLaCodPrd = Mid(sLaCodigo, 1, Len(gParCodigoFamilia)) & "." & Mid(sLaCodigo, Len(gParCodigoFamilia) + 1, Len(sLaCodigo) - 1 - Len(gParCodigoFamilia)) & "-" & Mid(sLaCodigo, Len(sLaCodigo), 1)

                Else

                    ' Example without a check digit: "010013" becomes "01.0013".
                    sLaCodPrd = Mid(sLaCodigo, 1, Len(gParCodigoFamilia)) & "." & Mid(sLaCodigo, Len(gParCodigoFamilia) + 1, Len(sLaCodigo) - Len(gParCodigoFamilia))

                End If

            Else

                If gParDigVerCodMaterial Then

                    ' The last character is treated as the check digit: "001245" becomes
                    ' "00124-5".
                    sLaCodPrd = Mid(sLaCodigo, 1, Len(sLaCodigo) - 1) & "-" & Mid(sLaCodigo, Len(sLaCodigo), 1)

                Else

                    ' With no family and no digit the display form equals the stored code.
                    sLaCodPrd = sLaCodigo

                End If

            End If

            ' The stored CodPrd is the unformatted sLaCodigo. A new product always gets all three
            ' prices, and both dated prices get today's date.
            SQLAdicional = SQLAdicional & "Codprd         = '" & gFunTrataAspa(sLaCodigo) & "' ;" & Chr(0)
            SQLAdicional = SQLAdicional & "Preco_Comp     = " & Str(gFunVal(sLaPreCustoC)) & " ;" & Chr(0)
            SQLAdicional = SQLAdicional & "DtPreco_Comp   = getdate() ;" & Chr(0)
            SQLAdicional = SQLAdicional & "Preco_Vend     = " & Str(gFunVal(sLaPreVenda)) & " ;" & Chr(0)
            SQLAdicional = SQLAdicional & "DtPreco_Vend   = getdate() ;" & Chr(0)
            SQLAdicional = SQLAdicional & "Preco_Func     = " & Str(gFunVal(sLaPreCustoU)) & " ;" & Chr(0)
            'monta o SQL
            SQL = "INSERT INTO stCadPro " & gFunInsertUpdate(SQLAdicional, 0) & " "
            ' From here on the new code identifies the product for the stock row, the initial
            ' movement and the XML reply.
            sCodPrd = sLaCodigo
        Else
            ' Edit path: each price and its date are added to the SET list only when the unrounded
            ' submitted value differs from the stored one, so DtPreco_* marks the last real
            ' change.
            SQL = "SELECT * FROM stCadPro WHERE CodPrd = '" & gFunTrataAspa(sCodPrd) & "' "

            'realiza a consulta
            If gSubOpenDynaset(oDbConn, SQL, oDb) Then
                'verifica se retorno dados
                If oDb.Read Then
                    'se o Preco Compra for diferente grava o novo preco
                    If gFunVal(sLaPreCustoC) <> gFunMostra(oDb, "Preco_Comp", 0) Then
                        ' The purchase price and its date change together.
                        SQLAdicional = SQLAdicional & "Preco_Comp = " & Str(gFunVal(sLaPreCustoC)) & " ;" & Chr(0)
                        SQLAdicional = SQLAdicional & "DtPreco_Comp = getdate() ;" & Chr(0)
                    End If

                    'se o Preco Venda for diferente grava o novo preco
                    If gFunVal(sLaPreVenda) <> gFunMostra(oDb, "Preco_Vend", 0) Then
                        ' The sale price and its date change together.
                        SQLAdicional = SQLAdicional & "Preco_Vend = " & Str(gFunVal(sLaPreVenda)) & " ;" & Chr(0)
                        SQLAdicional = SQLAdicional & "DtPreco_Vend = getdate() ;" & Chr(0)
                    End If

                    'se o Preco de custo Funcionario for diferente grava o novo preco
                    If gFunVal(sLaPreCustoU) <> gFunMostra(oDb, "Preco_Func", 0) Then
                        ' The employee price has no date column to update.
                        SQLAdicional = SQLAdicional & "Preco_Func = " & Str(gFunVal(sLaPreCustoU)) & " ;" & Chr(0)
                    End If

                End If

                ' Closed before the UPDATE runs on the same connection.
                oDb.Close()
            End If
            ' CodPrd is not in the SET list, so an edit never changes the product key; the WHERE
            ' uses the code the request came with.
            SQL = ""
            SQL = SQL & "UPDATE "
            SQL = SQL & "   stCadPro "
            SQL = SQL & "SET "
            SQL = SQL & "   " & gFunInsertUpdate(SQLAdicional, 1) & " "
            SQL = SQL & "WHERE "
            SQL = SQL & "   CodPrd = '" & gFunTrataAspa(sCodPrd) & "' "
        End If
        ' This is the single statement that writes stCadPro on either path.
        If gSubExecutaSQL(oDbConn, SQL) = False Then
            POST_SubMostraAlerta("Erro:" & gsErro, "")
            oDbConn.Close()
            Exit Sub
        End If

        ' The stock row is keyed by company, store (gCtaCtbEstoque), product and variant '000'.
        ' Saving always reactivates it and overwrites the description, family and min/max
        ' quantities.
        SQLAdicional = ""
        SQLAdicional = SQLAdicional & "SeqEmp = " + Str(nCodEmp) + "  ;" & Chr(0)
        SQLAdicional = SQLAdicional & "SeqLoj = " + Str(gCtaCtbEstoque) + " ;" & Chr(0)
        SQLAdicional = SQLAdicional & "CodPrd = '" + gFunTrataAspa(sCodPrd) + "' ;" & Chr(0)
        SQLAdicional = SQLAdicional & "CodFam = '" + gFunTrataAspa(sLaCodFami) + "' ;" & Chr(0)
        SQLAdicional = SQLAdicional & "CodVar = '" + "000" + "' ;" & Chr(0)
        SQLAdicional = SQLAdicional & "FlaDesativo = " + "0" + " ;" & Chr(0)
        SQLAdicional = SQLAdicional & "Descricao = '" + gFunTrataAspa(sLaDescN) + "' ;" & Chr(0)
        ' Min and max quantities go through gFunVal and are written as numbers.
        SQLAdicional = SQLAdicional & "QtdeMin = " + Str(gFunVal(sLaQtdeMin)) + " ;" & Chr(0)
        SQLAdicional = SQLAdicional & "QtdeMax = " + Str(gFunVal(sLaQtdeMax)) + " ;" & Chr(0)

        ' One batch inserts the stock row when the key is absent and otherwise updates it, so
        ' repeated saves leave exactly one row per key.
        SQL = ""
        SQL = SQL & "IF NOT EXISTS ("
        SQL = SQL & "             SELECT "
        SQL = SQL & "                * "
        SQL = SQL & "             FROM "
        SQL = SQL & "                StTabQtde "
        SQL = SQL & "             WHERE "
        SQL = SQL & "                SeqEmp = " & Str(nCodEmp) & " AND "
        SQL = SQL & "                SeqLoj = " & Str(gCtaCtbEstoque) & " AND "
        SQL = SQL & "                CodPrd = '" & gFunTrataAspa(sCodPrd) & "' AND "
        SQL = SQL & "                CodVar = '000' ) "
        SQL = SQL & "   INSERT INTO StTabQtde "
        SQL = SQL & "      " & gFunInsertUpdate(SQLAdicional, 0) & " "
        SQL = SQL & "ELSE  "
        SQL = SQL & "   UPDATE "
        SQL = SQL & "      StTabQtde "
        SQL = SQL & "   SET "
        SQL = SQL & "      " & gFunInsertUpdate(SQLAdicional, 1) & " "
        SQL = SQL & "   WHERE "
        SQL = SQL & "      SeqEmp = " & Str(nCodEmp) & " AND "
        SQL = SQL & "      SeqLoj = " & Str(gCtaCtbEstoque) & " AND "
        SQL = SQL & "      CodPrd = '" & gFunTrataAspa(sCodPrd) & "' AND "
        SQL = SQL & "      CodVar = '000' "
        ' On failure the product row is already written; only the stock row and the initial
        ' balance are skipped.
        If gSubExecutaSQL(oDbConn, SQL) = False Then
            POST_SubMostraAlerta("Erro:" & gsErro, "")
            oDbConn.Close()
            Exit Sub
        End If

        ' Reset before the query, so a failed or empty read counts as zero existing initial stock.
        nTipo = 0
        SQL = ""
        SQL = SQL & "SELECT "
        SQL = SQL & "   SUM(Qtde) AS Qtde "
        SQL = SQL & "FROM "
        SQL = SQL & "   StMovItem "
        SQL = SQL & "WHERE "
        ' The sum covers 'SINI' movements of the product in company nCodEmp across all stores, not
        ' only gCtaCtbEstoque.
        SQL = SQL & "   TipMov = 'SINI' AND "
        SQL = SQL & "   CodMat = '" & gFunTrataAspa(Trim(sCodPrd)) & "' AND "
        SQL = SQL & "   SeqEmp = " & Str(nCodEmp) & " "

        'realiza a consulta
        If gSubOpenDynaset(oDbConn, SQL, oDb) Then
            'Verifica se retorna valores
            If oDb.Read Then
                ' SUM over no rows returns null; 0 is passed as the fallback for that case.
                nTipo = gFunMostra(oDb, "Qtde", 0)
            End If
            'Fecha o objeto
            oDb.Close()
        End If

        ' Only the difference is posted. With 10 already recorded, a request for 25 posts +15; a
        ' request for 4 posts -6; a request for 10 posts nothing.
        If gFunVal(sLaQtdIni) <> nTipo Then
            SQL = ""
            SQL = SQL & "EXEC GravaMovItemEstoque "
            SQL = SQL & "  @TipMov      = 'SINI', "
            SQL = SQL & "  @SeqEmp      = " & Str(nCodEmp) & ", "
            SQL = SQL & "  @CodLoj      = " & Str(gCtaCtbEstoque) & ", "
            SQL = SQL & "  @CodMov      = 1, "
            SQL = SQL & "  @CodMat      = '" & gFunTrataAspa(sCodPrd) & "', "
            SQL = SQL & "  @CodVar      = '000', "
            ' The movement date is today, formatted as yyyyMMdd.
            SQL = SQL & "  @Data        = '" & Format(Now, "yyyyMMdd") & "', "
            SQL = SQL & "  @Descricao   = 'Saldo inicial', "
            ' Str keeps the period as decimal separator in the procedure call.
            SQL = SQL & "  @Qtde        = " & Str(gFunVal(sLaQtdIni) - nTipo) & " , "
            SQL = SQL + "  @UserName    = '" + gFunTrataAspa(Session("gsUserName")) + "' "
            If gSubExecutaSQL(oDbConn, SQL) = False Then
                POST_SubMostraAlerta("Erro:" & gsErro, "")
                oDbConn.Close()
                Exit Sub
            End If
        End If

        ' The reply wraps the saved product in a produtos root so the page can refresh its row.
        sXmlRetorno = sXmlRetorno & "<produtos>"

        SQL = ""
        SQL = SQL + "SELECT "
        If gParCodMatInt Then
            SQL = SQL + "   StCadpro.CodPrd, "
            SQL = SQL + "   StCadpro.CodInt, "
        Else
            SQL = SQL + "   StCadpro.CodPrd, "
        End If
        SQL = SQL + "   StCadpro.Descricao , "
        SQL = SQL + "   stFamilia.Descricao as NomFam, "
        SQL = SQL + "   StCadpro.Preco_Comp , "
        SQL = SQL + "   stCadpro.FlaInt, "
        SQL = SQL + "   StCadPro.Preco_Vend ,"
        ' FlaIntPre is a constant 0 column, so the reply always carries 0.
        SQL = SQL + "   0 FlaIntPre,"
        SQL = SQL + "   StCadpro.DT_INC , "
        ' The stock totals are summed over every store of the company for this product.
        SQL = SQL + "   ( SELECT SUM(Y.QtdeMin) FROM StTabQtde Y WHERE Y.CodPrd = StCadpro.CodPrd AND Y.SeqEmp = " + Str(nCodEmp) + " ) AS QtdeMin, "
        SQL = SQL + "   ( SELECT SUM(Y.QtdePedSai) FROM StTabQtde Y WHERE Y.CodPrd = StCadpro.CodPrd  AND Y.SeqEmp = " + Str(nCodEmp) + " ) AS QtdePedSai, "
        SQL = SQL + "   ( SELECT SUM(Y.Qtde) FROM StTabQtde Y WHERE Y.CodPrd = StCadpro.CodPrd AND Y.SeqEmp = " + Str(nCodEmp) + " ) AS Qtde "
        SQL = SQL + "FROM "
        SQL = SQL + "   StCadpro "
        SQL = SQL & "   LEFT JOIN stFamilia "
        SQL = SQL & "     ON stFamilia.CodFam = stCadpro.CodFam  "
        SQL = SQL + "WHERE "
        SQL = SQL + "   CodPrd = '" + gFunTrataAspa(sCodPrd) + "' "

        ' The WHERE selects one CodPrd, so the loop emits at most one item.
        If gSubOpenDynaset(oDbConn, SQL, oDb) = True Then
            Do While oDb.Read

                sXmlRetorno = sXmlRetorno & "<item_produto>"
                ' SeqReg carries the product code, the same value as CODPRD.
                sXmlRetorno = sXmlRetorno & "<SeqReg>" & HttpUtility.HtmlEncode(gFunMostra(oDb, "CODPRD", "")) & "</SeqReg>"
                sXmlRetorno = sXmlRetorno & "<CODPRD>" + HttpUtility.HtmlEncode(gFunMostra(oDb, "CODPRD", "")) + "</CODPRD>"
                'com codigo interno retorna o CodInt, senão o proprio codigo
                If gParCodMatInt Then

                    ' With internal codes on, CodInt is the stored internal code.
                    sXmlRetorno = sXmlRetorno & "<CodInt>" + HttpUtility.HtmlEncode(gFunMostra(oDb, "CodInt", "")) + "</CodInt>"

                Else

                    ' Otherwise CodInt repeats the product code, so the element is always present.
                    sXmlRetorno = sXmlRetorno & "<CodInt>" + HttpUtility.HtmlEncode(gFunMostra(oDb, "CODPRD", "")) + "</CodInt>"

                End If

                sXmlRetorno = sXmlRetorno & "<DESCRICAO>" & HttpUtility.HtmlEncode(gFunMostra(oDb, "DESCRICAO", "")) & "</DESCRICAO>"
                sXmlRetorno = sXmlRetorno & "<NomFam>" & HttpUtility.HtmlEncode(gFunMostra(oDb, "NomFam", "")) & "</NomFam>"
                sXmlRetorno = sXmlRetorno & "<Preco_Comp>" & HttpUtility.HtmlEncode(Format(gFunMostra(oDb, "Preco_Comp", 0), "#,##0.00")) & "</Preco_Comp>"
                sXmlRetorno = sXmlRetorno & "<Preco_Vend>" & HttpUtility.HtmlEncode(Format(gFunMostra(oDb, "Preco_Vend", 0), "#,##0.00")) & "</Preco_Vend>"
                ' Not passed through HtmlEncode; the value is numeric.
                sXmlRetorno = sXmlRetorno & "<FlaIntPre>" & Trim(gFunMostra(oDb, "FlaIntPre", 0)) & "</FlaIntPre>"
                ' Available quantity is on-hand minus quantities on outgoing orders. For example,
                ' 30 minus 12 gives 18, rounded to an integer by the "0" format.
                sXmlRetorno = sXmlRetorno & "<Qtde>" & HttpUtility.HtmlEncode(Format(gFunMostra(oDb, "Qtde", 0) - gFunMostra(oDb, "QtdePedSai", 0), "0")) & "</Qtde>"
                sXmlRetorno = sXmlRetorno & "<QtdeMin>" & HttpUtility.HtmlEncode(Format(gFunMostra(oDb, "QtdeMin", 0), "0")) & "</QtdeMin>"
                ' A null insert date yields an empty element instead of being formatted.
                If VarType(oDb("DT_INC")) = VariantType.Null Then
                    sXmlRetorno = sXmlRetorno & "<DT_INC></DT_INC>"
                Else
                    ' The date is sent as day/month/two-digit year.
                    sXmlRetorno = sXmlRetorno & "<DT_INC>" + HttpUtility.HtmlEncode(Format(gFunMostra(oDb, "DT_INC", ""), "dd/MM/yy")) + "</DT_INC>"
                End If
                sXmlRetorno = sXmlRetorno & "</item_produto>"
            Loop
            oDb.Close()
        End If

        sXmlRetorno = sXmlRetorno & "</produtos>"

        'retorna o xml
        POST_XML(sXmlRetorno)

        ' The connection is closed here after the reply is posted, and closed again by Finally.
        oDbConn.Close()

        Finally
            ' Runs on every exit, including each Exit Sub above. The reader is closed only if one
            ' was opened and is still open.
            If oDb IsNot Nothing AndAlso Not oDb.IsClosed Then oDb.Close()
            ' The connection is closed whether the method succeeded or stopped early.
            oDbConn.Close()
        End Try

    End Sub

End Class
