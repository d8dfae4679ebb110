' Builds the detailed ("Analítico") report of sales for one period as an HTML table, reading each
' sale, its service and product lines and its payments in a single UNION query. Page_Load first
' checks the session and sends the parent frame to the error page when no user is set. On the
' first request it only enables Timer1; the data is loaded on the postback that follows, through
' mSubCarregaTela. mSubCarregaTela takes the period from the DataDe and DataAte query-string
' values and the salon from gSalaoCorr. It writes one header row per sale, followed by its detail
' lines and its payment lines.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Public Class frmFechaDetalhe_content
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, and the order of its checks matters: the session test ends the
    ''' request before any data access, and only postbacks reach mSubCarregaTela.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '  Aqui verifica se usuario tem direito de acesso  ' 
        If Session("gsUserID") = "" Then
            ' A missing session entry also passes this test, because VB treats Nothing as equal to
            ' "" in a string comparison. The message and the alternative URL are left in the
            ' session for the error page to use.
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' The redirect is done in the browser, on the body's onload, and it targets the parent
            ' document, so the whole frameset is replaced and not only this content frame.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If
        ' Carrega a tela no postback disparado pelo timer
        If IsPostBack = True Then
            ' The first request renders without data, so the report is filled only on a later
            ' postback, which in this page's flow is the one Timer1 raises.
            mSubCarregaTela()
        End If
        ' The timer is on only for the first request. Once the postback has loaded the report it
        ' is switched off, so the query runs once and does not repeat on every tick.
        Timer1.Enabled = Not IsPostBack

    End Sub

    ''' <summary>
    ''' Função que abre o banco de dados e carrega a tela com os dados
    ''' do Produto 
    ''' </summary>
    Private Sub mSubCarregaTela()
        ' The connection is created outside the Try so that the Finally block can always dispose
        ' it, whether the database opened or not and whether or not an exception escapes.
        Dim db1 As New SqlConnection
        Try
        '
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), db1) = True Then

            ' Database access happens only when gSubAbreDatabase returns True for the session's
            ' credentials. Otherwise the Else branch shows the error panel.
            Dim sSql As String = ""
            Dim rs1 As SqlDataReader = Nothing
            Dim sDatade As String
            Dim sDataate As String
            Dim sCodSalao As String
            Dim sTitPeriodo As String
            Dim CellAux As System.Web.UI.WebControls.TableCell
            Dim RowAux As System.Web.UI.WebControls.TableRow


            ' The dates are expected as dd/mm/yyyy text: the Mid calls below read the year at
            ' position 7, the month at 4 and the day at 1.
            sDatade = Request.QueryString("DataDe")
            sDataate = Request.QueryString("DataAte")
            sCodSalao = Request.QueryString("CodSalao")
            sTitPeriodo = ""

            ' The salon name is not added to the title. Only the period, in the form the user sent
            ' it, is shown.
            sTitPeriodo = "Analítico - Salão: " & "Período de " & sDatade & " até " & sDataate

            ' The title is set before the dates are rewritten, so it keeps the dd/mm/yyyy form.
            ' InnerText encodes the text, so query-string content is not rendered as markup.
            Me.header_print.InnerText = sTitPeriodo

            '
            'pega datas passadas 
            '
            sDatade = Mid(sDatade, 7, 4) & Mid(sDatade, 4, 2) & Mid(sDatade, 1, 2)
            ' Like the line above, this reorders dd/mm/yyyy into yyyymmdd, a form SQL Server reads
            ' without depending on its language settings. A value shorter than 10 characters
            ' produces a shortened, wrong string.
            sDataate = Mid(sDataate, 7, 4) & Mid(sDataate, 4, 2) & Mid(sDataate, 1, 2)
            ' Doubling any single quote keeps the value inside the quoted SQL literal it is placed
            ' in below.
            sDatade = Replace(sDatade, "'", "''")
            sDataate = Replace(sDataate, "'", "''")

            ' Removes any rows already in the table, so it holds only the header and data built on
            ' this call.
            Me.sprDetalhe.Rows.Clear()

            RowAux = New System.Web.UI.WebControls.TableRow
            ' Marking the row as TableHeader makes it render inside a thead section, apart from
            ' the data rows, which go to the body.
            RowAux.TableSection = TableRowSection.TableHeader


            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            ' Trim(CStr(96)) & "px" gives "96px". The eight columns add up to
            ' 96+120+360+96+72+96+96+96 = 1032 pixels, and every data row below must add exactly
            ' eight cells to stay aligned with them.
            CellAux.Style.Add("width", Trim(CStr(96)) & "px")
            CellAux.Text = "Data"
            RowAux.Cells.Add(CellAux)

            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(120)) & "px")
            CellAux.Text = "Codigo"
            RowAux.Cells.Add(CellAux)

            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(360)) & "px")
            CellAux.Text = "Decricao"
            RowAux.Cells.Add(CellAux)

            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(96)) & "px")
            CellAux.Text = "Prof"
            RowAux.Cells.Add(CellAux)

            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(72)) & "px")
            CellAux.Text = "% Comiss"
            RowAux.Cells.Add(CellAux)


            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(96)) & "px")
            CellAux.Text = "Valor"
            RowAux.Cells.Add(CellAux)

            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(96)) & "px")
            CellAux.Text = "Desconto"
            RowAux.Cells.Add(CellAux)

            CellAux = New System.Web.UI.WebControls.TableCell
            CellAux.Attributes.Add("class", "tblDetCab tbCenter")
            CellAux.Style.Add("width", Trim(CStr(96)) & "px")
            CellAux.Text = "Total"
            RowAux.Cells.Add(CellAux)

            ' The column order Data, Codigo, Decricao, Prof, % Comiss, Valor, Desconto, Total is
            ' the order in which every branch of the read loop fills its cells.
            Me.sprDetalhe.Rows.Add(RowAux)

            '
            'Lê os movimentos
            sSql = ""
            ' 
            sSql = sSql & "SELECT  "
            ' All four SELECTs return the same fourteen columns in the same order, as UNION ALL
            ' requires. Each fills with NULL the columns that do not apply to its kind of row.
            sSql = sSql & "   HIMVCORP.SALAO, "
            sSql = sSql & "   HIMVCORP.CODIGO, "
            ' FlaTipo tells the kind of row: 0 is the sale itself, 1 a service, 2 a product, 99 a
            ' payment. The read loop branches on it and the final ORDER BY sorts by it.
            sSql = sSql & "   0 AS FlaTipo,  "
            sSql = sSql & "   HIMVCORP.DATA, "
            sSql = sSql & "   NULL AS CODSRV,"
            sSql = sSql & "   HIMVCORP.NOME_CLIEN AS DESCRICAO, "
            sSql = sSql & "   NULL AS NomeFunc,"
            sSql = sSql & "   HIMVCORP.VlrPendente, "
            sSql = sSql & "   HIMVCORP.VlEstac, "
            sSql = sSql & "   HIMVCORP.VLTOTAL,"
            sSql = sSql & "   NULL AS Comissao,"
            sSql = sSql & "   NULL AS VALORSERV,"
            sSql = sSql & "   NULL AS VALORTOTSERV,"
            sSql = sSql & "   NULL AS VALORPAGO "
            sSql = sSql & "FROM  "
            sSql = sSql & "   HIMVCORP "
            sSql = sSql & "WHERE  "
            sSql = sSql & "   HIMVCORP.SALAO = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   HIMVCORP.DATA >= '" & sDatade & "' AND  "
            ' This equals DATA < end date + 1 day, so the whole final day is included. For an end
            ' date of yyyymmdd, a sale at 18:00 that day, minus one day, still falls before that
            ' day's midnight.
            sSql = sSql & "   dateadd(d, -1, HIMVCORP.DATA) <  '" & sDataate & "' "
            sSql = sSql & ""
            ' UNION ALL keeps rows that match in every column, so two identical service or product
            ' lines of the same sale both show.
            sSql = sSql & "UNION ALL "

            '' Serv Prestado
            sSql = sSql & "SELECT  "
            sSql = sSql & "   HIMVCORP.SALAO, "
            sSql = sSql & "   HIMVCORP.CODIGO, "
            ' Service lines are joined to the sale through SALAO and CODIGO. Their price columns
            ' are VALORSERV and VALORTOTSERV, while the sale-level columns stay NULL.
            sSql = sSql & "   1 AS FlaTipo,"
            sSql = sSql & "   HIMVCORP.DATA,"
            sSql = sSql & "   HIMVITEM.SERV AS CODSRV, "
            sSql = sSql & "   HICADSRV.ESPECIFICA AS DESCRICAO, "
            sSql = sSql & "   HICDFUNC.Abrev AS NomeFunc, "
            sSql = sSql & "   NULL AS VlrPendente, "
            sSql = sSql & "   NULL AS VlEstac, "
            sSql = sSql & "   NULL AS VLTOTAL,"
            ' The commission is taken from the first source that has one: the per-sale entry in
            ' HIMVCOMISS, then the employee's rate for the service group in HIFUNSER, then the
            ' employee's default in HICDFUNC, and finally 0.
            sSql = sSql & "   COALESCE(HIMVCOMISS.COMISSAO , HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) AS Comissao, "
            sSql = sSql & "   HIMVITEM.VALOR AS VALORSERV, "
            ' The net total is VALOR_TOT minus a parking deduction. VlrDesEstac is used when
            ' present; otherwise nothing is deducted if the total is 0, or the service's VlrEstac
            ' is deducted. Example: VALOR_TOT 100, VlrDesEstac NULL and VlrEstac 5 give 95.
            sSql = sSql & "   (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) AS VALORTOTSERV,"
            sSql = sSql & "   NULL AS VALORPAGO "
            sSql = sSql & "FROM  "
            sSql = sSql & "   HIMVCORP "
            ' LEFT JOINs keep a service line even when its catalogue, commission or employee
            ' record is missing. The lookup fields then come back NULL and the COALESCEs fall
            ' through.
            sSql = sSql & "   LEFT JOIN HIMVITEM "
            sSql = sSql & "     ON HIMVITEM.SALAO = HIMVCORP.SALAO AND "
            sSql = sSql & "        HIMVITEM.CODIGO = HIMVCORP.CODIGO "
            sSql = sSql & "   LEFT JOIN HICADSRV "
            sSql = sSql & "     ON HICADSRV.CODIGO = HIMVITEM.SERV "
            sSql = sSql & "   LEFT JOIN HIMVCOMISS   "
            sSql = sSql & "      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO  AND   "
            sSql = sSql & "         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND  "
            sSql = sSql & "         HIMVCOMISS.SERV   = HIMVITEM.SERV   "
            sSql = sSql & "   LEFT JOIN HICDFUNC "
            ' An employee recorded in HIMVCOMISS for that service replaces the one on the item
            ' line. The match is also by salon, because employee codes are looked up per salon.
            sSql = sSql & "     ON HICDFUNC.Codigo = COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AND "
            sSql = sSql & "        HICDFUNC.Salao  = HIMVITEM.Salao "
            sSql = sSql & "   LEFT JOIN HIFUNSER "
            sSql = sSql & "      ON HIFUNSER.SALAO = HIMVITEM.SALAO AND  "
            sSql = sSql & "         HIFUNSER.CODIGO = HICDFUNC.Codigo AND  "
            ' HIFUNSER is keyed by the first two characters of the service code, so one employee
            ' rate covers every service sharing that prefix.
            sSql = sSql & "         HIFUNSER.CodPrd = substring(HIMVITEM.SERV,1,2)  "
            sSql = sSql & "WHERE  "
            sSql = sSql & "   HIMVCORP.SALAO = '" & gSalaoCorr & "' AND"
            sSql = sSql & "   HIMVCORP.DATA >= '" & sDatade & "' AND  "
            sSql = sSql & "   dateadd(d, -1, HIMVCORP.DATA) <  '" & sDataate & "' AND "
            ' Without this filter the LEFT JOIN would emit, for a sale with no items, one row
            ' whose service columns are all NULL.
            sSql = sSql & "   HIMVITEM.SERV IS NOT NULL "
            sSql = sSql & ""
            sSql = sSql & "UNION ALL "
            sSql = sSql & ""
            '' produto 
            sSql = sSql & "SELECT  "
            sSql = sSql & "   HIMVCORP.SALAO, "
            sSql = sSql & "   HIMVCORP.CODIGO, "
            sSql = sSql & "   2 AS FlaTipo,"
            sSql = sSql & "   HIMVCORP.DATA,"
            sSql = sSql & "   StMovItemDpi.CODMAT AS CODSRV, "
            sSql = sSql & "   StCadPro.DESCRICAO AS DESCRICAO, "
            sSql = sSql & "   '' AS NomeFunc, "
            sSql = sSql & "   NULL AS VlrPendente, "
            sSql = sSql & "   NULL AS VlEstac, "
            sSql = sSql & "   NULL AS VLTOTAL,   "
            sSql = sSql & "   0 AS Comissao, "
            ' The gross value is unit price times quantity, with missing parts counted as 0.
            ' Example: 10 × 3 = 30. When VlrTotal is 27, the Desconto column later shows -3.00.
            sSql = sSql & "   COALESCE(StMovItemDpi.VlrUnit,0) * COALESCE(StMovItemDpi.QTDE,0) AS VALORSERV, "
            sSql = sSql & "   StMovItemDpi.VlrTotal AS VALORTOTSERV,"
            sSql = sSql & "   NULL AS VALORPAGO "
            sSql = sSql & "FROM  "
            sSql = sSql & "   HIMVCORP "
            sSql = sSql & "   LEFT JOIN StMovItemDpi "
            ' Product lines are stock movements of type 'VEND' for company sequence 1 and the
            ' store code in gCtaCtbEstoque. That value is placed in the query as an unquoted
            ' number.
            sSql = sSql & "     ON StMovItemDpi.TipMov  = 'VEND'  AND "
            sSql = sSql & "        StMovItemDpi.SeqEmp  = 1  AND "
            sSql = sSql & "        StMovItemDpi.CodLoj  = " & Trim(CStr(gCtaCtbEstoque)) & " AND "
            ' The stock movement number is an integer, so the sale code is converted before
            ' comparing. This requires CODIGO to hold digits only.
            sSql = sSql & "        StMovItemDpi.CodMov  = CONVERT(int, HIMVCORP.CODIGO) "
            sSql = sSql & "   LEFT JOIN StCadPro "
            sSql = sSql & "     ON StCadPro.CODPRD = StMovItemDpi.CODMAT "
            sSql = sSql & "WHERE  "
            sSql = sSql & "   HIMVCORP.SALAO = '" & gSalaoCorr & "' AND"
            sSql = sSql & "   HIMVCORP.DATA >= '" & sDatade & "' AND  "
            sSql = sSql & "   dateadd(d, -1, HIMVCORP.DATA) <  '" & sDataate & "' AND "
            ' As with services, this drops the all-NULL row that the LEFT JOIN gives for sales
            ' with no product lines.
            sSql = sSql & "   StMovItemDpi.CODMAT IS NOT NULL "
            sSql = sSql & ""
            sSql = sSql & "UNION ALL "
            sSql = sSql & ""
            'pagamento 
            sSql = sSql & "SELECT  "
            sSql = sSql & "   HIMVCORP.SALAO, "
            sSql = sSql & "   HIMVCORP.CODIGO, "
            sSql = sSql & "   99 AS FlaTipo,"
            sSql = sSql & "   NULL AS DATA,"
            sSql = sSql & "   NULL AS CODSRV,    "
            ' Payment types are turned into labels. Card payments add the card name, taken from
            ' TabCartao for credit and from TabCartEle for debit, both matched on the same
            ' CodCart. Any other code is shown as stored.
            sSql = sSql & "   CASE  "
            sSql = sSql & "      WHEN TIPO = 'CASH' THEN 'Dinheiro' "
            sSql = sSql & "      WHEN TIPO = 'CCRE' THEN 'Cartão Credito : ' + COALESCE(TabCartao.DesCart,'')  "
            sSql = sSql & "      WHEN TIPO = 'CDEB' THEN 'Cartão Debito  : ' + COALESCE(TabCartEle.DesCart,'')  "
            sSql = sSql & "      WHEN TIPO = 'CHEQ' THEN 'Cheque ' "
            sSql = sSql & "      WHEN TIPO = 'DEP'  THEN 'Depósito' "
            sSql = sSql & "      WHEN TIPO = 'PEND' THEN 'Pendura ' "
            sSql = sSql & "      ELSE TIPO "
            sSql = sSql & "   END AS DESCRICAO,  "
            sSql = sSql & "   NULL AS NomeFunc, "
            sSql = sSql & "   NULL AS VlrPendente, "
            sSql = sSql & "   NULL AS VlEstac, "
            sSql = sSql & "   NULL AS VLTOTAL,   "
            sSql = sSql & "   NULL AS Comissao, "
            sSql = sSql & "   NULL AS VALORSERV, "
            sSql = sSql & "   NULL AS VALORTOTSERV,"
            sSql = sSql & "   HIMVPAGT.VALOR AS VALORPAGO "
            sSql = sSql & "FROM  "
            sSql = sSql & "   HIMVCORP "
            sSql = sSql & "   LEFT JOIN HIMVPAGT "
            sSql = sSql & "      ON HIMVPAGT.SALAO  = HIMVCORP.SALAO AND "
            sSql = sSql & "         HIMVPAGT.CODIGO = HIMVCORP.CODIGO"
            ' Both card tables are joined to every payment. Only the CASE decides which name is
            ' used, so a non-card payment ignores both.
            sSql = sSql & "   LEFT JOIN TabCartao "
            sSql = sSql & "     ON TabCartao.CodCart = HIMVPAGT.CodCart "
            sSql = sSql & "   LEFT JOIN TabCartEle "
            sSql = sSql & "     ON TabCartEle.CodCart = HIMVPAGT.CodCart  "
            sSql = sSql & "WHERE  "
            sSql = sSql & "   HIMVCORP.SALAO = '" & gSalaoCorr & "' AND "
            sSql = sSql & "   HIMVCORP.DATA >= '" & sDatade & "' AND  "
            sSql = sSql & "   dateadd(d, -1, HIMVCORP.DATA) <  '" & sDataate & "' AND "
            ' Keeps only sales that have at least one payment record. Each payment record becomes
            ' one row with FlaTipo 99.
            sSql = sSql & "   HIMVPAGT.SALAO IS NOT NULL "
            sSql = sSql & ""
            sSql = sSql & ""
            ' Sorting by salon, sale code and then FlaTipo puts each sale's header first, then its
            ' services, products and payments. Rows of the same kind within a sale have no set
            ' order.
            sSql = sSql & "ORDER BY  "
            sSql = sSql & "   HIMVCORP.SALAO,  "
            sSql = sSql & "   HIMVCORP.CODIGO,"
            sSql = sSql & "   FlaTipo"


            ' gSubOpenDynaset must return True before rs1 is used. When it returns False, the loop
            ' and the Close are both skipped.
            If gSubOpenDynaset(db1, sSql, rs1) = True Then
                While rs1.Read
                    ' Each FlaTipo value selects a row layout. Rows with any other value would be
                    ' read and skipped.
                    If gFunMostra(rs1, "FlaTipo", 0) = 0 Then
                        RowAux = New System.Web.UI.WebControls.TableRow
                        RowAux.TableSection = TableRowSection.TableBody
                        RowAux.Attributes.Add("class", "tdHeadElradex")
                        CellAux = New System.Web.UI.WebControls.TableCell
                        ' Format receives the DATA value with a date pattern, so the sale's date
                        ' appears as dd/MM/yy in the first column.
                        CellAux.Text = Format(gFunMostra(rs1, "DATA", ""), "dd/MM/yy")
                        CellAux.Style.Add("text-align", "center")
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        ' TableCell.Text is rendered without encoding, so text read from the
                        ' database is HTML-encoded here. The numeric cells go through Format
                        ' instead.
                        CellAux.Text = HttpUtility.HtmlEncode(CStr(gFunMostra(rs1, "Codigo", "")))
                        CellAux.Style.Add("text-align", "center")
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = HttpUtility.HtmlEncode(CStr(gFunMostra(rs1, "DESCRICAO", "")))
                        CellAux.Style.Add("text-align", "left")
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = Format(gFunMostra(rs1, "VLTOTAL", 0), "#,##0.00")
                        CellAux.Style.Add("text-align", "right")
                        RowAux.Cells.Add(CellAux)

                        Me.sprDetalhe.Rows.Add(RowAux)
                        '
                        'Mesmo cliente
                        If gFunMostra(rs1, "VlrPendente", 0) <> 0 Then
                            ' A non-zero VlrPendente adds an extra line under the sale, labelled
                            ' "Saldo Anterior", with the amount in the Total column.
                            RowAux = New System.Web.UI.WebControls.TableRow
                            RowAux.Attributes.Add("class", "tdDetElradex")
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = "Saldo Anterior"
                            CellAux.Style.Add("text-align", "left")
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            ' This cell under Valor gets alignment but no text, so it renders
                            ' empty.
                            CellAux.Style.Add("text-align", "right")
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = Format(gFunMostra(rs1, "VlrPendente", 0), "#,##0.00")
                            CellAux.Style.Add("text-align", "right")
                            RowAux.Cells.Add(CellAux)
                            Me.sprDetalhe.Rows.Add(RowAux)
                        End If
                        '
                        'Estacionamento
                        '
                        If gFunMostra(rs1, "VLESTAC", 0) <> 0 Then
                            ' A non-zero parking amount on the sale adds an "Estacionamento" line
                            ' in the same layout, again with the amount under Total.
                            RowAux = New System.Web.UI.WebControls.TableRow
                            RowAux.Attributes.Add("class", "tdDetElradex")
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = "Estacionamento"
                            CellAux.Style.Add("text-align", "left")
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Style.Add("text-align", "right")
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = " "
                            RowAux.Cells.Add(CellAux)
                            CellAux = New System.Web.UI.WebControls.TableCell
                            CellAux.Text = Format(gFunMostra(rs1, "VLESTAC", 0), "#,##0.00")
                            CellAux.Style.Add("text-align", "right")
                            RowAux.Cells.Add(CellAux)
                            Me.sprDetalhe.Rows.Add(RowAux)
                        End If
                    ElseIf gFunMostra(rs1, "FlaTipo", 0) = 1 Or gFunMostra(rs1, "FlaTipo", 0) = 2 Then
                        ' Services and products share one layout. For products, the employee cell
                        ' shows the empty string from the query and the commission shows 0.00.
                        RowAux = New System.Web.UI.WebControls.TableRow
                        RowAux.Attributes.Add("class", "tdDetElradex")
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = HttpUtility.HtmlEncode(CStr(gFunMostra(rs1, "DESCRICAO", "")))
                        CellAux.Style.Add("text-align", "left")
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = HttpUtility.HtmlEncode(CStr(gFunMostra(rs1, "NomeFunc", "")))
                        CellAux.Style.Add("text-align", "left")
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        ' This is the commission rate from the COALESCE chain, formatted as a
                        ' number without a percent sign.
                        CellAux.Text = Format(gFunMostra(rs1, "Comissao", 0), "#,##0.00")
                        CellAux.Style.Add("text-align", "right")
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = Format(gFunMostra(rs1, "VALORSERV", 0), "#,##0.00")
                        CellAux.Style.Add("text-align", "right")
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        ' Desconto is derived as net minus gross, so it is negative when the net
                        ' is lower. Example: VALORSERV 100 and VALORTOTSERV 95 give -5.00.
                        CellAux.Text = Format(gFunMostra(rs1, "VALORTOTSERV", 0) - gFunMostra(rs1, "VALORSERV", 0), "#,##0.00")
                        CellAux.Style.Add("text-align", "right")
                        RowAux.Cells.Add(CellAux)

                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = Format(gFunMostra(rs1, "VALORTOTSERV", 0), "#,##0.00")
                        CellAux.Style.Add("text-align", "right")
                        RowAux.Cells.Add(CellAux)

                        Me.sprDetalhe.Rows.Add(RowAux)
                    ElseIf gFunMostra(rs1, "FlaTipo", 0) = 99 Then     ''Pagamentos
                        ' Payment lines use their own row class and show only the label and the
                        ' amount paid.
                        RowAux = New System.Web.UI.WebControls.TableRow
                        RowAux.Attributes.Add("class", "tdTotElradex")
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = " "
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        CellAux.Text = HttpUtility.HtmlEncode(CStr(gFunMostra(rs1, "DESCRICAO", "")))
                        CellAux.Style.Add("text-align", "left")
                        RowAux.Cells.Add(CellAux)
                        ' These four cells have no text, so the Prof, % Comiss, Valor and Desconto
                        ' columns stay empty on payment lines.
                        CellAux = New System.Web.UI.WebControls.TableCell
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        RowAux.Cells.Add(CellAux)
                        CellAux = New System.Web.UI.WebControls.TableCell
                        ' The amount paid goes under Total, so each payment lines up with the sale
                        ' total shown on the sale's header row.
                        CellAux.Text = Format(gFunMostra(rs1, "VALORPAGO", 0), "#,##0.00")
                        CellAux.Style.Add("text-align", "right")
                        RowAux.Cells.Add(CellAux)

                        Me.sprDetalhe.Rows.Add(RowAux)
                    End If
                End While
                ' The reader is closed only when it was opened. The connection itself is released
                ' in the Finally block.
                rs1.Close()
            End If

            ' The content panel is shown whenever the database opened, even when the query
            ' returned no rows. In that case only the header row appears.
            Me.PnlContent2.Visible = True
        Else
            '
            ' Se não abriu banco de dados 
            '
            pnlErro.Visible = True
            ' gsErro holds the error text, shown in the error panel when the database did not
            ' open.
            lblErro.Text = gsErro
        End If
        Finally
            ' Runs on both paths and after any exception, so the connection created at the top is
            ' always released.
            db1.Dispose()
        End Try

    End Sub

End Class
