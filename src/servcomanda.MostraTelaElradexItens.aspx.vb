' Builds XML fragments for one page from SQL Server data: a services grid and a products list for
' the code passed in, and a summary that also takes in extra codes picked in the query string.
' Each function opens a connection with the session's UserDB and Password through
' gSubAbreDatabase. It then builds its SQL by string concatenation, reads the rows through
' gSubOpenDynaset and appends one XML element per row. The connection is closed in a Finally
' block. The first two functions return the XML, or an empty string when the connection fails,
' while the summary sends its XML out through POST_XML. All three read shared globals such as
' gSalaoCorr, gCtaCtbEstoque, gParCodMatInt, gnParDescValor and gStandAlone, which must already be
' set.
Imports System.Web

Partial Public Class servcomanda
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns a &lt;Servicos&gt; string for vCodElradex in salon gSalaoCorr, built from two
    ''' queries in order: the first finds the HIMVCORP SeqPre, which picks the StPreco row for
    ''' FatorMult, and the second builds the grid. There is no As clause, so the result is typed
    ''' Object; it is "" with no wrapper when the database cannot be opened.
    ''' </summary>
    Public Function DPI_MostraTelaElradex_servico(ByVal vCodElradex As String)
        Dim DB As New SqlClient.SqlConnection
        Dim sXMLResult As String
        Dim mdbResult As SqlClient.SqlDataReader
        Dim sSQL As String
        ' Stays 0 when no HIMVCORP row is found or the lookup fails, so the StPreco join below
        ' then matches SeqPre 0.
        Dim nSeqPre As Integer

        sXMLResult = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), DB) Then
          Try

            mdbResult = Nothing

            sSQL = ""
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   HIMVCORP.SeqPre "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   HIMVCORP.Salao = '" & gSalaoCorr & "' AND      "
            ' Single quotes in the code are doubled so the value stays one SQL literal, e.g. O'B
            ' is sent as 'O''B'.
            sSQL = sSQL & "   HIMVCORP.Codigo = '" & Replace(vCodElradex, "'", "''") & "'  "

            If gSubOpenDynaset(DB, sSQL, mdbResult) Then
                ' Only the first row is read; any further rows with the same salon and code are
                ' ignored.
                If mdbResult.Read Then
                    nSeqPre = gFunMostra(mdbResult, "SeqPre", 0)
                End If
            End If

            ' TabGrpElradex drives the grid: each group gives at least one row, because HIMVITEM
            ' is left-joined where the first two characters of Serv equal CodGrp. A group with no
            ' item gives one row with null item columns, and a group with three items gives three
            ' rows.
            sSQL = ""
            sSQL = sSQL & "SELECT    "
            sSQL = sSQL & "   TabGrpElradex.CodGrp, "
            sSQL = sSQL & "   TabGrpElradex.CodPrd, "
            sSQL = sSQL & "   TabGrpElradex.DesGrp, "
            sSQL = sSQL & "   HIMVITEM.Serv,    "
            sSQL = sSQL & "   HIMVITEM.CODFUNC,    "
            sSQL = sSQL & "   HIMVITEM.VALOR,    "
            sSQL = sSQL & "   HIMVITEM.[DESC],    "
            sSQL = sSQL & "   HIMVITEM.VALOR_DESC,    "
            sSQL = sSQL & "   HIMVITEM.VALOR_TOT,    "
            sSQL = sSQL & "   HIMVITEM.CodAju,    "
            sSQL = sSQL & "   HICadSrv.Preco,    "
            sSQL = sSQL & "   HICadSrv.VlrMax,    "
            sSQL = sSQL & "   HICadSrv.VlrMin,    "
            sSQL = sSQL & "   StPreco.FatorMult,    "
            sSQL = sSQL & "   HIMVITEMPRE.SALAO AS SALAO_PRE,    "
            sSQL = sSQL & "   HIMVITEMPRE.CODIGO AS CODIGO_PRE,    "
            sSQL = sSQL & "   HIMVITEMPRE.SERV AS SERV_PRE,    "
            sSQL = sSQL & "   HIMVITEMPRE.VALOR_TOT AS VALOR_PEND,    "
            sSQL = sSQL & "   HIMVITEMPRE.SEQ, "
            sSQL = sSQL & "   HICDFUNC.ABREV AS NOMPROF, "
            sSQL = sSQL & "   HICadSrv.RESUMIDO, "
            sSQL = sSQL & "   HICadSrv.ESPECIFICA AS NOMSERV, "
            ' FlaLock is 1 when some HIMVITEMPRE row for the same salon and code has COD_PAC equal
            ' to this service and a CODBAI that is set and differs from this code; otherwise it is
            ' 0.
            sSQL = sSQL & "   CASE "
            sSQL = sSQL & "     WHEN EXISTS ( "
            sSQL = sSQL & "          SELECT "
            sSQL = sSQL & "             * "
            sSQL = sSQL & "          FROM "
            sSQL = sSQL & "             HIMVITEMPRE A "
            sSQL = sSQL & "          WHERE "
            sSQL = sSQL & "             A.SALAO = HIMvItem.Salao AND "
            sSQL = sSQL & "             A.CODIGO = HIMvItem.Codigo AND "
            sSQL = sSQL & "             A.COD_PAC = HIMVITEM.Serv AND "
            sSQL = sSQL & "             A.CODBAI IS NOT NULL  AND "
            sSQL = sSQL & "             A.CODBAI <> HIMvItem.Codigo "
            sSQL = sSQL & "                ) THEN 1 "
            sSQL = sSQL & "     ELSE 0 "
            sSQL = sSQL & "  END AS FlaLock, "
            ' The first matching WHEN wins. A group where any HICADSRV service has Flapacote 1
            ' (null counted as 0) gives 1 even if a HIMVITEMPRE row also matched; otherwise a
            ' match gives 2, and no match gives 0.
            sSQL = sSQL & "  CASE "
            sSQL = sSQL & "     WHEN EXISTS (SELECT * FROM HICADSRV Y WHERE Y.CODGRP = TabGrpElradex.CodGrp AND COALESCE(Y.Flapacote,0) = 1) THEN 1 "
            sSQL = sSQL & "     WHEN HIMVITEMPRE.CODIGO IS NOT NULL THEN 2 "
            sSQL = sSQL & "     ELSE 0 "
            sSQL = sSQL & "  END AS Flapacote, "
            ' The smallest AgeCliente FlaAberto for the same salon, code and professional; it is
            ' NULL when no such row exists.
            sSQL = sSQL & "   (SELECT "
            sSQL = sSQL & "      MIN(FlaAberto) "
            sSQL = sSQL & "   FROM "
            sSQL = sSQL & "      AgeCliente Y "
            sSQL = sSQL & "   WHERE "
            sSQL = sSQL & "      Y.Salao = HIMvItem.Salao AND "
            sSQL = sSQL & "      Y.CodElradex = HIMvItem.Codigo AND "
            sSQL = sSQL & "      Y.CodProf = HIMVITEM.CODFUNC) AS FlaAberto "
            sSQL = sSQL & "FROM      "
            sSQL = sSQL & "   TabGrpElradex "
            sSQL = sSQL & "   LEFT JOIN HIMVITEM  "
            sSQL = sSQL & "      ON SUBSTRING(HIMVITEM.Serv,1,2) = TabGrpElradex.CodGrp AND "
            sSQL = sSQL & "         HIMvItem.Salao = '" & gSalaoCorr & "' AND      "
            sSQL = sSQL & "         HIMvItem.Codigo = '" & Replace(vCodElradex, "'", "''") & "'  "
            sSQL = sSQL & "   LEFT JOIN HICadSrv "
            sSQL = sSQL & "      ON HICadSrv.Codigo = HIMVITEM.Serv "
            sSQL = sSQL & "   LEFT JOIN HIMVITEMPRE         "
            sSQL = sSQL & "      ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND            "
            sSQL = sSQL & "         HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND            "
            sSQL = sSQL & "         HIMVITEMPRE.SERV   = HIMVITEM.SERV      "
            ' This join uses no column of the other tables, so every row gets the same FatorMult;
            ' if several StPreco rows match, each grid row is repeated once per match.
            sSQL = sSQL & "   LEFT JOIN StPreco         "
            sSQL = sSQL & "      ON StPreco.CodPrd is null AND            "
            sSQL = sSQL & "         StPreco.CodFam is null AND            "
            sSQL = sSQL & "         StPreco.SeqPre =  " & Str(nSeqPre) & " "
            sSQL = sSQL & "   LEFT JOIN HICDFUNC ON HICDFUNC.SALAO = HIMVITEM.SALAO AND HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            ' Rows that have a service sort first, by Serv; groups with no item sort after them
            ' because a null Serv is replaced by '999999', and ties are broken by CodSeq.
            sSQL = sSQL & "ORDER BY "
            sSQL = sSQL & "   COALESCE(HIMVITEM.Serv, '999999'), "
            sSQL = sSQL & "   TabGrpElradex.CodSeq"

            sXMLResult = sXMLResult & "<Servicos>"

            If gSubOpenDynaset(DB, sSQL, mdbResult) Then
                Dim nSeqServ As Integer
                Dim nSeqProd As Integer

                nSeqProd = 0
                nSeqServ = 0

                ' Names are numbered in blocks of five: the counter resets before the sixth row,
                ' so rows 1 to 5 are SERV_00_00 to SERV_00_04, row 6 is SERV_01_00 and row 12 is
                ' SERV_02_01.
                Do While mdbResult.Read()

                    If nSeqProd = 5 Then
                        nSeqProd = 0
                        nSeqServ = nSeqServ + 1
                    End If

                    sXMLResult = sXMLResult & "<item_serv>"
                    sXMLResult = sXMLResult & "<name>SERV_" & Format(nSeqServ, "00") & "_" & Format(nSeqProd, "00") & "</name>"
                    ' Built only from the trimmed group code, so rows of one group with several
                    ' items share the same id.
                    sXMLResult = sXMLResult & "<id>" & "SER" & Trim(gFunMostra(mdbResult, "CodGrp", "")) & "</id>"
                    sXMLResult = sXMLResult & "<CodGrp>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "CodGrp", "")) & "</CodGrp>"
                    ' The group description goes through gFunAbrevNome, and then only its first 15
                    ' characters are kept.
                    sXMLResult = sXMLResult & "<DesGrp>" & HttpUtility.HtmlEncode(Mid(gFunAbrevNome(gFunMostra(mdbResult, "DesGrp", "")), 1, 15)) & "</DesGrp>"
                    sXMLResult = sXMLResult & "<Serv>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "Serv", "")) & "</Serv>"
                    sXMLResult = sXMLResult & "<NOMSERV>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "NOMSERV", "")) & "</NOMSERV>"
                    sXMLResult = sXMLResult & "<RESUMIDO>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "RESUMIDO", "")) & "</RESUMIDO>"
                    sXMLResult = sXMLResult & "<CODFUNC>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "CODFUNC", "")) & "</CODFUNC>"
                    sXMLResult = sXMLResult & "<CODASSIST>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "CodAju", "")) & "</CODASSIST>"
                    sXMLResult = sXMLResult & "<VALOR>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR", 0), "0.00")) & "</VALOR>"

                    ' The tag is always DESC, but its source depends on the setting: 0 sends the
                    ' HIMVITEM [DESC] column, and any other value sends VALOR_DESC.
                    If gnParDescValor = 0 Then
                        sXMLResult = sXMLResult & "<DESC>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "DESC", 0), "0.00")) & "</DESC>"
                    Else
                        sXMLResult = sXMLResult & "<DESC>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_DESC", 0), "0.00")) & "</DESC>"
                    End If
                    sXMLResult = sXMLResult & "<VALOR_TOT>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_TOT", 0), "0.00")) & "</VALOR_TOT>"
                    sXMLResult = sXMLResult & "<Preco>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "Preco", 0), "0.00")) & "</Preco>"
                    sXMLResult = sXMLResult & "<VlrMax>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VlrMax", 0), "0.00")) & "</VlrMax>"
                    sXMLResult = sXMLResult & "<VlrMin>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VlrMin", 0), "0.00")) & "</VlrMin>"
                    sXMLResult = sXMLResult & "<FatorMult>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "FatorMult", 0), "0.00")) & "</FatorMult>"
                    sXMLResult = sXMLResult & "<NOMPROF>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "NOMPROF", "")) & "</NOMPROF>"
                    ' -1 is passed as the default for FlaAberto, the subquery's NULL case when no
                    ' AgeCliente row matches.
                    sXMLResult = sXMLResult & "<FlaAberto>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mdbResult, "FlaAberto", -1))) & "</FlaAberto>"

                    ' These pending fields are appended only when the HIMVITEMPRE join matched,
                    ' which is detected by a non-empty SALAO_PRE.
                    If gFunMostra(mdbResult, "SALAO_PRE", "") <> "" Then
                        sXMLResult = sXMLResult & "<VALOR_PEND>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_PEND", 0), "0.00")) & "</VALOR_PEND>"
                        sXMLResult = sXMLResult + "<SALAO_PRE>" + gFunMostra(mdbResult, "SALAO_PRE", "") + "</SALAO_PRE>"
                        sXMLResult = sXMLResult + "<CODIGO_PRE>" + gFunMostra(mdbResult, "CODIGO_PRE", "") + "</CODIGO_PRE>"
                        sXMLResult = sXMLResult + "<SERV_PRE>" + gFunMostra(mdbResult, "SERV_PRE", "") + "</SERV_PRE>"
                        ' Str puts a leading space before a non-negative number, so 7 is sent as "
                        ' 7".
                        sXMLResult = sXMLResult & "<SEQ_PRE>" & Str(gFunMostra(mdbResult, "SEQ", 0)) & "</SEQ_PRE>"
                    End If

                    ' With gStandAlone set, the query's FlaLock is sent. Otherwise FlaLock is 0
                    ' only for rows whose Flapacote is 1, and rows with Flapacote 2 or 0 get 1.
                    If gStandAlone Then
                        sXMLResult = sXMLResult & "<FlaLock>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mdbResult, "FlaLock", 0))) & "</FlaLock>"
                    Else
                        If gFunMostra(mdbResult, "Flapacote", 0) = 1 Then
                            sXMLResult = sXMLResult & "<FlaLock>0</FlaLock>"
                        Else
                            sXMLResult = sXMLResult & "<FlaLock>1</FlaLock>"
                        End If
                    End If
                    sXMLResult = sXMLResult & "<Flapacote>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mdbResult, "Flapacote", 0))) & "</Flapacote>"
                    sXMLResult = sXMLResult & "</item_serv>"
                    nSeqProd = nSeqProd + 1
                Loop

                ' There is no Catch, so an exception while reading still reaches the caller, and
                ' the Finally block still closes the connection.
                mdbResult.Close()
            End If

            ' Appended even when the grid query fails, so that case returns
            ' "<Servicos></Servicos>".
            sXMLResult = sXMLResult & "</Servicos>"

          Finally
            DB.Close()
          End Try
        End If

        Return sXMLResult

    End Function

    ''' <summary>
    ''' Returns a &lt;Produtos&gt; string with one item_prod per StMovItemDpi line of type VEND,
    ''' SeqEmp 1 and store gCtaCtbEstoque whose CodMov is vCodElradex, in SeqReg order. It returns
    ''' "" when the database cannot be opened.
    ''' </summary>
    Public Function DPI_MostraTelaElradex_produto(ByVal vCodElradex As String)
        Dim DB As New SqlClient.SqlConnection
        Dim sXMLResult As String
        Dim mdbResult As SqlClient.SqlDataReader
        Dim sSQL As String

        sXMLResult = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), DB) Then
          Try

            mdbResult = Nothing

            sSQL = ""

            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   StMovItemDpi.CODMAT AS CODIGO , "
            sSQL = sSQL & "   StMovItemDpi.QTDE, "
            sSQL = sSQL & "   StCadPro.CodInt, "
            sSQL = sSQL & "   StCadPro.DESCRICAO, "
            sSQL = sSQL & "   StMovItemDpi.PerDesc, "
            sSQL = sSQL & "   StMovItemDpi.UserIDdesc, "
            ' When VlrSemDesc is null, VlrUnit is used instead, so a line with no stored
            ' pre-discount price shows its unit price here.
            sSQL = sSQL & "   COALESCE(VlrSemDesc, VlrUnit) AS VlrSemDesc, "
            sSQL = sSQL & "   StMovItemDpi.VlrUnit  AS VALOR_IT, "
            sSQL = sSQL & "   StMovItemDpi.VlrTotal AS VALOR_TOT "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   StMovItemDpi "
            sSQL = sSQL & "   LEFT JOIN StCadPro "
            sSQL = sSQL & "     ON StCadPro.CODPRD = StMovItemDpi.CODMAT "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   StMovItemDpi.TipMov  = 'VEND'  AND "
            sSQL = sSQL & "   StMovItemDpi.SeqEmp  = 1  AND "
            ' gCtaCtbEstoque is trimmed and placed without quotes, so it reaches SQL as a bare
            ' literal rather than a string.
            sSQL = sSQL & "   StMovItemDpi.CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
            sSQL = sSQL & "   StMovItemDpi.CodMov  = '" & Replace(vCodElradex, "'", "''") & "'  "
            sSQL = sSQL & "ORDER BY "
            sSQL = sSQL & "   StMovItemDpi.SeqReg "


            sXMLResult = sXMLResult & "<Produtos>"

            If gSubOpenDynaset(DB, sSQL, mdbResult) Then
                Do While mdbResult.Read()

                    Dim sCodPrd As String
                    sCodPrd = gFunMostra(mdbResult, "CODIGO", "")


                    sXMLResult = sXMLResult & "<item_prod>"
                    sXMLResult = sXMLResult & "<CODIGO>" & HttpUtility.HtmlEncode(sCodPrd) & "</CODIGO>"
                    ' With gParCodMatInt nonzero, the code shown is StCadPro.CodInt, which is
                    ' empty when the left join found no product; otherwise it is the CODIGO alias,
                    ' that is CODMAT.
                    If gParCodMatInt <> 0 Then
                        sXMLResult = sXMLResult & "<txtCodPrd>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "CodInt", "")) & "</txtCodPrd>"
                    Else
                        sXMLResult = sXMLResult & "<txtCodPrd>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "Codigo", "")) & "</txtCodPrd>"
                    End If
                    sXMLResult = sXMLResult & "<txtColDesc>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mdbResult, "DESCRICAO", ""))) & "</txtColDesc>"
                    sXMLResult = sXMLResult & "<txtColVlrUnitario>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_IT", 0), "0.00")) & "</txtColVlrUnitario>"
                    ' Str is used here instead of Format, so the value has a leading space when
                    ' non-negative, always uses a period and has no fixed decimals, e.g. 12.5 is
                    ' sent as " 12.5".
                    sXMLResult = sXMLResult & "<txtColVlrSemDesc>" & HttpUtility.HtmlEncode(Str(gFunMostra(mdbResult, "VlrSemDesc", 0))) & "</txtColVlrSemDesc>"
                    ' The "0" format rounds the quantity to a whole number, so 2.6 is shown as 3.
                    sXMLResult = sXMLResult & "<txtColQtd>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "QTDE", 0), "0")) & "</txtColQtd>"
                    sXMLResult = sXMLResult & "<txtColPerDesc>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "PerDesc", 0), "0.00")) & "</txtColPerDesc>"
                    sXMLResult = sXMLResult & "<txtColVlrTot>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_TOT", 0), "0.00")) & "</txtColVlrTot>"

                    sXMLResult = sXMLResult & "</item_prod>"

                Loop

                mdbResult.Close()
            End If

            sXMLResult = sXMLResult & "</Produtos>"
          Finally
            DB.Close()
          End Try
        End If

        Return sXMLResult

    End Function

    ''' <summary>
    ''' Builds the &lt;Sumario&gt; XML for the ticket in CodElradex plus the tickets checked on the
    ''' page. The result is written out with POST_XML, not returned. If the database cannot be
    ''' opened, the error page is shown instead.
    ''' </summary>
    Public Function DPI_MostraTelaElradex_sumario()
        Dim DB As New SqlClient.SqlConnection
        Dim sXMLResult As String
        Dim mdbResult As SqlClient.SqlDataReader
        Dim sSQL As String
        Dim vCodElradex As String
        Dim vCodCorp As String
        Dim vCodCliCta As String
        ' sWHEREdmp holds the OR-joined codes for the service and product branches; sWHEREcta
        ' holds only the checked ChkCtaCli_ codes for the payment branch.
        Dim sWHEREdmp As String
        Dim sWHEREcta As String

        sXMLResult = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), DB) Then
          Try

            mdbResult = Nothing

            sWHEREdmp = ""

            vCodElradex = Request.QueryString("CodElradex")

            sWHEREcta = ""
            ' The list starts with the CodElradex code, so each code added later can begin with
            ' OR, e.g. "HIMVCORP.CODIGO = '10' OR HIMVCORP.CODIGO = '12' ".
            sWHEREdmp = sWHEREdmp & "HIMVCORP.CODIGO = '" & Replace(vCodElradex, "'", "''") & "' "

            For nControl As Integer = 0 To Request.QueryString.Count - 1
                ' AndAlso binds tighter than Or, so the value = 1 test applies only to ChkCtaCli_
                ' keys, and any ChkDemAdi_ key is added whatever its value. In both cases the code
                ' is the part of the key after its 10-character prefix.
                If Mid(Request.QueryString.Keys(nControl), 1, 10) = "ChkDemAdi_" Or
                   Mid(Request.QueryString.Keys(nControl), 1, 10) = "ChkCtaCli_" AndAlso Request.QueryString(Request.QueryString.Keys(nControl)) = 1 Then
                    vCodCorp = Mid(Request.QueryString.Keys(nControl), 11)
                    sWHEREdmp = sWHEREdmp & "OR HIMVCORP.CODIGO = '" & Replace(vCodCorp, "'", "''") & "' "
                End If
            Next

            ' This second pass keeps only ChkCtaCli_ keys whose value is 1, so the CodElradex code
            ' joins the payment list only if it was also checked this way.
            For nControl As Integer = 0 To Request.QueryString.Count - 1
                If Mid(Request.QueryString.Keys(nControl), 1, 10) = "ChkCtaCli_" Then
                    If Request.QueryString(Request.QueryString.Keys(nControl)) = 1 Then
                        vCodCliCta = Mid(Request.QueryString.Keys(nControl), 11)
                        sWHEREcta = sWHEREcta & "OR HIMVCORP.CODIGO = '" & Replace(vCodCliCta, "'", "''") & "' "
                    End If
                End If
            Next

            If sWHEREcta <> "" Then
                ' Dropping the first three characters removes the leading "OR ", so "OR A OR B"
                ' becomes "A OR B", ready to be placed in parentheses.
                sWHEREcta = Mid(sWHEREcta, 4)
            End If

            sSQL = ""

            ' TIPO 1 rows are services. The description joins the service name, "[PAC]" when a
            ' HIMVITEMPRE row matched, and the professional's ABREV in brackets, or SALAO when
            ' there is none.
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   HIMVCORP.DATA, "
            sSQL = sSQL & "   HIMVCORP.CODIGO AS CODIGODEMPIO, "
            sSQL = sSQL & "   HIMVCORP.NOME_CLIEN, "
            sSQL = sSQL & "   1 AS TIPO,    "
            sSQL = sSQL & "   HIMVITEM.SERV AS CODIGO, "
            sSQL = sSQL & "   1 AS QTDE, "
            sSQL = sSQL & "   RTRIM(HICADSRV.ESPECIFICA) + CASE WHEN HIMVITEMPRE.SERV IS NOT NULL THEN '[PAC]' ELSE '' END + ' [' + RTRIM(COALESCE(HICDFUNC.ABREV, 'SALAO')) + ']' AS DESCRICAO, "
            sSQL = sSQL & "   HIMVITEM.VALOR AS VALOR_IT, "
            sSQL = sSQL & "   HIMVITEM.[DESC] AS PerDesc, "
            sSQL = sSQL & "   HIMVITEM.VALOR_TOT "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "   LEFT JOIN HIMVITEM "
            sSQL = sSQL & "     ON HIMVITEM.SALAO = HIMVCORP.SALAO AND "
            sSQL = sSQL & "        HIMVITEM.CODIGO = HIMVCORP.CODIGO "
            sSQL = sSQL & "   LEFT JOIN HICADSRV "
            sSQL = sSQL & "     ON HICADSRV.CODIGO = HIMVITEM.SERV "
            sSQL = sSQL & "   LEFT JOIN HICDFUNC "
            sSQL = sSQL & "     ON HICDFUNC.SALAO  = HIMVITEM.SALAO AND "
            sSQL = sSQL & "        HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            sSQL = sSQL & "   LEFT JOIN HIMVITEMPRE "
            sSQL = sSQL & "     ON HIMVITEMPRE.SALAO  = HIMVITEM.SALAO AND "
            sSQL = sSQL & "        HIMVITEMPRE.CODBAI = HIMVITEM.CODIGO AND "
            sSQL = sSQL & "        HIMVITEMPRE.SERV   = HIMVITEM.SERV "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   HIMVCORP.SALAO    = '" & gSalaoCorr & "'  AND "
            ' Removes headers with no items, which the left join would otherwise return with null
            ' item columns.
            sSQL = sSQL & "   HIMVITEM.CODIGO IS NOT NULL  AND "
            sSQL = sSQL & "   (" & sWHEREdmp & ") "
            sSQL = sSQL & "   "
            ' UNION, not UNION ALL, so two rows identical in every column, such as two equal
            ' service lines on one header, appear only once.
            sSQL = sSQL & "UNION "
            sSQL = sSQL & ""
            ' TIPO 2 rows are product sales, matched on the header code converted to INT, so this
            ' branch needs each selected HIMVCORP code to convert to an integer.
            sSQL = sSQL & "SELECT "
            sSQL = sSQL & "   HIMVCORP.DATA, "
            sSQL = sSQL & "   HIMVCORP.CODIGO AS CODIGODEMPIO, "
            sSQL = sSQL & "   HIMVCORP.NOME_CLIEN, "
            sSQL = sSQL & "   2 AS TIPO, "
            If gParCodMatInt <> 0 Then
                sSQL = sSQL & "   StCadPro.CodInt AS CODIGO, "
            Else
                sSQL = sSQL & "   StMovItemDpi.CODMAT AS CODIGO , "
            End If
            sSQL = sSQL & "   StMovItemDpi.QTDE, "
            sSQL = sSQL & "   StCadPro.DESCRICAO, "
            sSQL = sSQL & "   StMovItemDpi.VlrUnit  AS VALOR_IT, "
            sSQL = sSQL & "   StMovItemDpi.PerDesc, "
            sSQL = sSQL & "   StMovItemDpi.VlrTotal AS VALOR_TOT "
            sSQL = sSQL & "FROM "
            sSQL = sSQL & "   HIMVCORP "
            sSQL = sSQL & "   LEFT JOIN StMovItemDpi "
            sSQL = sSQL & "     ON StMovItemDpi.TipMov  = 'VEND'  AND "
            sSQL = sSQL & "        StMovItemDpi.SeqEmp  = 1  AND "
            sSQL = sSQL & "        StMovItemDpi.CodLoj  = " & Trim(gCtaCtbEstoque) & " AND "
            sSQL = sSQL & "        StMovItemDpi.CodMov  =  CONVERT(INT, HIMVCORP.CODIGO) "
            sSQL = sSQL & "   LEFT JOIN StCadPro "
            sSQL = sSQL & "     ON StCadPro.CODPRD = StMovItemDpi.CODMAT "
            sSQL = sSQL & "WHERE "
            sSQL = sSQL & "   HIMVCORP.SALAO    = '" & gSalaoCorr & "'  AND "
            ' Removes headers with no matching sales line, which the left join would otherwise
            ' keep with null product columns.
            sSQL = sSQL & "   StMovItemDpi.TipMov IS NOT NULL  AND "
            sSQL = sSQL & "   (" & sWHEREdmp & ")"

            ' TIPO 3 payment rows are added only when a ChkCtaCli_ box was checked. There is one
            ' row per such header whose VlrPagPend and VLPAGO differ (nulls counted as 0); for
            ' example, 100 pending and 30 paid gives 70.
            If sWHEREcta <> "" Then
                sSQL = sSQL & "   "
                sSQL = sSQL & "UNION "
                sSQL = sSQL & ""
                sSQL = sSQL & "SELECT "
                sSQL = sSQL & "   HIMVCORP.DATA, "
                sSQL = sSQL & "   HIMVCORP.CODIGO AS CODIGODEMPIO, "
                sSQL = sSQL & "   HIMVCORP.NOME_CLIEN, "
                sSQL = sSQL & "   3 AS TIPO, "
                sSQL = sSQL & "   '999999' AS CODIGO , "
                sSQL = sSQL & "   1 AS QTDE, "
                sSQL = sSQL & "   'PAGAMENTO' AS DESCRICAO, "
                sSQL = sSQL & "   COALESCE(HIMVCORP.VlrPagPend,0) - COALESCE(HIMVCORP.VLPAGO,0) AS VALOR_IT, "
                sSQL = sSQL & "   0 AS PerDesc, "
                sSQL = sSQL & "   COALESCE(HIMVCORP.VlrPagPend,0) - COALESCE(HIMVCORP.VLPAGO,0) AS VALOR_TOT "
                sSQL = sSQL & "FROM "
                sSQL = sSQL & "   HIMVCORP "
                sSQL = sSQL & "WHERE "
                sSQL = sSQL & "   HIMVCORP.SALAO    = '" & gSalaoCorr & "'  AND "
                sSQL = sSQL & "   COALESCE(HIMVCORP.VLPAGO,0) - COALESCE(HIMVCORP.VlrPagPend,0) <> 0 AND "
                sSQL = sSQL & "   (" & sWHEREcta & ")"
            End If

            ' This ordering applies to the whole union, so each header lists its services, then
            ' its products, then its payment, each group sorted by CODIGO.
            sSQL = sSQL & "ORDER BY "
            sSQL = sSQL & "   HIMVCORP.DATA, "
            sSQL = sSQL & "   CODIGODEMPIO, "
            sSQL = sSQL & "   TIPO, "
            sSQL = sSQL & "   CODIGO "

            sXMLResult = sXMLResult & "<Sumario>"

            If gSubOpenDynaset(DB, sSQL, mdbResult) Then
                Do While mdbResult.Read()

                    Dim sCodSrv As String
                    sCodSrv = gFunMostra(mdbResult, "CODIGO", "")

                    sXMLResult = sXMLResult & "<item_sumario>"
                    ' The date is sent as a two-digit day, a two-digit month and a four-digit
                    ' year, separated by slashes.
                    sXMLResult = sXMLResult & "<DATA>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "DATA", ""), "dd/MM/yyyy")) & "</DATA>"
                    sXMLResult = sXMLResult & "<CODIGODEMPIO>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "CODIGODEMPIO", "")) & "</CODIGODEMPIO>"
                    sXMLResult = sXMLResult & "<NOME_CLIEN>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "NOME_CLIEN", "")) & "</NOME_CLIEN>"
                    sXMLResult = sXMLResult & "<TIPO>" & Trim(gFunMostra(mdbResult, "TIPO", 0)) & "</TIPO>"
                    sXMLResult = sXMLResult & "<txtCodPrd>" & HttpUtility.HtmlEncode(gFunMostra(mdbResult, "Codigo", "")) & "</txtCodPrd>"
                    sXMLResult = sXMLResult & "<txtColDesc>" & HttpUtility.HtmlEncode(Trim(gFunMostra(mdbResult, "DESCRICAO", ""))) & "</txtColDesc>"
                    sXMLResult = sXMLResult & "<txtColVlrUnitario>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_IT", 0), "0.00")) & "</txtColVlrUnitario>"
                    sXMLResult = sXMLResult & "<txtColQtd>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "QTDE", 0), "0")) & "</txtColQtd>"
                    sXMLResult = sXMLResult & "<txtColPerDesc>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "PerDesc", 0), "0.00")) & "</txtColPerDesc>"
                    sXMLResult = sXMLResult & "<txtColVlrTot>" & HttpUtility.HtmlEncode(Format(gFunMostra(mdbResult, "VALOR_TOT", 0), "0.00")) & "</txtColVlrTot>"
                    sXMLResult = sXMLResult & "</item_sumario>"

                Loop

                mdbResult.Close()
            End If

            sXMLResult = sXMLResult & "</Sumario>"

            ' Called inside Try, so the connection is closed only after the XML has been posted.
            POST_XML(sXMLResult)

          Finally
            DB.Close()
          End Try
        Else
            ' Only this function handles a failed connection; it puts the message, with gsErro,
            ' and a return URL into Session before calling POST_SubMostraErro.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()
        End If


    End Function

End Class
