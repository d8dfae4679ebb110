' Builds a printable report of pending ("PEND") payments not yet received, grouped by salon,
' professional and client. Page_Load checks the session and, on postback, calls mSubCarregaTela.
' That method fills a SQL Server temp table with prorated cash and commission values per service,
' then reads it back in sorted order, joined to client, employee and service names. The reader is
' walked with nested control-break loops. Each salon/professional pair gets its own DIV and table,
' each client gets a header and a total row, and each service gets a detail row.
Imports System.Data.SqlClient

''' <summary>
''' Code-behind page; all report output is added as server controls under Content_scroll, and the
''' page also drives PnlContent2, pnlErro, lblErro, Body and Timer1 from its markup.
''' </summary>
Public Class frmFechaPend_content
    Inherits System.Web.UI.Page

    'Motivo: Pendurada

    '----------------------------------------------------------
    'Carregamento da Pagina        
    '----------------------------------------------------------    
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' VB compares a missing session value as equal to "", so an absent user id and an empty
        ' one both end the request here.
        If Session("gsUserID") = "" Then
            Session("Message") = "Sessão Expirada ou Usuário não Permitido"
            Session("MessageAltURL") = "../default.aspx"
            ' The redirect runs on the client through the body's onload script and changes the
            ' parent document's location, so the whole parent page moves to the error page, not
            ' just this content page; the message and return URL are placed in Session before it.
            Body.Attributes.Add("OnLoad", "parent.document.location.href='../_erro/frmErro.aspx';")
            Exit Sub
        End If

        ' No data is read on the first request; the report is built only on a postback.
        If IsPostBack Then

            'Carrega a Tela
            mSubCarregaTela()

        End If

        'Senao Verifica se Chegou da Pagina de Consulta
        Timer1.Enabled = Not (IsPostBack)

    End Sub

    '----------------------------------------------------------
    'Carrega dados do Cliente Selecionado        
    '----------------------------------------------------------
    Private Sub mSubCarregaTela()

        Dim DsAux As SqlDataReader
        Dim cnAux As New SqlClient.SqlConnection
        Dim sSql As String
        ' ultcliente, ultprof and ultsalao hold the keys of the group being rendered; they start
        ' as Nothing, which VB compares equal to "", so the first row always opens a new group.
        Dim ultcliente As String
        Dim ultprof As String
        Dim ultsalao As String
        ' tblHeader is the current professional's table and Content_wrapper its enclosing DIV;
        ' both are replaced at every professional break, after the finished pair has been attached
        ' to Content_scroll.
        Dim tblHeader As Global.System.Web.UI.WebControls.Table
        Dim tblCel As Global.System.Web.UI.WebControls.TableCell
        Dim Linha As Global.System.Web.UI.WebControls.TableRow
        Dim Content_wrapper As Global.System.Web.UI.HtmlControls.HtmlGenericControl

        'Abre Conexao com o Banco
        If gSubAbreDatabase(Session("UserDB"), Session("Password"), cnAux) Then

            Dim contPag As Integer

            'Monta Sql
            sSql = ""
            DsAux = Nothing
            ' The prof totals feed the TOTAL PROFISSIONAL row and the cli totals feed the TOTAL
            ' CLIENTE row.
            Dim dbl_tot_tot_hc_vlr_caixa As Decimal
            Dim dbl_tot_tot_hc_com_real As Decimal
            Dim dbl_tot_tot_cli_hc_vlr_caixa As Decimal
            Dim dbl_tot_tot_cli_hc_com_real As Decimal
            Dim dbl_tot_prof_hc_vlr_caixa As Decimal
            Dim dbl_tot_prof_hc_com_real As Decimal
            Dim dbl_tot_cli_hc_vlr_caixa As Decimal
            Dim dbl_tot_cli_hc_com_real As Decimal
            ' These first objects are used when the query returns no rows: the loop never runs,
            ' and the closing block after it still adds a zero-valued TOTAL PROFISSIONAL row to
            ' this table and DIV.
            Content_wrapper = New Global.System.Web.UI.HtmlControls.HtmlGenericControl("DIV")
            tblHeader = New Global.System.Web.UI.WebControls.Table
            Linha = New Global.System.Web.UI.WebControls.TableRow()
            tblCel = New Global.System.Web.UI.WebControls.TableCell()

            sSql = ""

            ' SELECT INTO fails if the temp table already exists on this connection, so any
            ' leftover copy is dropped first; errors are ignored here because DROP raises one when
            ' the table is absent, which is the normal case.
            sSql += "DROP TABLE #ApuraTotalServ "
            sSql += "DROP TABLE #ApuraTotalPrazoServ "
            On Error Resume Next
            gSubExecutaSQL(cnAux, sSql)
            ' Error trapping is restored straight away so the main queries are not run under
            ' Resume Next.
            On Error GoTo 0

            sSql = ""
            ' The variables share the batch with the SELECT INTO; the WHERE clause treats 'XX' and
            ' 'XXX' as "any", so with these values every salon and every employee is included.
            sSql += "DECLARE  "
            sSql += "   @Salao    char(2), "
            sSql += "   @CodFunc  char(3) "
            sSql += " "
            sSql += "SELECT  "
            sSql += "   @Salao   = 'XX', "
            sSql += "   @CodFunc = 'XXX' "
            sSql += "    "
            sSql += "SELECT  "
            ' When HIMVCOMISS has a row for the service, its employee replaces the one on the
            ' item, so the service is credited to the employee named there.
            sSql += "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) AS CODFUNC, "
            sSql += "   HIMVITEM.SALAO,  "
            sSql += "   HIMVITEM.CODIGO, "
            sSql += "   HIMVITEM.SERV , "
            ' COUNT(*) counts the joined rows of each group, one per matching payment row.
            sSql += "   COUNT(*) AS Qtde,  "
            sSql += "   SUM(CASE  "
            ' CONVERT style 112 gives yyyymmdd, cut by char(6) to yyyymm. The WHERE clause
            ' requires DATAREC to be NULL, so the COALESCE yields '000000', which never equals a
            ' real month; in practice this test reduces to TIPO = 'PEND' with a positive amount,
            ' the same test the commission column uses.
            sSql += "      WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR,0) > 0 AND CONVERT(char(6), HIMVPAGT.DATA, 112) <> COALESCE(CONVERT(char(6), HIMVPAGT.DATAREC, 112),'000000') THEN  "
            sSql += "         ROUND( "
            sSql += "            CASE  "
            sSql += "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0  "
            ' The item value, minus VlrDesEstac when set, minus 0 for a zero-value item, or
            ' otherwise minus the service's VlrEstac, is prorated by this payment's share of the
            ' sale's total paid. Example: VALOR_TOT 100, VlrEstac 10, payment 30, VLPAGO 60 gives
            ' (100 - 10) * 30 / 60 = 45.00. A zero or missing VLPAGO yields 0 instead of dividing
            ' by zero.
            sSql += "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0)  "
            sSql += "            END ,2  "
            sSql += "              )  "
            sSql += "      ELSE 0 "
            sSql += "   END) AS VlrCaixa, "
            sSql += "/*   AREA DE COMISSAO */ "
            sSql += "   SUM(CASE  "
            sSql += "      WHEN HIMVPAGT.TIPO = 'PEND' AND COALESCE(HIMVPAGT.VALOR,0) > 0 THEN   "
            sSql += "         ROUND( "
            sSql += "            CASE  "
            sSql += "               WHEN COALESCE(HIMVCORP.VLPAGO,0) = 0 THEN 0  "
            sSql += "               ELSE (COALESCE(HIMVITEM.VALOR_TOT,0) - (CASE WHEN HIMVITEM.VlrDesEstac IS NOT NULL THEN HIMVITEM.VlrDesEstac  WHEN COALESCE(HIMVITEM.VALOR_TOT,0) = 0 THEN 0 ELSE COALESCE(HICADSRV.VlrEstac,0) END)) * COALESCE(HIMVPAGT.VALOR,0) / COALESCE(HIMVCORP.VLPAGO,0)  "
            ' The same prorated value is multiplied by the commission percent, taken from the
            ' first non-null of HIMVCOMISS, HIFUNSER and HICDFUNC, else 0, and rounded after
            ' multiplying; the example above at 40 percent gives 45 * 40 / 100 = 18.00.
            sSql += "            END * COALESCE(HIMVCOMISS.COMISSAO , HIFUNSER.COMISSAO , HICDFUNC.COMISSAO, 0 ) / 100 ,2  "
            sSql += "              )  "
            sSql += "      ELSE 0 "
            sSql += "   END) AS VlrCaixaCom "
            sSql += "INTO  "
            sSql += "   #ApuraTotalPrazoServ "
            sSql += "FROM  "
            sSql += "   HIMVITEM "
            sSql += "   LEFT JOIN HIMVCORP  "
            sSql += "      ON HIMVCORP.SALAO  = HIMVITEM.SALAO AND  "
            sSql += "         HIMVCORP.CODIGO = HIMVITEM.CODIGO  "
            sSql += "   LEFT JOIN HIMVPAGT "
            sSql += "      ON HIMVITEM.SALAO  = HIMVPAGT.SALAO AND  "
            sSql += "         HIMVITEM.CODIGO = HIMVPAGT.CODIGO  "
            sSql += "   LEFT JOIN HIMVCOMISS   "
            sSql += "      ON HIMVCOMISS.SALAO  = HIMVITEM.SALAO  AND   "
            sSql += "         HIMVCOMISS.CODIGO = HIMVITEM.CODIGO AND  "
            sSql += "         HIMVCOMISS.SERV   = HIMVITEM.SERV   "
            sSql += "   LEFT JOIN HICDFUNC "
            sSql += "      ON HICDFUNC.SALAO = HIMVITEM.SALAO AND  "
            sSql += "         HICDFUNC.CODIGO = HIMVITEM.CODFUNC "
            sSql += "   LEFT JOIN HIFUNSER  "
            sSql += "      ON HIFUNSER.SALAO = HIMVITEM.SALAO AND  "
            sSql += "         HIFUNSER.CODIGO = HIMVITEM.CODFUNC AND  "
            ' The employee's per-product commission is matched on the first two characters of the
            ' service code.
            sSql += "         HIFUNSER.CodPrd = substring(HIMVITEM.SERV,1,2) "
            sSql += "   LEFT JOIN HICADSRV "
            sSql += "      ON HICADSRV.CODIGO = HIMVITEM.SERV "
            sSql += "   LEFT JOIN TabCartao "
            sSql += "      ON TabCartao.CodCart = HIMVPAGT.CodCart  "
            sSql += "   LEFT JOIN TabCartEle "
            sSql += "      ON TabCartEle.CodCart = HIMVPAGT.CodCart  "
            ' The filters on HIMVPAGT columns make its LEFT JOIN act as an inner join, so only
            ' sales with an open PEND payment reach the temp table.
            sSql += "WHERE "
            sSql += "   ( "
            sSql += "      HIMVITEM.SALAO = @SALAO OR  "
            sSql += "      @SALAO = 'XX'  "
            sSql += "   ) AND  "
            sSql += "   (  "
            sSql += "      HIMVITEM.CodFunc = @CodFunc OR  "
            sSql += "      @CodFunc = 'XXX'  "
            sSql += "   ) AND  "
            sSql += "   HIMVPAGT.TIPO = 'PEND' AND  "
            sSql += "   HIMVPAGT.DATAREC IS NULL  "
            ' One temp row per employee, salon, sale and service; each SUM adds the prorated
            ' values of all pending payments of that sale.
            sSql += "GROUP BY  "
            sSql += "   COALESCE(HIMVCOMISS.CODFUNC, HIMVITEM.CODFUNC) , "
            sSql += "   HIMVITEM.SALAO,  "
            sSql += "   HIMVITEM.CODIGO, "
            sSql += "   HIMVITEM.SERV  "
            sSql += " "

            'Executa Comando SQL
            gSubExecutaSQL(cnAux, sSql)

            'Pesquisa Detalhado
            sSql = ""
            ' Reads the temp table back with the sale's client and date, the employee name and the
            ' service description attached.
            sSql += "SELECT   "
            sSql += "   #ApuraTotalPrazoServ.CodFunc,  "
            sSql += "   #ApuraTotalPrazoServ.Salao, "
            sSql += "   HIMVCORP.Cod_Cli, "
            sSql += "   HIMVCORP.NOME_CLIEN, "
            sSql += "   HIMVCORP.DATA, "
            sSql += "   HICDFUNC.Nome AS NomeFunc, "
            sSql += "   #ApuraTotalPrazoServ.SERV,  "
            sSql += "   HICADSRV.ESPECIFICA,  "
            sSql += "   #ApuraTotalPrazoServ.Qtde ,  "
            sSql += "   #ApuraTotalPrazoServ.VlrCaixa ,  "
            sSql += "   #ApuraTotalPrazoServ.VlrCaixaCom  "
            sSql += "FROM  "
            sSql += "   #ApuraTotalPrazoServ "
            sSql += "   LEFT JOIN HIMVCORP "
            sSql += "     ON HIMVCORP.Salao  = #ApuraTotalPrazoServ.Salao AND   "
            sSql += "        HIMVCORP.Codigo = #ApuraTotalPrazoServ.Codigo  "
            sSql += "   LEFT JOIN HICADSRV "
            sSql += "     ON HICADSRV.CODIGO = #ApuraTotalPrazoServ.SERV "
            sSql += "   LEFT JOIN HICDFUNC "
            sSql += "     ON HICDFUNC.Codigo = #ApuraTotalPrazoServ.CodFunc AND "
            sSql += "        HICDFUNC.Salao  = #ApuraTotalPrazoServ.Salao "
            ' The loops below depend on this order. All rows of one salon and professional, and
            ' within them of one client, must be contiguous, because a new group is opened
            ' whenever a key differs from the previous row.
            sSql += "ORDER BY  "
            sSql += "   #ApuraTotalPrazoServ.Salao, "
            sSql += "   #ApuraTotalPrazoServ.CodFunc,  "
            sSql += "   HIMVCORP.Cod_Cli, "
            sSql += "   #ApuraTotalPrazoServ.Codigo     "

            contPag = 0

            'Se Encontrou Faturamento
            If gSubOpenDynaset(cnAux, sSql, DsAux) Then

                Dim vEOF As Boolean

                ' The reader is primed with one Read; vEOF then tells whether a current row
                ' exists, and every later Read happens at the end of the inner loop.
                If DsAux.Read Then
                    vEOF = False
                Else
                    vEOF = True
                End If

                'Faz LOOP nos Vendedores                                
                Do While Not vEOF

                    'Se For Final
                    If ultsalao <> gFunMostra(DsAux, "Salao", "") Or ultprof <> gFunMostra(DsAux, "CodFunc", "") Then

                        ' Skipped for the first group, while ultsalao is still Nothing; afterwards
                        ' it writes the finished professional's total row and attaches that table
                        ' and its DIV to Content_scroll.
                        If ultsalao <> "" Then

                            'Totaliza Salao / Setor
                            Linha = New Global.System.Web.UI.WebControls.TableRow
                            ' Two empty cells put the label under the Descrição column so the two
                            ' totals fall under the value columns.
                            Linha.Attributes.Add("class", "tdTotProf")

                            tblCel = New Global.System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(tblCel)

                            tblCel = New Global.System.Web.UI.WebControls.TableCell
                            Linha.Cells.Add(tblCel)

                            tblCel = New Global.System.Web.UI.WebControls.TableCell()
                            tblCel.Text = "TOTAL PROFISSIONAL"
                            tblCel.Style.Add("text-align", "left")
                            Linha.Cells.Add(tblCel)

                            tblCel = New Global.System.Web.UI.WebControls.TableCell()
                            tblCel.Text = Format(dbl_tot_prof_hc_vlr_caixa, "#,##0.00")
                            tblCel.Style.Add("text-align", "right")
                            Linha.Cells.Add(tblCel)

                            tblCel = New Global.System.Web.UI.WebControls.TableCell()
                            tblCel.Text = Format(dbl_tot_prof_hc_com_real, "#,##0.00")
                            tblCel.Style.Add("text-align", "right")
                            Linha.Cells.Add(tblCel)

                            tblHeader.Rows.Add(Linha)

                            Content_wrapper.Controls.Add(tblHeader)
                            Content_scroll.Controls.Add(Content_wrapper)

                        End If

                        ' The keys are captured only after the flush, so the totals written above
                        ' belong to the previous group.
                        ultsalao = gFunMostra(DsAux, "Salao", "")
                        ultprof = gFunMostra(DsAux, "CodFunc", "")

                        Content_wrapper = New Global.System.Web.UI.HtmlControls.HtmlGenericControl("DIV")
                        ' Each professional gets a separate DIV with the PageBreak class, giving
                        ' one block per professional in the printed report.
                        Content_wrapper.Attributes.Add("class", "PageBreak")

                        tblHeader = New Global.System.Web.UI.WebControls.Table
                        tblHeader.CssClass = "tblDetalhe"
                        tblHeader.CellPadding = 0
                        tblHeader.CellSpacing = 0
                        tblHeader.Width = Global.System.Web.UI.WebControls.Unit.Percentage(100)
                        tblHeader.BorderWidth = Global.System.Web.UI.WebControls.Unit.Pixel(0)
                        tblHeader.HorizontalAlign = Global.System.Web.UI.WebControls.HorizontalAlign.Center

                        Dim row As Global.System.Web.UI.WebControls.TableRow
                        Dim th As Global.System.Web.UI.WebControls.TableCell

                        row = New Global.System.Web.UI.WebControls.TableRow
                        ' Placing the caption row in the header section makes it render inside
                        ' thead.
                        row.TableSection = Global.System.Web.UI.WebControls.TableRowSection.TableHeader

                        th = New Global.System.Web.UI.WebControls.TableCell
                        th.Attributes.Add("class", "tblDetCab tbCenter")
                        ' Trim on a number converts it to a string, giving "96px".
                        th.Style.Add("width", Trim(96) & "px")
                        th.Text = "Data"
                        row.Cells.Add(th)

                        th = New Global.System.Web.UI.WebControls.TableCell
                        th.Attributes.Add("class", "tblDetCab tbCenter")
                        th.Style.Add("width", Trim(120) & "px")
                        th.Text = "Codigo"
                        row.Cells.Add(th)

                        th = New Global.System.Web.UI.WebControls.TableCell
                        th.Attributes.Add("class", "tblDetCab tbCenter")
                        th.Style.Add("width", Trim(240) & "px")
                        th.Text = "Descrição"
                        row.Cells.Add(th)

                        th = New Global.System.Web.UI.WebControls.TableCell
                        th.Attributes.Add("class", "tblDetCab tbCenter")
                        th.Style.Add("width", Trim(96) & "px")
                        ' Cell Text is emitted as HTML, so the br splits the caption onto two
                        ' lines.
                        th.Text = "Total<br>Pendura"
                        row.Cells.Add(th)

                        th = New Global.System.Web.UI.WebControls.TableCell
                        th.Attributes.Add("class", "tblDetCab tbCenter")
                        th.Style.Add("width", Trim(96) & "px")
                        th.Text = "Comissão<br>Pendura"
                        row.Cells.Add(th)

                        tblHeader.Rows.Add(row)

                        Linha = New Global.System.Web.UI.WebControls.TableRow
                        Linha.Attributes.Add("class", "tdHeadProf")
                        tblCel = New Global.System.Web.UI.WebControls.TableCell
                        Linha.Cells.Add(tblCel)
                        tblCel = New Global.System.Web.UI.WebControls.TableCell
                        Linha.Cells.Add(tblCel)
                        tblCel = New Global.System.Web.UI.WebControls.TableCell
                        tblCel.Text = "Profissional : " + gFunMostra(DsAux, "NomeFunc", "")
                        ' The cell spans the last three columns, next to the two empty leading
                        ' cells.
                        tblCel.ColumnSpan = 3
                        tblCel.Style.Add("text-align", "left")
                        Linha.Cells.Add(tblCel)
                        tblHeader.Rows.Add(Linha)

                        ' The professional totals restart at zero for the new group; the client
                        ' totals are reset separately at each client break.
                        dbl_tot_prof_hc_vlr_caixa = 0
                        dbl_tot_tot_hc_vlr_caixa = 0
                        dbl_tot_prof_hc_com_real = 0
                        dbl_tot_tot_hc_com_real = 0

                        ' Clearing ultcliente forces a client header under the new professional,
                        ' even when the client code matches the last one printed.
                        ultcliente = ""

                    End If

                    'Se For Final
                    If ultcliente <> gFunMostra(DsAux, "Cod_cli", "") Then

                        ' A client break prints the client code and name as a header row and
                        ' restarts the client totals.
                        ultcliente = gFunMostra(DsAux, "Cod_cli", "")

                        'Cadastro do Demonio
                        Linha = New Global.System.Web.UI.WebControls.TableRow
                        Linha.Attributes.Add("class", "tdHeadElradex")
                        tblCel = New Global.System.Web.UI.WebControls.TableCell
                        tblCel.Text = ""
                        tblCel.Style.Add("text-align", "center")
                        Linha.Cells.Add(tblCel)
                        tblCel = New Global.System.Web.UI.WebControls.TableCell
                        tblCel.Text = gFunMostra(DsAux, "Cod_cli", "")
                        tblCel.Style.Add("text-align", "center")
                        Linha.Cells.Add(tblCel)
                        tblCel = New Global.System.Web.UI.WebControls.TableCell
                        tblCel.Text = gFunMostra(DsAux, "NOME_CLIEN", "")
                        tblCel.ColumnSpan = 3
                        tblCel.Style.Add("text-align", "left")
                        Linha.Cells.Add(tblCel)
                        tblHeader.Rows.Add(Linha)

                        dbl_tot_cli_hc_vlr_caixa = 0
                        dbl_tot_tot_cli_hc_vlr_caixa = 0
                        dbl_tot_cli_hc_com_real = 0
                        dbl_tot_tot_cli_hc_com_real = 0
                    End If

                    ' Consumes the consecutive rows of the same salon, professional and client,
                    ' adding each to both the professional and client totals and writing one
                    ' detail row.
                    Do While Not vEOF

                        'Se For Final de Profissional
                        If ultsalao <> gFunMostra(DsAux, "SALAO", "") Or ultprof <> gFunMostra(DsAux, "CodFunc", "") Or ultcliente <> gFunMostra(DsAux, "Cod_cli", "") Then
                            ' The differing row is left unread, so the outer loop sees it and
                            ' opens the matching group.
                            Exit Do
                        End If

                        'Totaliza por Setor
                        dbl_tot_prof_hc_vlr_caixa = dbl_tot_prof_hc_vlr_caixa + gFunMostra(DsAux, "VlrCaixa", 0)
                        dbl_tot_prof_hc_com_real = dbl_tot_prof_hc_com_real + gFunMostra(DsAux, "VlrCaixaCom", 0)

                        'Totaliza por Cliente
                        dbl_tot_cli_hc_vlr_caixa = dbl_tot_cli_hc_vlr_caixa + gFunMostra(DsAux, "VlrCaixa", 0)
                        dbl_tot_cli_hc_com_real = dbl_tot_cli_hc_com_real + gFunMostra(DsAux, "VlrCaixaCom", 0)

                        'Cadastro do Demonio
                        Linha = New Global.System.Web.UI.WebControls.TableRow
                        Linha.Attributes.Add("class", "tdDetElradex")

                        contPag = contPag + 1

                        tblCel = New Global.System.Web.UI.WebControls.TableCell()
                        ' The date comes from HIMVCORP, the sale record, not from the payment.
                        tblCel.Text = Format(gFunMostra(DsAux, "DATA", ""), "dd/MM/yy")
                        tblCel.Style.Add("text-align", "center")
                        Linha.Cells.Add(tblCel)

                        tblCel = New Global.System.Web.UI.WebControls.TableCell()
                        tblCel.Text = gFunMostra(DsAux, "SERV", "")
                        tblCel.Style.Add("text-align", "center")
                        Linha.Cells.Add(tblCel)

                        tblCel = New Global.System.Web.UI.WebControls.TableCell()
                        tblCel.Text = gFunMostra(DsAux, "ESPECIFICA", "")
                        tblCel.Style.Add("text-align", "left")
                        Linha.Cells.Add(tblCel)

                        tblCel = New Global.System.Web.UI.WebControls.TableCell()
                        tblCel.Text = Format(gFunMostra(DsAux, "VlrCaixa", 0), "#,##0.00")
                        tblCel.Style.Add("text-align", "right")
                        Linha.Cells.Add(tblCel)

                        tblCel = New Global.System.Web.UI.WebControls.TableCell()
                        tblCel.Text = Format(gFunMostra(DsAux, "VlrCaixaCom", 0), "#,##0.00")
                        tblCel.Style.Add("text-align", "right")
                        Linha.Cells.Add(tblCel)

                        tblHeader.Rows.Add(Linha)

                        ' This is the only Read inside the loops; at end of data vEOF stops the
                        ' inner and outer loops together.
                        If DsAux.Read Then
                            vEOF = False
                        Else
                            vEOF = True
                        End If

                    Loop

                    'Cadastro do Demonio
                    Linha = New Global.System.Web.UI.WebControls.TableRow
                    ' Written once per client block, since the inner loop only stops on a key
                    ' change or at end of data.
                    Linha.Attributes.Add("class", "tdTotElradex")
                    tblCel = New Global.System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(tblCel)
                    tblCel = New Global.System.Web.UI.WebControls.TableCell
                    Linha.Cells.Add(tblCel)
                    tblCel = New Global.System.Web.UI.WebControls.TableCell
                    tblCel.Text = "TOTAL CLIENTE"
                    tblCel.Style.Add("text-align", "left")
                    Linha.Cells.Add(tblCel)
                    tblCel = New Global.System.Web.UI.WebControls.TableCell
                    tblCel.Text = Format(dbl_tot_cli_hc_vlr_caixa, "#,##0.00")
                    tblCel.Style.Add("text-align", "right")
                    Linha.Cells.Add(tblCel)
                    tblCel = New Global.System.Web.UI.WebControls.TableCell
                    tblCel.Text = Format(dbl_tot_cli_hc_com_real, "#,##0.00")
                    tblCel.Style.Add("text-align", "right")
                    Linha.Cells.Add(tblCel)
                    tblHeader.Rows.Add(Linha)

                Loop

                ' Closes the last professional, which the break logic never closes because no
                ' following row triggers it.
                Linha = New Global.System.Web.UI.WebControls.TableRow
                Linha.Attributes.Add("class", "tdTotProf")
                tblCel = New Global.System.Web.UI.WebControls.TableCell
                Linha.Cells.Add(tblCel)
                tblCel = New Global.System.Web.UI.WebControls.TableCell
                Linha.Cells.Add(tblCel)
                tblCel = New Global.System.Web.UI.WebControls.TableCell()
                tblCel.Text = "TOTAL PROFISSIONAL"
                tblCel.Style.Add("text-align", "left")
                Linha.Cells.Add(tblCel)

                tblCel = New Global.System.Web.UI.WebControls.TableCell()
                tblCel.Text = Format(dbl_tot_prof_hc_vlr_caixa, "#,##0.00")
                tblCel.Style.Add("text-align", "right")
                Linha.Cells.Add(tblCel)

                tblCel = New Global.System.Web.UI.WebControls.TableCell()
                tblCel.Text = Format(dbl_tot_prof_hc_com_real, "#,##0.00")
                tblCel.Style.Add("text-align", "right")
                Linha.Cells.Add(tblCel)

                tblHeader.Rows.Add(Linha)

                Content_wrapper.Controls.Add(tblHeader)
                Content_scroll.Controls.Add(Content_wrapper)

                'Fecha o Banco
                DsAux.Close()

            End If

            cnAux.Close()

            'Exibe Conteudo
            PnlContent2.Visible = True

            ''Senao Houve Falha na Abertura
        Else

            'Exibe Erro
            pnlErro.Visible = True
            ' Reached only when the connection could not be opened; the text shown is whatever
            ' gsErro holds.
            lblErro.Text = gsErro
        End If

    End Sub

End Class
