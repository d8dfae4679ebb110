Imports System.Data.SqlClient

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves one service line of a comanda from query-string values. It reads the selection and
    ''' runs two lookups right away. Every check, delete, update and insert is assembled into one
    ''' SQL batch that runs at the end, and then XML with the recalculated service data and the
    ''' Flapacote flag is posted. Each check in the batch raises an error and jumps to the FIM
    ''' label, so when a check fails none of the statements after it run.
    ''' </summary>
    Sub DPI_GravaItem()
        Dim db As New SqlConnection
        Dim stgXML As String = ""
        Dim sqlExec As String

        ' gSubAbreDatabase opens db with the session's credentials. If it fails, the Else branch
        ' stores a message and a return URL in Session and shows the error page instead of XML.
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then


            Dim rstAgeCliente As SqlDataReader
            Dim sqlSel As String
            Dim lcCodElradex As String
            Dim Flapacote As Integer
            Dim strCliCod As String
            Dim contNumAssist As Integer
            Dim codPrefAssist As String
            Dim Iloop As Integer
            Dim updateSQL As String
            Dim strCodAssist As String
            Dim Idx As Object
            Dim cont As Integer
            Dim cont2 As Integer
            Dim vl_PercComFUNC_CALC_AUX As Decimal
            Dim UserName As String
            Dim strTipo As String
            Dim strProf As String
            Dim vlPercDesc As Decimal

            sqlExec = ""
            updateSQL = ""
            ' Set to Nothing so the Finally block can tell whether a reader was ever opened.
            rstAgeCliente = Nothing
            Try

            ' Each of these values is embedded between quotes in the SQL text, so each passes
            ' through gFunTrataAspa first. strTipo is the service code being saved and strProf the
            ' professional.
            lcCodElradex = gFunTrataAspa(Request.QueryString.Item("CodElradex"))
            strCliCod = gFunTrataAspa(Request.QueryString.Item("txtCod"))
            strTipo = gFunTrataAspa(Request.QueryString.Item("CBoxTipo"))
            strProf = gFunTrataAspa(Request.QueryString.Item("CBoxProf"))

            ' Flapacote stays 0 unless a prepaid item is consumed by this save (2) or the saved
            ' service is itself a package (1). Both cases are handled below.
            Flapacote = 0
            contNumAssist = 0
            codPrefAssist = ""

            '-----------------------------------------------------------------------
            '   INSERIR PACOTE
            '-----------------------------------------------------------------------

            UserName = gFunTrataAspa(Decrypt(Request.QueryString.Item("UserID"), gWordCrypt))

            ' When CBoxAssi is "999" several assistants may be ticked, each arriving as a key
            ' "ChkAssist_<code>" with value "1". This pass only counts them and keeps the last
            ' ticked code, which is used when exactly one is ticked.
            If Request.QueryString.Item("CBoxAssi") = "999" Then
                For Iloop = 0 To Request.QueryString.Count - 1
                    If Mid(Request.QueryString.Keys(Iloop), 1, 10) = "ChkAssist_" Then

                        ' The code is everything after the ten-character prefix, so "ChkAssist_07"
                        ' gives "07".
                        strCodAssist = Mid(Request.QueryString.Keys(Iloop), 11)

                        If Request.QueryString.Item("ChkAssist_" + strCodAssist) = "1" Then
                            contNumAssist = contNumAssist + 1
                            codPrefAssist = strCodAssist
                        End If
                    End If
                Next Iloop
            End If

            'CHEQUE AGENDA '- 888
            sqlExec = ""
            ' First check: if the comanda header in HIMVCORP already has a non-zero VlPago or a
            ' COD_PAG, the batch raises an error and skips to FIM. Severity 16 makes RAISERROR
            ' report an error back to the caller instead of only printing a message.
            sqlExec = sqlExec & "IF EXISTS ( "
            sqlExec = sqlExec & "             SELECT "
            sqlExec = sqlExec & "                * "
            sqlExec = sqlExec & "             FROM "
            sqlExec = sqlExec & "                HIMVCORP "
            sqlExec = sqlExec & "             WHERE "
            sqlExec = sqlExec & "                Codigo = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "                Salao  = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "                (COALESCE(VlPago, 0) <> 0 OR COALESCE(COD_PAG,'') <> '') "
            sqlExec = sqlExec & "          ) "
            sqlExec = sqlExec & "   BEGIN "
            sqlExec = sqlExec & "   RAISERROR('Erro ao gravar itens da comanda, pois ela já foi fechada', 16,1)"
            sqlExec = sqlExec & "   GOTO FIM "
            sqlExec = sqlExec & "   END "

            ' The trimmed client code is compared inside the SQL itself. If strTipo is a package
            ' code in HICADSRVPAC and no client was chosen, the batch stops, because the package
            ' rows written below carry COD_CLI.
            sqlExec = sqlExec & "IF EXISTS (SELECT * FROM HICADSRVPAC WHERE COD_PAC = '" & strTipo & "') AND '" & Trim(strCliCod) & "' = '' "
            sqlExec = sqlExec & "   BEGIN "
            sqlExec = sqlExec & "   RAISERROR('Não se pode lançar um pacote sem um cliente selecionado', 16,1)"
            sqlExec = sqlExec & "   GOTO FIM "
            sqlExec = sqlExec & "   END "

            ' Refuses a change that would replace a package already in use. It stops if this
            ' comanda holds HIMVITEMPRE rows of a different package in the same HICADSRV group as
            ' strTipo, and any of those rows was consumed by another comanda (CODBAI set and not
            ' this code).
            sqlExec = sqlExec & "IF EXISTS ("
            sqlExec = sqlExec & "   SELECT "
            sqlExec = sqlExec & "      * "
            sqlExec = sqlExec & "   FROM "
            sqlExec = sqlExec & "      HIMVITEMPRE "
            sqlExec = sqlExec & "      LEFT JOIN HICADSRV B ON B.CODIGO = HIMVITEMPRE.COD_PAC "
            sqlExec = sqlExec & "   WHERE "
            sqlExec = sqlExec & "      HIMVITEMPRE.SALAO = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "      HIMVITEMPRE.CODIGO = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "      HIMVITEMPRE.COD_PAC <> '" & strTipo & "' AND "
            sqlExec = sqlExec & "      HIMVITEMPRE.CODBAI IS NOT NULL  AND "
            sqlExec = sqlExec & "      HIMVITEMPRE.CODBAI <> '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "      EXISTS (SELECT "
            sqlExec = sqlExec & "                 * "
            sqlExec = sqlExec & "              FROM "
            sqlExec = sqlExec & "                 HICADSRV Y "
            sqlExec = sqlExec & "              WHERE "
            sqlExec = sqlExec & "                 Y.CODIGO = '" & strTipo & "' AND "
            sqlExec = sqlExec & "                 Y.CODGRP = B.CODGRP) "
            sqlExec = sqlExec & "   ) "
            sqlExec = sqlExec & "   BEGIN "
            sqlExec = sqlExec & "   RAISERROR('Não se pode alterar este serviço pois já houve baixa de um serviço deste pacote', 16,1)"
            sqlExec = sqlExec & "   GOTO FIM "
            sqlExec = sqlExec & "   END "

            '-----------------------------------------------------------------------

            If gStandAlone = 0 Then

                ' These checks run only when gStandAlone is 0, and only if AgeCliente has a row
                ' for this comanda and professional. FlaAberto 2 (marked closed) and any value
                ' above 2 (paid) both abort. With no row, nothing is checked.
                sqlExec = sqlExec & "IF EXISTS ("
                sqlExec = sqlExec & "   SELECT "
                sqlExec = sqlExec & "      *  "
                sqlExec = sqlExec & "   FROM "
                sqlExec = sqlExec & "      AgeCliente "
                sqlExec = sqlExec & "   WHERE "
                sqlExec = sqlExec & "      Salao     = '" & gSalaoCorr & "' AND "
                sqlExec = sqlExec & "      CodElradex = '" & lcCodElradex & "' AND "
                sqlExec = sqlExec & "      CodProf   = '" & strProf & "') "
                sqlExec = sqlExec & "   BEGIN "
                sqlExec = sqlExec & "   IF ("
                sqlExec = sqlExec & "      SELECT "
                sqlExec = sqlExec & "         FlaAberto  "
                sqlExec = sqlExec & "      FROM "
                sqlExec = sqlExec & "         AgeCliente "
                sqlExec = sqlExec & "      WHERE "
                sqlExec = sqlExec & "         Salao     = '" & gSalaoCorr & "' AND "
                sqlExec = sqlExec & "         CodElradex = '" & lcCodElradex & "' AND "
                sqlExec = sqlExec & "         CodProf   = '" & strProf & "') = 2 "
                sqlExec = sqlExec & "      BEGIN "
                sqlExec = sqlExec & "      RAISERROR('Esta comanda não pode ser alterada pois está marcads como fechada, para voce alterar, click no botão [CADEADO] para habilitar a comanda para a alteração', 16,1)"
                sqlExec = sqlExec & "      GOTO FIM "
                sqlExec = sqlExec & "      END "
                sqlExec = sqlExec & "   IF ("
                sqlExec = sqlExec & "      SELECT "
                sqlExec = sqlExec & "         FlaAberto  "
                sqlExec = sqlExec & "      FROM "
                sqlExec = sqlExec & "         AgeCliente "
                sqlExec = sqlExec & "      WHERE "
                sqlExec = sqlExec & "         Salao     = '" & gSalaoCorr & "' AND "
                sqlExec = sqlExec & "         CodElradex = '" & lcCodElradex & "' AND "
                sqlExec = sqlExec & "         CodProf   = '" & strProf & "') > 2 "
                sqlExec = sqlExec & "      BEGIN "
                sqlExec = sqlExec & "      RAISERROR('Esta comanda não pode ser alterado pois já foi efetuado o pagamento', 16,1)"
                sqlExec = sqlExec & "      GOTO FIM "
                sqlExec = sqlExec & "      END "
                sqlExec = sqlExec & "   END "

            End If

            ' Removes this comanda's commission rows for every service in strTipo's group. They
            ' are rebuilt further down only in the multi-assistant case; otherwise they stay
            ' removed.
            sqlExec = sqlExec & "DELETE "
            sqlExec = sqlExec & "   HIMVCOMISS "
            sqlExec = sqlExec & "FROM "
            sqlExec = sqlExec & "   HICADSRV "
            sqlExec = sqlExec & "WHERE "
            sqlExec = sqlExec & "   HIMVCOMISS.Codigo = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "   HIMVCOMISS.Salao  = '" & gSalaoCorr & "'  AND "
            sqlExec = sqlExec & "   HICADSRV.CODIGO = HIMVCOMISS.SERV AND "
            sqlExec = sqlExec & "   EXISTS (SELECT "
            sqlExec = sqlExec & "              * "
            sqlExec = sqlExec & "           FROM "
            sqlExec = sqlExec & "              HICADSRV Y "
            sqlExec = sqlExec & "           WHERE "
            sqlExec = sqlExec & "              Y.CODIGO = '" & strTipo & "' AND "
            sqlExec = sqlExec & "              Y.CODGRP = HICADSRV.CODGRP) "

            sqlExec = sqlExec & ""
            ' Allows one service per group on a comanda. If another service of strTipo's group is
            ' already there, it is deleted. Prepaid items it had consumed (CodBai equal to this
            ' comanda) are released by clearing CodBai and DtaBai. The row for strTipo itself is
            ' excluded by the filters and kept.
            sqlExec = sqlExec & "IF EXISTS ("
            sqlExec = sqlExec & "   SELECT "
            sqlExec = sqlExec & "      * "
            sqlExec = sqlExec & "   FROM "
            sqlExec = sqlExec & "      HIMVITEM "
            sqlExec = sqlExec & "      LEFT JOIN HICADSRV B ON B.CODIGO = HIMVITEM.SERV "
            sqlExec = sqlExec & "   WHERE "
            sqlExec = sqlExec & "      HIMVITEM.SALAO = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "      HIMVITEM.CODIGO = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "      HIMVITEM.SERV <> '" & strTipo & "' AND "
            sqlExec = sqlExec & "      EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODIGO = '" & strTipo & "' AND Y.CODGRP = B.CODGRP) "
            sqlExec = sqlExec & "   ) "
            sqlExec = sqlExec & "   BEGIN "
            sqlExec = sqlExec & "   DELETE "
            sqlExec = sqlExec & "      HIMVITEM "
            sqlExec = sqlExec & "   FROM "
            sqlExec = sqlExec & "      HIMVITEM "
            sqlExec = sqlExec & "      LEFT JOIN HICADSRV B ON B.CODIGO = HIMVITEM.SERV "
            sqlExec = sqlExec & "   WHERE "
            sqlExec = sqlExec & "      HIMVITEM.SALAO = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "      HIMVITEM.CODIGO = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "      HIMVITEM.SERV <> '" & strTipo & "' AND "
            sqlExec = sqlExec & "      EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODIGO = '" & strTipo & "' AND Y.CODGRP = B.CODGRP) "

            sqlExec = sqlExec & "   UPDATE "
            sqlExec = sqlExec & "      HIMVITEMPRE "
            sqlExec = sqlExec & "   SET "
            sqlExec = sqlExec & "      CodBai = NULL , "
            sqlExec = sqlExec & "      DtaBai = NULL "
            sqlExec = sqlExec & "   FROM "
            sqlExec = sqlExec & "      HIMVITEMPRE "
            sqlExec = sqlExec & "      LEFT JOIN HICADSRV B ON B.CODIGO = HIMVITEMPRE.SERV "
            sqlExec = sqlExec & "   WHERE "
            sqlExec = sqlExec & "      CodBai = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "      Serv   <> '" & strTipo & "' AND "
            sqlExec = sqlExec & "      EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODIGO = '" & strTipo & "' AND Y.CODGRP = B.CODGRP) "
            sqlExec = sqlExec & "   END "

            ' Copies the chosen client onto the comanda header on every save, even when the code
            ' is blank.
            sqlExec = sqlExec & "UPDATE "
            sqlExec = sqlExec & "   HIMVCORP "
            sqlExec = sqlExec & "SET "
            sqlExec = sqlExec & "   COD_CLI = '" & Trim(strCliCod) & "' "
            sqlExec = sqlExec & "WHERE "
            sqlExec = sqlExec & "   SALAO   = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "   CODIGO  = '" & lcCodElradex & "' "

            ' updateSQL is a list of "column = value ;" entries, each ended by Chr(0).
            ' gFunInsertUpdate turns it into SQL text: its mode 1 output goes after SET and its
            ' mode 0 output after INSERT INTO.
            updateSQL = ""
            updateSQL = updateSQL & "Codigo    = '" & lcCodElradex & "' ;" & Chr(0)
            updateSQL = updateSQL & "Serv      = '" & strTipo & "' ;" & Chr(0)
            updateSQL = updateSQL & "Salao     = '" & gSalaoCorr & "' ;" & Chr(0)
            ' Item is always '00', so the item row is identified by Codigo, Salao and Serv alone.
            updateSQL = updateSQL & "Item      = '00' ;" & Chr(0)
            ' gnParDescValor decides how txtDesc is read: 0 means a percentage, any other value an
            ' amount. In both cases VALOR_DESC receives the amount and [Desc] the percentage, and
            ' vlPercDesc keeps the percentage for the package rows below.
            If gnParDescValor = 0 Then
                Dim tmpValorDesc As Decimal
                ' Percentage mode example: txtDesc 10 on lblPrecoItemSemDesc 200 gives VALOR_DESC
                ' 20 and [Desc] 10.
                tmpValorDesc = gFunVal(Request.QueryString.Item("txtDesc")) * gFunVal(Request.QueryString.Item("lblPrecoItemSemDesc")) / 100
                vlPercDesc = gFunVal(Request.QueryString.Item("txtDesc"))
                ' Str is used for numbers because it always writes a period as the decimal
                ' separator, whatever the culture. It also puts a leading space before positive
                ' values, which the SQL text tolerates.
                updateSQL = updateSQL & "VALOR_DESC =  " & Str(tmpValorDesc) & " ;" & Chr(0)
                updateSQL = updateSQL & "[Desc]    =  " & Str(gFunVal(Request.QueryString.Item("txtDesc"))) & " ;" & Chr(0)
                ' CodUsuCxa_Des records who gave the discount, and only when there is one.
                If gFunVal(Request.QueryString.Item("txtDesc")) <> 0 Then
                    updateSQL = updateSQL & "CodUsuCxa_Des   = '" & UserName & "' ;" & Chr(0)
                End If
            Else
                Dim tmpPercDesc As Decimal
                ' Amount mode example: txtDesc 30 on a price of 200 gives 30 / 200 * 100 = 15
                ' percent. With a zero price the division is skipped and tmpPercDesc keeps its
                ' default 0, so no discount user is written.
                If gFunVal(Request.QueryString.Item("lblPrecoItemSemDesc")) <> 0 Then
                    tmpPercDesc = gFunVal(Request.QueryString.Item("txtDesc")) / gFunVal(Request.QueryString.Item("lblPrecoItemSemDesc")) * 100
                End If
                vlPercDesc = tmpPercDesc

                updateSQL = updateSQL & "VALOR_DESC =  " & Str(gFunVal(Request.QueryString.Item("txtDesc"))) & " ;" & Chr(0)
                updateSQL = updateSQL & "[Desc]     =  " & Str(tmpPercDesc) & " ;" & Chr(0)
                If tmpPercDesc <> 0 Then
                    updateSQL = updateSQL & "CodUsuCxa_Des   = '" & UserName & "' ;" & Chr(0)
                End If

            End If

            updateSQL = updateSQL & "CodFunc   = '" & strProf & "' ;" & Chr(0)

            ' CBoxAssi "0" clears the assistant. "999" writes NULL, the single ticked code, or
            ' '999' when several are ticked; their shares go to HIMVCOMISS below. Any other value
            ' is written as the assistant code itself.
            If Request.QueryString.Item("CBoxAssi") = "0" Then
                updateSQL = updateSQL & "CodAju    = NULL ;" & Chr(0)
            ElseIf Request.QueryString.Item("CBoxAssi") = "999" Then
                If contNumAssist = 0 Then
                    updateSQL = updateSQL & "CodAju    = NULL ;" & Chr(0)
                ElseIf contNumAssist = 1 Then
                    updateSQL = updateSQL & "CodAju    = '" & gFunTrataAspa(codPrefAssist) & "' ;" & Chr(0)
                Else
                    updateSQL = updateSQL & "CodAju    = '999' ;" & Chr(0)
                End If
            Else
                updateSQL = updateSQL & "CodAju    = '" & gFunTrataAspa(Request.QueryString.Item("CBoxAssi")) & "' ;" & Chr(0)
            End If

            ' Valor is the price before discount and Valor_Tot the price after. Both are taken as
            ' the page posted them, not recomputed here.
            updateSQL = updateSQL & "Valor     =  " & Str(gFunVal(Request.QueryString.Item("lblPrecoItemSemDesc"))) & " ;" & Chr(0)
            updateSQL = updateSQL & "Valor_Tot =  " & Str(gFunVal(Request.QueryString.Item("lblPrecoItem"))) & " ;" & Chr(0)
            ' The item date comes from Session("gDataSel"), the same value used for DtaBai and the
            ' commission rows below.
            updateSQL = updateSQL + "Data      = '" + Session("gDataSel") + "' ;" + Chr(0)

            ' Upsert of the item row: update it if this comanda already has the service, otherwise
            ' insert it.
            sqlExec = sqlExec & "IF EXISTS ( "
            sqlExec = sqlExec & "             SELECT "
            sqlExec = sqlExec & "                * "
            sqlExec = sqlExec & "             FROM "
            sqlExec = sqlExec & "                HIMVITEM "
            sqlExec = sqlExec & "             WHERE "
            sqlExec = sqlExec & "                Codigo = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "                Salao  = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "                Serv   = '" & strTipo & "' "
            sqlExec = sqlExec & "          ) "
            sqlExec = sqlExec & "    UPDATE "
            sqlExec = sqlExec & "       HIMVITEM "
            sqlExec = sqlExec & "    SET "
            sqlExec = sqlExec & "       " & gFunInsertUpdate(updateSQL, 1) & " "
            sqlExec = sqlExec & "    WHERE "
            sqlExec = sqlExec & "       Codigo = '" & lcCodElradex & "' AND "
            sqlExec = sqlExec & "       Salao  = '" & gSalaoCorr & "' AND "
            sqlExec = sqlExec & "       Serv   = '" & strTipo & "' "

            sqlExec = sqlExec & "ELSE "
            sqlExec = sqlExec & "    INSERT INTO HIMVITEM "

            ' IdeUsu and DtaAdt are appended only after the UPDATE text was generated. So they are
            ' set when the row is inserted and left unchanged when it is edited.
            updateSQL = updateSQL & "IdeUsu  = '" & gFunTrataAspa(Session("gsUserName")) & "' ;" & Chr(0)
            updateSQL = updateSQL & "DtaAdt  = getdate()  ;" & Chr(0)

            sqlExec = sqlExec & "     " & gFunInsertUpdate(updateSQL, 0) & " "

            ' Finds this client's oldest unconsumed prepaid item for the same service: the lowest
            ' SEQ with CODBAI null, from any comanda. This SELECT runs now, before the batch, so
            ' it sees the data as it was before this save, including items the batch is about to
            ' release.
            sqlSel = ""
            sqlSel = ""
            sqlSel = sqlSel & "SELECT "
            sqlSel = sqlSel & "   * "
            sqlSel = sqlSel & "FROM "
            sqlSel = sqlSel & "   HIMVITEMPRE "
            sqlSel = sqlSel & "WHERE "
            sqlSel = sqlSel & "   HIMVITEMPRE.COD_CLI = '" & strCliCod & "' AND "
            sqlSel = sqlSel & "   HIMVITEMPRE.SERV    = '" & strTipo & "' AND "
            sqlSel = sqlSel & "   HIMVITEMPRE.CODBAI IS NULL AND "
            sqlSel = sqlSel & "   HIMVITEMPRE.SEQ = ( "
            sqlSel = sqlSel & "             SELECT "
            sqlSel = sqlSel & "                MIN(SEQ) AS Seq "
            sqlSel = sqlSel & "             FROM "
            sqlSel = sqlSel & "                HIMVITEMPRE A "
            sqlSel = sqlSel & "             WHERE "
            sqlSel = sqlSel & "                A.COD_CLI = '" & strCliCod & "' AND "
            sqlSel = sqlSel & "                A.SERV    = '" & strTipo & "' AND "
            sqlSel = sqlSel & "                A.CODBAI  IS NULL "
            sqlSel = sqlSel & "                     ) "

            ' When a row is found, the batch marks that single row as consumed by this comanda,
            ' keyed by the values read from it, and Flapacote becomes 2.
            If gSubOpenDynaset(db, sqlSel, rstAgeCliente) Then
                If rstAgeCliente.Read Then
                    Flapacote = 2
                    sqlExec = sqlExec & "UPDATE "
                    sqlExec = sqlExec & "   HIMVITEMPRE "
                    sqlExec = sqlExec & "SET "
                    sqlExec = sqlExec & "   CodBai = '" & lcCodElradex & "' , "
                    sqlExec = sqlExec + "   DtaBai = '" + Session("gDataSel") + "' "
                    sqlExec = sqlExec & "WHERE "
                    sqlExec = sqlExec + "   Salao  = '" + gFunMostra(rstAgeCliente, "Salao", "") + "'  AND "
                    sqlExec = sqlExec + "   Codigo = '" + gFunMostra(rstAgeCliente, "Codigo", "") + "'  AND "
                    sqlExec = sqlExec + "   Serv   = '" + gFunMostra(rstAgeCliente, "Serv", "") + "' AND "
                    ' gFunMostra's default of 0 keeps Str from receiving an empty value when Seq
                    ' is missing.
                    sqlExec = sqlExec & "   Seq    =  " & Str(gFunMostra(rstAgeCliente, "Seq", 0)) & " "
                End If
                rstAgeCliente.Close()
            End If

            ' When strTipo is a package, each of its HICADSRVPAC rows yields QTDE prepaid rows
            ' numbered Seq 1 to QTDE. They are upserted on (Codigo, Salao, COD_PAC, Serv, Seq), so
            ' saving again updates rows instead of duplicating them. A row with QTDE 0 adds
            ' nothing. Setting Flapacote to 1 here overrides a 2 set above.
            sqlSel = "SELECT * FROM HICADSRVPAC WHERE COD_PAC = '" & strTipo & "'"
            If gSubOpenDynaset(db, sqlSel, rstAgeCliente) Then
                While rstAgeCliente.Read
                    For Idx = 1 To gFunMostra(rstAgeCliente, "QTDE", 0) Step 1
                        Flapacote = 1
                        updateSQL = ""
                        updateSQL = updateSQL & "Salao      = '" & gSalaoCorr & "' ;" & Chr(0)
                        updateSQL = updateSQL & "Codigo     = '" & lcCodElradex & "' ;" & Chr(0)
                        updateSQL = updateSQL & "COD_PAC    = '" & strTipo & "' ;" & Chr(0)
                        updateSQL = updateSQL + "Serv       = '" + gFunMostra(rstAgeCliente, "SERV", "") + "' ;" + Chr(0)
                        updateSQL = updateSQL & "Seq        =  " & Str(Idx) & " ;" & Chr(0)
                        updateSQL = updateSQL & "COD_CLI    = '" & Trim(strCliCod) & "' ;" & Chr(0)

                        updateSQL = updateSQL & "Valor      =  " & Str(gFunMostra(rstAgeCliente, "VALOR_TOT", 0)) & " ;" & Chr(0)
                        updateSQL = updateSQL & "[DESC]     =  " & Str(vlPercDesc) & "  ;" & Chr(0)
                        ' Each prepaid row gets the same discount percentage as the item. The
                        ' total is scaled by 100 around gFunFixa and divided back: VALOR_TOT 50 at
                        ' 10% passes 4500 to gFunFixa, and its result is divided by 100.
                        updateSQL = updateSQL & "Valor_Tot  =  " & Str(gFunFixa((gFunMostra(rstAgeCliente, "VALOR_TOT", 0) * (100 - vlPercDesc) / 100 * 100)) / 100) & " ;" & Chr(0)

                        sqlExec = sqlExec & "IF EXISTS ( "
                        sqlExec = sqlExec & "             SELECT "
                        sqlExec = sqlExec & "                * "
                        sqlExec = sqlExec & "             FROM "
                        sqlExec = sqlExec & "                HIMVITEMPRE "
                        sqlExec = sqlExec & "             WHERE "
                        sqlExec = sqlExec & "                Codigo  = '" & lcCodElradex & "' AND "
                        sqlExec = sqlExec & "                Salao   = '" & gSalaoCorr & "' AND "
                        sqlExec = sqlExec & "                COD_PAC = '" & strTipo & "' AND "
                        sqlExec = sqlExec + "                Serv    = '" + gFunMostra(rstAgeCliente, "SERV", "") + "' AND "
                        sqlExec = sqlExec & "                Seq     =  " & Str(Idx) & " "
                        sqlExec = sqlExec & "          ) "
                        sqlExec = sqlExec & "    UPDATE "
                        sqlExec = sqlExec & "       HIMVITEMPRE "
                        sqlExec = sqlExec & "    SET "
                        sqlExec = sqlExec & "       " & gFunInsertUpdate(updateSQL, 1) & " "
                        sqlExec = sqlExec & "    WHERE "
                        sqlExec = sqlExec & "       Codigo  = '" & lcCodElradex & "' AND "
                        sqlExec = sqlExec & "       Salao   = '" & gSalaoCorr & "' AND "
                        sqlExec = sqlExec & "       COD_PAC = '" & strTipo & "' AND "
                        sqlExec = sqlExec + "       Serv    = '" + gFunMostra(rstAgeCliente, "SERV", "") + "' AND "
                        sqlExec = sqlExec & "       Seq     =  " & Str(Idx) & " "

                        sqlExec = sqlExec & "ELSE "
                        sqlExec = sqlExec & "    INSERT INTO HIMVITEMPRE "
                        sqlExec = sqlExec & "     " & gFunInsertUpdate(updateSQL, 0) & " "

                    Next
                End While
                rstAgeCliente.Close()
            End If
            ' With several assistants, each ticked one gets a HIMVCOMISS row with COMISSAO NULL
            ' and a share of 1 in PerServ. This pass walks the keys in the same order as the
            ' counting pass, so cont2 reaches contNumAssist exactly at the last ticked assistant.
            If Request.QueryString.Item("CBoxAssi") = "999" And contNumAssist > 1 Then
                cont2 = 0
                vl_PercComFUNC_CALC_AUX = 0
                For cont = 0 To Request.QueryString.Count - 1
                    If Mid(Request.QueryString.Keys(cont), 1, 10) = "ChkAssist_" Then
                        strCodAssist = Mid(Request.QueryString.Keys(cont), 11)


                        If Request.QueryString.Item("ChkAssist_" + strCodAssist) = "1" Then
                            cont2 = cont2 + 1

                            '-----------------------------------------------------------------//
                            '               GRAVA A COMISSÃO - HIMVCOMISS
                            '   Note que esta tabela também é carregada caso mude um atendente
                            ' na comissão, porém, ela só será carregada de fato na hora que fechar
                            ' a comanda, ou seja, será ajustado eu preço de custo para a comissão.
                            '-----------------------------------------------------------------//
                            sqlExec = sqlExec & "INSERT INTO HIMVCOMISS "
                            ' CODFUNC is the main professional on every row; only CODAJU and
                            ' PerServ differ between assistants.
                            sqlExec = sqlExec & "   (SALAO, CODIGO, DATA, SERV, CODFUNC, COMISSAO, CODAJU, PerServ ) "
                            sqlExec = sqlExec & "VALUES "
                            sqlExec = sqlExec & "   ( "
                            sqlExec = sqlExec & "      '" & gSalaoCorr & "', "
                            sqlExec = sqlExec & "      '" & lcCodElradex & "', "
                            sqlExec = sqlExec + "      '" + Session("gDataSel") + "', "
                            sqlExec = sqlExec & "      '" & strTipo & "', "

                            sqlExec = sqlExec & "      '" & strProf & "', "


                            sqlExec = sqlExec & "      NULL, "
                            sqlExec = sqlExec & "      '" & gFunTrataAspa(strCodAssist) & "', "
                            ' Every assistant except the last gets 1/n rounded to two places, and
                            ' the last gets the remainder, so the shares add up to exactly 1.
                            ' Three assistants give 0.33, 0.33 and 0.34; two give 0.5 each.
                            If cont2 < contNumAssist Then
                                '-- Tratamento para não haver perda da % quando divide entre atendente quando a %
                                '   não pode ser dividida
                                sqlExec = sqlExec & "      " & Str(Math.Round(1 / contNumAssist, 2)) & " "

                                vl_PercComFUNC_CALC_AUX = vl_PercComFUNC_CALC_AUX + Math.Round(1 / contNumAssist, 2)
                            Else
                                sqlExec = sqlExec & "      " & Str(1 - vl_PercComFUNC_CALC_AUX) & " "
                            End If
                            sqlExec = sqlExec & "   ) "

                        End If
                    End If

                Next
            End If


            ' The label is appended last so that every GOTO FIM in the checks above resolves and
            ' skips all statements in between.
            sqlExec = sqlExec & "FIM: "
            ' The whole batch runs in one call. On success the XML carries gSubRecalcServ's output
            ' for this comanda, followed by Flapacote converted to text by Trim. On failure gsErro
            ' is shown as an alert.
            If gSubExecutaSQL(db, sqlExec) Then
                stgXML = stgXML & gSubRecalcServ(lcCodElradex)
                stgXML = stgXML & "<Flapacote>" & Trim(Flapacote) & "</Flapacote>"
                Call POST_XML(stgXML)
            Else
                Call POST_SubMostraAlerta(gFunRetHTML(gsErro), "")
                ' Closing here and again in Finally does not fail, because SqlConnection.Close may
                ' be called more than once.
                db.Close()
                Exit Sub
            End If

            db.Close()
            Finally
                ' Closes a reader that an exception left open while it was being read.
                If rstAgeCliente IsNot Nothing AndAlso Not rstAgeCliente.IsClosed Then rstAgeCliente.Close()
                db.Close()
            End Try
        Else
            ' The database could not be opened, so gsErro is stored for the error page along with
            ' the URL it links back to.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            Call POST_SubMostraErro()
        End If
    End Sub

End Class
