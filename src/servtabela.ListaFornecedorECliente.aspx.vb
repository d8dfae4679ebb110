' Builds XML fragments that list rows of StFornec (FOR_Lista) and StCliente (CLI_Lista), filtered
' and paged by query-string values. Each method opens a connection with the session's UserDB and
' Password through gSubAbreDatabase and checks SEG_PegaHabSalao for its form code. It then
' assembles SQL text, reads at most MaxPrefetch + 1 rows, hands the accumulated string to POST_XML
' and closes the connection. The extra row is not listed; its INDICE becomes an ult_item
' continuation call, and the same INDICE expression is the lower bound applied when that value
' comes back as CodPhone. When the database cannot be opened, the error goes to Session and
' POST_SubMostraErro, and POST_XML is not called.
Imports System.Data.SqlClient
Imports System.Web
Partial Public Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists StFornec rows in one of two orders chosen by View, starting at the CodPhone key when
    ''' one is given. If the permission check fails, sHTML stays empty and POST_XML still receives
    ''' that empty string.
    ''' </summary>
    Sub FOR_Lista()

        Dim db As New SqlConnection
        Dim sHTML As String = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) = True Then
            Dim ds As SqlDataReader = Nothing

            ' Page size. One more row than this is requested, so the loop can tell whether a
            ' further page exists.
            Dim MaxPrefetch As Integer = 100

            Dim intView As Integer
            Dim sCodCgcCpf_SeqReg As String
            Dim sSQL As String

            ' Val gives 0 for a missing or non-numeric View, so view 0 (CodCgcCpf first) is the
            ' default; any other number selects the NomFor order.
            intView = Val(Request.QueryString("View"))

            ' Resume key from a previous page's ult_item. It is compared with the view's INDICE
            ' expression below, so it only lines up with a key built under the same view.
            sCodCgcCpf_SeqReg = Request.QueryString("CodPhone")

            'Confere permissao de acesso ao formulario
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABFOR") Then

                sHTML = sHTML & "<fornecedores>"

                sSQL = ""

                ' SET ROWCOUNT 101 in the same batch caps the SELECT; the batch resets it to 0 at
                ' its end.
                sSQL = "SET ROWCOUNT " & Trim(CStr(MaxPrefetch + 1)) & " "

                sSQL = sSQL & "SELECT "

                If intView = 0 Then
                    ' INDICE repeats the ORDER BY columns as one string, so a '>= key' test
                    ' resumes at the row that produced the key. COALESCE keeps a null CodCgcCpf
                    ' from making the whole key null.
                    sSQL = sSQL & "   COALESCE(F.CodCgcCpf,'') + F.NomFor + dbo.gFunPreencheZero(F.SeqReg, 7) AS INDICE, "
                Else
                    sSQL = sSQL & "   F.NomFor + dbo.gFunPreencheZero(F.SeqReg, 7) AS INDICE, "
                End If

                sSQL = sSQL & "   F.SeqReg, "
                sSQL = sSQL & "   F.CodCgcCpf, "
                sSQL = sSQL & "   F.NomFor, "
                sSQL = sSQL & "   F.EndUF, "
                sSQL = sSQL & "   F.EndCid, "
                sSQL = sSQL & "   F.Contato, "
                sSQL = sSQL & "   F.Numtel, "
                sSQL = sSQL & "   F.EMail "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   StFornec F "

                ' A blank or missing CodPhone means the first page, so no WHERE clause is added.
                If Trim(sCodCgcCpf_SeqReg) = "" Then
                Else
                    sSQL = sSQL & "WHERE "

                    If intView = 0 Then
                        sSQL = sSQL & "   COALESCE(F.CodCgcCpf,'') + F.NomFor + dbo.gFunPreencheZero(F.SeqReg, 7) >= '" & Replace(sCodCgcCpf_SeqReg, "'", "''") & "' AND "
                    Else
                        sSQL = sSQL & "   F.NomFor + dbo.gFunPreencheZero(F.SeqReg, 7) >= '" & Replace(sCodCgcCpf_SeqReg, "'", "''") & "' AND "
                    End If

                    ' Drops the last four characters, 'AND ', from the trailing ' AND ', leaving
                    ' the condition ending in a quote and a space so ORDER BY can follow directly.
                    sSQL = Mid(sSQL, 1, Len(sSQL) - 4)
                End If

                ' Each ORDER BY uses the same columns, in the same order, as its INDICE
                ' expression, which the paging comparison depends on.
                If intView = 0 Then
                    sSQL = sSQL & "ORDER BY "
                    sSQL = sSQL & "   F.CodCgcCpf ASC, "
                    sSQL = sSQL & "   F.NomFor ASC, "
                    sSQL = sSQL & "   F.SeqReg ASC "
                Else
                    sSQL = sSQL & "ORDER BY "
                    sSQL = sSQL & "   F.NomFor ASC, "
                    sSQL = sSQL & "   F.SeqReg ASC "
                End If

                ' Restores unlimited row counts for later statements on this connection.
                sSQL = sSQL & "   SET ROWCOUNT 0 "

                If gSubOpenDynaset(db, sSQL, ds) = True Then
                    Dim n As Integer = 1
                    ' n counts rows read. Rows 1 to 100 become item_fornec elements, and row 101
                    ' only yields its INDICE before the loop stops, so at most 101 rows are
                    ' consumed.
                    While ds.Read()

                        If n <= MaxPrefetch Then

                            sHTML = sHTML & "<item_fornec>"
                            ' Str puts a leading space before a non-negative number, so the SeqReg
                            ' text starts with a space. Text fields are HTML-encoded, so '<' and
                            ' '&' in stored data become entities inside the elements.
                            sHTML = sHTML & "<SeqReg>" & Str(gFunMostra(ds, "SeqReg", 0)) & "</SeqReg>"
                            sHTML = sHTML & "<CodCgcCpf>" & HttpUtility.HtmlEncode((gFunFormataCGCCPF(gFunMostra(ds, "CodCgcCpf", "")))) & "</CodCgcCpf>"
                            sHTML = sHTML & "<NomFor>" & HttpUtility.HtmlEncode((gFunMostra(ds, "NomFor", ""))) & "</NomFor>"
                            sHTML = sHTML & "<EndUF>" & HttpUtility.HtmlEncode((gFunMostra(ds, "EndUF", ""))) & "</EndUF>"
                            sHTML = sHTML & "<EndCid>" & HttpUtility.HtmlEncode((gFunMostra(ds, "EndCid", ""))) & "</EndCid>"
                            sHTML = sHTML & "<Contato>" & HttpUtility.HtmlEncode((gFunMostra(ds, "Contato", ""))) & "</Contato>"
                            sHTML = sHTML & "<Numtel>" & HttpUtility.HtmlEncode((gFunMostra(ds, "Numtel", ""))) & "</Numtel>"
                            sHTML = sHTML & "<EMail>" & HttpUtility.HtmlEncode((gFunMostra(ds, "EMail", ""))) & "</EMail>"
                            sHTML = sHTML & "</item_fornec>"

                        Else

                            ' JavaScriptStringEncode escapes quotes and backslashes in INDICE for
                            ' the single-quoted argument. The whole call is then HTML-encoded as
                            ' element text.
                            Dim sIndice As String = "MostraTela_fornec('" + HttpUtility.JavaScriptStringEncode(CStr(gFunMostra(ds, "INDICE", ""))) + "');"

                            sHTML = sHTML & "<ult_item>"
                            sHTML = sHTML & HttpUtility.HtmlEncode(sIndice)
                            sHTML = sHTML & "</ult_item>"

                            Exit While

                        End If

                        n = n + 1

                    End While

                    ' Reached both after the rows run out and after Exit While.
                    ds.Close()

                End If

                sHTML = sHTML & "</fornecedores>"
            End If

            'Passa para o XML Document
            POST_XML(sHTML)

            db.Close()

        Else
            ' On this path no XML is posted; the message and return URL are stored in Session
            ' before POST_SubMostraErro is called.
            Session("Message") = "Erro ao abrir BD: " + gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If

    End Sub

    ''' <summary>
    ''' Counts and lists StCliente rows matching the filter form's query-string fields. One WHERE
    ''' clause, sWHERE, is built once and reused by a COUNT query and by the paged list query.
    ''' </summary>
    Sub CLI_Lista()
        Dim db As New SqlConnection
        Dim sHTML As String = ""
        Dim sTemp_WHERE As String
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then
            Dim ds As SqlDataReader = Nothing
            Dim MaxPrefetch As Integer = 100
            Dim sCodCli, sNomCli, sDtaAnivDe, sDtaAnivAte As String
            Dim sCEP_ini, sCEP_fim As String
            Dim sDtaServidas_Ini, sDtaServidas_Fim As String
            Dim sDtaIncluso_Ini, sDtaIncluso_Fim As String
            Dim sCodCli_SeqReg As String

            'Tratamento para o preenchimento da Data parcial
            sCodCli_SeqReg = Request.QueryString("CodPhone")

            ' Date fields arrive as dd/mm/yyyy and are rearranged by position into yyyymmdd text
            ' for string comparison with the date columns. A missing or empty field gives an empty
            ' string, which skips its filter.
            sDtaIncluso_Ini = Mid(Request.QueryString("txtDtaIncIni"), 7, 4) & Mid(Request.QueryString("txtDtaIncIni"), 4, 2) & Mid(Request.QueryString("txtDtaIncIni"), 1, 2)
            sDtaIncluso_Fim = Mid(Request.QueryString("txtDtaIncFim"), 7, 4) & Mid(Request.QueryString("txtDtaIncFim"), 4, 2) & Mid(Request.QueryString("txtDtaIncFim"), 1, 2)
            sDtaServidas_Ini = Mid(Request.QueryString("txtDtaServIni"), 7, 4) & Mid(Request.QueryString("txtDtaServIni"), 4, 2) & Mid(Request.QueryString("txtDtaServIni"), 1, 2)
            sDtaServidas_Fim = Mid(Request.QueryString("txtDtaServFim"), 7, 4) & Mid(Request.QueryString("txtDtaServFim"), 4, 2) & Mid(Request.QueryString("txtDtaServFim"), 1, 2)
            ' Birthday bounds keep only day and month and become mmdd, matching the month-day part
            ' extracted from DtaNasc below.
            sDtaAnivDe = Mid(Request.QueryString("txtDtaAnivIni"), 4, 2) & Mid(Request.QueryString("txtDtaAnivIni"), 1, 2)
            sDtaAnivAte = Mid(Request.QueryString("txtDtaAnivFim"), 4, 2) & Mid(Request.QueryString("txtDtaAnivFim"), 1, 2)
            sCEP_ini = Request.QueryString("txtCEPIni")
            sCEP_fim = Request.QueryString("txtCEPFim")
            sCodCli = Request.QueryString("txtBusca_codigo")
            sNomCli = Request.QueryString("txtBusca_nome")
            Dim sProfiss As String = Request.QueryString("cboProfiss")

            ' An untouched masked field '__/__' rearranges to '____' and is treated as empty.
            If sDtaAnivDe = "____" Then sDtaAnivDe = ""
            If sDtaAnivAte = "____" Then sDtaAnivAte = ""

            Dim sNomFon As String = ""
            Dim sStrFon As String = ""

            'Confere permissao de acesso ao formulario
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABCLI") Then

                'Função que constroi a Clausula WHERE chamada pelo SQL
                sTemp_WHERE = ""

                'Exclui provissórios:
                sTemp_WHERE = sTemp_WHERE & "WHERE "
                ' COALESCE makes rows with a null FlaProv count as 0, so they are kept.
                sTemp_WHERE = sTemp_WHERE & "   COALESCE(C.FlaProv,0) = 0 "

                If sDtaIncluso_Ini <> "" Then
                    sTemp_WHERE = sTemp_WHERE & " AND C.DtaAdt >= '" & Replace(sDtaIncluso_Ini, "'", "''") & "' "
                End If

                If sDtaIncluso_Fim <> "" Then
                    sTemp_WHERE = sTemp_WHERE & " AND C.DtaAdt <= '" & Replace(sDtaIncluso_Fim, "'", "''") & "' "
                End If

                If sCEP_ini <> "" Then
                    ' Compares only as many leading characters of EndCEP as the trimmed bound has.
                    ' For example, a bound of '0100' gives SUBSTRING(C.EndCEP,1, 4) >= '0100', so
                    ' a partial CEP acts as a prefix.
                    sTemp_WHERE = sTemp_WHERE & " AND SUBSTRING(C.EndCEP,1," & Str(Len(Trim(sCEP_ini))) & ") >= '" & Replace(sCEP_ini, "'", "''") & "' "
                End If

                If sCEP_fim <> "" Then
                    sTemp_WHERE = sTemp_WHERE & " AND SUBSTRING(C.EndCEP,1," & Str(Len(Trim(sCEP_fim))) & ") <= '" & Replace(sCEP_fim, "'", "''") & "' "
                End If
                Dim n As Integer
                Dim sTemp_nomeServ, sNomeServ As String
                sTemp_nomeServ = ""
                ' Every query key starting with 'CheckServ_' (10 characters) names a service
                ' group. Mid from position 11 takes the rest, so 'CheckServ_ABC' adds S.CODGRP =
                ' 'ABC' OR.
                For n = 0 To Request.QueryString.Count - 1
                    If Mid(Request.QueryString.Keys(n), 1, 10) = "CheckServ_" Then
                        sNomeServ = Mid(Request.QueryString.Keys(n), 11)
                        sTemp_nomeServ = sTemp_nomeServ & "S.CODGRP = '" & Replace(sNomeServ, "'", "''") & "' OR "
                    End If
                Next n
                If sTemp_nomeServ <> "" Then
                    ' Removes the final 'OR ' (three characters), so the list ends after the last
                    ' quoted value and can be wrapped in parentheses.
                    sTemp_nomeServ = Mid(sTemp_nomeServ, 1, (Len(sTemp_nomeServ) - 3))
                End If

                ' '000' in cboProfiss means no professional filter. With a professional or service
                ' groups, the EXISTS joins movement items and services, and the date range may
                ' match any qualifying movement of the client in gSalaoCorr.
                If sProfiss <> "000" Or sTemp_nomeServ <> "" Then

                    sTemp_WHERE = sTemp_WHERE & " AND EXISTS ("
                    sTemp_WHERE = sTemp_WHERE & "        SELECT "
                    sTemp_WHERE = sTemp_WHERE & "           * "
                    sTemp_WHERE = sTemp_WHERE & "        FROM "
                    sTemp_WHERE = sTemp_WHERE & "           HIMVCORP Y "
                    ' This branch is entered only when a CODFUNC or CODGRP test follows. Either
                    ' test needs a non-null joined row, so the LEFT JOINs act like inner joins for
                    ' it.
                    sTemp_WHERE = sTemp_WHERE & "           LEFT JOIN HIMVITEM Z "
                    sTemp_WHERE = sTemp_WHERE & "              ON Z.SALAO = Y.SALAO AND "
                    sTemp_WHERE = sTemp_WHERE & "                 Z.CODIGO = Y.CODIGO "
                    sTemp_WHERE = sTemp_WHERE & "           LEFT JOIN HICADSRV S "
                    sTemp_WHERE = sTemp_WHERE & "              ON S.CODIGO = Z.SERV "
                    sTemp_WHERE = sTemp_WHERE & "        WHERE "
                    sTemp_WHERE = sTemp_WHERE & "           Y.COD_CLI = C.CodCli AND "
                    sTemp_WHERE = sTemp_WHERE & "           Y.SALAO   = '" & gSalaoCorr & "'  "

                    If sTemp_nomeServ <> "" Then
                        ' The parentheses keep the OR list from binding with the surrounding AND
                        ' conditions.
                        sTemp_WHERE = sTemp_WHERE & "           AND (" & sTemp_nomeServ & ") "
                    End If

                    If sProfiss <> "000" Then
                        sTemp_WHERE = sTemp_WHERE & "           AND Z.CODFUNC = '" & Replace(sProfiss, "'", "''") & "' "
                    End If

                    If sDtaServidas_Ini <> "" Then
                        sTemp_WHERE = sTemp_WHERE & "           AND Y.DATA >= '" & Replace(sDtaServidas_Ini, "'", "''") & "' "
                    End If

                    If sDtaServidas_Fim <> "" Then
                        sTemp_WHERE = sTemp_WHERE & "           AND Y.DATA <= '" & Replace(sDtaServidas_Fim, "'", "''") & "' "
                    End If
                    sTemp_WHERE = sTemp_WHERE & "     ) "

                ElseIf sDtaServidas_Ini <> "" Or sDtaServidas_Fim <> "" Then

                    ' Reached only when service dates are set without a professional or service
                    ' filter.
                    sTemp_WHERE = sTemp_WHERE & " AND EXISTS ("
                    sTemp_WHERE = sTemp_WHERE & "        SELECT "
                    sTemp_WHERE = sTemp_WHERE & "           * "
                    sTemp_WHERE = sTemp_WHERE & "        FROM "
                    sTemp_WHERE = sTemp_WHERE & "           HIMVCORP Y "
                    sTemp_WHERE = sTemp_WHERE & "        WHERE "
                    sTemp_WHERE = sTemp_WHERE & "           Y.SALAO  = '" & gSalaoCorr & "' AND "
                    sTemp_WHERE = sTemp_WHERE & "           Y.COD_CLI = C.CodCli AND "
                    ' With no professional and no service filter, only the client's movement in
                    ' the current salon with the highest CODIGO is tested. So the date range
                    ' checks that movement, not any movement.
                    sTemp_WHERE = sTemp_WHERE & "           Y.CODIGO = (SELECT MAX(Z.CODIGO) FROM HIMVCORP Z WHERE Z.SALAO = Y.SALAO AND Z.COD_CLI = C.CodCli) "

                    If sDtaServidas_Ini <> "" Then
                        sTemp_WHERE = sTemp_WHERE & "           AND Y.DATA >= '" & Replace(sDtaServidas_Ini, "'", "''") & "' "
                    End If

                    If sDtaServidas_Fim <> "" Then
                        sTemp_WHERE = sTemp_WHERE & "           AND Y.DATA <= '" & Replace(sDtaServidas_Fim, "'", "''") & "' "
                    End If

                    sTemp_WHERE = sTemp_WHERE & "     ) "

                End If

                If sDtaAnivDe <> "" Then
                    ' Style 112 renders DtaNasc as yyyymmdd, and characters 5 to 8 are mmdd, so
                    ' the birthday range is compared as month-day text regardless of year. A start
                    ' later than the end matches no row, since both bounds apply.
                    sTemp_WHERE = sTemp_WHERE & " AND SUBSTRING(CONVERT(char(8), C.DtaNasc, 112),5,4) >= '" & Replace(sDtaAnivDe, "'", "''") & "' "
                End If

                If sDtaAnivAte <> "" Then
                    sTemp_WHERE = sTemp_WHERE & " AND SUBSTRING(CONVERT(char(8), C.DtaNasc, 112),5,4) <= '" & Replace(sDtaAnivAte, "'", "''") & "' "
                End If

                If sNomCli <> "" Then
                    ' A name of up to three characters acts as a lower bound on NomCli rather than
                    ' a pattern. sStrFon and sNomFon then stay empty, so no highlighting happens.
                    If Len(sNomCli) <= 3 Then
                        sTemp_WHERE = sTemp_WHERE & " AND C.NomCli >= '" & Replace(sNomCli, "'", "''") & "' "
                    Else
                        Dim sPosNome As String
                        sPosNome = Trim(sNomCli)
                        ' sStrFon gets the value gFunPegaPalDelimitado returns for the trimmed
                        ' name with a space delimiter. sNomFon is whatever sPosNome holds after
                        ' that call, trimmed.
                        sStrFon = gFunPegaPalDelimitado(sPosNome, " ")

                        sPosNome = Trim(sPosNome)
                        sNomFon = sPosNome
                        sPosNome = ""
                        Dim sTemp_str As String
                        sTemp_str = ""

                        'Consistente com o que esta ocorrendo em AgendaBusca
                        If sStrFon <> "" And Trim(sNomFon) = "" Then
                            ' With only the first part, it may appear anywhere in NomCli.
                            sTemp_str = sTemp_str & "   C.NomCli  like '%" & Replace(sStrFon, "'", "''") & "%' "
                        ElseIf sStrFon <> "" And Trim(sNomFon) <> "" Then
                            ' With two parts, NomCli must start with the first, and the text from
                            ' its first space onward must contain a space followed by the rest.
                            ' For example, 'Abc Def' needs NomCli LIKE 'Abc%' and a later word
                            ' beginning with 'Def'.
                            sTemp_str = sTemp_str & "   ( C.NomCli like '" & Replace(sStrFon, "'", "''") & "%' AND "
                            sTemp_str = sTemp_str & "     substring(ltrim(C.NomCli), charindex(' ', ltrim(C.NomCli)) ,255) like '% " & Replace(sNomFon, "'", "''") & "%' ) "
                        End If

                        ' If neither pattern applies, no name condition is added.
                        If Trim(sTemp_str) <> "" Then
                            sTemp_WHERE = sTemp_WHERE & " AND (" & sTemp_str & " ) "
                        End If
                    End If
                End If

                If Trim(sCodCli_SeqReg) <> "" Then
                    ' Resume key for paging; it matches the INDICE column and ORDER BY of the list
                    ' query. It is also part of sWHERE, so the count covers rows from this key
                    ' onward.
                    sTemp_WHERE = sTemp_WHERE & " AND C.NomCli + C.CodCli >= '" & Replace(sCodCli_SeqReg, "'", "''") & "' "
                End If
                Dim sWHERE As String
                sWHERE = sTemp_WHERE

                sTemp_WHERE = ""

                ' The count query runs first on the same filter. Its reader is closed before ds is
                ' reused, since a SqlConnection allows only one open reader by default.
                sTemp_WHERE = sTemp_WHERE & "SELECT "
                sTemp_WHERE = sTemp_WHERE & "   COUNT(*) AS Qtde "
                sTemp_WHERE = sTemp_WHERE & "FROM "
                sTemp_WHERE = sTemp_WHERE & "   StCliente C "
                sTemp_WHERE = sTemp_WHERE & sWHERE

                If gSubOpenDynaset(db, sTemp_WHERE, ds) = True Then
                    If ds.Read() Then
                        ' Format '#,##0' groups thousands with the current culture's separator;
                        ' for example, 1234 shows as 1,234 under comma grouping. QtdeReg is
                        ' written before the clientes element, not inside it.
                        sHTML = sHTML & "<QtdeReg>" & Trim(Format(gFunMostra(ds, "Qtde", 0), "#,##0")) & "</QtdeReg>"
                    End If
                    ds.Close()
                End If

                sHTML = sHTML & "<clientes>"

                Dim i As Integer

                sTemp_WHERE = ""
                ' Same 101-row cap and ROWCOUNT reset as in FOR_Lista.
                sTemp_WHERE = "SET ROWCOUNT " & Trim(CStr(MaxPrefetch + 1)) & " "

                sTemp_WHERE = sTemp_WHERE & "SELECT "
                ' INDICE is NomCli followed by CodCli, in the same order as ORDER BY, so a
                ' CodPhone >= INDICE test resumes at a given row.
                sTemp_WHERE = sTemp_WHERE & "   C.NomCli + C.CodCli AS INDICE, "
                sTemp_WHERE = sTemp_WHERE & "   C.SeqReg, "
                sTemp_WHERE = sTemp_WHERE & "   C.CodCli, "
                sTemp_WHERE = sTemp_WHERE & "   C.NomCli, "
                sTemp_WHERE = sTemp_WHERE & "   C.EndLog, "
                sTemp_WHERE = sTemp_WHERE & "   C.EndNom, "
                sTemp_WHERE = sTemp_WHERE & "   C.EndNum, "
                sTemp_WHERE = sTemp_WHERE & "   C.EndBai, "
                sTemp_WHERE = sTemp_WHERE & "   C.EndCid, "
                sTemp_WHERE = sTemp_WHERE & "   C.EndUF, "
                sTemp_WHERE = sTemp_WHERE & "   C.DtaNasc, "
                sTemp_WHERE = sTemp_WHERE & "   C.Numtel, "
                sTemp_WHERE = sTemp_WHERE & "   C.TEL_COM, "
                sTemp_WHERE = sTemp_WHERE & "   C.TEL_CEL, "
                sTemp_WHERE = sTemp_WHERE & "   C.DT_CORTE, "
                sTemp_WHERE = sTemp_WHERE & "   C.DtaAdt, "
                sTemp_WHERE = sTemp_WHERE & "   C.EMail "

                sTemp_WHERE = sTemp_WHERE & "FROM "
                sTemp_WHERE = sTemp_WHERE & "   StCliente C "

                sTemp_WHERE = sTemp_WHERE & sWHERE

                sTemp_WHERE = sTemp_WHERE & "ORDER BY "
                sTemp_WHERE = sTemp_WHERE & "   C.NomCli ASC, "
                sTemp_WHERE = sTemp_WHERE & "   C.CodCli ASC "

                sTemp_WHERE = sTemp_WHERE & "SET ROWCOUNT 0 "

                If gSubOpenDynaset(db, sTemp_WHERE, ds) = True Then
                    i = 1

                    While ds.Read()
                        ' Rows 1 to 100 become item_cliente elements; the 101st supplies only its
                        ' INDICE.
                        If i <= MaxPrefetch Then

                            Dim sEndereco As String = ""

                            ' Two-line address: street parts first, then '<br>' and district, city
                            ' and state joined by ' - '. The <br> is HTML-encoded along with the
                            ' rest when written.
                            sEndereco = gFunMostra(ds, "EndLog", "") + " " + gFunMostra(ds, "EndNom", "") + " " + gFunMostra(ds, "EndNum", "")
                            sEndereco = Trim(sEndereco) & "<br>" & Trim(gFunMostra(ds, "EndBai", "") + " - " + gFunMostra(ds, "EndCid", "") + " - " + gFunMostra(ds, "EndUF", ""))

                            sHTML = sHTML & "<item_cliente>"
                            sHTML = sHTML & "<SeqReg>" & Str(gFunMostra(ds, "SeqReg", 0)) & "</SeqReg>"
                            sHTML = sHTML & "<CodCli>" & HttpUtility.HtmlEncode(gFunMostra(ds, "CodCli", "")) & "</CodCli>"

                            'COLOCA AS STRINGS SELECIONADAS
                            If sStrFon <> "" Or sNomFon <> "" Then
                                Dim sTemp_Str1, sTemp_Str2, sTemp_Str22 As String
                                Dim nPos As Integer

                                sTemp_Str1 = gFunLowCaseNome(gFunMostra(ds, "NomCli", ""))
                                sTemp_Str2 = ""

                                sTemp_Str22 = ""
                                ' Case-insensitive search for the first part in the display name.
                                ' The match is wrapped in a dstk span, and only the text after it
                                ' is searched for the rest, so the second highlight always follows
                                ' the first.
                                nPos = InStr(UCase(sTemp_Str1), UCase(sStrFon))
                                If nPos > 0 Then
                                    sTemp_Str22 = sTemp_Str22 & Mid(sTemp_Str1, 1, nPos - 1) & "<span class='dstk'>"
                                    sTemp_Str2 = Mid(sTemp_Str1, nPos)
                                    sTemp_Str22 = sTemp_Str22 & Mid(sTemp_Str2, 1, Len(sStrFon)) & "</span>"
                                    sTemp_Str2 = Mid(sTemp_Str2, Len(sStrFon) + 1)
                                End If
                                nPos = InStr(UCase(sTemp_Str2), UCase(sNomFon))
                                If nPos > 0 Then
                                    sTemp_Str22 = sTemp_Str22 & Mid(sTemp_Str2, 1, nPos - 1) & "<span class='dstk'>"
                                    sTemp_Str2 = Mid(sTemp_Str2, nPos)
                                    sTemp_Str22 = sTemp_Str22 & Mid(sTemp_Str2, 1, Len(sNomFon)) & "</span>"
                                    sTemp_Str2 = Mid(sTemp_Str2, Len(sNomFon) + 1)
                                End If
                                sTemp_Str22 = sTemp_Str22 & sTemp_Str2
                                ' The span tags are HTML-encoded along with the name, so they
                                ' travel as entities inside NomCli.
                                sHTML = sHTML & "<NomCli>" & HttpUtility.HtmlEncode((sTemp_Str22)) & "</NomCli>"
                            Else
                                sHTML = sHTML & "<NomCli>" & HttpUtility.HtmlEncode(gFunLowCaseNome(gFunMostra(ds, "NomCli", ""))) & "</NomCli>"
                            End If


                            sHTML = sHTML & "<EndCli>" & HttpUtility.HtmlEncode(sEndereco) & "</EndCli>"

                            ' A null column reads as DBNull, which VarType reports as Null. That
                            ' gives an empty element instead of a formatted value.
                            If VarType(ds("DtaAdt")) = VariantType.Null Then
                                sHTML = sHTML & "<DtaAdt>" & "</DtaAdt>"
                            Else
                                sHTML = sHTML & "<DtaAdt>" & HttpUtility.HtmlEncode(Format(gFunMostra(ds, "DtaAdt", ""), "dd/MM/yyyy")) & "</DtaAdt>"
                            End If

                            If VarType(ds("DT_CORTE")) = VariantType.Null Then
                                sHTML = sHTML & "<DT_CORTE>" & "</DT_CORTE>"
                            Else
                                sHTML = sHTML & "<DT_CORTE>" & HttpUtility.HtmlEncode(Format(gFunMostra(ds, "DT_CORTE", ""), "dd/MM/yyyy")) & "</DT_CORTE>"
                            End If

                            If VarType(ds("DtaNasc")) = VariantType.Null Then
                                sHTML = sHTML & "<DtaNasc>" & "</DtaNasc>"
                            Else
                                ' The birth date shows day and month only.
                                sHTML = sHTML & "<DtaNasc>" & HttpUtility.HtmlEncode(Format(gFunMostra(ds, "DtaNasc", ""), "dd/MM")) & "</DtaNasc>"
                            End If

                            'TELEFONES
                            Dim sTemp As String
                            sTemp = ""
                            ' Each non-empty phone passes through gFunRetorna1Fone and gets a
                            ' suffix. They are joined by <br> in the order TEL_CEL, TEL_COM,
                            ' Numtel; for example, only TEL_COM and Numtel give
                            ' 'x(Com)<br>y(Out)'.
                            If gFunMostra(ds, "TEL_CEL", "") <> "" Then
                                sTemp = gFunRetorna1Fone(gFunMostra(ds, "TEL_CEL", "")) & "(Cel)"
                            End If

                            If gFunMostra(ds, "TEL_COM", "") <> "" Then
                                If sTemp <> "" Then
                                    sTemp = sTemp & "<br>"
                                End If
                                sTemp = sTemp & gFunRetorna1Fone(gFunMostra(ds, "TEL_COM", "")) & "(Com)"
                            End If

                            If gFunMostra(ds, "Numtel", "") <> "" Then
                                If sTemp <> "" Then
                                    sTemp = sTemp & "<br>"
                                End If
                                sTemp = sTemp & gFunRetorna1Fone(gFunMostra(ds, "Numtel", "")) & "(Out)"
                            End If

                            sHTML = sHTML & "<Numtel>" & HttpUtility.HtmlEncode((sTemp)) & "</Numtel>"

                            sHTML = sHTML & "<EMail>" & HttpUtility.HtmlEncode((gFunMostra(ds, "EMail", ""))) & "</EMail>"
                            sHTML = sHTML & "</item_cliente>"

                        Else

                            ' Continuation entry built as in FOR_Lista, but calling
                            ' MostraTela_cliente.
                            Dim sIndice As String = "MostraTela_cliente('" + HttpUtility.JavaScriptStringEncode(CStr(gFunMostra(ds, "INDICE", ""))) + "');"

                            sHTML = sHTML & "<ult_item>"
                            sHTML = sHTML & HttpUtility.HtmlEncode(sIndice)
                            sHTML = sHTML & "</ult_item>"

                            Exit While

                        End If

                        i = i + 1

                    End While

                    ' Closes the reader whether the loop ended by running out of rows or by Exit
                    ' While.
                    ds.Close()

                End If

                sHTML = sHTML & "</clientes>"

            End If

            'Passa para o XML Document
            POST_XML(sHTML)

            db.Close()

        Else
            ' Same failure path as in FOR_Lista.
            Session("Message") = "Erro ao abrir BD: " + gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If
    End Sub

End Class
