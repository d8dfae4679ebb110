' Serves lookup data from the user's database as XML fragments handed to POST_XML. Each public
' method opens a connection with the session's UserDB and Password through gSubAbreDatabase,
' checks a permission code for the session's gsUserID with SEG_PegaHabSalao, runs queries through
' gSubOpenDynaset and appends one element per row to a string. TAB_MostraTela emits a section per
' permitted lookup table, optionally narrowed by the Tabela query parameter. SER_Lista and
' PRO_Lista return services and products in pages of 100, ending with an ult_item element that
' holds a script call for the next page. If the connection cannot be opened, the gsErro text and a
' return URL go into session and POST_SubMostraErro runs instead.
Imports System.Data.SqlClient
Imports System.Web
Partial Public Class servtabela
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sections are produced in a fixed order; a section is skipped entirely when its permission
    ''' code is not granted or Tabela names another table. The sections are concatenated side by
    ''' side with no common enclosing element.
    ''' </summary>
    Public Sub TAB_MostraTela()

        ' Opened by gSubAbreDatabase and closed only in the success branch, after the XML has been
        ' posted.
        Dim db As New SqlConnection
        Dim xRetorno As String = ""
        ' A missing parameter gives Nothing, which VB compares equal to "", so both an absent and
        ' an empty Tabela select every permitted section.
        Dim NomeTabela As String = Request.QueryString("Tabela")

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            ' One reader variable is reused by every section; each section closes it after its
            ' loop, because a SqlConnection normally allows only one open reader at a time.
            Dim rs As SqlDataReader = Nothing
            Dim vSql As String

            'Parte 1 Tabela de Cargo
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABCAR") And _
               (NomeTabela = "" Or NomeTabela = "HICDCARGO") Then

                ' The opening and closing tags are written whenever the section is permitted, so a
                ' failed query or an empty table still yields an empty <cargo></cargo> element.
                xRetorno = xRetorno & "<cargo>"

                vSql = "SELECT * FROM HICDCARGO ORDER BY CodOrd "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read
                        xRetorno = xRetorno & "<item_cargo>"

                        ' Numeric columns are only trimmed, while text columns such as NomCar go
                        ' through HtmlEncode so characters like & or < in the data cannot break
                        ' the XML.
                        xRetorno = xRetorno & "<SeqReg>" & Trim(gFunMostra(rs, "SeqReg", 0)) & "</SeqReg>"
                        xRetorno = xRetorno & "<NomCar>" & HttpUtility.HtmlEncode(gFunMostra(rs, "NomCar", "")) & "</NomCar>"
                        xRetorno = xRetorno & "<CodOrd>" & Trim(gFunMostra(rs, "CodOrd", 0)) & "</CodOrd>"


                        xRetorno = xRetorno & "</item_cargo>"
                    Loop
                    rs.Close()
                End If

                xRetorno = xRetorno & "</cargo>"
            End If

            'Parte 2 Tabela de Estacionamento
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABEST") And _
               (NomeTabela = "" Or NomeTabela = "HIESTAC") Then
                xRetorno = xRetorno & "<estac>"

                vSql = "SELECT * FROM HIESTAC ORDER BY HORA "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read
                        xRetorno = xRetorno & "<item_estac>"

                        ' SeqReg is built from characters 1-2 and 4-5 of HORA, e.g. "08:30" gives
                        ' "0830"; Mid returns "" for positions past the end, so a short or empty
                        ' HORA yields a shorter or empty key.
                        xRetorno = xRetorno & "<SeqReg>" &
                            Mid(gFunMostra(rs, "HORA", ""), 1, 2) &
                            Mid(gFunMostra(rs, "HORA", ""), 4, 2) &
                            "</SeqReg>"

                        xRetorno = xRetorno & "<HORA>" & HttpUtility.HtmlEncode(gFunMostra(rs, "HORA", "")) & "</HORA>"
                        ' Format with "0.00" gives two decimals using the current culture's
                        ' separator, e.g. 5 becomes "5.00" or "5,00".
                        xRetorno = xRetorno & "<VALOR>" & Format(gFunMostra(rs, "VALOR", 0), "0.00") & "</VALOR>"


                        xRetorno = xRetorno & "</item_estac>"
                    Loop
                    rs.Close()
                End If


                xRetorno = xRetorno & "</estac>"
            End If

            'Parte 3 Tabela de Tipo de Preço
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABPRE") And _
               (NomeTabela = "" Or NomeTabela = "StTipPreco") Then
                xRetorno = xRetorno & "<TipoCliente>"

                ' The LEFT JOIN keeps price types with no StPreco row (FatorMult is null there),
                ' and a type matched by several StPreco rows is emitted once per row with the same
                ' SeqReg.
                vSql = ""
                vSql = vSql & "select "
                vSql = vSql & "   A.SeqReg, "
                vSql = vSql & "   A.NomPre, "
                vSql = vSql & "   B.FatorMult "
                vSql = vSql & "from "
                vSql = vSql & "   StTipPreco A "
                vSql = vSql & "   LEFT JOIN StPreco B ON B.SeqPre = A.SeqReg "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read
                        xRetorno = xRetorno & "<item_tipocli>"

                        xRetorno = xRetorno & "<SeqReg>" & Trim(gFunMostra(rs, "SeqReg", 0)) & "</SeqReg>"
                        xRetorno = xRetorno & "<NomPre>" & HttpUtility.HtmlEncode(gFunMostra(rs, "NomPre", "")) & "</NomPre>"

                        ' The stored multiplier is turned into a discount percentage: FatorMult
                        ' 0.85 gives (1 - 0.85) * 100 = "15.00", 1 gives "0.00" and 1.2 gives
                        ' "-20.00".
                        xRetorno = xRetorno & "<PercDesc>" & Format((1 - gFunMostra(rs, "FatorMult", 1)) * 100, "0.00") & "</PercDesc>"

                        xRetorno = xRetorno & "</item_tipocli>"
                    Loop
                    rs.Close()
                End If


                xRetorno = xRetorno & "</TipoCliente>"
            End If

            'Parte 4 tabela de Conta Bancaria
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABCTA") And _
               (NomeTabela = "" Or NomeTabela = "FinCtaBanco") Then
                xRetorno = xRetorno & "<FinCtaBanco>"

                ' No ORDER BY, so accounts arrive in whatever order the server returns them.
                vSql = ""
                vSql = vSql & "select "
                vSql = vSql & "   * "
                vSql = vSql & "from "
                vSql = vSql & "   FinCtaBanco "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read

                        xRetorno = xRetorno & "<item_ctabanco>"

                        xRetorno = xRetorno & "<SeqReg>" & Trim(gFunMostra(rs, "SeqReg", 0)) & "</SeqReg>"
                        xRetorno = xRetorno & "<CodBanco>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CodBanco", "")) & "</CodBanco>"
                        xRetorno = xRetorno & "<CodAge>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CodAge", "")) & "</CodAge>"
                        xRetorno = xRetorno & "<CodCta>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CodCta", "")) & "</CodCta>"
                        xRetorno = xRetorno & "<DesCta>" & HttpUtility.HtmlEncode(gFunMostra(rs, "DesCta", "")) & "</DesCta>"


                        xRetorno = xRetorno & "</item_ctabanco>"
                    Loop
                    rs.Close()
                End If

                xRetorno = xRetorno & "</FinCtaBanco>"
            End If

            'Parte 5 tabela de cartão de crédito
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABCCC") And _
               (NomeTabela = "" Or NomeTabela = "TabCartao") Then
                xRetorno = xRetorno & "<CartaoCred>"

                vSql = ""
                vSql = vSql & "select "
                vSql = vSql & "   CodCart, "
                vSql = vSql & "   DesCart, "
                vSql = vSql & "   TaxaAdm, "
                ' QtdParc is the largest Qtde among TabParcela rows of type 'C' for this card, and
                ' null when the card has none.
                vSql = vSql & "   (SELECT MAX(Y.Qtde) FROM TabParcela Y WHERE Y.Tipo = 'C' and Y.CODIGO = TabCartao.CodCart) AS QtdParc "
                vSql = vSql & "from "
                vSql = vSql & "   TabCartao "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read

                        xRetorno = xRetorno & "<item_cartcred>"

                        ' For cards the SeqReg element carries CodCart, so clients keyed on SeqReg
                        ' receive the card code.
                        xRetorno = xRetorno & "<SeqReg>" & Trim(gFunMostra(rs, "CodCart", 0)) & "</SeqReg>"
                        xRetorno = xRetorno & "<DesCart>" & HttpUtility.HtmlEncode(gFunMostra(rs, "DesCart", "")) & "</DesCart>"
                        xRetorno = xRetorno & "<TaxaAdm>" & Format(gFunMostra(rs, "TaxaAdm", 0), "0.00") & "</TaxaAdm>"
                        xRetorno = xRetorno & "<QtdParc>" & Format(gFunMostra(rs, "QtdParc", 0), "0") & "</QtdParc>"

                        xRetorno = xRetorno & "</item_cartcred>"
                    Loop
                    rs.Close()
                End If

                xRetorno = xRetorno & "</CartaoCred>"
            End If


            'Parte 6 tabela de cartão Débito
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABCCD") And _
               (NomeTabela = "" Or NomeTabela = "TabCartEle") Then
                ' Same element layout as the credit card section, without the QtdParc installment
                ' column.
                xRetorno = xRetorno & "<CartaoDeb>"

                vSql = ""
                vSql = vSql & "select "
                vSql = vSql & "   CodCart, "
                vSql = vSql & "   DesCart, "
                vSql = vSql & "   TaxaAdm "
                vSql = vSql & "from "
                vSql = vSql & "   TabCartEle "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read

                        xRetorno = xRetorno & "<item_cartdeb>"

                        xRetorno = xRetorno & "<SeqReg>" & Trim(gFunMostra(rs, "CodCart", 0)) & "</SeqReg>"
                        xRetorno = xRetorno & "<DesCart>" & HttpUtility.HtmlEncode(gFunMostra(rs, "DesCart", "")) & "</DesCart>"
                        xRetorno = xRetorno & "<TaxaAdm>" & Format(gFunMostra(rs, "TaxaAdm", 0), "0.00") & "</TaxaAdm>"

                        xRetorno = xRetorno & "</item_cartdeb>"
                    Loop
                    rs.Close()
                End If

                xRetorno = xRetorno & "</CartaoDeb>"
            End If

            'Parte 7 tabela de StFamilia
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABFAM") And
               (NomeTabela = "" Or NomeTabela = "StFamilia") Then
                xRetorno = xRetorno & "<StFamilia>"

                vSql = ""
                vSql = vSql & "select "
                vSql = vSql & "   CodFam, "
                vSql = vSql & "   Descricao "
                vSql = vSql & "from "
                vSql = vSql & "   StFamilia "

                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read

                        xRetorno = xRetorno & "<item_StFamilia>"

                        ' CodFam is inserted as returned, without Trim or HtmlEncode, unlike the
                        ' Descricao text beside it.
                        xRetorno = xRetorno + "<SeqReg>" + gFunMostra(rs, "CodFam", "") + "</SeqReg>"
                        xRetorno = xRetorno & "<Descricao>" & HttpUtility.HtmlEncode(gFunMostra(rs, "Descricao", "")) & "</Descricao>"


                        xRetorno = xRetorno & "</item_StFamilia>"
                    Loop
                    rs.Close()
                End If

                xRetorno = xRetorno & "</StFamilia>"
            End If


            'Parte 8 tabela de TabGrpElradex
            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABGRP") And
               (NomeTabela = "" Or NomeTabela = "TabGrpElradex") Then
                xRetorno = xRetorno & "<TabGrpElradex>"

                vSql = ""
                vSql = vSql & "select "
                vSql = vSql & "   CodGrp, "
                vSql = vSql & "   DesGrp, "
                vSql = vSql & "   CodSeq "
                vSql = vSql & "from "
                vSql = vSql & "   TabGrpElradex "
                ' Groups are listed by CodSeq; its value is formatted with "0", so any fraction is
                ' rounded away in the output.
                vSql = vSql & "ORDER BY "
                vSql = vSql & "   CodSeq "


                If gSubOpenDynaset(db, vSql, rs) Then
                    Do While rs.Read

                        xRetorno = xRetorno & "<item_GrpElradex>"

                        xRetorno = xRetorno + "<SeqReg>" + gFunMostra(rs, "CodGrp", "") + "</SeqReg>"
                        xRetorno = xRetorno & "<DesGrp>" & HttpUtility.HtmlEncode(gFunMostra(rs, "DesGrp", "")) & "</DesGrp>"
                        xRetorno = xRetorno & "<CodSeq>" & Format(gFunMostra(rs, "CodSeq", 0), "0") & "</CodSeq>"


                        xRetorno = xRetorno & "</item_GrpElradex>"
                    Loop
                    rs.Close()
                End If

                xRetorno = xRetorno & "</TabGrpElradex>"
            End If


            ' If no section was permitted or Tabela matched none of the eight names, an empty
            ' string is posted.
            POST_XML(xRetorno)

            db.Close()

        Else
            ' No XML is posted on this path; the error text and return URL are left in session for
            ' POST_SubMostraErro.
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub

    ''' <summary>
    ''' Lists non-package services one page at a time: the query asks for one row more than
    ''' MaxItens, the first MaxItens rows become item_servico elements and the extra row only
    ''' supplies the key for the next page. View 0 sorts and starts from Codigo; any other View uses
    ''' Especifica followed by Codigo. CodGrp narrows to one group and CodPhone is the starting key.
    ''' </summary>
    Public Sub SER_Lista()

        Dim db As New SqlConnection
        Dim xRetorno As String = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim rs As SqlDataReader = Nothing
            Dim vSql As String


            ' With MaxItens 100 the query is capped at 101 rows, and the presence of row 101
            ' signals that more pages exist.
            Dim MaxItens As Integer = 100
            ' Val turns non-numeric or empty text into 0, which selects ordering by Codigo.
            Dim vFormato As Integer = Val(Request.QueryString("View"))

            Dim vCodPhone As String = Request.QueryString("CodPhone")

            Dim CodGrp As String = Request.QueryString("CodGrp")

            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABSER") Then

                xRetorno = xRetorno & "<servico>"

                vSql = ""
                ' SET ROWCOUNT limits the SELECT that follows in the same batch; Trim converts the
                ' Integer 101 to the text "101".
                vSql = "SET ROWCOUNT " & Trim(MaxItens + 1) & " "
                vSql = vSql & "SELECT "
                If vFormato = 0 Then
                    vSql = vSql & "   HICADSRV.Codigo AS INDICE, "
                Else
                    ' The key matches the ORDER BY and the >= filter below, e.g. Especifica
                    ' "Corte" and Codigo "012" give "Corte012", so the resume key lines up with
                    ' the sort order.
                    vSql = vSql & "   HICADSRV.Especifica + HICADSRV.Codigo AS INDICE, "
                End If

                vSql = vSql & "   HICADSRV.Codigo, "
                vSql = vSql & "   TabGrpElradex.DesGrp, "
                vSql = vSql & "   HICADSRV.Codigo, "
                vSql = vSql & "   HICADSRV.Especifica, "
                vSql = vSql & "   HICADSRV.Resumido, "
                vSql = vSql & "   HICADSRV.PRECO "
                vSql = vSql & "FROM "
                vSql = vSql & "   HICADSRV "
                vSql = vSql & "   LEFT JOIN TabGrpElradex "
                vSql = vSql & "      ON TabGrpElradex.CodGrp = HICADSRV.CodGrp "
                vSql = vSql & "WHERE "
                ' COALESCE makes a null FlaPacote count as 0, so only rows flagged as packages are
                ' left out.
                vSql = vSql & "   COALESCE(HICADSRV.FlaPacote,0) = 0 "
                If CodGrp <> "" Then
                    ' Because the test is on the LEFT JOINed table, services without a matching
                    ' group drop out when CodGrp is given; single quotes are doubled to stay
                    ' inside the SQL literal.
                    vSql = vSql & "   AND TabGrpElradex.CodGrp = '" & Replace(CodGrp, "'", "''") & "' "
                End If
                If vFormato = 0 Then
                    ' In view 0 a blank CodPhone means no lower bound, so the list starts at the
                    ' first code.
                    If Trim(vCodPhone) <> "" Then
                        vSql = vSql & "   AND HICADSRV.Codigo >= '" & Replace(vCodPhone, "'", "''") & "' "
                    End If
                Else
                    ' In the other views the lower bound is appended even when CodPhone is blank.
                    vSql = vSql & "   AND HICADSRV.Especifica + HICADSRV.Codigo >= '" & Replace(vCodPhone, "'", "''") & "' "
                End If
                If vFormato = 0 Then
                    vSql = vSql & "ORDER BY "
                    vSql = vSql & "   HICADSRV.Codigo "
                Else
                    vSql = vSql & "ORDER BY "
                    vSql = vSql & "   HICADSRV.Especifica + HICADSRV.Codigo "
                End If

                If gSubOpenDynaset(db, vSql, rs) Then

                    Dim vInd As Integer = 1
                    Do While rs.Read
                        ' Rows up to MaxItens become items; the next row becomes ult_item. E.g.
                        ' 101 rows give 100 items plus one ult_item, while 100 or fewer rows give
                        ' no ult_item, marking the last page.
                        If vInd <= MaxItens Then

                            xRetorno = xRetorno & "<item_servico>"

                            xRetorno = xRetorno & "<SeqReg>" & HttpUtility.HtmlEncode(gFunMostra(rs, "codigo", "")) & "</SeqReg>"
                            xRetorno = xRetorno & "<codigo>" & HttpUtility.HtmlEncode(gFunMostra(rs, "codigo", "")) & "</codigo>"
                            xRetorno = xRetorno & "<DesGrp>" & HttpUtility.HtmlEncode(gFunMostra(rs, "DesGrp", "")) & "</DesGrp>"
                            xRetorno = xRetorno & "<Especifica>" & HttpUtility.HtmlEncode(gFunMostra(rs, "Especifica", "")) & "</Especifica>"
                            xRetorno = xRetorno & "<Resumido>" & HttpUtility.HtmlEncode(gFunMostra(rs, "Resumido", "")) & "</Resumido>"
                            xRetorno = xRetorno & "<PRECO>" & Format(gFunMostra(rs, "PRECO", 0), "0.00") & "</PRECO>"


                            xRetorno = xRetorno & "</item_servico>"
                        Else
                            ' The key is JavaScript-escaped so quotes in it cannot end the string
                            ' literal, then the whole call is HTML-encoded so it stays valid
                            ' inside the XML; the client can run it to load the page starting at
                            ' that key.
                            Dim vRef As String = "MostraTela_servico('" + HttpUtility.JavaScriptStringEncode(gFunMostra(rs, "INDICE", "")) + "');"
                            xRetorno = xRetorno & "<ult_item>"
                            xRetorno = xRetorno & HttpUtility.HtmlEncode(vRef)
                            xRetorno = xRetorno & "</ult_item>"
                        End If

                        vInd += 1
                    Loop

                    rs.Close()

                End If


                xRetorno = xRetorno & "</servico>"

            End If

            POST_XML(xRetorno)

            db.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If

    End Sub
    ''' <summary>
    ''' Works like SER_Lista for products. In view 0 a nonzero gParCodMatInt makes CodInt the key
    ''' instead of CodPrd. CodFam narrows to one family, stock figures are summed from StTabQtde for
    ''' company 1, and the read loop stops right after the row past the page.
    ''' </summary>
    Public Sub PRO_Lista()
        Dim db As New SqlConnection
        Dim xRetorno As String = ""

        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db) Then

            Dim rs As SqlDataReader = Nothing
            Dim vSql As String


            Dim MaxItens As Integer = 100
            Dim vFormato As Integer = Val(Request.QueryString("View"))
            Dim vCodPhone As String = Request.QueryString("CodPhone")
            Dim vCodFam As String = Request.QueryString("CodFam")
            ' Str(1) yields " 1" with a leading space, which is harmless inside the SQL text.
            Dim gSeqEmp As Integer = 1

            If SEG_PegaHabSalao(db, Session("gsUserID"), "TABPRO") Then
                xRetorno = xRetorno & "<produtos>"
                vSql = ""
                vSql = "SET ROWCOUNT " & Trim(MaxItens + 1) & " "
                vSql = vSql & "SELECT "
                If vFormato = 0 Then
                    ' gParCodMatInt decides which code drives INDICE, the filter and the ordering,
                    ' and whether CodInt is selected; all four places must agree for paging to
                    ' work.
                    If gParCodMatInt <> 0 Then
                        vSql = vSql & "   StCadpro.CodInt AS INDICE, "
                    Else
                        vSql = vSql & "   StCadpro.CodPrd AS INDICE, "
                    End If
                Else
                    vSql = vSql & "   StCadpro.Descricao + StCadpro.CodPrd AS INDICE, "
                End If

                If gParCodMatInt <> 0 Then
                    vSql = vSql & "   StCadpro.CodPrd, "
                    vSql = vSql & "   StCadpro.CodInt, "
                Else
                    vSql = vSql & "   StCadpro.CodPrd, "
                End If

                vSql = vSql & "   StCadpro.Descricao , "
                vSql = vSql & "   stFamilia.Descricao as NomFam, "

                vSql = vSql & "   StCadpro.Preco_Comp , "
                vSql = vSql & "   stCadpro.FlaInt, "

                vSql = vSql & "   StCadPro.Preco_Vend ,"
                ' FlaIntPre is the constant 0, so every product reports 0 for it.
                vSql = vSql & "   0 FlaIntPre,"

                vSql = vSql & "   StCadpro.DT_INC , "
                ' Each subquery sums StTabQtde rows for this product and company; a product with
                ' no rows gets null.
                vSql = vSql & "   ( SELECT SUM(Y.QtdeMin) FROM StTabQtde Y WHERE Y.CodPrd = StCadpro.CodPrd AND Y.SeqEmp = " & Str(gSeqEmp) & " ) AS QtdeMin, "
                vSql = vSql & "   ( SELECT SUM(Y.QtdePedSai) FROM StTabQtde Y WHERE Y.CodPrd = StCadpro.CodPrd  AND Y.SeqEmp = " & Str(gSeqEmp) & " ) AS QtdePedSai, "
                vSql = vSql & "   ( SELECT SUM(Y.Qtde) FROM StTabQtde Y WHERE Y.CodPrd = StCadpro.CodPrd AND Y.SeqEmp = " & Str(gSeqEmp) & " ) AS Qtde "
                vSql = vSql & "FROM "
                vSql = vSql & "   StCadpro "

                vSql = vSql & "   LEFT JOIN stFamilia "
                vSql = vSql & "     ON stFamilia.CodFam = stCadpro.CodFam  "


                ' Each condition is written ending in " AND "; the outer test matches the inner
                ' ones, so at least one condition is always appended once WHERE is written.
                If Trim(vCodPhone) <> "" Or vCodFam <> "" Then
                    vSql = vSql & "WHERE "
                    If vCodFam <> "" Then
                        vSql = vSql & "   StCadpro.CodFam = '" & Replace(vCodFam, "'", "''") & "' AND "
                    End If
                    If vFormato = 0 Then
                        If Trim(vCodPhone) <> "" Then
                            If gParCodMatInt <> 0 Then
                                vSql = vSql & "   StCadpro.CodInt >= '" & Replace(vCodPhone, "'", "''") & "' AND "
                            Else
                                vSql = vSql & "   StCadpro.CodPrd >= '" & Replace(vCodPhone, "'", "''") & "' AND "
                            End If

                        End If
                    Else
                        vSql = vSql & "   StCadpro.Descricao + StCadpro.CodPrd >= '" & Replace(vCodPhone, "'", "''") & "' AND "
                    End If
                    ' Drops the trailing "AND ", e.g. "CodFam = 'A' AND " becomes "CodFam = 'A' ",
                    ' leaving a valid WHERE clause.
                    vSql = Mid(vSql, 1, Len(vSql) - 4)
                End If


                If vFormato = 0 Then
                    vSql = vSql & "ORDER BY "
                    If gParCodMatInt <> 0 Then
                        vSql = vSql & "   StCadpro.CodInt ASC "
                    Else
                        vSql = vSql & "   StCadpro.CodPrd ASC "
                    End If

                Else
                    vSql = vSql & "ORDER BY "
                    vSql = vSql & "   StCadpro.Descricao , "
                    vSql = vSql & "   StCadpro.CodPrd ASC "
                End If
                ' Resets the row cap within the same batch, so later statements on this connection
                ' are not limited to 101 rows.
                vSql = vSql & "   SET ROWCOUNT 0 "
                If gSubOpenDynaset(db, vSql, rs) Then

                    Dim vInd As Integer = 1
                    Do While rs.Read
                        If vInd <= MaxItens Then
                            xRetorno = xRetorno & "<item_produto>"
                            xRetorno = xRetorno & "<SeqReg>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CODPRD", "")) & "</SeqReg>"
                            xRetorno = xRetorno & "<CODPRD>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CODPRD", "")) & "</CODPRD>"
                            xRetorno = xRetorno & "<INDICE>" & HttpUtility.HtmlEncode(gFunMostra(rs, "INDICE", "")) & "</INDICE>"
                            If gParCodMatInt <> 0 Then
                                xRetorno = xRetorno & "<CodInt>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CodInt", "")) & "</CodInt>"
                            Else
                                xRetorno = xRetorno & "<CodInt>" & HttpUtility.HtmlEncode(gFunMostra(rs, "CODPRD", "")) & "</CodInt>"

                            End If
                            xRetorno = xRetorno & "<DESCRICAO>" & HttpUtility.HtmlEncode(gFunMostra(rs, "DESCRICAO", "")) & "</DESCRICAO>"

                            xRetorno = xRetorno & "<NomFam>" & HttpUtility.HtmlEncode(gFunMostra(rs, "NomFam", "")) & "</NomFam>"


                            ' "#,##0.00" adds group separators, e.g. 1234.5 becomes "1,234.50"
                            ' under a culture that uses commas for grouping.
                            xRetorno = xRetorno & "<Preco_Comp>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "Preco_Comp", 0), "#,##0.00")) & "</Preco_Comp>"
                            xRetorno = xRetorno & "<Preco_Vend>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "Preco_Vend", 0), "#,##0.00")) & "</Preco_Vend>"

                            xRetorno = xRetorno & "<FlaIntPre>" & Trim(gFunMostra(rs, "FlaIntPre", 0)) & "</FlaIntPre>"

                            ' Available stock is on-hand minus pending outgoing orders, e.g. Qtde
                            ' 50 and QtdePedSai 12 give "38".
                            xRetorno = xRetorno & "<Qtde>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "Qtde", 0) - gFunMostra(rs, "QtdePedSai", 0), "0")) & "</Qtde>"
                            xRetorno = xRetorno & "<QtdeMin>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "QtdeMin", 0), "0")) & "</QtdeMin>"

                            ' A null inclusion date produces an empty DT_INC element; otherwise it
                            ' is written as day/month/two-digit year.
                            If VarType(rs("DT_INC")) = vbNull Then
                                xRetorno = xRetorno & "<DT_INC></DT_INC>"
                            Else
                                xRetorno = xRetorno & "<DT_INC>" & HttpUtility.HtmlEncode(Format(gFunMostra(rs, "DT_INC", ""), "dd/MM/yy")) & "</DT_INC>"
                            End If
                            xRetorno = xRetorno & "</item_produto>"
                        Else
                            Dim vRef As String = "MostraTela_produto('" + HttpUtility.JavaScriptStringEncode(gFunMostra(rs, "INDICE", "")) + "');"
                            xRetorno = xRetorno & "<ult_item>"
                            xRetorno = xRetorno & HttpUtility.HtmlEncode(vRef)
                            xRetorno = xRetorno & "</ult_item>"
                            ' Leaves the loop right after the overflow row, so no further rows are
                            ' read.
                            Exit Do
                        End If

                        vInd += 1
                    Loop

                    rs.Close()

                End If

                xRetorno = xRetorno & "</produtos>"

            End If


            POST_XML(xRetorno)
            db.Close()

        Else
            Session("Message") = "Erro ao abrir BD: " & gsErro
            Session("MessageAltURL") = "../default.aspx"
            POST_SubMostraErro()

        End If
    End Sub

End Class
